' Opens the configuration dialog and handles its right-click menu for devices in the tree.
' ShowConfigDialog switches the culture to German, tests which thousands and decimal separators
' apply, stores the file and block names, then shows the form modally and hands intReturn back
' through intRtrn. Every menu entry calls ContextMenu_Click, which tells the entries apart by
' their text: clear a device's channels, delete the device, or change its IP address. RemoveDevice
' and DeleteDevice both find the device by the node name without its first character.
Imports System.Xml
Imports MileTra
Imports System.Globalization
Partial Public Class ConfigDialog
	Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Created with the form, filled by CreateKontextMenu and disposed in Form1_FormClosed.
  ''' </summary>
  Private objContextMenu As New ContextMenuStrip

#Region "Init"

  '###Test 
  Dim API = New MileTra.Exlib

  'Ablage der eindeutig gefundenen Geräte
  Private Devices As New List(Of Device)
  Private xmlDoc As New XmlDocument
  'Ablage der Treeview Nodes.
  '1.Level Gerätetype
  '2.Level Gerät
  '3.Level Kanal  
  Private tvwNodeCol As New Dictionary(Of String, System.Windows.Forms.TreeNode)
  Private dictKan As New Dictionary(Of String, Dictionary(Of String, String))
  Private dictAusgewSig As New Dictionary(Of String, Array)
  ''' <summary>
  ''' Names of devices deleted through the menu. It is cleared on each ShowConfigDialog call and
  ''' appended to by DeleteDevice.
  ''' </summary>
  Private listDeleteDevices As New List(Of String)
  Private dictTreeNodeIndices As New Dictionary(Of String, Integer)
  Private dictTreeNodes As New Dictionary(Of Integer, TreeNode)

  Public Sub ShowConfigDialog(ByVal pECSUDSrc As Integer, ByVal pstrXMLFileName As String, ByVal pstrBlockName As String, ByRef intRtrn As Integer, ByVal Flag As Integer, ByVal wPDebugLevel As Integer)
    wDebugLevel = wPDebugLevel
    blnDeviceDeleted = False
    ' The culture is set before the separator test so that Convert.ToDecimal below parses with
    ' German rules.
    System.Windows.Forms.Application.CurrentCulture = CultureInfo.CreateSpecificCulture("de-DE")
    Dim decTest As Decimal
    Dim strTest As String = "1.000"
    On Error Resume Next
    ' Under de-DE the dot is a group separator, so "1.000" gives 1000, which is above 2, and the
    ' German separators are kept. If it gave 1, the dot is the decimal sign instead. A parse error
    ' also falls back to the German separators.
    decTest = Convert.ToDecimal(strTest)
    If Err.Number <> 0 Then
      strTsdTrenner = "."
      strDezimalTrenner = ","
    ElseIf decTest > 2 Then
      strTsdTrenner = "."
      strDezimalTrenner = ","
    Else
      strTsdTrenner = ","
      strDezimalTrenner = "."
    End If
    On Error GoTo 0
    Dim strOut As String
    If wDebugLevel > 0 Then
      strOut = "strTsdTrenner = " & strTsdTrenner & " - strDezimalTrenner = " & strDezimalTrenner
      OutputDebugString(strOut)
    End If
    ' If nothing sets intReturn while the dialog is open, the caller gets -1.
    intReturn = -1
    isInput = (Flag = 1)
    listDeleteDevices.Clear()
    strSelectedFamily = ""
    Me.Text = "Signalliste"
    strXMLFileName = pstrXMLFileName
    strBlockName = pstrBlockName
    strOut = "strXMLFileName = " & strXMLFileName & " - strBlockName = " & strBlockName
    OutputDebugString(strOut)
    ' ShowDialog blocks until the form closes, so intRtrn holds the final intReturn.
    ShowDialog()
    intRtrn = intReturn
  End Sub

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    Dim strOut As String = "Form1_FormClosed"
    OutputDebugString(strOut)

    ' The window position is saved to the user settings so the next opening can reuse it.
    My.Settings.ConfigDlgPosition = Me.Location
    strOut = "Form1_FormClosed 2"
    OutputDebugString(strOut)
    objContextMenu.Dispose()
  End Sub

  Public Sub CreateKontextMenu()
    'Kontextmenu erstellen
    Dim strDebug As String = "CreateKontextMenu"
    OutputDebugString(strDebug)

    mItem1 = CreateMenuItem("Gerätekanäle löschen")
    mItem1.Image = My.Resources.deleteIcon()
    objContextMenu.Items.Add(mItem1)

    mItem2 = CreateMenuItem("Gerät löschen")
    mItem2.Image = My.Resources.deleteIcon()
    objContextMenu.Items.Add(mItem2)

    mItem3 = CreateMenuItem("IP-Adresse ändern")
    mItem3.Image = My.Resources.ChangeIPIcon()
    objContextMenu.Items.Add(mItem3)

    strDebug = "CreateKontextMenu Ende"
    OutputDebugString(strDebug)
  End Sub

  Private Function CreateMenuItem(ByVal text As String, Optional ByVal name As String = "") As ToolStripMenuItem
    'Menueeintrag erzeugen
    Dim strDebug As String = "CreateMenuItem"
    OutputDebugString(strDebug)

    ' Every item gets the same handler, which is why ContextMenu_Click compares item texts.
    Dim handler As New EventHandler(AddressOf ContextMenu_Click)
    Dim item As New ToolStripMenuItem(text, Nothing, handler, name)
    strDebug = "CreateMenuItem Ende"
    OutputDebugString(strDebug)
    Return item
  End Function

  Private Sub AddSubItem(ByVal owner As ToolStripMenuItem, ByVal item As ToolStripMenuItem)
    'neuen Menueeintrag hinzufügen
    owner.DropDownItems.Add(item)
    ' Once the owner has sub-items, its own click no longer runs the shared handler.
    RemoveHandler owner.Click, New EventHandler(AddressOf ContextMenu_Click)
  End Sub

  Private Sub ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
    'Behandlung der Kontextmenueeinträge
    Dim mItem As ToolStripMenuItem = sender

    Dim strNewIP As String
    Dim aDevice As Device

    If mItem.Text = mItem1.Text Then
      ' Device node names are one leading character followed by the device name. Stripping that
      ' character gives the key that replaces "{}" in the message and is matched against Devices.
      If MsgBox(Replace(MeldungAktual("Msg1"), "{}", Microsoft.VisualBasic.Right(treeVerfSig.SelectedNode.Name, Len(treeVerfSig.SelectedNode.Name) - 1)), vbQuestion + vbYesNo, "") = vbYes Then
        ' Only the device's table rows are removed here. The device is not marked deleted and its
        ' tree node stays unchanged.
        RemoveDevice(treeVerfSig.SelectedNode)
      End If
      Exit Sub
    End If

    If mItem.Text = mItem2.Text Then
      If MsgBox(Replace(MeldungAktual("Msg3"), "{}", Microsoft.VisualBasic.Right(treeVerfSig.SelectedNode.Name, Len(treeVerfSig.SelectedNode.Name) - 1)), vbQuestion + vbYesNo, "") = vbYes Then
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' DoEvents lets the wait cursor appear before the removal work starts.
        System.Windows.Forms.Application.DoEvents()
        RemoveDevice(treeVerfSig.SelectedNode)
        ' RemoveDevice runs first, while the device and its connectors are still unchanged.
        ' DeleteDevice then clears the child nodes and queues the name.
        DeleteDevice(treeVerfSig.SelectedNode)
        treeVerfSig.SelectedNode.ForeColor = Color.Red
        treeVerfSig.SelectedNode.NodeFont = New Font(treeVerfSig.Font, FontStyle.Bold + FontStyle.Italic)
        ' Shows the bare device name, which drops any " (IP: …)" suffix, and marks the node red,
        ' bold and italic.
        treeVerfSig.SelectedNode.Text = Microsoft.VisualBasic.Right(treeVerfSig.SelectedNode.Name, treeVerfSig.SelectedNode.Name.Length - 1)
        Cursor = System.Windows.Forms.Cursors.Default
        blnDeviceDeleted = True
      End If
      Exit Sub
    End If

    If mItem.Text = mItem3.Text Then
      Dim strOldIP As String

      ' Finds the device whose name equals the node key. If none matches, nothing changes.
      aDevice = Devices.Find(Function(q As Device) q.Name = Microsoft.VisualBasic.Right(treeVerfSig.SelectedNode.Name, Len(treeVerfSig.SelectedNode.Name) - 1))
      If Not IsNothing(aDevice) Then
        ' Die aktuelle IP-Adresse wird als Vorgabe im Input Dialog für die neue IP-Adresse angezeigt.
        strOldIP = aDevice.IPAddress
        strNewIP = InputBox("Bitte neue IP-Adresse eingeben:", "IP-Adresse", strOldIP)
        ' Cancelling the InputBox returns an empty string, which leaves the IP address unchanged.
        If strNewIP <> "" Then
          aDevice.IPAddress = strNewIP
          ' The device's rows in the table (column 7 IP address, column 11 port) follow it.
          For intIndex As Integer = 0 To xtbAusgewSig.RowCount - 1
            ' Rows are matched on the old IP together with the port, so rows of another device on
            ' the same IP but a different port keep their value.
            If xtbAusgewSig(7, intIndex).Value = strOldIP And xtbAusgewSig(11, intIndex).Value = aDevice.Port Then xtbAusgewSig(7, intIndex).Value = strNewIP
          Next
          treeVerfSig.SelectedNode.Text = Microsoft.VisualBasic.Right(treeVerfSig.SelectedNode.Name, Len(treeVerfSig.SelectedNode.Name) - 1) & " (IP: " & strNewIP & ")"
        End If
      End If
    End If
  End Sub

  Private Sub DeleteDevice(ByVal DeviceNode As TreeNode)
    Dim aDevice As Device
    ' If no device matches, nothing is cleared and no name is added to listDeleteDevices.
    aDevice = Devices.Find(Function(q As Device) q.Name = Microsoft.VisualBasic.Right(DeviceNode.Name, Len(DeviceNode.Name) - 1))
    If Not IsNothing(aDevice) Then
      DeviceNode.Nodes.Clear()
      aDevice.blnIsDeleted = True
      listDeleteDevices.Add(Microsoft.VisualBasic.Right(DeviceNode.Name, Len(DeviceNode.Name) - 1))
    End If
  End Sub

  Private Sub RemoveDevice(ByVal DeviceNode As TreeNode)
    Dim aDevice As Device
    Dim aConnector As Connector

    aDevice = Devices.Find(Function(q As Device) q.Name = Microsoft.VisualBasic.Right(DeviceNode.Name, Len(DeviceNode.Name) - 1))

    ' The loop runs backwards so RemoveAt does not shift rows it has not checked yet. For example,
    ' if rows 2 and 3 match, row 3 goes first and row 2 keeps its index.
    For intIndex As Integer = xtbAusgewSig.RowCount - 1 To 0 Step -1
      ' Column 7 holds the IP address, column 11 the port and column 1 the channel name of each
      ' selected signal.
      If xtbAusgewSig(7, intIndex).Value = aDevice.IPAddress And xtbAusgewSig(11, intIndex).Value = aDevice.Port Then
        ' The connector is looked up before RemoveAt because its channel name is read from the row
        ' about to be removed.
        aConnector = aDevice.Connectors.Find(Function(q As Connector) q.Channelname = xtbAusgewSig(1, intIndex).Value)
        If Not IsNothing(aConnector) Then
          aConnector.blnUsed = False
        End If
        xtbAusgewSig.Rows.RemoveAt(intIndex)
      End If
    Next

    ' RenumberTable runs once after all removals rather than once per row.
    RenumberTable()
    xtbAusgewSig.Refresh()
  End Sub
#End Region
End Class
