''' <summary>
''' Does the host program's part: creates the COM classes of IxviZo and shows their dialogs, then
''' the sensor assignment of one channel (connector 0 of PMX-Wand in the sample device file).
''' Arguments: XML file, block name, debug level, sensor database file.
''' </summary>
Module Host
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Dim ret As Integer
        Dim dialog As Object = CreateObject("IxviZo.ConfigDialog")
        dialog.ShowConfigDialog(0, args(0), args(1), ret, 1, CInt(args(2)))
        Console.WriteLine("ShowConfigDialog: " & ret)

        Dim doConfig As Long
        Dim warning As Object = CreateObject("IxviZo.ConfigWarning")
        warning.ShowWarning(doConfig)
        Console.WriteLine("ShowWarning: " & doConfig)

        Dim device As New IxviZo.Device With {.Name = "PMX-Wand", .IPAddress = "127.0.0.12", .Family = "pmx", .DeviceIndex = 1}
        Dim connector As New IxviZo.Connector With {.Channelname = "Druck", .Connectorindex = 0}
        Dim sensorDB As Seldavik.Api.SensorDB.ISensorDB = New Seldavik.Api.SensorDB.SensorDBManager("de", "Data Source=" & args(3), "System.Data.VistaDB5")
        ret = New IxviZo.ChannelConfig().ShowChannelConfigDialog(device, New List(Of IxviZo.Device) From {device}, connector, sensorDB, True, False, CInt(args(2)))
        Console.WriteLine("ShowChannelConfigDialog: " & ret & If(ret = 0, ", unit " & device.Connectors(0).Sensor.EngineeringUnit, ""))
    End Sub
End Module
