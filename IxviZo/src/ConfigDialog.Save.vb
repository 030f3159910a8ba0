' Handles the save side of the channel configuration dialog. It covers node selection in
' treeVerfSig, checking the selected-signal grid xtbAusgewSig against the Devices list, writing
' everything to the XML file, and adding or reconnecting devices. Per-row lookups use List.Find
' predicates, which receive only the list element, so the current grid row is handed over through
' the form field intAktRow. HandleDevices connects a device, reads its connectors, then rebuilds
' the channels, the tree and the grid check. SetXMLFile turns Devices and the grid into XML when
' OK is pressed, and the OK and cancel paths leave 0 or -2 in intReturn.
Imports System.Xml
Imports System.Globalization

Partial Public Class ConfigDialog
    Inherits System.Windows.Forms.Form

#Region "Select Node"

    ''' <summary>
    ''' select a node on the treeview
    ''' </summary>
    ''' <param name="Node">node to be selected</param>
    Private Sub SelectNode(ByVal Node As TreeNode)
        ' Highlights the node and records it in tvwNodeCol, keyed by node name, so adding the same
        ' node twice keeps a single entry.
        Node.BackColor = Color.FromArgb(51, 153, 255)
        Node.ForeColor = Color.Black
        If Not tvwNodeCol.ContainsKey(Node.Name) Then tvwNodeCol.Add(Node.Name, Node)
    End Sub

#End Region

#Region "Event after selecting node"

    ''' <summary>
    ''' Event after selecting node. If ctrl is pressed the whole subtree
    ''' will be selected.
    ''' </summary>
    Private Sub treeVerfSig_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeVerfSig.AfterSelect
        ' Select whole subtree of device if ctrl key is pressed
        Const DESELECT As Integer = 0
        ' The modifier state is encoded as 0 to 3, with Shift as 1 and Ctrl as 2. For example,
        ' Shift plus Ctrl gives 3, which is handled like Shift alone further down.
        Const SHIFT_DOWN As Integer = 1
        Const CTRL_DOWN As Integer = 2
        Const SHIFT_AND_CTL_DOWN As Integer = 3
        Dim _SelectMode As Object = DESELECT
        If My.Computer.Keyboard.ShiftKeyDown Then
            If My.Computer.Keyboard.CtrlKeyDown Then
                _SelectMode = SHIFT_AND_CTL_DOWN
            Else
                _SelectMode = SHIFT_DOWN
            End If
        Else
            If (My.Computer.Keyboard.CtrlKeyDown) Then
                _SelectMode = CTRL_DOWN
            End If
        End If
        ' A plain click, or a null node, starts a new selection: the Ctrl and Shift flags and the
        ' node index range are reset, and the selection is cleared before anything new is
        ' selected.
        If e.Node Is Nothing Or _SelectMode = DESELECT Then
            ' new mouse action
            blnCtrlSel = False
            blnShift = False
            intNodeCurrentIndex = 0
            intNodeLastIndex = -1
            tvwNodeSelect(Nothing)
            If Not e.Node Is Nothing Then
                ' Nodes whose name starts with "D" are treated as devices. Children starting with
                ' "C" are channel groups, and only their own children (the sensors) are selected.
                ' Any other child is selected directly.
                If Microsoft.VisualBasic.Left(e.Node.Name, 1) = "D" Then
                    ' device clicked
                    blnCtrlSel = True
                    For Each _Channel As TreeNode In e.Node.Nodes
                        If Microsoft.VisualBasic.Left(_Channel.Name, 1) = "C" Then
                            For Each _Sensor As TreeNode In _Channel.Nodes
                                tvwNodeSelect(_Sensor)
                            Next
                        Else
                            tvwNodeSelect(_Channel)
                        End If
                    Next
                End If
            End If
            'Integer Bedeutung
            '   000 Mausclick 
            '   001 Mausclick mit Shift 
            '   002 Mausclick mit STRG 
            '   003 Mausclick mit Shift und STRG 
        ElseIf _SelectMode = CTRL_DOWN Then
            ' Control is pressed: select whole substructure of device
            blnCtrlSel = True
            blnShift = False
            ' With Ctrl held, a device's sensors are added to the existing selection without
            ' clearing it first, because tvwNodeSelect(Nothing) is not called on this path.
            If Microsoft.VisualBasic.Left(e.Node.Name, 1) = "D" Then
                ' device clicked
                For Each _Channel As TreeNode In e.Node.Nodes
                    If Microsoft.VisualBasic.Left(_Channel.Name, 1) = "C" Then
                        For Each _Sensor As TreeNode In _Channel.Nodes
                            tvwNodeSelect(_Sensor)
                        Next
                    Else
                        tvwNodeSelect(_Channel)
                    End If

                Next
            End If
            'Integer Bedeutung
            '   000 Mausclick 
            '   001 Mausclick mit Shift 
            '   002 Mausclick mit CTRL 
            '   003 Mausclick mit Shift und CTRL 
        ElseIf _SelectMode = SHIFT_DOWN Or _SelectMode = SHIFT_AND_CTL_DOWN Then
            'nur Shift gedrückt oder Shift und CTRL gedrückt
            blnCtrlSel = True
            ' Shift (with or without Ctrl) sets blnShift as well, and otherwise selects the device
            ' subtree the same way as Ctrl.
            blnShift = True
            If Microsoft.VisualBasic.Left(e.Node.Name, 1) = "D" Then
                ' device clicked
                For Each _Channel As TreeNode In e.Node.Nodes
                    If Microsoft.VisualBasic.Left(_Channel.Name, 1) = "C" Then
                        For Each _Sensor As TreeNode In _Channel.Nodes
                            tvwNodeSelect(_Sensor)
                        Next
                    Else
                        tvwNodeSelect(_Channel)
                    End If
                Next
            End If
        End If
        ' The clicked node itself is selected on every path, after any subtree selection.
        tvwNodeSelect(e.Node)

        ' Returns keyboard focus to the form after the tree selection.
        Focus()

    End Sub

