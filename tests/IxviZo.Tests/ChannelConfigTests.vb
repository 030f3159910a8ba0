Imports Mono.Data.Sqlite

''' <summary>
''' ChannelConfig as the host shows it: a sensor database file and a channel of the sample devices.
''' </summary>
Public Class ChannelConfigTests
    Implements IDisposable

    ''' <summary>
    ''' Tests ChannelConfig.ShowChannelConfigDialog against a throwaway sensor database that the
    ''' constructor builds from SensorDatabase.sql in a unique temp file and Dispose deletes after
    ''' each test. Show prepares a pmx device with one connector and runs the dialog through a
    ''' Driver. Assign returns the form handler given to Driver.On, which walks the sensor tree,
    ''' picks a sensor, presses the assign button and closes the dialog. The tests check the
    ''' dialog's return code (0, -1 or -2 here), the error text shown and the unit the API then
    ''' reports.
    ''' </summary>
    Private ReadOnly _database As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vdb5")

    Public Sub New()
        Driver.Init()
        Using connection As New SqliteConnection("Data Source=" & _database)
            connection.Open()
            Using command As New SqliteCommand(IO.File.ReadAllText(Driver.Folder("SensorDatabase.sql")), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections can keep the database file open, so the pools are cleared before the
        ' file is deleted.
        SqliteConnection.ClearAllPools()
        IO.File.Delete(_database)
    End Sub

    ''' <summary>
    ''' Shows the dialog for connector 0 (Druck, bar) or 1 (Ventil, an output) of PMX-Wand, or of a device at ip.
    ''' </summary>
    Private Function Show(ByVal driver As Driver, ByVal device As Device, Optional ByVal ip As String = "127.0.0.12", Optional ByVal index As Integer = 0) As Integer
        device.Name = "PMX-Wand"
        device.IPAddress = ip
        device.Family = "pmx"
        device.DeviceIndex = 1
        ' Index 0 gives channel Druck at connector index 0, and index 1 gives Ventil at connector
        ' index 1.
        Dim connector As New Connector With {.Channelname = {"Druck", "Ventil"}(index), .Connectorindex = index}
        Dim sensorDB As Seldavik.Api.SensorDB.ISensorDB = New Seldavik.Api.SensorDB.SensorDBManager("de", "Data Source=" & _database, "System.Data.VistaDB5")
        ' The start value 99 is one no test expects, so it fails any assertion if the dialog never
        ' sets ret.
        Dim ret As Integer = 99
        driver.Run(Sub() ret = New ChannelConfig().ShowChannelConfigDialog(device, New List(Of Device) From {device}, connector, sensorDB, True, False, 0))
        Return ret
    End Function

    ''' <summary>
    ''' Notes the sensor tree, selects the sensor, presses the assign button, notes the error shown
    ''' ("" for none), then closes with Ok (True), Abbrechen (False) or the close box (Nothing).
    ''' </summary>
    Private Shared Function Assign(ByVal sensor As String, ByVal ok As Boolean?, ByVal tree As List(Of String), Optional ByVal before As Action = Nothing) As Action(Of Form)
        Return Sub(f)
                   Dim view As TreeView = CType(Driver.Field(f, "_SeldavikSensorDatabaseTv"), TreeView)
                   view.ExpandAll()
                   Dim nodes As New List(Of TreeNode)
                   ' walk is declared as Nothing first so the lambda can call itself. It records
                   ' nodes depth-first, and each level adds one space to the line, as in "
                   ' Temperatur".
                   Dim walk As Action(Of TreeNode) = Nothing
                   walk = Sub(n)
                              nodes.Add(n)
                              For Each child As TreeNode In n.Nodes
                                  walk(child)
                              Next
                          End Sub
                   walk(view.Nodes(0))
                   tree.AddRange(nodes.Select(Function(n) New String(" "c, n.Level) & n.Text))
                   view.SelectedNode = nodes.First(Function(n) n.Text = sensor)
                   Dim dialog As ChannelConfig = CType(f, ChannelConfig)
                   If before IsNot Nothing Then before()
                   dialog.btnInListe.PerformClick()
                   tree.Add(If(dialog.txtError.Visible, dialog.txtError.Text, ""))
                   ' ok Nothing uses the close box, True presses Ok and False presses Abbrechen.
                   If Not ok.HasValue Then f.Close() Else If ok Then dialog.btnOk.PerformClick() Else dialog.btnAbbrechen.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub AssignedSensorReachesTheDeviceAndAbbrechenPutsTheOriginalBack()
        Dim tree As New List(Of String)
        Dim device As New Device
        Assert.Equal(-2, Show(New Driver().On("ChannelConfig", Assign("Thermoelement Typ K", False, tree)), device))
        ' The final "" entry means no error text was visible after assigning.
        Assert.Equal(New String() {"SELDAVIK Sensordatabase", " Sensoren", "  Kraftaufnehmer", "   Kraft 5 kN", "   Kraft 50 kN", "  Temperatur", "   Thermoelement Typ K", ""}, tree)

        Dim api As New MileTra.Exlib
        api.Init(1.0E+07)
        Dim unit As String = Nothing
        ' A separate API instance reads connector 0's unit. "bar" shows that cancelling left the
        ' original sensor in place.
        api.ConnectDevice("127.0.0.12", "pmx", 1, 0)
        api.GetUnit(1, 0, unit, 0, 0)
        Assert.Equal("bar", unit)

        ' The close box puts the original back as well.
        Assert.Equal(-2, Show(New Driver().On("ChannelConfig", Assign("Thermoelement Typ K", Nothing, New List(Of String))), device))
        ' The test reconnects before each later read, as it did after the first dialog.
        api.DisConnectDevice(1)
        api.ConnectDevice("127.0.0.12", "pmx", 1, 0)
        api.GetUnit(1, 0, unit, 0, 0)
        Assert.Equal("bar", unit)

        Assert.Equal(0, Show(New Driver().On("ChannelConfig", Assign("Kraft 50 kN", True, New List(Of String))), device))
        Assert.Equal("kN", device.Connectors(0).Sensor.EngineeringUnit)
        api.DisConnectDevice(1)
        api.ConnectDevice("127.0.0.12", "pmx", 1, 0)
        api.GetUnit(1, 0, unit, 0, 0)
        Assert.Equal("kN", unit)
    End Sub

    <Fact>
    Public Sub AnAssignmentThatFailsShowsItsError()
        Dim shown As New List(Of String)
        ' Assigning a force sensor to connector 1, the output, must show some error text.
        Assert.Equal(-2, Show(New Driver().On("ChannelConfig", Assign("Kraft 50 kN", False, shown)), New Device, index:=1))
        Assert.NotEqual("", shown.Last())
        Dim driver As New Driver
        ' Offline runs after the sensor is selected and before the assign click, so the error
        ' comes from the lost connection.
        Assert.Equal(-2, Show(driver.On("ChannelConfig", Assign("Kraft 50 kN", False, shown, Sub() driver.Offline("127.0.0.12"))), New Device))
        Assert.Equal("Failed to connect to 127.0.0.12", shown.Last())
    End Sub

    <Fact>
    Public Sub UnreachableDeviceReturnsMinus1WithMsg2()
        Dim driver As New Driver
        driver.Answer(DialogResult.OK)
        Assert.Equal(-1, Show(driver, New Device, "127.0.0.99"))
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg2"), driver.Messages.Single())
    End Sub
End Class
