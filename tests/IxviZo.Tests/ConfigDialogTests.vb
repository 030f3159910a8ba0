Imports System.Xml

''' <summary>
''' ConfigDialog as the host shows it, over the sample device file.
''' </summary>
Public Class ConfigDialogTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary path, since xUnit builds a new instance of the class for
    ''' each test. No file exists there at first, so every Show opens a new, empty configuration
    ''' unless an earlier Show in the same test has saved one.
    ''' </summary>
    Private ReadOnly _xml As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

    ''' <summary>
    ''' Before any dialog is created, points the SELDAVIK_DEVICES environment variable at
    ''' SampleDevices.json next to the test assembly, which is where the scanned devices of every
    ''' test come from.
    ''' </summary>
    Public Sub New()
        Driver.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tests that only cancel never create the file, hence the existence check.
        If IO.File.Exists(_xml) Then IO.File.Delete(_xml)
    End Sub

    ''' <summary>
    ''' Creates the dialog late-bound by its ProgID and shows it inside driver.Run, so the queued
    ''' steps press its buttons while ShowConfigDialog blocks. The result comes back through ret,
    ''' which is seeded with 99, a value no test expects. Results seen here are 0 after btnOk, -2
    ''' after btnAbbrechen and 5 after btnConfigDevices answered Yes.
    ''' </summary>
    Private Function Show(ByVal driver As Driver) As Integer
        Dim ret As Integer = 99
        Dim dialog As Object = CreateObject("IxviZo.ConfigDialog")
        driver.Run(Sub() dialog.ShowConfigDialog(0, _xml, "Block1", ret, 1, 0))
        Return ret
    End Function

    ''' <summary>
    ''' Device nodes hang under the root keyed "R". Their keys are "D" plus the device name, and
    ''' their children have keys such as "VKraft" or "CCAN-In".
    ''' </summary>
    Private Shared Function Tree(ByVal f As Form) As TreeNodeCollection
        Return CType(f, ConfigDialog).treeVerfSig.Nodes("R").Nodes
    End Function

    ''' <summary>
    ''' Renders each row of xtbAusgewSig as column 0 and column 1 joined by a colon, e.g. "1:Tor".
    ''' Column 0 is renumbered after moves and removals, so these strings show the row order.
    ''' </summary>
    Private Shared Function Table(ByVal f As Form) As String()
        Dim grid As DataGridView = CType(f, ConfigDialog).xtbAusgewSig
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid(0, r).Value) & ":" & CStr(grid(1, r).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Scans, picks the scan tree's nodes that start with the deviceTexts and adds them.
    ''' </summary>
    Private Shared Function Scan(ByVal driver As Driver, ByVal family As Integer, ByVal ParamArray deviceTexts As String()) As Driver
        ' Queues two steps and returns the same driver for further chaining. The first presses
        ' btnScan on the ConfigDialog. The second, in the ScanDialogue, sets the family index,
        ' selects every root child whose text starts with one of deviceTexts, and presses btnAdd.
        ' At least one node must match, or nodes(0) throws, which the driver records as a step
        ' failure before closing all forms.
        Return driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnScan.PerformClick()) _
            .On("ScanDialogue", Sub(f)
                                    Dim dialog As ScanDialogue = CType(f, ScanDialogue)
                                    dialog.cbxFamily.SelectedIndex = family
                                    Dim nodes As List(Of TreeNode) = dialog.MultiSelectTreeView1.Nodes("R").Nodes.Cast(Of TreeNode)().Where(Function(n) deviceTexts.Any(Function(t) n.Text.StartsWith(t))).ToList()
                                    ' The first match becomes SelectedNode, and then every match,
                                    ' the first included, goes through SelectNode.
                                    dialog.MultiSelectTreeView1.SelectedNode = nodes(0)
                                    nodes.ForEach(AddressOf dialog.MultiSelectTreeView1.SelectNode)
                                    dialog.btnAdd.PerformClick()
                                End Sub)
    End Function

    ''' <summary>
    ''' Selects the channel node "V" + name of the device node "D" + device and moves it into the table.
    ''' </summary>
    Private Shared Sub MoveIn(ByVal f As Form, ByVal device As String, ByVal channel As String)
        ' Nodes are looked up by key rather than text, so a node whose text carries an IP address
        ' is still found. A missing device key makes the chain throw, while a missing channel key
        ' only leaves no node selected.
        Dim dialog As ConfigDialog = CType(f, ConfigDialog)
        dialog.treeVerfSig.SelectedNode = dialog.treeVerfSig.Nodes("R").Nodes("D" & device).Nodes("V" & channel)
        ' btnInListe appends the selected channel as the new last row of xtbAusgewSig, as the row
        ' orders in the tests show.
        dialog.btnInListe.PerformClick()
    End Sub

    <Fact>
    Public Sub NewFileOpensEmptyCancelReturnsMinus2ConfigureDevicesReturns5()
        ' Seeded with -1, so the assertion also proves that the step ran and saw an empty tree for
        ' the new file.
        Dim devices As Integer = -1
        Assert.Equal(-2, Show(New Driver().On("ConfigDialog", Sub(f)
                                                                 devices = Tree(f).Count
                                                                 CType(f, ConfigDialog).btnAbbrechen.PerformClick()
                                                             End Sub)))
        Assert.Equal(0, devices)
        ' Cancelling on a new file writes nothing to disk.
        Assert.False(IO.File.Exists(_xml))

        Dim driver As New Driver
        ' btnConfigDevices raises a message box. The queued Answer sets Yes on it, after which
        ' Show returns 5.
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnConfigDevices.PerformClick()).Answer(DialogResult.Yes)
        Assert.Equal(5, Show(driver))
    End Sub

    <Fact>
    Public Sub ScanGroupsQuantumXModulesAndRefusesANameAlreadyInTheTree()
        Dim scanTree As String() = Nothing
        Dim devicesShown As String() = Nothing
        ' The first scan puts QX-Basis, and with it QX-Modul, into the dialog's tree, so the
        ' second scan below offers a base that is already there.
        Dim driver As Driver = Scan(New Driver(), 0, "QX-Basis")
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnScan.PerformClick()) _
              .On("ScanDialogue", Sub(f)
                                      Dim dialog As ScanDialogue = CType(f, ScanDialogue)
                                      Dim root As TreeNode = dialog.MultiSelectTreeView1.Nodes("R")
                                      ' Flattens the scan tree into "node/child,child" strings, so
                                      ' the assertion sees the module nested under its base.
                                      scanTree = root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & "/" & String.Join(",", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))).ToArray()
                                      dialog.MultiSelectTreeView1.SelectedNode = root.Nodes(0)
                                      ' Adding the base that is already in the dialog's tree
                                      ' raises the one message box, Msg23. After its OK the
                                      ' ScanDialogue is still open and needs btnAbbrechen.
                                      dialog.btnAdd.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.OK) _
              .On("ScanDialogue", Sub(f) CType(f, ScanDialogue).btnAbbrechen.PerformClick()) _
              .On("ConfigDialog", Sub(f)
                                      devicesShown = Devices(f)
                                      CType(f, ConfigDialog).btnAbbrechen.PerformClick()
                                  End Sub)
        Assert.Equal(-2, Show(driver))
        Assert.Equal(New String() {"QX-Basis (127.0.0.11, QX0001)/QX-Modul (QX0002)"}, scanTree)
        ' Single also proves that no other message box appeared during the whole run.
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg23"), driver.Messages.Single())
        ' In the dialog's own tree the base and the module are separate devices, unchanged by the
        ' refused second add.
        Assert.Equal(New String() {"DQX-Basis/VKraft,VWeg,VTaster,CCAN-In", "DQX-Modul/VDehnung"}, devicesShown)
    End Sub

    <Fact>
    Public Sub ChannelsMovedIntoTheTableAreSavedAndComeBackOnTheNextOpening()
        Dim rows As String() = Nothing
        Dim connectText As String = Nothing
        Dim digitalFilter As String = Nothing
        Dim searched As Drawing.Color
        ' Family index 1 offers PMX-Wand and PMX-Halle; only PMX-Wand comes from this scan, and
        ' PMX-Halle is added by its address below.
        Dim driver As Driver = Scan(New Driver(), 1, "PMX-Wand")
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnAddDevice.PerformClick()) _
              .On("DeviceConfig", Sub(f)
                                      Dim dialog As DeviceConfig = CType(f, DeviceConfig)
                                      dialog.ebxIPAddress.Text = "127.0.0.99"
                                      dialog.btnConnect.PerformClick()
                                      connectText = dialog.txtConnect.Text
                                      dialog.ebxIPAddress.Text = "127.0.0.14"
                                      dialog.btnOk.PerformClick()
                                  End Sub) _
              .On("ConfigDialog", Sub(f)
                                      Dim dialog As ConfigDialog = CType(f, ConfigDialog)
                                      ' After these three calls the rows are 1 Druck, 2 Temperatur
                                      ' Halle, 3 Tor.
                                      MoveIn(f, "PMX-Wand", "Druck")
                                      MoveIn(f, "PMX-Halle", "Temperatur Halle")
                                      MoveIn(f, "PMX-Halle", "Tor")
                                      ' The filter cell of Tor reads "n.a." rather than a filter
                                      ' name.
                                      digitalFilter = FilterCell(f, 2)
                                      ' btnSearchChannel finds the tree node of the current row's
                                      ' channel, here Temperatur Halle, and colours it yellow.
                                      dialog.xtbAusgewSig.CurrentCell = dialog.xtbAusgewSig(1, 1)
                                      dialog.btnSearchChannel.PerformClick()
                                      searched = Tree(f)("DPMX-Halle").Nodes("VTemperatur Halle").BackColor
                                      dialog.xtbAusgewSig.CurrentCell = dialog.xtbAusgewSig(1, 2)
                                      ' Tor moves above Temperatur Halle, giving Druck, Tor,
                                      ' Temperatur Halle.
                                      dialog.btnAuf.PerformClick()
                                      dialog.xtbAusgewSig.CurrentCell = dialog.xtbAusgewSig(1, 0)
                                      ' Removing Druck leaves Tor and Temperatur Halle, renumbered
                                      ' 1 and 2.
                                      dialog.btnAusListe.PerformClick()
                                      rows = Table(f)
                                      dialog.btnOk.PerformClick()
                                  End Sub)
        Assert.Equal(0, Show(driver))
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Txt5"), connectText)
        Assert.Equal(New String() {"1:Tor", "2:Temperatur Halle"}, rows)
        Assert.Equal("n.a.", digitalFilter)
        Assert.Equal(Drawing.Color.Yellow, searched)

        Dim xml As New XmlDocument
        xml.Load(_xml)
        ' The file keeps the table order. The second channel, Temperatur Halle, is saved with
        ' FilterType Bessel, and the first Device element with SupRate1 of 1.
        Assert.Equal(New String() {"Tor", "Temperatur Halle"}, xml.SelectNodes("/Measurement/MeasurementChannel").Cast(Of XmlElement)().Select(Function(e) e.GetAttribute("Name")))
        Assert.Equal("Bessel", CType(xml.SelectNodes("/Measurement/MeasurementChannel")(1), XmlElement).GetAttribute("FilterType"))
        Assert.Equal("1", CType(xml.SelectSingleNode("/Measurement/Device"), XmlElement).GetAttribute("SupRate1"))
    End Sub

    ''' <summary>
    ''' Uses node names rather than texts, e.g. "DQX-Basis/VKraft,VWeg,VTaster,CCAN-In", so IP
    ''' addresses or serial numbers in a node's text do not change the result.
    ''' </summary>
    Private Shared Function Devices(ByVal f As Form) As String()
        Return Tree(f).Cast(Of TreeNode)().Select(Function(n) n.Name & "/" & String.Join(",", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Name))).ToArray()
    End Function

    ''' <summary>
    ''' Notes the devices of the tree, then presses Abbrechen.
    ''' </summary>
    Private Shared Function NoteDevicesAndCancel(ByVal shown As List(Of String())) As Action(Of Form)
        ' Appends to the caller's list, which other steps may also fill, so the entries follow the
        ' order in which the steps ran.
        Return Sub(f)
                   shown.Add(Devices(f))
                   CType(f, ConfigDialog).btnAbbrechen.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub ASavedQuantumXBaseAndModuleComeBackWithTheirChannelsAndSaveUnchanged()
        Dim devicesShown As String() = Nothing
        Dim filterShown As String = Nothing
        Dim searched As Drawing.Color
        ' The scan and the two MoveIn calls save a base channel and a module channel. The file
        ' text is kept, so that the second opening can be compared with it character for
        ' character.
        Dim driver As Driver = Scan(New Driver(), 0, "QX-Basis")
        driver.On("ConfigDialog", Sub(f)
                                      MoveIn(f, "QX-Basis", "Kraft")
                                      MoveIn(f, "QX-Modul", "Dehnung")
                                      CType(f, ConfigDialog).btnOk.PerformClick()
                                  End Sub)
        Assert.Equal(0, Show(driver))
        Dim saved As String = IO.File.ReadAllText(_xml)

        ' A fresh driver is needed for the second opening, because Run checks that its queue is
        ' empty when it ends.
        driver = New Driver().On("ConfigDialog", Sub(f)
                                                     devicesShown = Devices(f)
                                                     ' Row 1 is Dehnung, so the FilterConfig that opens
                                                     ' shows the filter loaded from the file.
                                                     ClickFilterCell(f, 1)
                                                 End Sub) _
                             .On("FilterConfig", Sub(f)
                                                     filterShown = CType(f, FilterConfig).cbxType.Text
                                                     CType(f, FilterConfig).btnAbbrechen.PerformClick()
                                                 End Sub) _
                             .On("ConfigDialog", Sub(f)
                                                     Dim dialog As ConfigDialog = CType(f, ConfigDialog)
                                                     dialog.xtbAusgewSig.CurrentCell = dialog.xtbAusgewSig(1, 1)
                                                     dialog.btnSearchChannel.PerformClick()
                                                     searched = Tree(f)("DQX-Modul").Nodes("VDehnung").BackColor
                                                     dialog.btnOk.PerformClick()
                                                 End Sub)
        Assert.Equal(0, Show(driver))
        Assert.Equal(New String() {"DQX-Basis/VKraft,VWeg,VTaster,CCAN-In", "DQX-Modul/VDehnung"}, devicesShown)
        Assert.Equal("IIR Bessel", filterShown)
        Assert.Equal(Drawing.Color.Yellow, searched)
        ' Opening and pressing OK without edits writes back the identical text.
        Assert.Equal(saved, IO.File.ReadAllText(_xml))
    End Sub

    Private Shared Sub ClickFilterCell(ByVal f As Form, ByVal row As Integer)
        ' Calls the grid's private CellClick handler directly, with column 3 (the filter column)
        ' and a null sender. The FilterConfig it opens modally is driven by the next queued step
        ' while this call waits.
        f.GetType().GetMethod("xtbAusgewSig_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Nothing, New DataGridViewCellEventArgs(3, row)})
    End Sub

    Private Shared Function FilterCell(ByVal f As Form, ByVal row As Integer) As String
        ' Column 3 holds text such as "Butterworth@10Hz", "Autofilter" or "n.a.".
        Return CStr(CType(f, ConfigDialog).xtbAusgewSig(3, row).Value)
    End Function

    ''' <summary>
    ''' Notes what FilterConfig shows, chooses a filter type (and frequency), presses Ok or Abbrechen.
    ''' </summary>
    Private Shared Function Choose(ByVal shown As List(Of String), ByVal type As String, ByVal frequency As String, ByVal ok As Boolean) As Action(Of Form)
        Return Sub(f)
                   Dim dialog As FilterConfig = CType(f, FilterConfig)
                   ' Records type@frequency as the dialog opens, before anything is changed.
                   shown.Add(dialog.cbxType.Text & "@" & dialog.cbxFilterFreq.Text)
                   ' IndexOf gives -1 for a type that is not in the list, which leaves no type
                   ' selected.
                   dialog.cbxType.SelectedIndex = dialog.cbxType.Items.IndexOf(type)
                   ' Records the frequencies the chosen type offers, e.g. "10,100" for IIR
                   ' Butterworth and an empty list for Autofilter.
                   shown.Add(String.Join(",", dialog.cbxFilterFreq.Items.Cast(Of String)()))
                   ' Nothing keeps whatever frequency the type change left selected.
                   If frequency IsNot Nothing Then dialog.cbxFilterFreq.SelectedIndex = dialog.cbxFilterFreq.Items.IndexOf(frequency)
                   If ok Then dialog.btnOk.PerformClick() Else dialog.btnAbbrechen.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub FilterCellOpensFilterConfigAndTheRowShowsTheChosenFilter()
        ' cells gets one entry for each nextCell call plus a final one. shown gets one entry from
        ' the first FilterConfig step and two from each Choose.
        Dim cells As New List(Of String)
        Dim shown As New List(Of String)
        Dim nextCell As Action(Of Form) = Sub(f)
                                              cells.Add(FilterCell(f, 0))
                                              ClickFilterCell(f, 0)
                                          End Sub
        Dim driver As Driver = Scan(New Driver(), 1, "PMX-Wand")
        driver.On("ConfigDialog", Sub(f)
                                      MoveIn(f, "PMX-Wand", "Druck")
                                      nextCell(f)
                                  End Sub) _
              .On("FilterConfig", Sub(f)
                                      Dim dialog As FilterConfig = CType(f, FilterConfig)
                                      shown.Add(dialog.cbxType.Text & "@" & dialog.cbxFilterFreq.Text)
                                      ' Free text that is not from the list. After OK the cell
                                      ' still reads LinearPhase@100Hz, and the next opening again
                                      ' shows "@".
                                      dialog.cbxType.Text = "Tiefpass"
                                      dialog.btnOk.PerformClick()
                                  End Sub) _
              .On("ConfigDialog", nextCell) _
              .On("FilterConfig", Choose(shown, "IIR Butterworth", "10", True)) _
              .On("ConfigDialog", nextCell) _
              .On("FilterConfig", Choose(shown, "IIR Bessel", "100", False)) _
              .On("ConfigDialog", nextCell) _
              .On("FilterConfig", Choose(shown, "Autofilter", Nothing, True)) _
              .On("ConfigDialog", nextCell) _
              .On("FilterConfig", Choose(shown, "IIR Butterworth", "100", True)) _
              .On("ConfigDialog", Sub(f)
                                      cells.Add(FilterCell(f, 0))
                                      CType(f, ConfigDialog).btnOk.PerformClick()
                                  End Sub)
        Assert.Equal(0, Show(driver))
        ' Trace of the cell: LinearPhase@100Hz at the start and again after the free text,
        ' Butterworth@10Hz after OK, unchanged after the Bessel cancel, Autofilter after OK with
        ' no frequency, and Butterworth@100Hz last.
        Assert.Equal(New String() {"LinearPhase@100Hz", "LinearPhase@100Hz", "Butterworth@10Hz", "Butterworth@10Hz", "Autofilter", "Butterworth@100Hz"}, cells)
        ' The first two openings show an empty type and frequency. Every later opening shows the
        ' row's current filter, such as IIR Butterworth@10 or Autofilter@.
        Assert.Equal(New String() {"@", "@", "10,100", "IIR Butterworth@10", "10,100", "IIR Butterworth@10", "", "Autofilter@", "10,100"}, shown)
        Dim xml As New XmlDocument
        xml.Load(_xml)
        Dim channel As XmlElement = CType(xml.SelectSingleNode("/Measurement/MeasurementChannel"), XmlElement)
        ' Only the last OK reaches the file, and moving away from Autofilter stores UseAutofilter
        ' as False.
        Assert.Equal("Butterworth/100/False", channel.GetAttribute("FilterType") & "/" & channel.GetAttribute("FilterFrequency") & "/" & channel.GetAttribute("UseAutofilter"))
    End Sub
    <Fact>
    Public Sub FilterFrequenciesReachTheTableInTheCurrentCulture()
        Dim cells As New List(Of String)
        ' The previous culture is restored in Finally, so later tests on this thread keep their
        ' culture.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' Only PMX-Halle is scanned in. Its Temperatur Halle row starts as "Bessel@.5Hz".
            Dim driver As Driver = Scan(New Driver(), 1, "PMX-Halle")
            driver.On("ConfigDialog", Sub(f)
                                          MoveIn(f, "PMX-Halle", "Temperatur Halle")
                                          cells.Add(FilterCell(f, 0))
                                          ClickFilterCell(f, 0)
                                      End Sub) _
                  .On("FilterConfig", Choose(New List(Of String), "IIR Bessel", "0.5", True)) _
                  .On("ConfigDialog", Sub(f)
                                          cells.Add(FilterCell(f, 0))
                                          CType(f, ConfigDialog).btnAbbrechen.PerformClick()
                                      End Sub)
            Assert.Equal(-2, Show(driver))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' Both readings use a point with no leading zero, even though de-DE writes decimals with a
        ' comma.
        Assert.Equal(New String() {"Bessel@.5Hz", "Bessel@.5Hz"}, cells)
    End Sub

    <Fact>
    Public Sub SelectedRowsMoveDownAndUpTogether()
        Dim moved As New List(Of String())
        ' After the loop and the next MoveIn the rows are 1 Kraft, 2 Weg, 3 Taster, 4 Dehnung.
        Dim driver As Driver = Scan(New Driver(), 0, "QX-Basis")
        driver.On("ConfigDialog", Sub(f)
                                      Dim dialog As ConfigDialog = CType(f, ConfigDialog)
                                      For Each channel As String In {"Kraft", "Weg", "Taster"}
                                          MoveIn(f, "QX-Basis", channel)
                                      Next
                                      MoveIn(f, "QX-Modul", "Dehnung")
                                      dialog.xtbAusgewSig.ClearSelection()
                                      ' Two cells of row 0 and one of row 2, so each row moves once
                                      dialog.xtbAusgewSig(1, 0).Selected = True
                                      dialog.xtbAusgewSig(2, 0).Selected = True
                                      dialog.xtbAusgewSig(1, 2).Selected = True
                                      ' Kraft and Taster each move down one place, giving Weg,
                                      ' Kraft, Dehnung, Taster.
                                      dialog.btnAb.PerformClick()
                                      moved.Add(Table(f))
                                      ' The expected table shows that the moved rows, now 1 and 3,
                                      ' are still selected. This extra cell of row 1 adds no new
                                      ' row, and btnAuf moves both rows back up to the starting
                                      ' order.
                                      dialog.xtbAusgewSig(2, 1).Selected = True
                                      dialog.btnAuf.PerformClick()
                                      moved.Add(Table(f))
                                      dialog.btnAbbrechen.PerformClick()
                                  End Sub)
        Assert.Equal(-2, Show(driver))
        Assert.Equal(New String() {"1:Weg", "2:Kraft", "3:Dehnung", "4:Taster"}, moved(0))
        Assert.Equal(New String() {"1:Kraft", "2:Weg", "3:Taster", "4:Dehnung"}, moved(1))
    End Sub

    <Fact>
    Public Sub ScanListSortsByTheColumnItsMenuItemNames()
        ' Each sort adds one entry: the grid order, then the tree order, both by device name.
        Dim orders As New List(Of String)
        Dim driver As New Driver
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnScan.PerformClick()) _
              .On("ScanDialogue", Sub(f)
                                      Dim dialog As ScanDialogue = CType(f, ScanDialogue)
                                      dialog.cbxFamily.SelectedIndex = 1
                                      ' A right click on the root selects it under Mono.
                                      dialog.MultiSelectTreeView1.SelectedNode = dialog.MultiSelectTreeView1.Nodes("R")
                                      For Each column As String In {"IP-Adresse", "Seriennummer"}
                                          ' The menu is a private field read through Driver.Field.
                                          ' Single fails the step unless exactly one item's text
                                          ' contains the column name.
                                          CType(Driver.Field(f, "objContextMenuScan"), ContextMenuStrip).Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text.Contains(column)).PerformClick()
                                          orders.Add(String.Join(",", dialog.xtblFoundDevices.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value)) & "/" &
                                                     String.Join(",", dialog.MultiSelectTreeView1.Nodes("R").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text.Split(" "c)(0))))
                                      Next
                                      dialog.btnAbbrechen.PerformClick()
                                  End Sub) _
              .On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnAbbrechen.PerformClick())
        Assert.Equal(-2, Show(driver))
        ' Sorting by IP address puts PMX-Wand before PMX-Halle, and sorting by serial number puts
        ' them the other way round. In both sorts the tree follows the grid.
        Assert.Equal(New String() {"PMX-Wand,PMX-Halle/PMX-Wand,PMX-Halle", "PMX-Halle,PMX-Wand/PMX-Halle,PMX-Wand"}, orders)
    End Sub

    ''' <summary>
    ''' Selects the device node by key, then calls the private ContextMenu_Click with the named menu
    ''' item field as sender, so the handler acts on that device as if the item had been clicked.
    ''' </summary>
    Private Shared Sub ContextMenu(ByVal f As Form, ByVal device As String, ByVal item As String)
        Dim dialog As ConfigDialog = CType(f, ConfigDialog)
        dialog.treeVerfSig.SelectedNode = dialog.treeVerfSig.Nodes("R").Nodes("D" & device)
        f.GetType().GetMethod("ContextMenu_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Driver.Field(f, item), EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub DuplicatesAreRefusedOrRenamedContextMenuChangesIpAndDeletesThenScanIsRefused()
        Dim nodeText As String = Nothing
        Dim deletedColor As Drawing.Color
        Dim signalName As String = Nothing
        Dim rows As String() = Nothing
        ' Both PMX devices come from one scan.
        Dim driver As Driver = Scan(New Driver(), 1, "PMX-Wand", "PMX-Halle")
        driver.On("ConfigDialog", Sub(f)
                                      MoveIn(f, "PMX-Wand", "Druck")
                                      ' Renaming row 0's signal to "Tor" makes the next channel
                                      ' named Tor clash, so that channel is added as "Tor_1".
                                      CType(f, ConfigDialog).xtbAusgewSig(2, 0).Value = "Tor"
                                      MoveIn(f, "PMX-Halle", "Tor")
                                      signalName = CStr(CType(f, ConfigDialog).xtbAusgewSig(2, 1).Value)
                                      ' A second Druck row is refused with Msg8 followed by the
                                      ' channel name, which is answered OK.
                                      MoveIn(f, "PMX-Wand", "Druck")
                                  End Sub) _
              .Answer(DialogResult.OK) _
              .On("ConfigDialog", Sub(f) ContextMenu(f, "PMX-Halle", "mItem3")) _
              .On("Form", Sub(f)
                                      ' mItem3 opens a plain Form with a single TextBox. The new
                                      ' address is typed into it and confirmed through its
                                      ' AcceptButton.
                                      f.Controls.OfType(Of TextBox)().Single().Text = "127.0.0.15"
                                      f.AcceptButton.PerformClick()
                                  End Sub) _
              .On("ConfigDialog", Sub(f)
                                      nodeText = Tree(f)("DPMX-Halle").Text
                                      ' The parent of the first device node is the root, so
                                      ' btnRefresh acts on the whole tree.
                                      CType(f, ConfigDialog).treeVerfSig.SelectedNode = Tree(f)(0).Parent
                                      ' The refresh raises three message boxes, answered below in
                                      ' order: Msg11 with Yes, Msg5 naming PMX-Halle at its new
                                      ' address with OK, and Msg10 with the device name with OK.
                                      CType(f, ConfigDialog).btnRefresh.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.Yes) _
              .Answer(DialogResult.OK) _
              .Answer(DialogResult.OK) _
              .On("ConfigDialog", Sub(f) ContextMenu(f, "PMX-Halle", "mItem2")) _
              .Answer(DialogResult.Yes) _
              .On("ConfigDialog", Sub(f)
                                      ' mItem2, confirmed with Yes on Msg3, leaves the PMX-Halle
                                      ' node in the tree but draws it red.
                                      deletedColor = Tree(f)("DPMX-Halle").ForeColor
                                      rows = Table(f)
                                      ' A scan after the deletion is refused with the "Disabled"
                                      ' text, which is answered OK.
                                      CType(f, ConfigDialog).btnScan.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.OK) _
              .On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnOk.PerformClick())
        Assert.Equal(0, Show(driver))
        Assert.Equal("Tor_1", signalName)
        Assert.Equal("PMX-Halle (IP: 127.0.0.15)", nodeText)
        Assert.Equal(Drawing.Color.Red, deletedColor)
        ' The channel of the device whose IP address was changed goes with it.
        Assert.Equal(New String() {"1:Druck"}, rows)
        Dim resources = Global.IxviZo.My.Resources.ResourceManager
        ' The six texts pair one to one, in order, with the six queued Answer steps. The Msg5 text
        ' here is the same one the unreachable-device test expects.
        Assert.Equal(New String() {resources.GetString("Msg8") & vbCrLf & "Druck", resources.GetString("Msg11"), resources.GetString("Msg5").Replace("{}", "PMX-Halle(127.0.0.15)"), resources.GetString("Msg10") & vbCrLf & "PMX-Halle", resources.GetString("Msg3").Replace("{}", "PMX-Halle"), resources.GetString("Disabled")}, driver.Messages)
        Dim xml As New XmlDocument
        xml.Load(_xml)
        ' The deletion is saved as a DeleteDevice element that names the device.
        Assert.Equal("PMX-Halle", CType(xml.SelectSingleNode("/Measurement/DeleteDevice"), XmlElement).GetAttribute("Device"))
    End Sub

    <Fact>
    Public Sub ScanDialogueKeepsItsDevicesAfterAClashAndAddsNothingWhenClosed()
        Dim rowsAfterSort As Integer
        Dim shown As New List(Of String())
        ' PMX-Wand is already in the dialog's tree before the second scan starts.
        Dim driver As Driver = Scan(New Driver(), 1, "PMX-Wand")
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnScan.PerformClick()) _
              .On("ScanDialogue", Sub(f)
                                      Dim tree As Tools.MultiSelectTreeView = CType(f, ScanDialogue).MultiSelectTreeView1
                                      CType(f, ScanDialogue).cbxFamily.SelectedIndex = 1
                                      ' The root and a device already in the dialog's tree
                                      tree.SelectedNode = tree.Nodes("R")
                                      ' Adds the clashing PMX-Wand node to the selection begun at
                                      ' the root. btnAdd then raises Msg23, answered OK, and the
                                      ' ScanDialogue stays open.
                                      tree.SelectNode(tree.Nodes("R").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith("PMX-Wand")))
                                      CType(f, ScanDialogue).btnAdd.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.OK) _
              .On("ScanDialogue", Sub(f)
                                      ' Clicks the second item of the private scan menu. Both
                                      ' found devices are still listed afterwards.
                                      CType(Driver.Field(f, "objContextMenuScan"), ContextMenuStrip).Items(1).PerformClick()
                                      rowsAfterSort = CType(f, ScanDialogue).xtblFoundDevices.RowCount
                                      ' A click on a column header
                                      f.GetType().GetMethod("xtblFoundDevices_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {Nothing, New DataGridViewCellEventArgs(0, -1)})
                                      ' Closing the form this way, rather than with a button, adds
                                      ' nothing to the dialog's tree.
                                      f.Close()
                                  End Sub) _
              .On("ConfigDialog", NoteDevicesAndCancel(shown))
        Assert.Equal(-2, Show(driver))
        Assert.Equal(2, rowsAfterSort)
        ' Only the device from the first scan is present.
        Assert.Equal(New String() {"DPMX-Wand"}, shown(0).Select(Function(d) d.Split("/"c)(0)))
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg23"), driver.Messages.Single())
    End Sub

    <Fact>
    Public Sub ADeviceThatCanNotBeReachedWhenItIsAddedIsReportedAndLeftOut()
        Dim shown As New List(Of String())
        Dim driver As New Driver
        ' The first DeviceConfig is closed without a button. It adds no device and raises no
        ' message box.
        driver.On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnAddDevice.PerformClick()) _
              .On("DeviceConfig", Sub(f) f.Close()) _
              .On("ConfigDialog", Sub(f) CType(f, ConfigDialog).btnAddDevice.PerformClick()) _
              .On("DeviceConfig", Sub(f)
                                      Dim dialog As DeviceConfig = CType(f, DeviceConfig)
                                      dialog.cbxFamily.SelectedIndex = 1
                                      dialog.ebxIPAddress.Text = "127.0.0.14"
                                      dialog.btnConnect.PerformClick()
                                      driver.Offline("127.0.0.14")
                                      dialog.btnOk.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.OK) _
              .On("ConfigDialog", NoteDevicesAndCancel(shown))
        Assert.Equal(-2, Show(driver))
        Assert.Empty(shown(0))
        ' The single message is Msg5 naming PMX-Halle with its address, and the tree stays empty.
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg5").Replace("{}", "PMX-Halle(127.0.0.14)"), driver.Messages.Single())
    End Sub

    <Fact>
    Public Sub ARenamedDeviceThatCanNotBeReadAgainKeepsItsChannels()
        Dim driver As Driver = Scan(New Driver(), 1, "PMX-Wand")
        driver.On("ConfigDialog", Sub(f)
                                      MoveIn(f, "PMX-Wand", "Druck")
                                      CType(f, ConfigDialog).btnOk.PerformClick()
                                  End Sub)
        Assert.Equal(0, Show(driver))
        ' The device has been renamed, and the row names a channel the device no longer has.
        Dim xml As New XmlDocument
        xml.Load(_xml)
        ' The saved XML is edited directly, so the next opening must take the device name "Wand"
        ' from the file.
        CType(xml.SelectSingleNode("/Measurement/Device"), XmlElement).SetAttribute("Name", "Wand")
        CType(xml.SelectSingleNode("/Measurement/MeasurementChannel"), XmlElement).SetAttribute("Channelname", "Druck alt")
        xml.Save(_xml)

        Dim shown As New List(Of String())
        driver = New Driver()
        driver.On("ConfigDialog", Sub(f)
                                      Dim dialog As ConfigDialog = CType(f, ConfigDialog)
                                      ' The device shows under its new name, and its channel is
                                      ' listed as VDruck rather than the stale "Druck alt".
                                      shown.Add(Devices(f))
                                      dialog.xtbAusgewSig.CurrentCell = dialog.xtbAusgewSig(1, 0)
                                      dialog.btnSearchChannel.PerformClick()
                                      dialog.btnScan.PerformClick()
                                  End Sub) _
              .On("ScanDialogue", Sub(f)
                                      Dim tree As Tools.MultiSelectTreeView = CType(f, ScanDialogue).MultiSelectTreeView1
                                      tree.SelectedNode = tree.Nodes("R").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith("PMX-Wand"))
                                      driver.Offline("127.0.0.12")
                                      CType(f, ScanDialogue).btnAdd.PerformClick()
                                  End Sub) _
              .Answer(DialogResult.Yes) _
              .Answer(DialogResult.OK) _
              .On("ConfigDialog", NoteDevicesAndCancel(shown))
        Assert.Equal(-2, Show(driver))
        Assert.Equal(New String() {"DWand/VDruck"}, shown(0))
        ' The second tree equals the first, so the device that could not be read keeps its name
        ' and channels.
        Assert.Equal(shown(0), shown(1))
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg24").Replace("{}", "127.0.0.12"), driver.Messages.Last())
    End Sub
End Class