#End Region

#Region "Check Channel List"

    ''' <summary>
    ''' Check the selected channels against the connectors of the devices
    ''' and mark the channels that were not found
    ''' </summary>
    Private Sub CheckChannelList()
        Dim TDevice As Device
        Dim TConnector As Connector
        Dim blnConnectorError As Boolean
        Dim blnAnalogInSameMGC As Boolean
        Dim blnCANInSameDevice As Boolean
        Dim blnEtherCATInSameDevice As Boolean

        txtError.ForeColor = Color.Black
        ' "{}" in the message text is replaced by a line break. The error box stays hidden unless
        ' some row below fails its lookup.
        txtError.Text = Replace(MeldungAktual("Txt8"), "{}", vbCrLf)
        txtError.Visible = False
        InfoIcon.Visible = False

        For intRow As Integer = 0 To xtbAusgewSig.RowCount - 1
            ' Reset Backcolor of all fields
            xtbAusgewSig(0, intRow).Style.BackColor = Color.White
            xtbAusgewSig(1, intRow).Style.BackColor = Color.White
            xtbAusgewSig(2, intRow).Style.BackColor = Color.White
            xtbAusgewSig(3, intRow).Style.BackColor = Color.White
            xtbAusgewSig(4, intRow).Style.BackColor = Color.White
            ' The lookups below read the row only through intAktRow, so this field must be set
            ' before the Find calls.
            intAktRow = intRow
            ' Set new Backcolor for all not found devices
            If xtbAusgewSig(12, intRow).Value = "quantumx" Then
                TDevice = Devices.Find(AddressOf FindDeviceIPAddressPortQuantumX)
            Else
                TDevice = Devices.Find(AddressOf FindDevice)
            End If
            blnConnectorError = False
            If Not IsNothing(TDevice) Then
                ' A connector counts as valid only if all three lookups succeed in turn. The first
                ' failure sets blnConnectorError and skips the remaining lookups.
                TConnector = TDevice.Connectors.Find(AddressOf FindConnector)
                If IsNothing(TConnector) Then
                    blnConnectorError = True
                End If
                If Not (blnConnectorError) Then
                    TConnector = TDevice.Connectors.Find(AddressOf FindConnectorOnly)
                    If IsNothing(TConnector) Then
                        blnConnectorError = True
                    End If
                End If
                If Not (blnConnectorError) Then
                    TConnector = TDevice.Connectors.Find(AddressOf FindConnectorDifferentiated)
                    If IsNothing(TConnector) Then
                        blnConnectorError = True
                    End If
                End If
            Else
                ' An unknown device leaves blnConnectorError False, so such a row keeps its white
                ' background and gets no further update.
                TConnector = Nothing
            End If
            If blnConnectorError Then
                'Connector nicht gefunden: Disable suchen
                TConnector = TDevice.Connectors.Find(AddressOf FindConnectorRemoved)
                If IsNothing(TConnector) Then
                    xtbAusgewSig(0, intRow).Style.BackColor = Color.Yellow
                    xtbAusgewSig(1, intRow).Style.BackColor = Color.Yellow
                    xtbAusgewSig(2, intRow).Style.BackColor = Color.Yellow
                    xtbAusgewSig(3, intRow).Style.BackColor = Color.Yellow
                    xtbAusgewSig(4, intRow).Style.BackColor = Color.Yellow
                    txtError.Visible = True
                    InfoIcon.Visible = True
                Else
                    blnAnalogInSameMGC = False
                    blnCANInSameDevice = False
                    blnEtherCATInSameDevice = False
                    ' Type 3 sets the analog flag, types 2 and 102 set the CAN flag, and type 101
                    ' sets the EtherCAT flag. Only these flags decide the coloring and the filter
                    ' cell handling below.
                    If (TConnector.Type = 3) Then blnAnalogInSameMGC = True
                    If (TConnector.Type = 2 Or TConnector.Type = 102) Then blnCANInSameDevice = True
                    If (TConnector.Type = 101) Then blnEtherCATInSameDevice = True
                    If blnAnalogInSameMGC Then
                        ' analoges Kanal/Modul im selben MGC nicht gefunden
                        xtbAusgewSig(0, intRow).Style.BackColor = Color.Yellow
                        xtbAusgewSig(1, intRow).Style.BackColor = Color.Yellow
                        xtbAusgewSig(2, intRow).Style.BackColor = Color.Yellow
                        xtbAusgewSig(3, intRow).Style.BackColor = Color.Yellow
                        xtbAusgewSig(4, intRow).Style.BackColor = Color.Yellow
                    Else
                        ' For non-analog matches, the grid name is overwritten with the
                        ' connector's channel name. Columns 5, 7, 11 and 12 are refreshed from the
                        ' device.
                        xtbAusgewSig(1, intRow).Value = TConnector.Channelname
                    End If
                    If Not IsNothing(TDevice) Then
                        xtbAusgewSig(5, intRow).Value = TDevice.SerialNumber
                        xtbAusgewSig(7, intRow).Value = TDevice.IPAddress
                        xtbAusgewSig(11, intRow).Value = TDevice.Port
                        xtbAusgewSig(12, intRow).Value = TDevice.Family
                    End If
                    ' Stecker wurde entfernt: Disable "n.a." in Autfilterzeile
                    TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).ToolTipText = "Filter"
                    ' For analog or CAN matches, the filter button shows "n.a." and is disabled,
                    ' and the filter type and frequency columns (9, 10) are cleared.
                    If blnAnalogInSameMGC Or blnCANInSameDevice Then
                        TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).Value = "n.a."
                        TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).Enabled = False
                        xtbAusgewSig(9, intRow).Value = ""
                        xtbAusgewSig(10, intRow).Value = ""
                    Else
                        TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).Enabled = True
                        ' No frequency is shown when the sensor uses the autofilter, has frequency
                        ' "--", or has the filter type "no filter" or "nofilter" (compared in
                        ' lower case). In that case only the type is displayed and column 10 is
                        ' left empty.
                        If TConnector.Sensor.UseAutofilter Or TConnector.Sensor.FilterFrequency = "--" Or _
                           TConnector.Sensor.FilterType.ToLower = "no filter" Or TConnector.Sensor.FilterType.ToLower = "nofilter" Then
                            TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).ToolTipText = "Autfilter Tooltip"
                            If blnEtherCATInSameDevice Then TryCast(xtbAusgewSig(3, intRow), DataGridViewDisableButtonCell).Enabled = False
                            xtbAusgewSig(3, intRow).Value = TConnector.Sensor.FilterType
                            xtbAusgewSig(9, intRow).Value = TConnector.Sensor.FilterType
                            xtbAusgewSig(10, intRow).Value = ""
                        Else
                            xtbAusgewSig(3, intRow).Value = TConnector.Sensor.FilterType + "@" + _
                                   Convert.ToDecimal(TConnector.Sensor.FilterFrequency).ToString("#######.###", CultureInfo.InvariantCulture) + "Hz"
                            xtbAusgewSig(9, intRow).Value = TConnector.Sensor.FilterType
                            xtbAusgewSig(10, intRow).Value = TConnector.Sensor.FilterFrequency
                        End If
                    End If
                    xtbAusgewSig(8, intRow).Value = TConnector.Sensor.EngineeringUnit
                    ' Backcolor for CAN-Connectors and Digital CAN-Modules is yellow yet
                    If Not blnAnalogInSameMGC Then
                        ' Rows repaired from a replacement connector mark name and signal (columns
                        ' 1 and 2) green, except the analog case, which stays yellow.
                        xtbAusgewSig(1, intRow).Style.BackColor = Color.LightGreen
                        xtbAusgewSig(2, intRow).Style.BackColor = Color.LightGreen
                    End If
                    txtError.Visible = True
                    InfoIcon.Visible = True
                End If
            End If
        Next
    End Sub

