' Moves device channels between a tree of nodes and a signal table grid (xtbAusgewSig). It adds
' and removes rows, moves selected rows up or down, and keeps channel names and signal names
' unique. It also registers devices and refreshes their filter cells, and it reads and writes an
' object's public fields by reflection. Device and connector lookups call Devices.Find and
' Connectors.Find with one-argument predicates, so the search key is always placed in shared
' fields (strAktDev, strAktKonnector, intAktRow, TAktDevice) just before each Find. The grid's
' column positions are fixed, and the methods that add, remove and refresh rows all depend on
' them.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Globalization

Partial Public Class ConfigDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the default colour when focus leaves the button; sender is typed Object, so
    ''' Backcolor is resolved late at run time, as in every colour handler below.
    ''' </summary>
    Private Sub btnAddDevice_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDevice.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    '******************************************************************
    ' Button ">" sector of Table selection window clicked
    ' -> look for selected channels in Device list
    ' -> add channel to Table selection
    '******************************************************************
    Private Sub btnInListe_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) Handles btnInListe.Click
        Dim blnFound As Boolean, blnIsBridge As Boolean, blnIsBattery As Boolean, blnIsCAN As Boolean
        Dim loopX As Object
        Dim TDevice As Device
        Dim TConnector As Connector

        Dim tbWarning As String = ""     ' channelname of connectors in use list

        ' Copies the keys into a list so the loop below can address nodes by position while
        ' tvwNodeCol itself is looked up by key.
        Dim keys As List(Of String) = New List(Of String)(tvwNodeCol.Keys)

        ' With more than 255 nodes the whole action is refused with a message and no row is added.
        If tvwNodeCol.Count > 255 Then
            MsgBox(MeldungAktual("Msg7"))
            Exit Sub
        End If

        For loopX = 0 To tvwNodeCol.Count - 1
            If tvwNodeCol.Count > 0 Then
                ' Only nodes whose key starts with "v" or "V" are channels; every other key is
                ' skipped.
                If LCase(Strings.Left(keys(loopX), 1)) = "v" Then
                    strAktDev = ""
                    ' The device list name is the parent node name without its first character; a
                    ' parent name of length 6 yields its last 5 characters.
                    strAktDev = Strings.Right(tvwNodeCol(keys(loopX)).Parent.Name, _
                                      Len(tvwNodeCol(keys(loopX)).Parent.Name) - 1)
                    ' Channels under a "CAN-In" node belong to the node one level higher, so the
                    ' grandparent's name is used instead.
                    If strAktDev = "CAN-In" Then
                        ' find the CAN Masters INI and check if in list
                        strAktDev = Strings.Right(tvwNodeCol(keys(loopX)).Parent.Parent.Name, _
                                          Len(tvwNodeCol(keys(loopX)).Parent.Parent.Name) - 1)
                    End If
                    blnFound = False
                    ' Uses strAktDev, set just above, as the search key.
                    TDevice = Devices.Find(AddressOf FindDeviceListname)
                    If Not IsNothing(TDevice) Then
                        blnFound = True
                    End If
                    If blnFound Then
                        ' create the next row in Table selection
                        xtbAusgewSig.RowCount = xtbAusgewSig.RowCount + 1
                        ' The row has already been appended, so RowCount - 1 is the index of the
                        ' new row from here on; the connector name is taken from the node name
                        ' without its first character.
                        strAktKonnector = ""
                        strAktKonnector = Strings.Right(tvwNodeCol(keys(loopX)).Name, _
                                                Len(tvwNodeCol(keys(loopX)).Name) - 1)
                        blnFound = False
                        TConnector = TDevice.Connectors.Find(AddressOf FindConnectorListname)
                        If Not IsNothing(TConnector) Then
                            blnFound = True
                        End If
                        If blnFound Then
                            ' Add channel to Table selection
                            blnIsBridge = False
                            blnIsBattery = False
                            blnIsCAN = False
                            ' These three flags decide how the filter cell (column 3) is built:
                            ' bridge and CAN sensors get no filter, and CAN modules get a disabled
                            ' button when autofiltered.
                            If TConnector.Type = HBMCANFavorite.ConnectorTypes.CanBridge Then
                                blnIsBridge = True
                            End If
                            If TConnector.Type = HBMCANFavorite.ConnectorTypes.CanSensor Or _
                                TConnector.Type = HBMCANFavorite.ConnectorTypes.CanletInSensor Then
                                blnIsCAN = True
                            End If
                            If TConnector.Type = HBMCANFavorite.ConnectorTypes.CanModule Then
                                blnIsBattery = True
                            End If

                            ' Compares against column 1 (channel name) of every row except the new
                            ' one. On a match the name is collected for the final message and the
                            ' new row is dropped again, so duplicates never stay in the table.
                            If IsAlreadyInList(TConnector.Channelname, xtbAusgewSig.RowCount - 1) Then
                                If tbWarning = "" Then
                                    tbWarning = TConnector.Channelname
                                Else
                                    ' Each further duplicate goes on its own line of the message.
                                    tbWarning = tbWarning & vbCrLf & TConnector.Channelname
                                End If
                                ' Kanal nicht einfügen
                                xtbAusgewSig.RowCount = xtbAusgewSig.RowCount - 1
                            Else
                                ' Daten des Kanals selktierten Zeile einfügen
                                TConnector.Devicename = TDevice.SerialNumber
                                ' The connector records its owning device and is marked used;
                                ' btnAusListe_Click clears that mark again when the row is
                                ' removed.
                                TConnector.Deviceindex = TDevice.DeviceIndex
                                TConnector.blnUsed = True
                                ' The signal name starts as the channel name, and the next step
                                ' turns every dot into a hyphen, so "A.B.1" becomes "A-B-1".
                                ' Terminal then gets the 1-based row number.
                                TConnector.Signalname = TConnector.Channelname
                                ' in Excel Datentabelle sind keine Punkte als Zeichen in Spaltenname zulässig!
                                TConnector.Signalname = Replace(TConnector.Signalname, ".", "-")
                                ' EXA_1 BCC-TI.1.1.CH_015.RMS.SCALEDVALUE
                                TConnector.Terminal = xtbAusgewSig.RowCount

                                ' Set data 
                                xtbAusgewSig.Item(0, xtbAusgewSig.RowCount - 1).Value = xtbAusgewSig.RowCount
                                ' Column layout used throughout: 0 row number, 1 channel name, 2
                                ' signal name, 3 filter button, 4 constant 1, 5 serial number, 6
                                ' connector index, 7 IP address, 8 engineering unit, 9 filter
                                ' type, 10 filter frequency, 11 port, 12 family.
                                xtbAusgewSig.Item(1, xtbAusgewSig.RowCount - 1).Value = TConnector.Channelname
                                xtbAusgewSig.Item(2, xtbAusgewSig.RowCount - 1).Value = TConnector.Signalname

                                ' "Filter" is the default tooltip and is replaced below for
                                ' autofiltered channels.
                                CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).ToolTipText = "Filter"
                                ' Bridge and CAN sensor channels get a disabled button showing
                                ' "n.a." and empty filter columns 9 and 10.
                                If blnIsBridge Or blnIsCAN Then
                                    CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).Value = "n.a."
                                    CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).Enabled = False
                                    xtbAusgewSig.Item(9, xtbAusgewSig.RowCount - 1).Value = ""
                                    xtbAusgewSig.Item(10, xtbAusgewSig.RowCount - 1).Value = ""
                                Else
                                    CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).Enabled = True
                                    ' Any of these four tests (autofilter on, frequency "--", or
                                    ' type "no filter"/"nofilter" in any letter case) shows only
                                    ' the filter type. Because Or is used, all four operands are
                                    ' evaluated each time.
                                    If TConnector.Sensor.UseAutofilter Or _
                                        TConnector.Sensor.FilterFrequency = "--" Or _
                                        TConnector.Sensor.FilterType.ToLower = "no filter" Or _
                                        TConnector.Sensor.FilterType.ToLower = "nofilter" Then
                                        CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).ToolTipText = "Autofilter Tooltip"
                                        ' A CAN module in this case gets a disabled button, while
                                        ' other channels keep it enabled.
                                        If blnIsBattery Then
                                            CType(xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1), DataGridViewDisableButtonCell).Enabled = False
                                        End If
                                        xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.FilterType
                                        xtbAusgewSig.Item(9, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.FilterType
                                        xtbAusgewSig.Item(10, xtbAusgewSig.RowCount - 1).Value = ""
                                    Else
                                        ' The frequency string is parsed with Convert.ToDecimal
                                        ' under the current culture and written with invariant
                                        ' formatting, where # drops trailing zeros. For a
                                        ' frequency of "12.5" the cell shows "<type>@12.5Hz", and
                                        ' "100.000" becomes "<type>@100Hz".
                                        xtbAusgewSig.Item(3, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.FilterType & _
                                            "@" & System.Convert.ToDecimal(TConnector.Sensor.FilterFrequency).ToString("#######.###", CultureInfo.InvariantCulture) & "Hz"
                                        xtbAusgewSig.Item(9, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.FilterType
                                        ' Column 10 keeps the raw frequency string, while column 3
                                        ' shows the formatted one.
                                        xtbAusgewSig.Item(10, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.FilterFrequency
                                    End If
                                End If
                                xtbAusgewSig.Item(4, xtbAusgewSig.RowCount - 1).Value = 1
                                If Not IsNothing(TDevice) Then
                                    ' Serial number, IP address and port written here are what
                                    ' btnAusListe_Click and AddDevice later read back to match
                                    ' rows to devices.
                                    xtbAusgewSig.Item(5, xtbAusgewSig.RowCount - 1).Value = TDevice.SerialNumber
                                    xtbAusgewSig.Item(7, xtbAusgewSig.RowCount - 1).Value = TDevice.IPAddress
                                    xtbAusgewSig.Item(11, xtbAusgewSig.RowCount - 1).Value = TDevice.Port
                                    xtbAusgewSig.Item(12, xtbAusgewSig.RowCount - 1).Value = TDevice.Family
                                End If
                                xtbAusgewSig.Item(6, xtbAusgewSig.RowCount - 1).Value = TConnector.Connectorindex
                                xtbAusgewSig.Item(8, xtbAusgewSig.RowCount - 1).Value = TConnector.Sensor.EngineeringUnit

                                ' UniqueSignalname may rewrite column 2 with a suffix. Copying
                                ' column 2 back into the connector afterwards keeps the
                                ' connector's Signalname equal to what the grid shows.
                                UniqueSignalname(TConnector.Signalname, xtbAusgewSig.RowCount - 1)
                                TConnector.Signalname = xtbAusgewSig.Item(2, xtbAusgewSig.RowCount - 1).Value
                                ' Trace output appears only at debug level 4 and above.
                                If wDebugLevel > 3 Then
                                    OutputDebugString("Lib: TVariable.Channelname: " & TConnector.Channelname & " / TVariable.SignalName: " & TConnector.Signalname)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next loopX


        ' A single message after the loop lists every channel that was skipped as a duplicate.
        If tbWarning <> "" Then
            MsgBox(MeldungAktual("Msg8") & vbCrLf & tbWarning, MsgBoxStyle.Information)
        End If
    End Sub


    ''' <summary>
    ''' Returns True at the first row other than intRowNumber whose column 1 equals strSignalName.
    ''' The comparison is late-bound on the cell's Object value. An empty table, or one holding only
    ''' intRowNumber, gives False.
    ''' </summary>
    Private Function IsAlreadyInList(ByVal strSignalName As String, ByVal intRowNumber As Integer) As Boolean
        Dim loopX As Integer
        Dim blnResult As Boolean = False
        For loopX = 0 To xtbAusgewSig.RowCount - 1
            If loopX <> intRowNumber Then
                If xtbAusgewSig.Item(1, loopX).Value = strSignalName Then
                    blnResult = True
                    Exit For
                End If
            End If
        Next loopX
        Return blnResult
    End Function

    ''' <summary>
    ''' Works only on the grid: the caller must copy column 2 back into its own data afterwards.
    ''' </summary>
    Private Sub UniqueSignalname(ByVal strSignalName As String, ByVal intRowNumber As Integer)
        'Checks if new SignalNAME is unique, if not, then convert to _1 etc
        Dim intCount As Integer = 0
        ' The prefix test below compares the first Length + 1 characters, that is the name plus
        ' the underscore.
        Dim intLenSigName As Integer = strSignalName.Length
        Dim loopX As Integer

        ' The first pass only decides whether any other row already carries exactly this signal
        ' name; without such a row nothing is renamed.
        For loopX = 0 To xtbAusgewSig.RowCount - 1
            If loopX <> intRowNumber Then
                If xtbAusgewSig.Item(2, loopX).Value = strSignalName Then
                    intCount = intCount + 1
                    Exit For
                End If
            End If
        Next loopX

        If intCount > 0 Then
            intCount = 1
            ' The suffix is one more than the number of other rows whose name starts with name &
            ' "_". If "Temp" and "Temp_1" exist, intCount goes from 1 to 2 and the new row becomes
            ' "Temp_2".
            For loopX = 0 To xtbAusgewSig.RowCount - 1
                If loopX <> intRowNumber Then
                    If Strings.Left(xtbAusgewSig.Item(2, loopX).Value, intLenSigName + 1) = strSignalName & "_" Then
                        intCount = intCount + 1
                    End If
                End If
            Next loopX
            xtbAusgewSig.Item(2, intRowNumber).Value = strSignalName & "_" & intCount.ToString
        End If
    End Sub  ' Check_UniqueSignalname


    '******************************************************************
    ' Button "<" sector of Table selection window clicked
    ' -> delete selected channels
    ' -> get channel from Table selection
    '******************************************************************
    Private Sub btnAusListe_Click(ByVal sender As Object, _
                                  ByVal e As System.EventArgs) Handles btnAusListe.Click
        Dim intI As Integer
        Dim intZ As Integer()
        Dim intA As Integer()
        Dim intStore As Integer
        Dim TDevice As Device
        Dim TConnector As Connector

        ' Sized to one slot per selected cell plus one, which is enough even if every cell lies in
        ' a different row.
        ReDim intA(xtbAusgewSig.SelectedCells.Count)
        intStore = 0
        ' Collects row indices while skipping a row equal to the one stored just before it;
        ' duplicates that are not adjacent are removed after sorting.
        For intI = 0 To xtbAusgewSig.SelectedCells.Count - 1
            If intStore > 0 Then
                If intA(intStore - 1) <> xtbAusgewSig.SelectedCells.Item(intI).RowIndex Then
                    intA(intStore) = xtbAusgewSig.SelectedCells.Item(intI).RowIndex
                    intStore = intStore + 1
                End If
            Else
                intA(intStore) = xtbAusgewSig.SelectedCells.Item(intI).RowIndex
                intStore = intStore + 1
            End If
        Next intI
        intStore = intStore - 1
        ' With no selected cells intStore becomes -1 and nothing is removed.
        If intStore < 0 Then Exit Sub
        ReDim Preserve intA(intStore)
        ' Sorted descending, so removing a row never shifts the index of a row still waiting for
        ' removal. Cells in rows 2, 2, 5 and 2 give [2, 5, 2], then [5, 2, 2], then intZ = [5, 2].
        Array.Sort(intA)
        Array.Reverse(intA)
        ReDim intZ(0)
        intZ(0) = intA(0)
        intStore = 0
        For intI = 1 To UBound(intA)
            If intA(intI) <> intZ(UBound(intZ)) Then
                ReDim Preserve intZ(UBound(intZ) + 1)
                intZ(UBound(intZ)) = intA(intI)
            End If
        Next intI
        For intI = 0 To UBound(intZ)
            ' Serial number (column 5) and channel name (column 1) of the row become the keys for
            ' the device and connector lookups.
            strAktDev = xtbAusgewSig(5, intZ(intI)).Value
            strAktKonnector = xtbAusgewSig(1, intZ(intI)).Value
            TDevice = Devices.Find(AddressOf FindDeviceListname)
            If Not IsNothing(TDevice) Then
                TConnector = TDevice.Connectors.Find(AddressOf FindConnectorListname)
                If Not IsNothing(TConnector) Then
                    ' Releases the connector so it counts as unused again; the row is removed
                    ' below even when no device or connector is found.
                    TConnector.blnUsed = False
                End If
            End If
            xtbAusgewSig.Rows.RemoveAt(intZ(intI))
        Next intI
        ' Called once after all removals rather than once per row.
        RenumberTable()
    End Sub

    ' Shift connectors one position down
    Private Sub btnAb_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles btnAb.Click
        ' False moves the selected rows one position down.
        ShiftButtonFunktion(False)
    End Sub

    Private Sub btnAuf_Click(ByVal sender As Object, _
                             ByVal e As System.EventArgs) Handles btnAuf.Click
        ' True moves the selected rows one position up.
        ShiftButtonFunktion(True)
    End Sub

    Private Sub ShiftButtonFunktion(ByVal direction As Boolean)
        ' direction true = Up
        Dim blnResult As Boolean = False
        Dim loopX As Integer
        Dim intStore As Integer
        Dim intA As Integer()
        Dim intI As Integer
        Dim intZ As Integer
        ' With no selected cell the array is empty, the loops below do nothing, and only the
        ' selection clearing runs.
        ReDim intA(xtbAusgewSig.SelectedCells.Count - 1)
        intStore = 0
        ' Each selected row once, however many of its cells are selected
        For loopX = 0 To xtbAusgewSig.SelectedCells.Count - 1
            ' The search covers only the intStore slots filled so far, so the zeros in unfilled
            ' slots are never taken for row 0.
            If Array.IndexOf(intA, xtbAusgewSig.SelectedCells.Item(loopX).RowIndex, 0, intStore) < 0 Then
                intA(intStore) = xtbAusgewSig.SelectedCells.Item(loopX).RowIndex
                intStore = intStore + 1
            End If
        Next loopX
        ReDim Preserve intA(intStore - 1)
        Array.Sort(intA)
        ' Rows are moved ascending when going up and descending when going down. The row that
        ' touches the edge is therefore processed first, so either every selected row moves or
        ' none does. Selecting rows 0 and 3 and pressing up moves nothing.
        If Not direction Then Array.Reverse(intA)
        For intZ = 0 To UBound(intA)
            blnResult = ShiftEntry(intA(intZ), direction)
            ' ShiftEntry returns True when a row is already at the edge, which stops the loop.
            If blnResult Then Exit For
        Next intZ
        If Not blnResult Then
            ' Clears the selection in every cell, then selects column 0 of each moved row at its
            ' new position so repeated clicks keep moving the same block.
            For intI = 0 To xtbAusgewSig.Columns.Count - 1
                For intZ = 0 To xtbAusgewSig.Rows.Count - 1
                    xtbAusgewSig.Item(intI, intZ).Selected = False
                Next
            Next
            For intZ = 0 To UBound(intA)
                If direction Then
                    If intA(intZ) > 0 Then
                        xtbAusgewSig.Item(0, intA(intZ) - 1).Selected = True
                    Else
                        xtbAusgewSig.Item(0, intA(intZ)).Selected = True
                    End If
                Else
                    If intA(intZ) < xtbAusgewSig.Rows.Count Then
                        xtbAusgewSig.Item(0, intA(intZ) + 1).Selected = True
                    Else
                        xtbAusgewSig.Item(0, intA(intZ)).Selected = True
                    End If
                End If
            Next intZ
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the row is already at the edge and nothing changed, and False after a
    ''' move. The row is moved by inserting a row at the target, copying every cell value into it,
    ''' and removing the original.
    ''' </summary>
    Private Function ShiftEntry(ByVal position As Integer, ByVal Up As Boolean) As Boolean
        Dim loopX As Integer
        Dim blnResult As Boolean = False
        Dim intI As Integer
        If Up Then
            If position > 0 Then
                ' Inserting at position - 1 pushes the original down to position + 1. Moving row 3
                ' up inserts at 2, copies from 4, then removes 4, so the moved content ends at 2.
                xtbAusgewSig.Rows.InsertCopy(position, position - 1)
                For loopX = 0 To xtbAusgewSig.Columns.Count - 1
                    xtbAusgewSig.Rows(position - 1).Cells(loopX).Value = xtbAusgewSig.Rows(position + 1).Cells(loopX).Value
                Next loopX
                xtbAusgewSig.Rows.RemoveAt(position + 1)
                RenumberTable()
            Else
                blnResult = True
            End If
        Else
            If position < xtbAusgewSig.Rows.Count - 1 Then
                ' Inserting at position + 2 leaves the original at position. Moving row 3 down
                ' inserts at 5, copies from 3, then removes 3, so the copy lands at 4.
                xtbAusgewSig.Rows.InsertCopy(position, position + 2)
                For intI = 0 To xtbAusgewSig.Columns.Count - 1
                    xtbAusgewSig.Rows(position + 2).Cells(intI).Value = xtbAusgewSig.Rows(position).Cells(intI).Value
                Next intI
                xtbAusgewSig.Rows.RemoveAt(position)
                ' Renumbering follows each single move, so the row numbers stay current between
                ' moves of a multi-row selection.
                RenumberTable()
            Else
                blnResult = True
            End If
        End If
        Return blnResult
    End Function

#Region "button colors"
    ''' <summary>
    ''' Each Enter handler in this region greys its button and the matching Leave handler restores
    ''' the system colour.
    ''' </summary>
    Private Sub btnInListe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInListe.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnInListe_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInListe.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    Private Sub btnAusListe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAusListe.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnAusListe_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAusListe.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    Private Sub btnAbbrechen_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnAbbrechen_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    Private Sub btnOk_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnOk_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' These two handlers carry no Handles clause, so this declaration does not attach them to any
    ''' control.
    ''' </summary>
    Private Sub btnSucheKanal_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnSucheKanal_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        sender.Backcolor = SystemColors.Control
    End Sub

    Private Sub btnAuf_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAuf.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnAuf_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAuf.Leave
        sender.Backcolor = SystemColors.Control
    End Sub

    Private Sub btnAb_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAb.Enter
        sender.Backcolor = Color.Gray
    End Sub

    Private Sub btnAb_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAb.Leave
        sender.Backcolor = SystemColors.Control
    End Sub
#End Region

    Public Sub AddDevice(ByVal TDevice As Device, ByVal intIndex As Integer)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' Function: AddDevice                                          Date: 09 / 2013
        '
        ' Description: read and update Device and Connector Informations from
        '              temporary structures and to
        '              VB6 configurator status
        ' Parameters: TDevice, device entry
        ' Result: VB6 status
        ' Parameters: TDevice, device as structure
        ' Result: -
        ' Globals:
        ' Locals: 

        Dim intI As Integer = 0
        ' TAktDevice and strAktDev are set below so the Find predicates can compare against this
        ' device.
        Dim TConnector As Connector

        ' Functionname and end condition
        If TDevice.Name = "" Then Exit Sub

        Dim tDev As Device
        TAktDevice = TDevice
        strAktDev = TDevice.Name
        If TDevice.Family = "quantumx" Then
            If TDevice.Port > 5001 Then
                tDev = Devices.Find(AddressOf FindDeviceListname)
            Else
                tDev = Devices.Find(AddressOf FindDeviceSerialnumberQuantumX)
            End If
        Else
            tDev = Devices.Find(AddressOf FindDeviceNumberIP)
        End If

        ' A missing index starts at Devices.Count + 1 and is raised until the lookup finds no
        ' device with it. With three devices holding indices 1, 2 and 4, the candidate starts at 4
        ' and ends at 5.
        If TDevice.DeviceIndex <= 0 Then
            TDevice.DeviceIndex = Devices.Count + 1
            ' check if unique
            tDev = Devices.Find(AddressOf FindDeviceIndex)
            While Not IsNothing(tDev)
                TDevice.DeviceIndex = TDevice.DeviceIndex + 1
                tDev = Devices.Find(AddressOf FindDeviceIndex)
            End While
        End If

        'Add new device
        If Not intIndex < 0 Then
            ' A non-negative intIndex inserts at that position, which List.Insert rejects if it
            ' exceeds Count. A negative value appends the device.
            Devices.Insert(intIndex, TDevice)
        Else
            Devices.Add(TDevice)
        End If

        ' Update properties for selected channels to enable Filter button; Table selection mode (full view) only.
        ' table view is always in full view.
        If xtbAusgewSig.RowCount > 0 Then
            For intI = 0 To xtbAusgewSig.RowCount - 1
                ' intAktRow carries the row index into the connector lookup, which matches a
                ' connector to this row.
                intAktRow = intI
                TConnector = TDevice.Connectors.Find(AddressOf FindConnectorTermin)
                If Not IsNothing(TConnector) Then
                    ' A row is refreshed only when its IP address (column 7) and port (column 11)
                    ' both equal this device's values. And evaluates both comparisons.
                    If xtbAusgewSig.Item(7, intI).Value = TDevice.IPAddress And xtbAusgewSig.Item(11, intI).Value = TDevice.Port Then
                        ' Only the filter button text and tooltip are refreshed; columns 9 and 10
                        ' and the button's enabled state keep their values.
                        If Not IsNothing(TConnector.Sensor.FilterType) Then
                            CType(xtbAusgewSig.Item(3, intI), DataGridViewDisableButtonCell).ToolTipText = "Filter"
                            If TConnector.Sensor.UseAutofilter Or _
                                TConnector.Sensor.FilterFrequency = "--" Or _
                                TConnector.Sensor.FilterType.ToLower = "no filter" Or _
                                TConnector.Sensor.FilterType.ToLower = "nofilter" Then
                                CType(xtbAusgewSig.Item(3, intI), DataGridViewDisableButtonCell).ToolTipText = "Autofilter Tooltip"
                                xtbAusgewSig.Item(3, intI).Value = TConnector.Sensor.FilterType
                            Else
                                xtbAusgewSig.Item(3, intI).Value = TConnector.Sensor.FilterType & _
                                "@" & System.Convert.ToDecimal(TConnector.Sensor.FilterFrequency).ToString("#######.###", CultureInfo.InvariantCulture) & "Hz"
                            End If
                        End If
                    End If
                End If
            Next intI
        End If
    End Sub

    ''' <summary>
    ''' Reads every public instance field of pInstance and returns two parallel arrays: element 0
    ''' holds the field names and element 1 holds their values as strings. A null value becomes "",
    ''' and intNumber receives the field count. An object with two public fields yields two
    ''' 2-element arrays and intNumber = 2. Properties are not included.
    ''' </summary>
    Public Function GetContent(pInstance As Object, ByRef intNumber As Integer) As String()()
        Dim myType As Type = pInstance.[GetType]()
        Dim infos As FieldInfo() = myType.GetFields(BindingFlags.Public Or BindingFlags.Instance)
        Dim myContent As [String]() = New [String](infos.Length - 1) {}
        Dim myFields As [String]() = New [String](infos.Length - 1) {}
        Dim y As Object
        For i = 0 To infos.Length - 1
            y = infos(i).GetValue(pInstance)
            If y Is Nothing Then
                myContent(i) = ""
            Else
                myContent(i) = y.ToString()
            End If
            myFields(i) = infos(i).Name.ToString()
        Next
        intNumber = infos.Length
        Dim result = New [String]()() {myFields, myContent}
        Return result
    End Function

    ''' <summary>
    ''' Sets the public instance field whose name matches ElementName exactly. The string is tried
    ''' first, then CInt, then CBool. For an Integer field given "42", the string assignment fails
    ''' and the CInt attempt stores 42. If no field matches, nothing happens.
    ''' </summary>
    Public Sub SetContent(ByRef pInstance As Object, ByVal ElementName As String, ByVal ElementValue As String)
        Dim myType As Type = pInstance.[GetType]()
        Dim infos As FieldInfo() = myType.GetFields(BindingFlags.Public Or BindingFlags.Instance)
        For n = 0 To infos.Length - 1
            If infos(n).Name.ToString = ElementName Then
                ' From here on errors do not stop the procedure; each failed attempt is detected
                ' through Err.Number and cleared before the next conversion is tried.
                On Error Resume Next
                infos(n).SetValue(pInstance, ElementValue)
                If Err.Number Then
                    Err.Clear()
                    infos(n).SetValue(pInstance, CInt(ElementValue))
                    If Err.Number Then
                        Err.Clear()
                        infos(n).SetValue(pInstance, CBool(ElementValue))
                    End If
                End If
                ' Logs the name, value and any remaining error number at debug level 4 and above;
                ' a non-zero number means every conversion attempt failed.
                If wDebugLevel > 3 Then OutputDebugString("ElementName" & ElementName & ", ElementValue: " & ElementValue & ", Error: " & Err.Number)
            End If
        Next
    End Sub
End Class
