' Loads the configuration dialog: on form Load it localizes captions and tooltips from resources,
' then either rebuilds a saved configuration from an XML file or builds the channel tree from the
' in-memory Devices list alone. The XML path creates devices not yet known, attaches their
' available channels and writes each measurement channel into one row of the xtbAusgewSig grid;
' dictKan (device name to channel names) is then rebuilt and the tree refilled from it. FillTree
' and FillOldInterface number the tree nodes in preorder into dictTreeNodeIndices and
' dictTreeNodes, which tvwNodeSelect needs for Shift range selection. Node keys carry the prefixes
' R, D and V, and only V nodes can be selected.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Partial Public Class ConfigDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' intNodeLastIndex -1 means no earlier click, so the first Shift-click in tvwNodeSelect
    ''' selects no range.
    ''' </summary>
    Private Sub ConfigDialog_Initialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateKontextMenu()
        blnCtrlSel = False
        blnShift = False
        intNodeCurrentIndex = 0
        intNodeLastIndex = -1

        treeVerfSig.BackColor = System.Drawing.Color.White
        treeVerfSig.Indent = 25
        treeVerfSig.Nodes.Clear()
        treeVerfSig.Visible = True
        treeVerfSig.Enabled = True

        Me.Text = MeldungAktual("msgTitle")

        ' Only the form's direct Controls are walked and TexteAktual does not recurse, so controls
        ' inside containers keep their designer text.
        For intFormIndex As Integer = 0 To Me.Controls.Count - 1
            TexteAktual(Me.Controls(intFormIndex), "Text")
            TexteAktual(Me.Controls(intFormIndex), "ToolTipText")
        Next

        xtbAusgewSig.Columns(0).HeaderText = MeldungAktual("xtbAusgewSigCol0")
        xtbAusgewSig.Columns(1).HeaderText = MeldungAktual("xtbAusgewSigCol1")
        xtbAusgewSig.Columns(2).HeaderText = MeldungAktual("xtbAusgewSigCol2")
        xtbAusgewSig.Columns(3).HeaderText = MeldungAktual("xtbAusgewSigCol3")
        xtbAusgewSig.Columns(4).HeaderText = MeldungAktual("xtbAusgewSigCol4")

        lngAktDeakt = 0
        ' It is called before ConfigDialog_FinalInitialize, which puts GpiDllVersion into
        ' txtVersion.
        getDLLVersion()

        ConfigDialog_FinalInitialize()

        Me.Refresh()

    End Sub
    Private Sub ConfigDialog_FinalInitialize()

        txtVersion.Text = "Version: Oberfläche " + My.Application.Info.Version.ToString + " / DLL " + GpiDllVersion

        ' dictAusgewSig is emptied on both paths, with or without a saved file.
        dictAusgewSig.Clear()
        If My.Computer.FileSystem.FileExists(strXMLFileName) Then
            ' With XmlResolver set to Nothing, Load resolves no external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(strXMLFileName)
            ChannelsRead(xmlDoc)
        Else
            ' Without a file the grid stays empty and the tree comes only from the Devices already
            ' held in memory.
            treeVerfSig_EventInitialize()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds dictKan from Devices, with one inner dictionary per device name holding each
    ''' channel name once; only its keys are read later, and the value is always "1". Devices
    ''' sharing a Name merge into one entry. A channel name seen again under the same device name is
    ''' not added but appended to MultipleChannelNames as "Device: Channel", one per line, so two
    ''' "Ch1" under "Dev1" give "Dev1: Ch1".
    ''' </summary>
    Private Sub ChannelsRead()
        If wDebugLevel > 3 Then
            Call OutputDebugString("ChannelsRead()")
        End If

        MultipleChannelNames = ""

        Dim oKan As Device
        Dim oSubKan As Connector

        dictKan.Clear()

        For Each oKan In Devices
            If dictKan.ContainsKey(oKan.Name) Then
            Else
                dictKan.Add(oKan.Name, New Dictionary(Of String, String))
            End If
            For Each oSubKan In oKan.Connectors
                If dictKan(oKan.Name).ContainsKey(oSubKan.Channelname) Then
                    If MultipleChannelNames = "" Then
                        MultipleChannelNames = oKan.Name & ": " & oSubKan.Channelname
                    Else
                        MultipleChannelNames = MultipleChannelNames & vbNewLine & oKan.Name & ": " & oSubKan.Channelname
                    End If
                Else
                    dictKan(oKan.Name).Add(oSubKan.Channelname, "1")
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks the children of the Measurement root in document order. A channel finds its device by
    ''' SerialNumber only among devices already in Devices, so a Device element has to come before
    ''' the channels that name it; otherwise an AvailableChannel is dropped and a MeasurementChannel
    ''' row gets no device columns.
    ''' </summary>
    Private Sub ChannelsRead(ByVal xmlEDoc As XmlDocument)
        If wDebugLevel > 3 Then
            OutputDebugString("ChannelsRead(xmlEDoc As XmlDocument)")
        End If

        Dim oDev As Device
        Dim oCon As Connector
        Dim oENode As XmlNode
        Dim oCon2 As Connector
        Dim oAttri As XmlAttribute
        Dim intNumberOfElements As Integer
        Dim strContent()() As String
        oENode = xmlEDoc.SelectSingleNode("/Measurement")

        Dim blnActiveChanErr As Boolean = False

        For Each objENode As XmlNode In oENode.ChildNodes
            Select Case objENode.Name
                Case "Settings"
                    If objENode.Attributes.GetNamedItem("SaveFilter").Value = "True" Then
                        cbxSaveFilter.Checked = False
                    Else
                        cbxSaveFilter.Checked = True
                    End If
                Case "Device"
                    ' A device is known by IP address and port, as a QuantumX module shares its
                    ' base's IP. A missing IPAddress or Port attribute makes GetNamedItem return
                    ' Nothing, and .Value throws.
                    oDev = Devices.Find(Function(oD) _
                                  oD.IPAddress = objENode.Attributes.GetNamedItem("IPAddress").Value And oD.Port = objENode.Attributes.GetNamedItem("Port").Value)

                    If wDebugLevel > 3 Then
                        OutputDebugString("objENode.Attributes.GetNamedItem('IPAddress').Value: " & objENode.Attributes.GetNamedItem("IPAddress").Value)
                    End If

                    ' Only an IP address and port not yet in Devices create a device. A known
                    ' device keeps its values, and the XML attributes are not applied to it.
                    If IsNothing(oDev) Then
                        oDev = New Device
                        oDev.Name = ""
                        oDev.SerialNumber = ""  'SerialNumber
                        oDev.IPAddress = ""    'IPAddress
                        oDev.Family = ""
                        oDev.DeviceIndex = -1
                        oDev.blnIsDeleted = False
                        strContent = GetContent(oDev, intNumberOfElements)

                        ' Each attribute named like an entry in strContent(0) is applied through
                        ' SetContent, except blnAlreadyInXML and entries whose strContent(1) text
                        ' contains "System."; an absent attribute leaves the default set above.
                        For iIndAtt As Integer = 0 To intNumberOfElements - 1
                            oAttri = objENode.Attributes.GetNamedItem(strContent(0)(iIndAtt))
                            If Not IsNothing(oAttri) AndAlso (strContent(0)(iIndAtt) <> "blnAlreadyInXML" And InStr(strContent(1)(iIndAtt), "System.") = 0) Then
                                SetContent(oDev, strContent(0)(iIndAtt), oAttri.Value)
                            End If
                        Next
                        ' SupRate1, SupRate2, ... as SetXMLFile writes them.
                        Do While Not IsNothing(objENode.Attributes.GetNamedItem("SupRate" & (oDev.SupportedRates.Count + 1)))
                            ' Stops at the first missing number, so SupRate1 and SupRate3 with no
                            ' SupRate2 load only SupRate1.
                            oDev.SupportedRates.Add(objENode.Attributes.GetNamedItem("SupRate" & (oDev.SupportedRates.Count + 1)).Value)
                        Loop
                        ' strSelectedFamily ends as the family of the last device created from the
                        ' file.
                        strSelectedFamily = oDev.Family
                        'Alle Devices in der Liste 'Devices' abspeichern
                        AddDevice(oDev, -1)
                    End If

                Case "AvailableChannel"
                    oCon = New Connector
                    oCon.Terminal = -1  '  SubChannel
                    oCon.Channelname = ""
                    oCon.Signalname = ""
                    oCon.Deviceindex = -1
                    oCon.Devicename = ""
                    oCon.Type = 0   '  SignalType

                    strContent = GetContent(oCon, intNumberOfElements)
                    For iIndAtt As Integer = 0 To intNumberOfElements - 1
                        oAttri = objENode.Attributes.GetNamedItem(strContent(0)(iIndAtt))
                        If Not IsNothing(oAttri) Then
                            If wDebugLevel > 3 Then Call OutputDebugString("GetNamedItem: " & strContent(0)(iIndAtt) & " - " & oAttri.Value)
                            SetContent(oCon, strContent(0)(iIndAtt), oAttri.Value)
                            If strContent(0)(iIndAtt) = "Type" Then
                                ' Type is assigned again directly from the attribute after
                                ' SetContent has handled it.
                                oCon.Type = oAttri.Value
                            End If
                        Else
                            If wDebugLevel > 3 Then Call OutputDebugString("GetNamedItem: " & strContent(0)(iIndAtt) & " - Nothing")
                        End If
                    Next
                    ' These defaults hold unless the element carries the matching attributes, so a
                    ' channel without filter attributes shows "no filter".
                    oCon.Sensor.FilterType = "no filter"
                    oCon.Sensor.FilterFrequency = ""
                    strContent = GetContent(oCon.Sensor, intNumberOfElements)
                    If wDebugLevel > 3 Then Call OutputDebugString("TAVariable.Sensor, intNumberOfElements: " & intNumberOfElements)
                    For iIndASub As Integer = 0 To intNumberOfElements - 1
                        oAttri = objENode.Attributes.GetNamedItem(strContent(0)(iIndASub))
                        If Not IsNothing(oAttri) Then
                            Select Case strContent(0)(iIndASub)
                                Case "EngineeringUnit"
                                    oCon.Sensor.EngineeringUnit = oAttri.Value
                                Case "FilterType"
                                    oCon.Sensor.FilterType = oAttri.Value
                                    ' Only the exact, case-sensitive "Autofilter" sets
                                    ' UseAutofilter.
                                    If oCon.Sensor.FilterType = "Autofilter" Then
                                        oCon.Sensor.UseAutofilter = True
                                    Else
                                        oCon.Sensor.UseAutofilter = False
                                    End If
                                Case "FilterFrequency"
                                    oCon.Sensor.FilterFrequency = oAttri.Value
                                    ' Every occurrence of strTsdTrenner becomes strDezimalTrenner;
                                    ' with "." and "," as those values, "12.5" becomes "12,5".
                                    oCon.Sensor.FilterFrequency = oCon.Sensor.FilterFrequency.Replace(strTsdTrenner, strDezimalTrenner)
                            End Select
                        End If
                    Next

                    ' Devicename is matched against SerialNumber, not Name; with no match the
                    ' connector is discarded.
                    oDev = Devices.Find(Function(oD) _
                                  oD.SerialNumber = oCon.Devicename)

                    If Not IsNothing(oDev) Then oDev.Connectors.Add(oCon)

                ' Builds a connector as AvailableChannel does but never adds it to a device; it
                ' only fills the grid row indexed by its Terminal.
                Case "MeasurementChannel"
                    oCon2 = New Connector
                    oCon2.Terminal = -1  '  SubChannel
                    oCon2.Channelname = ""
                    oCon2.Signalname = ""
                    oCon2.Deviceindex = -1
                    oCon2.Devicename = ""
                    oCon2.Active = False

                    strContent = GetContent(oCon2, intNumberOfElements)
                    For iIndAtt As Integer = 0 To intNumberOfElements - 1
                        oAttri = objENode.Attributes.GetNamedItem(strContent(0)(iIndAtt))
                        If Not IsNothing(oAttri) Then
                            SetContent(oCon2, strContent(0)(iIndAtt), oAttri.Value)
                            If wDebugLevel > 3 Then Call OutputDebugString("GetNamedItem: " & strContent(0)(iIndAtt) & " - " & oAttri.Value)
                        Else
                            If wDebugLevel > 3 Then Call OutputDebugString("GetNamedItem: " & strContent(0)(iIndAtt) & " - Nothing")
                        End If
                    Next

                    ' The Sensor member names are taken before the defaults below, which then hold
                    ' unless an attribute overrides them.
                    strContent = GetContent(oCon2.Sensor, intNumberOfElements)

                    oCon2.Sensor.FilterType = "no filter"
                    oCon2.Sensor.FilterFrequency = ""

                    For iIndSub As Integer = 0 To intNumberOfElements - 1
                        oAttri = objENode.Attributes.GetNamedItem(strContent(0)(iIndSub))
                        If Not IsNothing(oAttri) Then
                            Select Case strContent(0)(iIndSub)
                                Case "Type"
                                    ' Type is set here only when the Sensor's member names include
                                    ' Type.
                                    oCon2.Type = oAttri.Value
                                Case "EngineeringUnit"
                                    oCon2.Sensor.EngineeringUnit = oAttri.Value
                                Case "FilterType"
                                    If wDebugLevel > 3 Then Call OutputDebugString("FilterType: " & oAttri.Value)
                                    oCon2.Sensor.FilterType = oAttri.Value
                                    If oCon2.Sensor.FilterType = "Autofilter" Then
                                        oCon2.Sensor.UseAutofilter = True
                                    Else
                                        oCon2.Sensor.UseAutofilter = False
                                    End If
                                Case "FilterFrequency"
                                    If wDebugLevel > 3 Then Call OutputDebugString("FilterFrequency: " & oAttri.Value)
                                    oCon2.Sensor.FilterFrequency = oAttri.Value
                                    oCon2.Sensor.FilterFrequency = oCon2.Sensor.FilterFrequency.Replace(strTsdTrenner, strDezimalTrenner)
                            End Select
                        End If
                    Next

                    'Create TreeView and Grid
                    Dim blnCh As Boolean = False
                    Dim blnAn As Boolean = False
                    Dim blnCAN As Boolean = False

                    ' Types 3, 2 and 102 get a disabled "n.a." filter button with empty columns 9
                    ' and 10; type 101 disables the button only on the autofilter or no-filter
                    ' branch.
                    If oCon2.Type = 3 Then
                        blnCh = True
                    End If

                    If oCon2.Type = 2 Or oCon2.Type = 102 Then
                        blnAn = True
                    End If
                    If oCon2.Type = 101 Then
                        blnCAN = True
                    End If

                    ' Dots become dashes, so "a.b" shows as "a-b".
                    oCon2.Signalname = Replace(oCon2.Signalname, ".", "-")

                    'add a new Row
                    If xtbAusgewSig.RowCount < oCon2.Terminal + 1 Then xtbAusgewSig.RowCount = oCon2.Terminal + 1

                    ' Terminal is a zero-based row index that column 0 shows one-based: Terminal 4
                    ' grows RowCount to at least 5 and shows 5. Rows for terminals missing from
                    ' the file stay empty.
                    xtbAusgewSig(0, oCon2.Terminal).Value = oCon2.Terminal + 1
                    xtbAusgewSig(1, oCon2.Terminal).Value = oCon2.Channelname
                    xtbAusgewSig(2, oCon2.Terminal).Value = oCon2.Signalname
                    TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).ToolTipText = "Filter"

                    If blnCh Or blnAn Then
                        TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).Value = "n.a."
                        TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).Enabled = False
                        xtbAusgewSig(9, oCon2.Terminal).Value = ""
                        xtbAusgewSig(10, oCon2.Terminal).Value = ""
                    Else
                        TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).Enabled = True
                        ' Any of these four conditions shows only the filter type, with column 10
                        ' empty; FilterType is compared in lower case, so "No Filter" matches too.
                        If oCon2.Sensor.UseAutofilter = True Or oCon2.Sensor.FilterFrequency = "--" Or oCon2.Sensor.FilterType.ToLower = "no filter" Or oCon2.Sensor.FilterType.ToLower = "nofilter" Then
                            TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).ToolTipText = "Autofilter Tooltip"
                            If blnCAN Then
                                TryCast(xtbAusgewSig(3, oCon2.Terminal), DataGridViewDisableButtonCell).Enabled = False
                            End If

                            xtbAusgewSig(3, oCon2.Terminal).Value = oCon2.Sensor.FilterType

                            xtbAusgewSig(9, oCon2.Terminal).Value = oCon2.Sensor.FilterType
                            xtbAusgewSig(10, oCon2.Terminal).Value = ""
                        Else
                            xtbAusgewSig(3, oCon2.Terminal).Value = oCon2.Sensor.FilterType & "@" & Convert.ToDecimal(oCon2.Sensor.FilterFrequency).ToString("#######.###", System.Globalization.CultureInfo.InvariantCulture) & "Hz"
                            xtbAusgewSig(9, oCon2.Terminal).Value = oCon2.Sensor.FilterType
                            xtbAusgewSig(10, oCon2.Terminal).Value = oCon2.Sensor.FilterFrequency
                        End If
                    End If
                    xtbAusgewSig(4, oCon2.Terminal).Value = oCon2.Active
                    ' Like an AvailableChannel, the row belongs to the device whose SerialNumber
                    ' equals the channel's Devicename.
                    oDev = Devices.Find(Function(oD) oD.SerialNumber = oCon2.Devicename)
                    ' Columns 5, 7, 11 and 12 are written only when the device is found; otherwise
                    ' they keep their earlier contents.
                    If Not IsNothing(oDev) Then
                        xtbAusgewSig(5, oCon2.Terminal).Value = oDev.SerialNumber
                        xtbAusgewSig(7, oCon2.Terminal).Value = oDev.IPAddress
                        xtbAusgewSig(11, oCon2.Terminal).Value = oDev.Port
                        xtbAusgewSig(12, oCon2.Terminal).Value = oDev.Family
                    End If
                    xtbAusgewSig(6, oCon2.Terminal).Value = oCon2.Connectorindex    'Index of channel in terms of device (Connectorindex)
                    xtbAusgewSig(8, oCon2.Terminal).Value = oCon2.Sensor.EngineeringUnit
            End Select
        Next

        ' dictKan is rebuilt from the now complete Devices; treeVerfSig_EventInitialize rebuilds
        ' it once more before filling the tree.
        Call ChannelsRead()

        ' Output Tree
        Call treeVerfSig_EventInitialize()
    End Sub

    ''' <summary>
    ''' Resets the tree to a single root keyed "R" titled with msgTitle; FillTree looks that key up,
    ''' so it has to exist before FillTree runs. ChannelsRead first refreshes dictKan from Devices.
    ''' </summary>
    Private Sub treeVerfSig_EventInitialize()
        If wDebugLevel > 3 Then
            OutputDebugString("Lib: treeVerfSig_EventInitialize()")
        End If

        treeVerfSig.Nodes.Clear()
        treeVerfSig.Nodes.Add("R", MeldungAktual("msgTitle"))

        ChannelsRead()

        FillTree()

        If wDebugLevel > 3 Then
            OutputDebugString("Lib: Ende treeVerfSig_EventInitialize()")
        End If

    End Sub

    ''' <summary>
    ''' For each dictKan entry it takes the first Device with that name, adds a node "D"+name and
    ''' under it "V"+channel for each channel whose Type fits the direction: below 100 with isInput,
    ''' above 100 without it, so Type 100 never shows. Type 3 channels go under a "CAN-In" group
    ''' node created on first use. A device key already under the root is skipped with all its
    ''' channels.
    ''' </summary>
    Private Sub FillTree()
        'List all channels in the tree
        If wDebugLevel > 3 Then
            OutputDebugString("Lib: FillTree")
        End If

        Dim oNeuerNode As TreeNode
        Dim oRNode As TreeNode
        Dim strDevice As String
        Dim oKan As Device
        Dim oSubKan As Connector

        ' Hidden while nodes are added, so the control does not redraw for each node.
        treeVerfSig.Visible = False

        oRNode = treeVerfSig.Nodes.Item("R")

        For Each o As KeyValuePair(Of String, Dictionary(Of String, String)) In dictKan
            oKan = Devices.Find(Function(oD) _
                              oD.Name = o.Key)

            If oKan.Port = 5001 Then
                strDevice = o.Key & " (" & "IP: " & oKan.IPAddress & ")"
            Else
                strDevice = o.Key & " (" & "IP: " & oKan.IPAddress & ")"
            End If

            If Not oRNode.Nodes.ContainsKey("D" & o.Key) Then
                oRNode.Nodes.Add("D" & o.Key, strDevice)
                oNeuerNode = oRNode.Nodes.Item("D" & o.Key)
                For Each p As KeyValuePair(Of String, String) In dictKan.Item(o.Key)
                    ' Find returns the first connector with this name, so duplicates listed in
                    ' MultipleChannelNames appear once.
                    oSubKan = oKan.Connectors.Find(Function(oP) _
                                      oP.Channelname = p.Key)
                    If (isInput And oSubKan.Type < 100) Or (Not isInput And oSubKan.Type > 100) Then
                        If oSubKan.Type = 3 Then

                            If Not oNeuerNode.Nodes.ContainsKey("CCAN-In") Then oNeuerNode.Nodes.Add("CCAN-In", "CAN-In")

                            oNeuerNode.Nodes.Item("CCAN-In").Nodes.Add("V" & p.Key, p.Key)
                        Else
                            oNeuerNode.Nodes.Add("V" & p.Key, p.Key)
                        End If
                    End If
                Next
            End If
        Next

        treeVerfSig.Refresh()
        treeVerfSig.Visible = True

        treeVerfSig.Nodes.Item("R").Expand()

        ' Numbering restarts at 0 from the root and clears the old entries, so the indices match
        ' the tree just built.
        FillOldInterface(treeVerfSig.Nodes.Item(0), 0)

        If wDebugLevel > 3 Then
            OutputDebugString("Lib: Ende FillTree")
        End If

    End Sub

    ''' <summary>
    ''' Numbers nodes depth-first in preorder by Name into dictTreeNodeIndices (name to index) and
    ''' dictTreeNodes (index to node) and returns the next free index. Example: R=0, DA=1, its
    ''' channels Vx=2 and Vy=3, then DB=4. A child is numbered in the loop before the recursive
    ''' call, which finds its name present and starts with its children. A name seen again, such as
    ''' one channel name under two devices, keeps only its first index.
    ''' </summary>
    Private Function FillOldInterface(ByVal oRNode As TreeNode, ByVal startIndex As Integer) As Integer

        Dim lngKnotenIndex As Integer = startIndex

        ' A start index of 0 marks a fresh numbering and empties both dictionaries.
        If lngKnotenIndex = 0 Then
            dictTreeNodeIndices.Clear()
            dictTreeNodes.Clear()
        End If

        If Not dictTreeNodeIndices.ContainsKey(oRNode.Name) Then
            dictTreeNodeIndices.Add(oRNode.Name, lngKnotenIndex)
            dictTreeNodes.Add(lngKnotenIndex, oRNode)
            lngKnotenIndex = lngKnotenIndex + 1
        End If

        For Each oNode As TreeNode In oRNode.Nodes
            If Not dictTreeNodeIndices.ContainsKey(oNode.Name) Then
                dictTreeNodeIndices.Add(oNode.Name, lngKnotenIndex)
                dictTreeNodes.Add(lngKnotenIndex, oNode)
                lngKnotenIndex = lngKnotenIndex + 1
            End If

            If oNode.Nodes.Count > 0 Then
                lngKnotenIndex = FillOldInterface(oNode, lngKnotenIndex)
            End If
        Next

        Return lngKnotenIndex

    End Function

    Private Sub xtbAusgewSig_RunInitialize()

    End Sub

    ''' <summary>
    ''' Looks up the resource string under txtMeldung for Application.CurrentCulture, with the
    ''' ResourceManager falling back along the culture chain, and returns "" when no entry exists.
    ''' </summary>
    Private Function MeldungAktual(txtMeldung As Object)
        Dim objSpraCul As System.Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture

        MeldungAktual = ""
        Dim strTemp As String = My.Resources.ResourceManager.GetString(txtMeldung, objSpraCul)
        If Not IsNothing(strTemp) Then MeldungAktual = strTemp

    End Function
    ''' <summary>
    ''' The resource key is the control's Name, with ".ToolTip" appended for tooltips; the value
    ''' reads "Property;Text" and applies only when its first part equals txtEigensch. For example
    ''' "Text;Start" under key "btnStart" sets Text to "Start"; anything after a second ";" is
    ''' ignored.
    ''' </summary>
    Private Sub TexteAktual(ByVal objDialogObj As Object, ByVal txtEigensch As Object)
        Dim arrText() As String

        Dim objSpraCul As System.Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture

        Dim strTextBez As String = objDialogObj.Name

        If txtEigensch = "ToolTipText" Then strTextBez = strTextBez & ".ToolTip"

        Dim strTemp As String = My.Resources.ResourceManager.GetString(strTextBez, objSpraCul)

        If Not IsNothing(strTemp) Then
            arrText = Split(strTemp, ";")
            Select Case arrText(0)
                Case txtEigensch
                    If txtEigensch = "Text" Then
                        objDialogObj.Text = arrText(1)
                    ElseIf txtEigensch = "ToolTipText" Then
                        ToolTip1.SetToolTip(objDialogObj, arrText(1))
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Nothing starts at the first root node. It whitens the background of every descendant but not
    ''' of the start node itself, and leaves ForeColor unchanged.
    ''' </summary>
    Private Sub cleanTreeNodes(ByVal oRNode As TreeNode)

        If IsNothing(oRNode) Then
            oRNode = treeVerfSig.Nodes.Item(0)
        End If

        For Each oNode As TreeNode In oRNode.Nodes
            oNode.BackColor = System.Drawing.Color.White
            If oNode.Nodes.Count > 0 Then
                cleanTreeNodes(oNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' With blnCtrlSel, clicking a highlighted node (RGB 51,153,255) deselects it unless it is the
    ''' only entry in tvwNodeCol, and returns in both cases; an unhighlighted node falls through and
    ''' joins the current selection. Without it, earlier highlights and tvwNodeCol are cleared
    ''' first.
    ''' </summary>
    Private Sub tvwNodeSelect(ByVal Node As System.Windows.Forms.TreeNode)
        Dim intStep As Object = 1

        If blnCtrlSel Then
            '  TreeNodeDeselect
            If Node.BackColor = Color.FromArgb(51, 153, 255) Then
                If tvwNodeCol.Count > 1 Then
                    Node.BackColor = Color.White
                    Node.ForeColor = Color.Black
                    treeVerfSig.SelectedNode = Nothing
                    If tvwNodeCol.ContainsKey(Node.Name) Then
                        tvwNodeCol.Remove(Node.Name)
                    End If

                    If Node.Nodes.Count > 0 Then
                        SelectNode(Node.Nodes.Item(0))
                        Dim oSubNode As TreeNode = Node.Nodes.Item(0)
                        oSubNode.BackColor = Color.White
                        oSubNode.ForeColor = Color.Black
                        treeVerfSig.SelectedNode = Nothing
                        If tvwNodeCol.ContainsKey(Node.Name) Then
                            tvwNodeCol.Remove(Node.Name)
                        End If
                    End If
                End If
                Exit Sub
            End If
        Else
            Dim list = New List(Of String)(tvwNodeCol.Keys)

            Dim objVerfSig As Object
            Dim i As Object
            ' Errors while recolouring entries are skipped until On Error GoTo 0, so one failing
            ' entry does not stop the others.
            On Error Resume Next

            For i = 0 To tvwNodeCol.Count() - 1
                objVerfSig = tvwNodeCol(list(i))
                objVerfSig.BackColor = Color.White
                objVerfSig.ForeColor = Color.Black
            Next
            On Error GoTo 0
            tvwNodeCol.Clear()

            ' Whitens the whole tree as well, clearing highlights not held in tvwNodeCol.
            cleanTreeNodes(Nothing)
        End If

        If Not IsNothing(Node) Then
            ' Node.Name has to be in dictTreeNodeIndices, which FillOldInterface fills when the
            ' tree is built; a node added later without renumbering would not be found.
            intNodeCurrentIndex = dictTreeNodeIndices(Node.Name)

            If blnShift Then
                If intNodeLastIndex >= 0 Then
                    ' The range includes both ends and steps toward the click: last 2, current 5
                    ' visits 2, 3, 4, 5; last 5, current 2 steps -1 from 5 to 2. Only V nodes are
                    ' selected, so D and CAN-In nodes in between are passed over, and a range is
                    ' taken only when the clicked node is itself a V node.
                    If intNodeLastIndex > intNodeCurrentIndex Then intStep = -1
                    If Strings.Left(Node.Name, 1) = "V" Then
                        For i As Object = intNodeLastIndex To intNodeCurrentIndex Step intStep
                            If Strings.Left(dictTreeNodes(i).Name, 1) = "V" Then
                                SelectNode(dictTreeNodes.Item(i))
                            End If
                        Next
                    End If
                End If
            Else
                If Strings.Left(Node.Name, 1) = "V" Then
                    SelectNode(Node)
                End If
            End If

            ' Updated on every click, D nodes included, so the next Shift range starts from here.
            intNodeLastIndex = dictTreeNodeIndices(Node.Name)
        End If
    End Sub
End Class
