Public Class FilterConfigTests
    <Fact>
    Public Sub UnreachableDeviceReturnsMinus1WithMsg2()
        Driver.Init()
        Dim device As New Device With {.Name = "PMX-Wand", .IPAddress = "127.0.0.99", .Family = "pmx"}
        Dim connector As New Connector With {.Channelname = "Druck", .Connectorindex = 0}
        ' Starting at 99 shows that the call really overwrote ret.
        Dim ret As Integer = 99
        Dim dialogs As New Driver
        dialogs.Answer(DialogResult.OK).Run(Sub() ret = New FilterConfig().ShowFilterConfigDialog(device, New List(Of Device) From {device}, connector, True, 0))
        Assert.Equal(-1, ret)
        Assert.Equal(Global.IxviZo.My.Resources.ResourceManager.GetString("Msg2"), dialogs.Messages.Single())
        Assert.Null(connector.Sensor.FilterType)
    End Sub
End Class