#End Region

#Region "Set XML Filename"

    ''' <summary>
    ''' Set XML Filename: Write the measurement channel configuration
    ''' to the XML file
    ''' </summary>
    Private Function SetXMLFile() As Integer
        Dim _Connector As XmlElement
        Dim _Device As XmlElement
        Dim _Node As XmlNodeList
        Dim _Rate As Double
        Dim _content()() As String
        Dim i, j As Integer
        Dim k As Integer
        Dim _Measurement As XmlNode
        Dim TDevice As Device
        Dim TConnector As Connector
        Dim strNoConnector As String
        Dim intNumberOfElements, Objkv As Integer

        ' Holds the names of grid rows whose connector is no longer found, one per line, for the
        ' warning shown before saving.
        strNoConnector = ""
        For Each TDevice In Devices
            ' Every device is marked as not yet written, so each device gets exactly one Device
            ' element in the loop below.
            TDevice.blnAlreadyInXML = False
        Next

        Dim declaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
        Dim root As XmlElement = xmlDoc.CreateElement("Measurement")
        ' A new file starts with the declaration and the Measurement root.
        If xmlDoc.DocumentElement Is Nothing Then
            xmlDoc.AppendChild(declaration)
            xmlDoc.AppendChild(root)
        End If

        ' Delete old nodes
        _Node = xmlDoc.SelectNodes("/Measurement")
        ' RemoveAll clears both the children and the attributes of Measurement, so each save
        ' rebuilds the whole content.
        For Each _subNode As XmlNode In _Node
            If Not (_subNode Is Nothing) Then _subNode.RemoveAll()
        Next
        _Measurement = xmlDoc.SelectSingleNode("/Measurement")

        j = 0
        If listDeleteDevices.Count > 0 Then
            ' Devices removed in the dialog are written first, as DeleteDevice elements.
            For Each DeleteDevice As String In listDeleteDevices
                _Connector = xmlDoc.CreateElement("DeleteDevice")
                _Connector.SetAttribute("Device", DeleteDevice)
                _Measurement.AppendChild(_Connector)
            Next
        End If
        ' Loop over all devices
        For Each TDevice In Devices
            If Not TDevice.blnAlreadyInXML Then
                Objkv = 0
                _Device = xmlDoc.CreateElement("Device")
                _content = GetContent(TDevice, intNumberOfElements)
                For i = 0 To intNumberOfElements - 1
                    ' GetContent returns a pair of arrays (names in row 0, values in row 1) and
                    ' the count through intNumberOfElements. The blnAlreadyInXML flag and any
                    ' value containing "System." are left out. InStr returns 0 when the text is
                    ' absent.
                    If _content(0)(i) <> "blnAlreadyInXML" And InStr(_content(1)(i), "System.") = 0 Then _Device.SetAttribute(_content(0)(i), _content(1)(i))
                Next
                _Measurement.AppendChild(_Device)
                TDevice.blnAlreadyInXML = True

                k = 1
                ' Supported rates become numbered attributes starting at 1. For example, rates
                ' {100, 200} give SupRate1="100" and SupRate2="200".
                For Each _Rate In TDevice.SupportedRates
                    _Device.SetAttribute("SupRate" & k, _Rate)
                    k = k + 1
                Next
                ' Loop over all channels of device
                For Each TConnector In TDevice.Connectors
                    _Connector = xmlDoc.CreateElement("AvailableChannel")
                    ' Device serial number, index and terminal are written back into the connector
                    ' objects themselves, not only into the XML.
                    TConnector.Devicename = TDevice.SerialNumber
                    TConnector.Deviceindex = TDevice.DeviceIndex
                    ' j runs across all devices, so Terminal here is a running index over every
                    ' available channel. The measurement-channel pass below resets it to a
                    ' separate count.
                    TConnector.Terminal = j
                    j += 1
                    Objkv += 1
                    _content = GetContent(TConnector, intNumberOfElements)
                    For i = 0 To intNumberOfElements - 1
                        'jetzt sensor durchlaufen
                        If _content(0)(i) <> "Sensor" Then
                            _Connector.SetAttribute(_content(0)(i), _content(1)(i))
                        End If
                    Next
                    _content = GetContent(TConnector.Sensor, intNumberOfElements)
                    For i = 0 To intNumberOfElements - 1
                        _Connector.SetAttribute(_content(0)(i), _content(1)(i))
                    Next
                    _Measurement.AppendChild(_Connector)
                Next
            End If
        Next
        j = 0

        _Device = xmlDoc.CreateElement("Settings")
        _Device.SetAttribute("Debug", "False")

        If cbxSaveFilter.Checked Then
            ' The stored SaveFilter value is the opposite of the checkbox: checked writes "False"
            ' and unchecked writes "True".
            _Device.SetAttribute("SaveFilter", "False")
        Else
            _Device.SetAttribute("SaveFilter", "True")
        End If
        _Measurement.AppendChild(_Device)
        ' Loop over all connected channels
        For Objkv = 0 To xtbAusgewSig.RowCount - 1
            intAktRow = Objkv
            ' Each grid row is resolved through intAktRow, as in CheckChannelList, but with the
            ' predicates that also accept saved devices.
            TDevice = Devices.Find(AddressOf FindDeviceAllowSavedDevice)
            If Not IsNothing(TDevice) Then
                TConnector = TDevice.Connectors.Find(AddressOf FindConnectorAllowSavedDevice)
            Else
                TConnector = Nothing
            End If
            If IsNothing(TConnector) Then ' Connector not found
                If strNoConnector = "" Then
                    strNoConnector = xtbAusgewSig(1, Objkv).Value
                Else
                    strNoConnector += vbCrLf
                    strNoConnector = strNoConnector & xtbAusgewSig(1, Objkv).Value
                End If
            Else
                _Device = xmlDoc.CreateElement("MeasurementChannel")
                _Device.SetAttribute("Channel", xtbAusgewSig(0, Objkv).Value) 'Name des Connectors

                ' Terminal counts only the rows whose connector was found. For example, with rows
                ' 0 to 2 and row 1 missing, rows 0 and 2 get terminals 0 and 1.
                TConnector.Terminal = j
                TConnector.Signalname = xtbAusgewSig(2, Objkv).Value
                ' Dots in the signal name become dashes before the connector is serialized, so
                ' "Force.X" is written as "Force-X".
                TConnector.Signalname = Replace(TConnector.Signalname, ".", "-")
                _content = GetContent(TConnector, intNumberOfElements)
                _Device.SetAttribute("Name", xtbAusgewSig(1, Objkv).Value)
                For i = 0 To intNumberOfElements - 1
                    If _content(0)(i) <> "Sensor" Then
                        _Device.SetAttribute(_content(0)(i), _content(1)(i))
                        If wDebugLevel > 3 Then OutputDebugString("Lib: " + _content(0)(i) + ": " + _content(1)(i))
                    End If
                Next
                _content = GetContent(TConnector.Sensor, intNumberOfElements)
                For i = 0 To intNumberOfElements - 1
                    _Device.SetAttribute(_content(0)(i), _content(1)(i))
                    If wDebugLevel > 3 Then OutputDebugString("Lib: " + _content(0)(i) + ": " + _content(1)(i))
                Next
                ' Column 4 holds the active flag. A value of 0 writes "False" and any other value
                ' writes "True".
                If xtbAusgewSig(4, Objkv).Value = 0 Then
                    _Device.SetAttribute("Active", "False")
                Else
                    _Device.SetAttribute("Active", "True")
                End If
                _Measurement.AppendChild(_Device)
                j = j + 1
            End If
        Next

        ' Warning message if connector removed
        If strNoConnector <> "" Then
            ' If connectors are missing, the user may cancel the save. Answering No returns -1
            ' without writing the file, so btnOk_Click keeps the dialog open.
            If MsgBox(MeldungAktual("Msg4") & vbCrLf & MeldungAktual("Msg4a") & vbCrLf & strNoConnector, MsgBoxStyle.Information Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                SetXMLFile = -1
                Exit Function
            End If
        End If
        j = 0
        ' The file is written only here. Rows that were not found are left out of it.
        xmlDoc.Save(strXMLFileName)
        intReturn = 0
        SetXMLFile = 0
    End Function

#End Region


    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        ' -2 in intReturn marks the dialog as cancelled.
        intReturn = -2
        Me.Close()
    End Sub

#Region "Finish program with 'OK'"

    ''' <summary>
    ''' Finish program with 'OK': Write the XML file and close the dialog
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The dialog closes only when SetXMLFile returns 0, that is, after the file has been
        ' saved.
        If SetXMLFile() <> 0 Then Exit Sub
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Handle devices, connect with devices
    ''' </summary>
    ''' <param name="TDevice">device to be connected</param>
    ''' <param name="Devices">list of known devices</param>
    ''' <param name="blnBeSilent">reconnect without asking</param>
    Private Function HandleDevices(ByVal TDevice As Device, ByRef Devices As List(Of Device), ByVal blnBeSilent As Boolean)
        Dim TRet As Integer
        Dim blnConnect As Boolean
        Dim strQuest As String

        API.Init(10000000)
        Cursor = Cursors.WaitCursor

        Dim i As Integer
        Dim intRet As Integer
        Dim intPort As Integer
        Dim intIndex As Integer
        Dim TDevInTree As Device
        ' The device being handled is stored in TAktDevice before the FindIndex and Find calls,
        ' which can only reach it through form state.
        TAktDevice = TDevice
        If wDebugLevel > 3 Then OutputDebugString("Client: Lib: Device: " & i & " , SerialNumber: " & TDevice.SerialNumber)
        If (TDevice.Family = "quantumx") Then
            ' For "quantumx" devices, the port decides which serial-number match is used: ports
            ' above 5001 use one predicate and all others use another. Other families use a third
            ' predicate.
            If (TDevice.Port > 5001) Then
                intIndex = Devices.FindIndex(AddressOf FindDeviceSerialNumberAutoPortFix)
            Else
                intIndex = Devices.FindIndex(AddressOf FindDeviceSerialNumberQuantumXFix)
            End If
        Else
            intIndex = Devices.FindIndex(AddressOf FindDeviceSerialNumberQuantumX)
        End If
        If wDebugLevel > 3 Then OutputDebugString("Client: Lib: Index for Device: " & i & " , SerialNumber: " & TDevice.SerialNumber & " is " & intIndex)

        If intIndex < 0 Then
            ' New Device
            If (TDevice.Family = "quantumx") Then
                ' The quantumx connect call reports a port through intPort, which replaces the
                ' device's port only on success.
                intRet = API.ConnectDeviceCpp(TDevice.IPAddress, TDevice.Family, i, TDevice.SerialNumber, intPort)
                If intRet = 0 Then TDevice.Port = intPort
            Else
                intRet = API.ConnectDevice(TDevice.IPAddress, TDevice.Family, i, TDevice.Port)
            End If
            ' A device that can't be reached is not added.
            If intRet <> 0 Then
                MsgBox(Replace(MeldungAktual("Msg5"), "{}", TDevice.Name + "(" & TDevice.IPAddress + ")"), MsgBoxStyle.Information)
                Return intRet
            End If
            ' Connectors are read and the device is disconnected right away.
            TDevice.GetConnectors(API, i, isInput)
            API.DisConnectDevice(i)
            ' The new index starts at the list count plus one and is raised until no existing
            ' device holds it. For example, with indices 1 and 3 in use and two devices, it starts
            ' at 3 and ends at 4.
            TDevice.DeviceIndex = Devices.Count + 1
            TDevInTree = Devices.Find(AddressOf FindDeviceIndex)
            While Not IsNothing(TDevInTree)
                TDevice.DeviceIndex += 1
                TDevInTree = Devices.Find(AddressOf FindDeviceIndexExclusive)
            End While
            Devices.Add(TDevice)
        Else
            If (TDevice.Family = "quantumx") Then
                If (TDevice.Port > 5001) Then
                    TDevInTree = Devices.Find(AddressOf FindDeviceSerialNumberAutoPortFix)
                Else
                    TDevInTree = Devices.Find(AddressOf FindDeviceSerialNumberQuantumXFix)
                End If
            Else
                ' Device was found: Ask for new connect
                TDevInTree = Devices.Find(AddressOf FindAnySimilarDevice)
            End If
            blnConnect = False
            TRet = -1
            ' An existing device is reconnected without asking when blnBeSilent is set, and
            ' otherwise only after the user confirms.
            If blnBeSilent Then
                blnConnect = True
            Else
                strQuest = Replace(MeldungAktual("Txt3"), "{}", TDevice.Name) + "?"
                If MsgBox(strQuest, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then blnConnect = True
            End If
            If blnConnect Then
                Dim DeleteIndex As Integer
                ' The old position is taken before the old entry is removed, so AddDevice can put
                ' the reconnected device back in the same place with the same DeviceIndex.
                DeleteIndex = Devices.IndexOf(TDevInTree)
                If (TDevice.Family = "quantumx") Then
                    TRet = API.ConnectDeviceCpp(TDevice.IPAddress, TDevice.Family, i, TDevice.SerialNumber, intPort)
                    If TRet = 0 Then TDevice.Port = intPort
                Else
                    TRet = API.ConnectDevice(TDevice.IPAddress, TDevice.Family, i, TDevice.Port)
                End If
                If TRet = 0 Then
                    ' Reconnect successful: Delete old connection and create new
                    Devices.Remove(TDevInTree)
                    MultipleChannelNames = ""
                    TDevice.GetConnectors(API, i, isInput)
                    API.DisConnectDevice(i)
                    TDevice.DeviceIndex = TDevInTree.DeviceIndex
                    AddDevice(TDevice, DeleteIndex)
                    treeVerfSig_EventInitialize()
                Else
                    MsgBox(Replace(MeldungAktual("Msg5"), "{}", TDevice.Name + "(" & TDevice.IPAddress + ")"), MsgBoxStyle.Information)
                End If
            End If
        End If

        ' TRet is only set in the reconnect branch. For a new device that was reached it keeps its
        ' default 0, so the scan, tree refresh and channel check below run.
        If TRet = 0 Then

            ' Scan of available signals
            Dim MeasureDevice As Device
            Dim MeasureConnector As Connector
            ' The loops only write debug output. The signal state is then rebuilt by ChannelsRead.
            API.Reset()
            For Each MeasureDevice In Devices
                If wDebugLevel > 3 Then OutputDebugString("Lib: Scan: " & MeasureDevice.Name & ", DeviceIndex: " & MeasureDevice.DeviceIndex)
                For Each MeasureConnector In MeasureDevice.Connectors
                    If wDebugLevel > 3 Then OutputDebugString("Lib: Scan: " + MeasureConnector.Channelname)
                Next
            Next
            MultipleChannelNames = ""
            ChannelsRead()
            ' The duplicate-name message is shown only if MultipleChannelNames mentions this
            ' device, and it is cleared in all cases.
            If InStr(MultipleChannelNames, TDevice.Name) Then
                If MultipleChannelNames <> "" Then
                    MsgBox(MeldungAktual("Msg6") & vbCrLf & MultipleChannelNames, MsgBoxStyle.Information)
                    MultipleChannelNames = ""
                End If
            Else
                MultipleChannelNames = ""
            End If

            ' The tree is rebuilt and the grid rows are re-checked against the updated device
            ' list.
            FillTree()
            CheckChannelList()
        End If

        ' Returns the connect result: 0 on success, the API error code when a new device can't be
        ' reached, or -1 when an existing device's reconnect is declined.
        Return TRet
    End Function

    Private Sub btnAddDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDevice.Click
        ' No new device may be inserted after deleting a device 
        If blnDeviceDeleted Then
            ' Adding devices is blocked for the rest of the dialog once blnDeviceDeleted is set.
            MsgBox(MeldungAktual("Disabled"), MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Dim TDevice As New Device
        Dim DeviceConfig As New DeviceConfig
        ' The device is only connected when the configuration dialog returns 0, and in that case
        ' the user is asked before an existing device is reconnected.
        intReturn = DeviceConfig.ShowDeviceConfigDialog(TDevice, Devices, isInput, True, strSelectedFamily, wDebugLevel, False)
        Cursor = Cursors.WaitCursor
        If intReturn = 0 Then
            HandleDevices(TDevice, Devices, False)
        End If
        ' Resets the gray color that btnAddDevice_Enter sets on focus.
        btnAddDevice.BackColor = System.Drawing.SystemColors.Control
        Cursor = Cursors.Default
    End Sub

    Private Sub btnAddDevice_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDevice.Enter
        sender.Backcolor = Color.Gray
    End Sub

End Class
