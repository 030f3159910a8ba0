' Shows a modal dialog that lists scanned devices of one family in a grid and a tree, lets the
' user pick some, and hands the picked rows back to the caller. ShowScanDialogue stores the
' caller's string table in astrFoundDevices. Each change of the family combo box makes FillTable
' rebuild the grid from that table and the tree from the grid, and each tree node's name holds its
' grid row index. The Add button turns the selected tree nodes back into an eight-column table,
' and intReturn tells ShowScanDialogue whether to write that table back. The root node's context
' menu re-sorts the table by one column and refills both views.
#Region " Option und Import Anweisungen "

Option Explicit On

#End Region

#Region "Imports"


Imports System.Collections.Generic
Imports Seldavik.Api.SensorDB

#End Region


Partial Public Class ScanDialogue
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes to the Windows debugger output. Most calls run only when wDebugLevel is above 3, or
    ''' above 4 for single field values.
    ''' </summary>
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

    Private objContextMenuScan As New ContextMenuStrip
    Private mItem1 As ToolStripMenuItem
    Private mItem2 As ToolStripMenuItem
    Private mItem3 As ToolStripMenuItem
    Private wDebugLevel As Integer
    ''' <summary>
    ''' Declared but never assigned in this class.
    ''' </summary>
    Private _sensorDBManagerForSeldavikSensorDatabase As ISensorDB

    ''' <summary>
    ''' Runs the dialog modally and returns 0 after a successful Add or -2 otherwise. Only on 0 do
    ''' astrDevices and Family receive the selection and its lower-case family name, while
    ''' NrOfDevices receives the selected count or -1. Devices supplies the names that a new
    ''' selection may not reuse.
    ''' </summary>
    Public Function ShowScanDialogue(ByRef astrDevices(,) As String, ByRef NrOfDevices As Integer, ByRef Family As String, _
                                     ByVal wPDebugLevel As Integer, ByRef Devices As List(Of Device)) As Object
        cbxFamily.Items.Clear()
        cbxFamily.Items.Add("QuantumX")
        cbxFamily.Items.Add("PMX")
        cbxFamily.Items.Add("MGCplus")
        ' Sets the culture used by MeldungAktual and TexteAktual, so all resource texts in this
        ' dialog are looked up in German.
        Application.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
        wDebugLevel = wPDebugLevel
        ' Must come before the SelectedIndex change below, because that change fires
        ' SelectedIndexChanged and FillTable reads both fields.
        Me.intNumberOfDevices = NrOfDevices
        Me.astrFoundDevices = astrDevices

        ' The items were just cleared, so the index moves from -1 to 0 and the grid is filled once
        ' here.
        cbxFamily.SelectedIndex = 0
        For Each Dev As Device In Devices
            ' Dictionary.Add throws on a repeated key, so two caller devices with the same name
            ' stop the dialog here.
            dictSDeviceNames.Add(Dev.Name, 0)
        Next

        ' Only the first three grid headers come from resources.
        xtblFoundDevices.Columns(0).HeaderText = MeldungAktual("xtblFoundDevicesCol0")
        xtblFoundDevices.Columns(1).HeaderText = MeldungAktual("xtblFoundDevicesCol1")
        xtblFoundDevices.Columns(2).HeaderText = MeldungAktual("xtblFoundDevicesCol2")

        ' Accepts the lower-case names that are written back to Family below, so a second call
        ' with the same Family variable opens on the family chosen before and locks the combo.
        ' Setting index 1 or 2 refills the grid, and an unknown name leaves QuantumX selected but
        ' still locks the combo.
        If Family <> "" Then
            Select Case Family
                Case "quantumx"
                    cbxFamily.SelectedIndex = 0
                Case "pmx"
                    cbxFamily.SelectedIndex = 1
                Case "mgcplus"
                    cbxFamily.SelectedIndex = 2
            End Select
            cbxFamily.Enabled = False
        End If
        xtblFoundDevices.ClearSelection()
        If wDebugLevel > 3 Then
            OutputDebugString("xtblFoundDevices.SelectedCells.Count: " & xtblFoundDevices.SelectedCells.Count)
        End If

        CreateKontextMenu()

        ' Only Add sets 0; closing the window any other way counts as Abbrechen.
        intReturn = -2
        ShowDialog()
        If intReturn <> 0 Then Me.intNumberOfDevices = -1
        NrOfDevices = Me.intNumberOfDevices
        If intReturn = 0 Then
            ' The combo holds strings, so SelectedItem.ToLower gives "quantumx", "pmx" or
            ' "mgcplus".
            Family = cbxFamily.SelectedItem.ToLower
            ' On success this is the new array built by btnOk_Click, with columns name, serial
            ' number, IP, family, port, firmware, hardware and model.
            astrDevices = astrFoundDevices
        End If

        Return intReturn
    End Function

    ''' <summary>
    ''' Each call adds three more items to the same menu.
    ''' </summary>
    Public Sub CreateKontextMenu()
        mItem1 = CreateMenuItem(MeldungAktual("ScanmItem1"))
        objContextMenuScan.Items.Add(mItem1)

        mItem2 = CreateMenuItem(MeldungAktual("ScanmItem2"))
        objContextMenuScan.Items.Add(mItem2)

        mItem3 = CreateMenuItem(MeldungAktual("ScanmItem3"))
        objContextMenuScan.Items.Add(mItem3)
    End Sub

    Private Function CreateMenuItem(ByVal text As String, Optional ByVal name As String = "") As ToolStripMenuItem
        ' The handler is wired through the constructor, so every item made here runs
        ' ContextMenu_Click.
        Dim menuItem As New ToolStripMenuItem(text, Nothing, New EventHandler(AddressOf ContextMenu_Click), name)
        Return menuItem
    End Function


    ''' <summary>
    ''' After an item gets a dropdown, clicking the item itself no longer runs ContextMenu_Click.
    ''' </summary>
    Private Sub AddSubItem(ByVal owner As ToolStripMenuItem, ByVal item As ToolStripMenuItem)
        owner.DropDownItems.Add(item)
        RemoveHandler owner.Click, AddressOf ContextMenu_Click

    End Sub

    Private Sub ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Items are told apart by their text. The three resource texts must differ, or the first
        ' match wins.
        ' FillTable refills the grid and the tree from astrFoundDevices, whose columns are name,
        ' serial number and IP address, so the device array itself is sorted.
        If item.Text = mItem1.Text Then
            ' QuickSortMultiDim takes a 1-based column, so 1, 2 and 3 sort by table columns 0, 1
            ' and 2. The array is a reference, so it is sorted in place.
            QuickSortMultiDim(astrFoundDevices, 1, -1, -1)
            FillTable()
        ElseIf item.Text = mItem2.Text Then
            QuickSortMultiDim(astrFoundDevices, 2, -1, -1)
            FillTable()
        ElseIf item.Text = mItem3.Text Then
            QuickSortMultiDim(astrFoundDevices, 3, -1, -1)
            FillTable()
        End If

    End Sub

    ''' <summary>
    ''' Only rows of the selected family enter the grid, in table order. For QuantumX, rows with a
    ''' port below 5002 count as base devices. Higher ports are modules that are nested under the
    ''' base row with the same IP. For other families each row is a top-level node. Each node key is
    ''' the grid row index as a string, and btnOk_Click and the tree handlers depend on that.
    ''' </summary>
    Private Sub FillTable()
        If wDebugLevel > 3 Then
            OutputDebugString("Scandialog FillTable")
        End If
        ' dictIPs maps an IP to its first base row. dictCX27 maps an IP to an array whose slot 0
        ' holds the base row and whose later slots hold module rows.
        dictIPs.Clear()
        dictCX27.Clear()
        Dim selectedFamily As String = ""
        Select Case cbxFamily.SelectedIndex
            Case 0
                selectedFamily = "QuantumX"
            Case 1
                selectedFamily = "PMX"
            Case 2
                ' The comparison at the family check ignores case, so "MGCPlus" still matches a
                ' device family of "mgcplus".
                selectedFamily = "MGCPlus"
        End Select
        MultiSelectTreeView1.Nodes.Clear()
        MultiSelectTreeView1.Nodes.Add("R", MeldungAktual("msgTitle"))
        Dim rootNode As TreeNode = MultiSelectTreeView1.Nodes("R")
        ' Clearing rows also discards row visibility set by xtblFoundDevices_CellClick.
        xtblFoundDevices.RowCount = 0
        Dim TInternDevice As Device
        Dim iCounter As Integer
        ' A count of 0 or -1 leaves the grid and the tree empty apart from the root.
        For iCounter = 0 To intNumberOfDevices - 1
            TInternDevice = New Device
            TInternDevice.ExtractParameters(astrFoundDevices, iCounter)
            If wDebugLevel > 3 Then
                Dim strText As String = "Client: Lib: ScanDialog Device Family: " & TInternDevice.Family & " Selected: " & Me.cbxFamily.SelectedValue
                OutputDebugString(strText)
            End If
            If TInternDevice.Family.ToLower = selectedFamily.ToLower Then
                If wDebugLevel > 3 Then
                    OutputDebugString("Client: Lib: Device: " & iCounter & " , SerialNumber: " & TInternDevice.SerialNumber)
                End If
                ' Rows are appended one at a time, so the last index is the row being filled. Grid
                ' columns are name, IP, serial number, family, port, firmware, hardware and model,
                ' which differs from the table's order.
                xtblFoundDevices.RowCount = xtblFoundDevices.RowCount + 1
                Dim iRowNr As Integer
                iRowNr = xtblFoundDevices.RowCount - 1
                xtblFoundDevices.Item(0, iRowNr).Value = TInternDevice.Name
                xtblFoundDevices.Item(1, iRowNr).Value = TInternDevice.IPAddress
                xtblFoundDevices.Item(2, iRowNr).Value = TInternDevice.SerialNumber
                xtblFoundDevices.Item(3, iRowNr).Value = TInternDevice.Family
                xtblFoundDevices.Item(4, iRowNr).Value = TInternDevice.Port
                xtblFoundDevices.Item(5, iRowNr).Value = TInternDevice.FirmwareVersion
                xtblFoundDevices.Item(6, iRowNr).Value = TInternDevice.HardwareVersion
                xtblFoundDevices.Item(7, iRowNr).Value = TInternDevice.Model
            End If
        Next iCounter
        Dim row As Integer
        For row = 0 To xtblFoundDevices.RowCount - 1
            If selectedFamily = "QuantumX" Then
                Dim strIP As String = CStr(xtblFoundDevices.Item(1, row).Value)

                If xtblFoundDevices.Item(4, row).Value < 5002 Then
                    rootNode.Nodes.Add(CStr(row), xtblFoundDevices.Item(0, row).Value & " (" & strIP & ", " & xtblFoundDevices.Item(2, row).Value & ")")
                    If Not dictIPs.ContainsKey(strIP) Then
                        dictIPs.Add(strIP, row)
                    End If
                    ' Modules that came before their base row are attached now. Example: row 0 is
                    ' a module and row 1 a base row on the same IP. Row 0 stores {0, 0}, with slot
                    ' 1 set to 0, and row 1 sets slot 0 to 1 and adds child "0" under node "1".
                    If dictCX27.ContainsKey(strIP) Then
                        dictCX27.Item(strIP)(0) = row
                        Dim i As Integer
                        For i = 1 To UBound(dictCX27.Item(strIP))
                            Dim rowToAdd As Integer = dictCX27.Item(strIP)(i)
                            rootNode.Nodes(CStr(row)).Nodes.Add(CStr(rowToAdd), xtblFoundDevices.Item(0, rowToAdd).Value & " (" & xtblFoundDevices.Item(2, rowToAdd).Value & ")")
                        Next
                    End If

                Else
                    If dictCX27.ContainsKey(strIP) Then
                        ' Grows the array by one slot and puts the module row in the new last
                        ' slot.
                        ReDim Preserve dictCX27.Item(strIP)(UBound(dictCX27.Item(strIP)) + 1)
                        dictCX27.Item(strIP)(UBound(dictCX27.Item(strIP))) = row
                    Else
                        ' Each IP gets its own array. Slot 0 is kept for the base row, and
                        ' modules start at slot 1.
                        dictCX27.Add(strIP, New Integer(1) {})
                        dictCX27.Item(strIP)(1) = row
                    End If
                    ' When the base row came first, the module is attached at once. Example: base
                    ' row 0 and module row 1 give {0, 1} and child "1" under node "0". A module
                    ' whose IP never has a base row stays in the grid but gets no tree node.
                    If dictIPs.ContainsKey(strIP) Then
                        If xtblFoundDevices.Item(4, dictIPs.Item(strIP)).Value < 5002 Then
                            dictCX27.Item(strIP)(0) = dictIPs.Item(strIP)
                            If Not rootNode.Nodes.Item(CStr(dictCX27.Item(strIP)(0))).Nodes.ContainsKey(CStr(row)) Then
                                rootNode.Nodes.Item(CStr(dictCX27.Item(strIP)(0))).Nodes.Add(CStr(row), xtblFoundDevices.Item(0, row).Value & " (" & xtblFoundDevices.Item(2, row).Value & ")")
                            End If
                        End If
                    End If
                End If
            Else
                rootNode.Nodes.Add(CStr(row), xtblFoundDevices.Item(0, row).Value & " (" & xtblFoundDevices.Item(1, row).Value & ", " & xtblFoundDevices.Item(2, row).Value & ")")
            End If
        Next row
        ' Top-level nodes show after the expand, but module children stay collapsed under their
        ' base nodes.
        rootNode.Expand()
        xtblFoundDevices.ClearSelection()
        MultiSelectTreeView1.SelectedNodes.Clear()
    End Sub

    ''' <summary>
    ''' Sets the same values that ShowScanDialogue uses for a window closed any other way.
    ''' </summary>
    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        intReturn = -2
        intNumberOfDevices = -1
        Me.Close()
    End Sub


    ''' <summary>
    ''' 0 after a successful Add, -2 otherwise.
    ''' </summary>
    Private intReturn As Integer
    ''' <summary>
    ''' Number of rows in use in astrFoundDevices, which may be fewer than the array holds. It is -1
    ''' after a cancel.
    ''' </summary>
    Private intNumberOfDevices As Integer
    Private astrFoundDevices(,) As String
    Private blnCheckName As Boolean
    Private Index As Integer

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim Z As Integer
        Dim row As Integer
        If Not IsNothing(MultiSelectTreeView1.SelectedNode) Then
            MultiSelectTreeView1.SelectNode(MultiSelectTreeView1.SelectedNode)
        End If
        ' The root is no device.
        MultiSelectTreeView1.DeselectNode(MultiSelectTreeView1.Nodes("R"))
        Dim NumberOfSelectedNodes As Integer = MultiSelectTreeView1.SelectedNodes.Count
        ' Kept for a clash, which leaves the scanned devices in the dialog.
        Dim astrScannedDevices(,) As String = astrFoundDevices
        Dim intScannedDevices As Integer = intNumberOfDevices
        intNumberOfDevices = NumberOfSelectedNodes
        OutputDebugString("intNumberOfDevices: " & intNumberOfDevices)
        ' ReDim without Preserve allocates a new array, so the copy kept above still holds the
        ' scan. With no node selected the upper bound is -1, the loop is skipped, and the dialog
        ' closes with 0 and an empty table.
        ReDim astrFoundDevices(intNumberOfDevices - 1, 7)

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        For row = 0 To intNumberOfDevices - 1
            ' The node name is the grid row index set in FillTable.
            Z = CInt(MultiSelectTreeView1.SelectedNodes.Item(row).Name)
            astrFoundDevices(row, 0) = CStr(xtblFoundDevices.Rows(Z).Cells(0).Value)
            ' A name clashes if it is already in this selection or already known to the caller.
            ' The dialog then stays open with intReturn unchanged and the scanned devices back.
            ' dictDeviceNames is cleared so that a retry starts fresh.
            If dictDeviceNames.ContainsKey(astrFoundDevices(row, 0)) Then
                astrFoundDevices = astrScannedDevices
                intNumberOfDevices = intScannedDevices
                Me.Cursor = System.Windows.Forms.Cursors.Default
                dictDeviceNames.Clear()
                MsgBox(MeldungAktual("Msg23"), MsgBoxStyle.Exclamation, "")

                Exit Sub
            ElseIf dictSDeviceNames.ContainsKey(astrFoundDevices(row, 0)) Then
                astrFoundDevices = astrScannedDevices
                intNumberOfDevices = intScannedDevices
                Me.Cursor = System.Windows.Forms.Cursors.Default
                dictDeviceNames.Clear()
                MsgBox(MeldungAktual("Msg23"), MsgBoxStyle.Exclamation, "")
                Exit Sub
            Else
                dictDeviceNames.Add(astrFoundDevices(row, 0), row)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 0): " & astrFoundDevices(row, 0))
                End If
                ' Grid columns 1 and 2 are swapped back, so table column 1 is the serial number
                ' and column 2 the IP, the order that QuickSortMultiDim and FillTable read.
                astrFoundDevices(row, 1) = CStr(xtblFoundDevices.Rows(Z).Cells(2).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 1): " & astrFoundDevices(row, 1))
                End If
                astrFoundDevices(row, 2) = CStr(xtblFoundDevices.Rows(Z).Cells(1).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 2): " & astrFoundDevices(row, 2))
                End If
                astrFoundDevices(row, 3) = CStr(xtblFoundDevices.Rows(Z).Cells(3).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 3): " & astrFoundDevices(row, 3))
                End If
                astrFoundDevices(row, 4) = CStr(xtblFoundDevices.Rows(Z).Cells(4).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 4): " & astrFoundDevices(row, 4))
                End If
                astrFoundDevices(row, 5) = CStr(xtblFoundDevices.Rows(Z).Cells(5).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 5): " & astrFoundDevices(row, 5))
                End If
                astrFoundDevices(row, 6) = CStr(xtblFoundDevices.Rows(Z).Cells(6).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 6): " & astrFoundDevices(row, 6))
                End If
                astrFoundDevices(row, 7) = CStr(xtblFoundDevices.Rows(Z).Cells(7).Value)
                If wDebugLevel > 4 Then
                    OutputDebugString("astrFoundDevices(" & row & ", 7): " & astrFoundDevices(row, 7))
                End If
            End If
        Next row

        ' Reached only when every selected name was new, and dictDeviceNames keeps those names
        ' afterwards.
        intReturn = 0
        Me.Close()
    End Sub ' end of btnOK_Click

    ''' <summary>
    ''' Returns an empty string when the key has no resource text.
    ''' </summary>
    Private Function MeldungAktual(ByVal txtMeldung As Object) As Object
        Dim cultureInfo As System.Globalization.CultureInfo = Application.CurrentCulture
        MeldungAktual = ""
        Dim strMeldung As String = My.Resources.ResourceManager.GetString(CStr(txtMeldung), cultureInfo)
        If Not IsNothing(strMeldung) Then
            MeldungAktual = strMeldung
        End If
    End Function

    ''' <summary>
    ''' A resource under the control's name, or under name plus ".ToolTip", holds "property;text".
    ''' The text is applied only when the property matches the one asked for. Anything after a
    ''' second semicolon is dropped.
    ''' </summary>
    Private Sub TexteAktual(ByVal objDialogObj As Object, ByVal txtEigensch As Object)
        Dim astrTexte() As String
        Dim cultureInfo As System.Globalization.CultureInfo = Application.CurrentCulture
        Dim strName As String = CStr(objDialogObj.Name)
        If txtEigensch = "ToolTipText" Then
            strName &= ".ToolTip"
        End If
        Dim strText As String = My.Resources.ResourceManager.GetString(strName, cultureInfo)
        If Not IsNothing(strText) Then
            astrTexte = Split(strText, ";")
            Dim strEigensch As String = astrTexte(0)
            If strEigensch = txtEigensch Then
                If txtEigensch = "Text" Then
                    objDialogObj.Text = astrTexte(1)
                ElseIf txtEigensch = "ToolTipText" Then
                    ToolTip1.SetToolTip(CType(objDialogObj, Control), astrTexte(1))
                End If
            End If
        End If
    End Sub

    Private Sub ScanDialogue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim n As Integer

        ' Only direct children of the form are visited, so controls inside containers get no
        ' resource text here.
        For n = 0 To Me.Controls.Count - 1
            TexteAktual(Me.Controls(n), "ToolTipText")
            TexteAktual(Me.Controls(n), "Text")
        Next n
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Me.HelpProvider1.HelpNamespace = "HBMDIAdem.chm"
        ' Opens topic id 200 in the compiled help file.
        Help.ShowHelp(Me, Me.HelpProvider1.HelpNamespace, HelpNavigator.TopicId, _
                        "200")
    End Sub

    Private Sub cbxFamily_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxFamily.SelectedIndexChanged
        ' Rebuilding here also clears both selections, because FillTable ends by clearing them.
        FillTable()
    End Sub

    Private Sub frm1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles frm1.Paint
        ' Each Paint of frm1 clears both selections.
        xtblFoundDevices.ClearSelection()
        MultiSelectTreeView1.SelectedNodes.Clear()
    End Sub

    ''' <summary>
    ''' Hoare-style quicksort over the first dimension, keyed on column intIndex - 1. Whole rows are
    ''' swapped across every column, so the fields of a device stay together. A negative lngStart or
    ''' lngEnd stands for the array's lower or upper bound.
    ''' </summary>
    Private Sub QuickSortMultiDim(ByVal vSort As Object, _
                                 ByVal intIndex As Integer, _
                                 ByVal lngStart As Integer, _
                                 ByVal lngEnd As Integer)
        ' Sortierroutine für zweidimensionale Datensortierung
        Dim vSortField As Object   ' das Sort-Feld
        Dim x As Long
        Dim y As Long
        Dim i As Integer
        Dim j As Integer
        Dim SecInd As Long
        Dim vMoveMe As Object
        ' PrimärIndex setzen
        If lngStart < 0 Then
            lngStart = LBound(vSort, 1)
        End If
        If lngEnd < 0 Then
            lngEnd = UBound(vSort, 1)
        End If
        'SekundärIndex setzen
        i = LBound(vSort, 2)
        j = UBound(vSort, 2)

        x = lngStart
        y = lngEnd
        'Sort-Element
        vSortField = vSort((lngStart + lngEnd) / 2, intIndex - 1)
        Do
            ' Sucht Wert oberer Hälfte der sortiert werden muss
            While vSort(x, intIndex - 1) < vSortField
                x = x + 1
            End While
            ' Sucht Wert in unterer Hälfte der in obere Hälfte muss
            While vSort(y, intIndex - 1) > vSortField
                y = y - 1
            End While
            'Tauscht Elemente, wenn nötig
            If x <= y Then
                For SecInd = i To j
                    vMoveMe = vSort(x, SecInd)
                    vSort(x, SecInd) = vSort(y, SecInd)
                    vSort(y, SecInd) = vMoveMe
                Next
                x = x + 1
                y = y - 1
            End If
        Loop While x <= y
        ' Rekursiver Aufruf, wenn noch sortiert werden muss
        If lngStart < y Then Call QuickSortMultiDim(vSort, intIndex, lngStart, y)
        If x < lngEnd Then Call QuickSortMultiDim(vSort, intIndex, x, lngEnd)
    End Sub

    Private Sub xtblFoundDevices_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xtblFoundDevices.CellClick
        'hide/uncover all rows belong to one IP
        ' A click on the header has RowIndex -1.
        If e.RowIndex >= 0 AndAlso Strings.Left(CStr(xtblFoundDevices.Item(0, e.RowIndex).Value), 2) = "+ " Then
            Dim intRow As Integer
            Dim strIP As String = CStr(xtblFoundDevices.Item(1, e.RowIndex).Value)
            For intRow = e.RowIndex + 1 To xtblFoundDevices.Rows.Count - 1
                If xtblFoundDevices.Item(1, intRow).Value = strIP Then
                    If xtblFoundDevices.Rows(intRow).Visible Then
                        xtblFoundDevices.Rows(intRow).Visible = False
                    Else
                        xtblFoundDevices.Rows(intRow).Visible = True
                    End If
                Else
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub MultiSelectTreeView1_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles MultiSelectTreeView1.AfterCollapse
        ' Fires for any collapsed node, so the root never stays collapsed.
        MultiSelectTreeView1.Nodes("R").Expand()
    End Sub

    ''' <summary>
    ''' Every top-level node is checked, not only the one that changed. For a QuantumX base row that
    ''' has modules and a port below 5002, a collapsed node passes its own selection state on to all
    ''' of its children. An expanded node leaves its children to be picked one by one.
    ''' </summary>
    Private Sub MultiSelectTreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles MultiSelectTreeView1.AfterSelect
        Dim bln As Boolean
        Dim childNode As TreeNode
        Dim resultInt As Integer
        For Each treeN As TreeNode In MultiSelectTreeView1.Nodes("R").Nodes
            If IsNumeric(treeN.Name) Then
                resultInt = CInt(treeN.Name)
                ' An exact lower-case match, unlike the comparison in FillTable, which ignores
                ' case.
                If xtblFoundDevices.Rows(resultInt).Cells(3).Value = "quantumx" Then
                    If dictCX27.ContainsKey(CStr(xtblFoundDevices.Rows(resultInt).Cells(1).Value)) Then
                        If CInt(xtblFoundDevices.Rows(resultInt).Cells(4).Value) < 5002 Then
                            bln = treeN.IsSelected
                            If Not treeN.IsExpanded Then
                                For Each childNode In treeN.Nodes
                                    If bln Then
                                        MultiSelectTreeView1.SelectNode(childNode)
                                    Else
                                        MultiSelectTreeView1.DeselectNode(childNode)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        bln = False
                    End If
                End If
            End If
        Next
    End Sub

    Public TInternDevice As Device
    Public TempDevices As List(Of Device)
    ''' <summary>
    ''' Names picked during the current Add. It is cleared when a clash occurs.
    ''' </summary>
    Private dictDeviceNames As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Names of the caller's devices, filled in ShowScanDialogue.
    ''' </summary>
    Private dictSDeviceNames As New Dictionary(Of String, Integer)
    Private API As New MileTra.Exlib


    Private dictIPs As New Dictionary(Of String, Integer)
    Private dictCX27 As New Dictionary(Of String, Integer())

    Private Sub ScanDialogue_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' ShowScanDialogue calls CreateKontextMenu on every run, and the menu object is disposed
        ' here.
        objContextMenuScan.Dispose()
    End Sub

    Private Sub MultiSelectTreeView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MultiSelectTreeView1.MouseDown
        'Zeige Kontextmenü
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim selectedNode As TreeNode = MultiSelectTreeView1.GetNodeAt(e.X, e.Y)
            If Not (selectedNode Is Nothing) Then
                ' Only the root node opens the sort menu. A right-click on a device node or on
                ' empty space shows nothing.
                If selectedNode.Name <> "R" Then
                    Exit Sub
                End If
                objContextMenuScan.Show(MultiSelectTreeView1, e.X, e.Y)
            End If
        End If
    End Sub


End Class
