''' <summary>
''' The predicates ConfigDialog hands to Find: which device or connector each one matches for the
''' table row, tree names or device its callers set.
''' </summary>
Public Class PredicateTests
    ''' <summary>
    ''' xUnit builds a new class instance for each Fact, so every test gets a fresh dialog whose
    ''' private fields start unset.
    ''' </summary>
    Private ReadOnly _dialog As New ConfigDialog

    ''' <summary>
    ''' Looks up the private instance predicate by name and calls it with the item as its only
    ''' argument; a misspelt name makes GetMethod return Nothing, so the test fails with an
    ''' exception rather than a false result.
    ''' </summary>
    Private Function Matches(ByVal predicate As String, ByVal item As Object) As Boolean
        Return CBool(GetType(ConfigDialog).GetMethod(predicate, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(_dialog, New Object() {item}))
    End Function

    ''' <summary>
    ''' The value must fit the private field's type, or SetValue throws.
    ''' </summary>
    Private Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(ConfigDialog).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(_dialog, value)
    End Sub

    <Fact>
    Public Sub RowPredicatesMatchSerialNumberChannelNameAndConnectorIndex()
        ' Only row 1 is filled and then made current through intAktRow; columns 1, 5, 6, 7 and 11
        ' carry the channel name, serial number, connector index, IP address and port that the
        ' objects below are compared with.
        _dialog.xtbAusgewSig.RowCount = 2
        _dialog.xtbAusgewSig(1, 1).Value = "Druck"
        _dialog.xtbAusgewSig(5, 1).Value = "PMX0001"
        _dialog.xtbAusgewSig(6, 1).Value = 0
        _dialog.xtbAusgewSig(7, 1).Value = "127.0.0.12"
        _dialog.xtbAusgewSig(11, 1).Value = 55000
        SetField("intAktRow", 1)
        Dim device As New Device With {.SerialNumber = "PMX0001", .IPAddress = "127.0.0.12", .Port = 55000}
        Assert.True(Matches("FindDevice", device))
        Assert.True(Matches("FindDeviceIPAddressPortQuantumX", device))
        ' The same object is reused, so the deleted flag is the only thing that changes between
        ' the two FindDevice checks.
        device.blnIsDeleted = True
        Assert.False(Matches("FindDevice", device))
        Assert.True(Matches("FindDeviceAllowSavedDevice", device))

        ' Connector index 0 equals the row's, so only the name differs from "Druck".
        Dim renamed As New Connector With {.Channelname = "Druck alt", .Connectorindex = 0}
        Assert.False(Matches("FindConnector", renamed))
        Assert.True(Matches("FindConnectorOnly", renamed))
        Assert.False(Matches("FindConnectorDifferentiated", renamed))
        Assert.True(Matches("FindConnectorRemoved", renamed))
        ' Same name as the row, but connector index 3 instead of 0.
        Dim moved As New Connector With {.Channelname = "Druck", .Connectorindex = 3}
        Assert.True(Matches("FindConnectorTermin", moved))
        Assert.False(Matches("FindConnectorDifferentiated", moved))
    End Sub

    <Fact>
    Public Sub DevicePredicatesTellQuantumXBaseFromModuleAndSkipTheDeviceItself()
        Dim added As New Device With {.Name = "QX-Modul", .SerialNumber = "QX0002", .IPAddress = "127.0.0.11", .Port = 5002, .DeviceIndex = 2}
        ' Added and known hold identical values but are separate objects, so
        ' FindDeviceIndexExclusive matching known and rejecting added shows it tells the current
        ' device apart by identity.
        SetField("TAktDevice", added)
        Dim known As New Device With {.Name = "QX-Modul", .SerialNumber = "QX0002", .IPAddress = "127.0.0.11", .Port = 5002, .DeviceIndex = 2}
        Assert.True(Matches("FindDeviceSerialNumberAutoPortFix", known))
        Assert.False(Matches("FindDeviceSerialNumberQuantumXFix", known))
        Assert.True(Matches("FindDeviceNumberIP", known))
        known.IPAddress = "127.0.0.20"
        Assert.False(Matches("FindDeviceNumberIP", known))
        Assert.True(Matches("FindAnySimilarDevice", New Device With {.Name = "other", .IPAddress = "127.0.0.11", .Port = 5002}))
        ' Differs from the previous device only in port, 5001 against the current device's 5002.
        Assert.False(Matches("FindAnySimilarDevice", New Device With {.Name = "other", .IPAddress = "127.0.0.11", .Port = 5001}))
        Assert.True(Matches("FindDeviceIndex", known))
        Assert.True(Matches("FindDeviceIndexExclusive", known))
        Assert.False(Matches("FindDeviceIndexExclusive", added))

        SetField("strAktDev", "QX0002")
        SetField("strAktKonnector", "Dehnung")
        Assert.True(Matches("FindDeviceListname", known))
        Assert.True(Matches("FindConnectorListname", New Connector With {.Channelname = "Dehnung"}))
    End Sub
End Class
