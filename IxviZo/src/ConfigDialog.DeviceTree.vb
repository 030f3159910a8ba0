' Manages the device tree and the grid of selected signals in the configuration dialog. It scans
' for devices, edits and refreshes them, marks them deleted, and jumps from a grid row to its
' channel in the tree. Tree node names carry a one-letter prefix that the handlers parse: "R" is
' the root that holds the devices, "D" plus the device name is a device, and "V" plus the channel
' name is a channel. A red ForeColor marks a device that btnReset_Click has deleted. The shared
' Devices list is the model: scanning adds or re-reads entries, the edit paths pass entries to the
' device dialog and HandleDevices, and the grid handlers find a device by the serial number in
' column 5 and a channel by the name in column 1. After a scan the list goes back to the UI
' through ChannelsRead, FillTree and CheckChannelList, in that order.
Partial Public Class ConfigDialog  'Code management of SignalConfiguration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the 1-based row number into column 0 of every grid row, whatever it held before, so
    ''' rows 0 to 2 read 1, 2 and 3.
    ''' </summary>
    Public Sub RenumberTable()
        For i As Integer = 0 To xtbAusgewSig.RowCount - 1
            xtbAusgewSig.Item(0, i).Value = (i + 1)
        Next
    End Sub

    Private Sub treeVerfSig_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeVerfSig.MouseDown
        ' Only right clicks act, and only on a node under the pointer.
        If e.Button = MouseButtons.Right Then
            Dim thisNode As TreeNode
            thisNode = treeVerfSig.GetNodeAt(e.X, e.Y)
            If Not thisNode Is Nothing Then
                ' The global channels group node gets neither a selection nor a menu.
                If thisNode.Name = "DGlobale Kanäle" Then
                    Exit Sub
                Else
                    ' Selecting the clicked node first means code that reads
                    ' treeVerfSig.SelectedNode, such as EditTreeItems and btnReset_Click, works on
                    ' the node under the pointer rather than the one selected before.
                    treeVerfSig.SelectedNode = thisNode
                    If Strings.Left(thisNode.Name, 1) = "D" Then
                        ' Red marks a device already deleted by btnReset_Click, and such a device
                        ' gets a message instead of the context menu. Nodes not starting with "D"
                        ' get no menu at all.
                        If treeVerfSig.SelectedNode.ForeColor = Color.Red Then
                            MsgBox(MeldungAktual("Msg9"), , "")
                        Else
                            objContextMenu.Show(treeVerfSig, e.X, e.Y)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the device dialog for each device in turn and applies each accepted result through
    ''' HandleDevices with True. It collects the names of devices for which HandleDevices returns
    ''' nonzero and reports them together at the end.
    ''' </summary>
    Private Sub RefreshDevices()
        treeVerfSig.SelectedNode.Collapse()
        Dim TempDevice As Device
        Dim objDeviceConfig As New DeviceConfig
        Dim TempDeviceList As New List(Of Device)
        Dim strAnyError As String = ""
        Cursor = Cursors.WaitCursor
        ' The loop walks a copy of Devices. Changes that ShowDeviceConfigDialog or HandleDevices
        ' make to Devices, since both receive it, therefore do not disturb the enumeration or
        ' change which devices are visited.
        TempDeviceList.Clear()
        For Each TempDevice In Devices
            TempDeviceList.Add(TempDevice)
        Next
        For Each TempDevice In TempDeviceList
            ' Lets the form process pending messages between one device dialog and the next.
            Application.DoEvents()
            intReturn = objDeviceConfig.ShowDeviceConfigDialog(TempDevice, Devices, isInput, False, strSelectedFamily, wDebugLevel, True)
            ' Only a return of 0 from the dialog leads to HandleDevices; any other value skips the
            ' device without a message.
            If intReturn = 0 Then
                If Not 0 = HandleDevices(TempDevice, Devices, True) Then
                    ' Names are joined by line breaks, so failures on A and then B give "A", CRLF,
                    ' "B", shown once after the Msg10 text when the loop ends.
                    If strAnyError = "" Then
                        strAnyError = TempDevice.Name
                    Else
                        strAnyError = strAnyError + vbCrLf + TempDevice.Name
                    End If
                End If
            Else
            End If
        Next
        Cursor = Cursors.Default
        If strAnyError <> "" Then
            MsgBox(MeldungAktual("Msg10") & vbCrLf & strAnyError, MsgBoxStyle.Information, "")
        End If
    End Sub

    ''' <summary>
    ''' Acts on the selected node according to its name. The root "R" refreshes all devices after
    ''' confirmation, a red (deleted) node only shows a message, a "V" channel node does nothing,
    ''' and a "D" device node opens the device dialog for that single device.
    ''' </summary>
    Private Sub EditTreeItems()
        If IsNothing(treeVerfSig.SelectedNode) Then Exit Sub
        ' Held so the same node can be selected again after the refresh or the dialog.
        Dim tempNode As TreeNode = treeVerfSig.SelectedNode
        If treeVerfSig.SelectedNode.Name = "R" Then     'refresh devices
            If MsgBox(MeldungAktual("Msg11"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = vbYes Then
                Cursor = Cursors.WaitCursor
                RefreshDevices()
                treeVerfSig.SelectedNode = tempNode
                Cursor = Cursors.Default
            End If
        ElseIf treeVerfSig.SelectedNode.ForeColor = Color.Red Then
            MsgBox(MeldungAktual("Msg12"), , "")
            Exit Sub
        Else
            treeVerfSig.SelectedNode.Collapse()
            Dim TempDevice As Device
            Dim objDeviceConfig As New DeviceConfig
            If Strings.Left(treeVerfSig.SelectedNode.Name, 1) = "V" Then Exit Sub
            If Strings.Left(treeVerfSig.SelectedNode.Name, 1) = "D" Then
                Cursor = Cursors.WaitCursor
                Application.DoEvents()
                ' The device name is the node name without its leading "D". Entries flagged
                ' blnIsDeleted are skipped, so only a live device matches.
                TempDevice = Devices.Find(Function(t) (t.Name = Strings.Right(treeVerfSig.SelectedNode.Name, treeVerfSig.SelectedNode.Name.Length - 1) AndAlso t.blnIsDeleted = False))
                If IsNothing(TempDevice) Then
                    Cursor = Cursors.Default
                    Exit Sub 'Device ist global, kann nicht editiert werden
                End If
                Cursor = Cursors.Default
                intReturn = objDeviceConfig.ShowDeviceConfigDialog(TempDevice, Devices, isInput, False, strSelectedFamily, wDebugLevel, True)
                If intReturn = 0 Then
                    ' False is passed here where RefreshDevices passes True.
                    HandleDevices(TempDevice, Devices, False)
                Else
                End If
                treeVerfSig.SelectedNode = tempNode
                Cursor = Cursors.Default
            End If
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Appends the IsExpanded flag of each direct child of n to the array, growing it by one slot
    ''' per child. The flags land in tree order after whatever the array already held.
    ''' </summary>
    Private Sub GetExpandedRecursive(ByVal n As TreeNode, ByRef tempExpanded() As Boolean)
        Dim m As TreeNode
        For Each m In n.Nodes
            ReDim Preserve tempExpanded(UBound(tempExpanded) + 1)
            tempExpanded(UBound(tempExpanded)) = m.IsExpanded
        Next
    End Sub

    ''' <summary>
    ''' Collects flags for the children of every top-level node. Starting from a one-element array,
    ''' a single root with two children leaves it as {initial, flag1, flag2}.
    ''' </summary>
    Private Sub GetExpanded(ByVal aTreeView As TreeView, ByRef tempExpanded() As Boolean)
        Dim n As TreeNode
        For Each n In aTreeView.Nodes
            GetExpandedRecursive(n, tempExpanded)
        Next
    End Sub

    ''' <summary>
    ''' Walks the direct children of n in the order GetExpandedRecursive recorded them and expands
    ''' each one whose flag is True, advancing intCounter once per child. Children whose flag is
    ''' False are left as they are, not collapsed.
    ''' </summary>
    Private Sub SetExpandedRecursive(ByVal n As TreeNode, ByRef tempExpanded() As Boolean, ByRef intCounter As Integer)
        Dim m As TreeNode
        For Each m In n.Nodes
            If wDebugLevel > 3 Then
                OutputDebugString(m.Name & ": " & m.IsExpanded)
            End If
            If tempExpanded(intCounter) = True Then
                m.Expand()
            End If
            intCounter += 1
        Next
    End Sub

    Private Sub SetExpanded(ByVal aTreeView As TreeView, ByRef tempExpanded() As Boolean)
        ' Counting starts at 1. This matches an array whose slot 0 existed before GetExpanded
        ' appended to it, so slot 1 pairs with the first child recorded.
        Dim intCounter As Integer = 1
        Dim n As TreeNode
        For Each n In aTreeView.Nodes
            SetExpandedRecursive(n, tempExpanded, intCounter)
        Next
    End Sub
    ''' <summary>
    ''' Opens the help file at the topic with id "200".
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpProvider1.HelpNamespace = "HBMDIAdem.chm"
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TopicId, "200")
    End Sub
    ''' <summary>
    ''' Strips leading copies of strSignalName followed by an underscore and returns what remains.
    ''' For example, "Ch1_Ch1_Temp" with "Ch1" loses "Ch1_" twice and returns "Temp", while a name
    ''' without that prefix comes back unchanged.
    ''' </summary>
    Private Function ExtractPrefix(ByVal PSignalName As String, ByVal strSignalName As String) As String
        Dim tempString = PSignalName
        Do Until Not Strings.Left(tempString, 1 + strSignalName.Length) = strSignalName & "_"
            tempString = Strings.Right(tempString, tempString.Length - 1 - strSignalName.Length)
        Loop
        ExtractPrefix = tempString
    End Function
    ''' <summary>
    ''' Searches the modules loaded into the running process for the first whose path contains
    ''' strDLLName, compared case-insensitively. It stores that module's product version in
    ''' GpiDllVersion with commas turned into dots and spaces removed, so "1, 2, 3" becomes "1.2.3".
    ''' If no module matches, GpiDllVersion keeps its previous value.
    ''' </summary>
    Private Sub getDLLVersion()
        Dim p As Process
        Dim m As ProcessModule
        Dim strFileName As String
        Dim strDLLName As String
        p = Process.GetCurrentProcess()
        For Each m In p.Modules
            strFileName = m.FileName
            strDLLName = "HBMDIA.dll"
            If strFileName.ToUpper.Contains(strDLLName.ToUpper) Then
                Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(strFileName)
                GpiDllVersion = info.ProductVersion.Replace(",", ".").Replace(" ", "")
                Exit Sub
            End If
        Next
    End Sub
    Private Sub btnScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScan.Click
        ' Once btnReset_Click has deleted a device, scanning stays disabled.
        If blnDeviceDeleted Then
            MsgBox(MeldungAktual("Disabled"), , "")
            Exit Sub
        End If
        Dim objScanDialog As New ScanDialogue
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        Dim intDeviceCounter As Integer = 0
        Dim intDeviceIndex As Object
        Dim intFoundIndex As Integer
        Dim choice As String = "all"
        Dim element(,) As String
        API.SetDebugLevel(9)
        API.Init(10000000)
        ' The library gets six seconds after Init before the first scan.
        Threading.Thread.Sleep(6000)
        Dim SearchIndex As Integer
        ' Try different delays for quantumX
        For SearchIndex = 1 To 5
            API.Scan(choice, element, intDeviceCounter)
            If intDeviceCounter = 0 Then
                Threading.Thread.Sleep(1100)
            Else
                SearchIndex = 8
            End If
        Next
        If intDeviceCounter > 0 Then
            objScanDialog.ShowScanDialogue(element, intDeviceCounter, strSelectedFamily, wDebugLevel, Devices)
            Cursor = Cursors.WaitCursor
            If wDebugLevel > 3 Then
                OutputDebugString("Client: Lib: Found " & intDeviceCounter & " Devices")
            End If
            If intDeviceCounter > 0 Then
                For intDeviceIndex = 0 To intDeviceCounter - 1
                    ' Each found device starts with empty text fields and DeviceIndex -1 before
                    ' ExtractParameters fills it from its entry in element.
                    Dim TempDevice As New Device
                    TempDevice.Name = ""
                    TempDevice.SerialNumber = ""
                    TempDevice.IPAddress = ""
                    TempDevice.Family = ""
                    TempDevice.Model = ""
                    TempDevice.FirmwareVersion = ""
                    TempDevice.HardwareVersion = ""
                    TempDevice.DeviceIndex = -1
                    TempDevice.blnIsDeleted = False
                    TempDevice.ExtractParameters(element, intDeviceIndex)
                    If wDebugLevel > 3 Then
                        OutputDebugString("Client: Lib: Device: " & intDeviceIndex & " , SerialNumber: " & TempDevice.SerialNumber)
                    End If
                    ' Devices are matched by serial number alone, so a serial already in Devices,
                    ' even one marked deleted, takes the existing-device branch.
                    intFoundIndex = Devices.FindIndex(Function(t) t.SerialNumber = TempDevice.SerialNumber)
                    If wDebugLevel > 3 Then
                        OutputDebugString("Client: Lib: Index for Device: " & intDeviceIndex & " , SerialNumber: " & TempDevice.SerialNumber & " is " & intFoundIndex)
                    End If
                    If intFoundIndex < 0 Then 'new device found
                        'Check with serial, and then the IP Address of devices if already present
                        If Not 0 = API.ConnectDevice(TempDevice.IPAddress, TempDevice.Family, intDeviceIndex, TempDevice.Port) Then
                            ' The Msg24 text gets the device's IP address in place of its "{}"
                            ' marker.
                            MsgBox(Replace(MeldungAktual("Msg24"), "{}", TempDevice.IPAddress), MsgBoxStyle.Information)
                            Cursor = Cursors.Default
                            ' The devices added so far are still shown, and the library reset.
                            Exit For
                        End If
                        ' Connectors are read while the connection is open, and the connection is
                        ' closed before the device is stored.
                        TempDevice.GetConnectors(API, intDeviceIndex, isInput)
                        API.DisConnectDevice(intDeviceIndex)
                        ' The new DeviceIndex starts at Count + 1 and moves up until no device
                        ' uses it. With three devices holding indices 1, 2 and 4, the candidate 4
                        ' is taken, so 5 is assigned.
                        TempDevice.DeviceIndex = Devices.Count + 1
                        Dim TempDev As Device = Devices.Find(Function(t) t.DeviceIndex = TempDevice.DeviceIndex)
                        While Not IsNothing(TempDev)
                            TempDevice.DeviceIndex += 1
                            TempDev = Devices.Find(Function(t) t.DeviceIndex = TempDevice.DeviceIndex)
                        End While
                        Devices.Add(TempDevice)
                    Else
                        Dim TempDevice1 As Device
                        TempDevice1 = Devices.Find(Function(t) t.SerialNumber = TempDevice.SerialNumber)
                        ' A deleted device is only reported; the scan neither re-reads nor
                        ' restores it.
                        If TempDevice1.blnIsDeleted = True Then
                            MsgBox(Replace(MeldungAktual("Msg14"), "{}", TempDevice1.Name) & vbCrLf & MeldungAktual("Msg15"), MsgBoxStyle.Information)
                        Else
                            Dim strMessageText As String = Replace(MeldungAktual("Txt3a"), "{}", TempDevice1.IPAddress)
                            If MsgBox(strMessageText, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = vbYes Then
                                'Read the device information again, to make sure, nothing is changed
                                ' The stale entry is removed before the device is re-read. Its
                                ' list position and DeviceIndex are carried over, so the refreshed
                                ' device takes the same place and index as before.
                                Dim tempint As Integer = Devices.IndexOf(TempDevice1)
                                Devices.Remove(TempDevice1)
                                If Not 0 = API.ConnectDevice(TempDevice.IPAddress, TempDevice.Family, intDeviceIndex, TempDevice.Port) Then
                                    ' The device keeps what was read before.
                                    Devices.Insert(tempint, TempDevice1)
                                    MsgBox(Replace(MeldungAktual("Msg24"), "{}", TempDevice.IPAddress), MsgBoxStyle.Information)
                                    Exit For
                                End If
                                TempDevice.GetConnectors(API, intDeviceIndex, isInput)
                                API.DisConnectDevice(intDeviceIndex)
                                TempDevice.DeviceIndex = TempDevice1.DeviceIndex
                                If wDebugLevel > 3 Then
                                    OutputDebugString("Lib: ReScanx: TDevice.DeviceIndex: " & TempDevice.DeviceIndex & ", TempDevice.DeviceIndex: " & TempDevice1.DeviceIndex & ", intIndex: " & tempint)
                                End If
                                AddDevice(TempDevice, tempint)
                                If wDebugLevel > 3 Then
                                    OutputDebugString("Lib: ReScany: TDevice.DeviceIndex: " & TempDevice.DeviceIndex & ", TempDevice.DeviceIndex: " & TempDevice1.DeviceIndex & ", intIndex: " & tempint)
                                End If
                                ' Runs after each re-read device, but not after a newly added one.
                                treeVerfSig_EventInitialize()
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Reached on every path after the scan, including when no device was found or a failed
        ' connect ended the loop early.
        API.Reset()
        Dim TempDevice3 As Device
        Dim TempConnector1 As Connector
        For Each TempDevice3 In Devices
            If wDebugLevel > 3 Then
                OutputDebugString("Lib: Scan: " & TempDevice3.Name & ", DeviceIndex: " & TempDevice3.DeviceIndex)
            End If
            For Each TempConnector1 In TempDevice3.Connectors
                If wDebugLevel > 3 Then
                    OutputDebugString("Lib: Scan: " & TempConnector1.Channelname)
                End If
            Next
        Next
        ' Whatever MultipleChannelNames holds after ChannelsRead is shown once and then cleared,
        ' so the next scan starts with it empty.
        ChannelsRead()
        If MultipleChannelNames <> "" Then
            MsgBox(MeldungAktual("Msg13") & vbCrLf & MultipleChannelNames, MsgBoxStyle.Information, "")
            MultipleChannelNames = ""
        End If
        For Each TempDevice3 In Devices
            If wDebugLevel > 3 Then
                OutputDebugString("Lib: ReScan2: " & TempDevice3.Name & ", DeviceIndex: " & TempDevice3.DeviceIndex)
            End If
        Next
        ' FillTree rebuilds the tree from Devices before CheckChannelList runs on the result.
        FillTree()
        For Each TempDevice3 In Devices
            If wDebugLevel > 3 Then
                OutputDebugString("Lib: ReScan3: " & TempDevice3.Name & ", DeviceIndex: " & TempDevice3.DeviceIndex)
            End If
        Next
        Cursor = Cursors.Default
        CheckChannelList()
    End Sub

    ''' <summary>
    ''' Deletion needs a selected "D" node that is not already red.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        If IsNothing(treeVerfSig.SelectedNode) Then Exit Sub
        If Strings.Left(treeVerfSig.SelectedNode.Name, 1) <> "D" Then Exit Sub
        If treeVerfSig.SelectedNode.ForeColor = Color.Red Then
            MsgBox(MeldungAktual("Msg9"), , "")
            Exit Sub
        End If
        ' The confirmation names the device by stripping the "D" from the node name and putting it
        ' in place of "{}" in the Msg16 text.
        Dim answer = MsgBox(Replace(MeldungAktual("Msg16"), "{}", Strings.Right(treeVerfSig.SelectedNode.Name, Len(treeVerfSig.SelectedNode.Name) - 1)), vbQuestion + vbYesNo, "")
        If answer = vbYes Then
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            ' RemoveDevice runs before DeleteDevice, both given the same node.
            RemoveDevice(treeVerfSig.SelectedNode)
            DeleteDevice(treeVerfSig.SelectedNode)
            ' The node stays in the tree, restyled red and bold italic with its plain device name
            ' as text. The red colour is what MouseDown, EditTreeItems and this handler test to
            ' refuse further actions, and blnDeviceDeleted disables scanning.
            treeVerfSig.SelectedNode.ForeColor = Color.Red
            treeVerfSig.SelectedNode.NodeFont = New System.Drawing.Font(treeVerfSig.Font, FontStyle.Bold + FontStyle.Italic)
            treeVerfSig.SelectedNode.Text = Strings.Right(treeVerfSig.SelectedNode.Name, treeVerfSig.SelectedNode.Name.Length - 1)
            blnDeviceDeleted = True
            Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Only re-runs CheckChannelList.
    ''' </summary>
    Private Sub btnTreeItemEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckChannelList()
    End Sub

    Private Sub btnSearchChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchChannel.Click
        ' Exactly one selected cell is required, since its row decides which channel is located.
        If xtbAusgewSig.SelectedCells.Count = 0 Then
            MsgBox(MeldungAktual("Msg18"), , "")
            Exit Sub
        ElseIf xtbAusgewSig.SelectedCells.Count > 1 Then
            MsgBox(MeldungAktual("Msg19"), , "")
            Exit Sub
        End If
        Dim intIndex As Integer = xtbAusgewSig.SelectedCells(0).RowIndex
        ' Column 5 holds the device's serial number and column 1 the channel name. Both are needed
        ' to find the channel in the tree.
        Dim tempDevice1 = Devices.Find(Function(t) t.SerialNumber = xtbAusgewSig.Item(5, intIndex).Value)
        If Not IsNothing(tempDevice1) Then
            Dim TempConnector = tempDevice1.Connectors.Find(Function(t) t.Channelname = xtbAusgewSig.Item(1, intIndex).Value)
            ' A channel the device no longer has is not in the tree.
            If IsNothing(TempConnector) Then Exit Sub
            If wDebugLevel > 3 Then
                OutputDebugString("Device: " & tempDevice1.Name & ", Variable" & TempConnector.Channelname)
            End If
            ' Collapsing everything first leaves only the path to the found channel open.
            treeVerfSig.CollapseAll()
            cleanTreeNodes(Nothing)
            treeVerfSig.Nodes("R").Expand()
            treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Expand()
            ' Channels of Type 3 sit one level deeper, under the "CCAN-In" node of their device;
            ' every other channel is a direct "V" child of the device node.
            If TempConnector.Type <> 3 Then
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("V" & TempConnector.Channelname).Expand()
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("V" & TempConnector.Channelname).EnsureVisible()
                ' The yellow background marks the located channel.
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("V" & TempConnector.Channelname).BackColor = Color.Yellow
            Else
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("CCAN-In").Nodes("V" & TempConnector.Channelname).Expand()
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("CCAN-In").Nodes("V" & TempConnector.Channelname).EnsureVisible()
                treeVerfSig.Nodes("R").Nodes("D" & tempDevice1.Name).Nodes("CCAN-In").Nodes("V" & TempConnector.Channelname).BackColor = Color.Yellow
            End If
        End If
    End Sub

    Private Sub xtbAusgewSig_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xtbAusgewSig.CellClick
        Dim objFilterConfig As New FilterConfig
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' Reacts only to an enabled button cell in column 3 of a data row; RowIndex -1 is the
        ' header row.
        If e.ColumnIndex = 3 AndAlso e.RowIndex >= 0 AndAlso TryCast(xtbAusgewSig.Item(3, e.RowIndex), DataGridViewDisableButtonCell).Enabled = True Then
            Dim TD = Devices.Find(Function(t) t.SerialNumber = xtbAusgewSig.Item(5, e.RowIndex).Value)
            If Not IsNothing(TD) Then
                Dim tempConn = TD.Connectors.Find(Function(t) t.Channelname = xtbAusgewSig.Item(1, e.RowIndex).Value)
                If Not IsNothing(tempConn) Then
                    ' Devices of family "mgcplus" get a message instead of the filter dialog.
                    If TD.Family = "mgcplus" Then
                        MsgBox(MeldungAktual("Msg20"), MsgBoxStyle.Information, "")
                    Else
                        If wDebugLevel > 3 Then
                            OutputDebugString("Device: " & TD.Name & ", Variable" & tempConn.Channelname)
                        End If
                        Dim result = objFilterConfig.ShowFilterConfigDialog(TD, Devices, tempConn, True, wDebugLevel)
                        ' A negative result from the dialog leaves the cell unchanged.
                        If result >= 0 Then
                            TryCast(xtbAusgewSig.Item(3, e.RowIndex), DataGridViewDisableButtonCell).ToolTipText = "Filter"
                            ' Automatic filtering, a frequency of "--", or a filter type of "no
                            ' filter" or "nofilter" in any case shows the filter type alone.
                            ' Otherwise the cell shows type, "@", frequency and "Hz", with the
                            ' frequency formatted in the invariant culture to at most three
                            ' decimals, so "Bessel" at "250" gives "Bessel@250Hz".
                            If tempConn.Sensor.UseAutofilter = True Or tempConn.Sensor.FilterFrequency = "--" Or tempConn.Sensor.FilterType.ToLower = "no filter" Or tempConn.Sensor.FilterType.ToLower = "nofilter" Then
                                TryCast(xtbAusgewSig.Item(3, e.RowIndex), DataGridViewDisableButtonCell).ToolTipText = "Autofilter Tooltip"
                                xtbAusgewSig.Item(3, e.RowIndex).Value = tempConn.Sensor.FilterType
                            Else
                                xtbAusgewSig.Item(3, e.RowIndex).Value = tempConn.Sensor.FilterType & "@" & Convert.ToDecimal(tempConn.Sensor.FilterFrequency).ToString("#######.###", Globalization.CultureInfo.InvariantCulture) & "Hz"
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The wait cursor is reset on every path, including clicks outside column 3.
        Cursor = Cursors.Default
    End Sub

End Class
