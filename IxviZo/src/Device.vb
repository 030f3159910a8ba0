' Holds one measuring device: its identity fields, its sample rates and a flat list of Connector
' objects, one per usable channel or bus signal. ExtractParameters copies the scalar fields from
' one row of a string table. GetConnectors then asks the API for that device's connector table and
' rates, replaces both lists and turns each row into Connector objects. It maps channel-type and
' filter class names to short codes and expands a CAN row into one Connector per signal. Trace
' output goes through OutputDebugString only when wDebugLevel exceeds 3.
Option Strict Off
Option Explicit On

''' <summary>
''' Option Strict Off lets string columns be assigned straight to numeric members and lets Object
''' values be used in index arithmetic.
''' </summary>
Public Class Device

    Public Name As String
    Public SerialNumber As String
    Public IPAddress As String
    Public Port As Integer
    Public Family As String
    Public Model As String
    Public FirmwareVersion As String
    Public HardwareVersion As String
    ''' <summary>
    ''' Emptied and refilled on each GetConnectors call, so repeated calls do not accumulate
    ''' entries.
    ''' </summary>
    Public Connectors As New List(Of Connector)
    Public SupportedRates As New List(Of Double)
    Public DeviceIndex As Integer
    Public blnAlreadyInXML As Boolean
    Public blnIsDeleted As Boolean

    Private wDebugLevel As Integer = 0

    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

    ''' <summary>
    ''' Row DeviceNr holds columns 0 to 7 in the order name, serial, IP, family, port, firmware,
    ''' hardware, model; Family is stored lower-cased.
    ''' </summary>
    Public Sub ExtractParameters(ByRef astrLDevices As String(,), ByVal DeviceNr As Integer)
        Name = astrLDevices(DeviceNr, 0).Trim
        SerialNumber = astrLDevices(DeviceNr, 1).Trim
        IPAddress = astrLDevices(DeviceNr, 2).Trim
        Family = astrLDevices(DeviceNr, 3).Trim.ToLower
        ' The port text is converted implicitly, so non-numeric text raises InvalidCastException.
        Port = astrLDevices(DeviceNr, 4)
        FirmwareVersion = astrLDevices(DeviceNr, 5).Trim
        HardwareVersion = astrLDevices(DeviceNr, 6).Trim
        Model = astrLDevices(DeviceNr, 7).Trim
    End Sub
    Public Sub GetConnectors(ByVal API As MileTra.Exlib, ByVal DeviceNo As Integer, ByVal blnIsInput As Boolean)
        ' List of Connectors -> Connector
        Dim Connector As Connector
        Dim astrLconnectors As String(,)
        Dim i As Integer
        Dim NrOfConnectors As Integer, NrOfRates As Integer
        Dim AbtastrateArray As Double()

        Dim strToDebug As String
        Connectors.Clear()
        If wDebugLevel > 3 Then
            strToDebug = "Client: Lib: Family - " & Family
            OutputDebugString(strToDebug)
        End If

        'get the connectors of the device
        '------------------------------

        API.GetConnectors(DeviceNo, astrLconnectors, NrOfConnectors, AbtastrateArray, NrOfRates)
        ' The rate array may be longer than the count returned; only the first NrOfRates entries
        ' are kept, so an array of 10 with NrOfRates 3 yields 3 rates. A Nothing array makes Take
        ' throw.
        SupportedRates = AbtastrateArray.Take(NrOfRates).ToList()
        If (NrOfConnectors > 0) Then
            For i = 0 To NrOfConnectors
                Connector = New Connector()

                ' A blank name becomes unit_n or Channel_n with n = i + 1, since + binds before &.
                ' At i = 2 with unit "mV" the name is "mV_3"; with no unit it is "Channel_3".
                If Trim(astrLconnectors(i, 0)) = "" Then
                    If Trim(astrLconnectors(i, 7)) = "" Then
                        astrLconnectors(i, 0) = "Channel_" & i + 1
                    Else 'use engineeringunit
                        astrLconnectors(i, 0) = Trim(astrLconnectors(i, 7)) & "_" & i + 1
                    End If
                End If
                Connector.Channelname = astrLconnectors(i, 0).Trim
                ' A "-1" in column 1 drops the whole row, so it yields no Connector.
                If astrLconnectors(i, 1) <> "-1" Then
                Else
                    Continue For
                End If
                ' Inputs get 1 to 4 and outputs the matching input code plus 100; any other type
                ' string leaves 0.
                Connector.Type = 0
                Select Case (astrLconnectors(i, 2))
                    Case "AnalogInChannel"
                        Connector.Type = 1
                    Case "AnalogOutChannel"
                        Connector.Type = 101
                    Case "DigitalInChannel"
                        Connector.Type = 2
                    Case "DigitalOutChannel"
                        Connector.Type = 102
                    Case "CanInChannel"
                        Connector.Type = 3
                    Case "PmxVirtualChannel"
                        Connector.Type = 4
                End Select

                If wDebugLevel > 3 Then
                    strToDebug = "Client: Lib: lConnector.Type: " & Connector.Type
                    OutputDebugString(strToDebug)
                End If

                ' Non-CAN rows yield at most one Connector from columns 1 to 6, while CAN rows may
                ' yield several.
                If Connector.Type <> 3 Then
                    ' A row whose column 1 is Nothing is skipped.
                    If Not astrLconnectors(i, 1) Is Nothing Then
                        Connector.Sensor.EngineeringUnit = astrLconnectors(i, 1)
                        'Filter
                        If wDebugLevel > 3 Then
                            strToDebug = "Client: Lib: Channelname - " & Connector.Channelname
                            OutputDebugString(strToDebug)
                        End If
                        ' A filter class name outside these five leaves FilterType unchanged.
                        Select Case (astrLconnectors(i, 3))
                            Case "Seldavik.Api.Common.Entities.Filters.NoFilter"
                                Connector.Sensor.FilterType = "NoFilter"
                            Case "Seldavik.Api.Common.Entities.Filters.BesselFilter"
                                Connector.Sensor.FilterType = "Bessel"
                            Case "Seldavik.Api.Common.Entities.Filters.ButterworthFilter"
                                Connector.Sensor.FilterType = "Butterworth"
                            Case "Seldavik.Api.Common.Entities.Filters.ButterworthFirFilter"
                                Connector.Sensor.FilterType = "ButterworthFir"
                            Case "Seldavik.Api.Common.Entities.Filters.LinearPhaseFilter"
                                Connector.Sensor.FilterType = "LinearPhase"
                        End Select
                        Connector.Sensor.FilterFrequency = astrLconnectors(i, 4)
                        Connector.JSONStringConnector = astrLconnectors(i, 5)
                        Connector.Connectorindex = astrLconnectors(i, 6).Trim
                        If wDebugLevel > 3 Then
                            strToDebug = "Client: Lib: 1Connectorindex - " & Connector.Connectorindex
                            OutputDebugString(strToDebug)
                        End If
                        ' Channel connectors carry a single signal, so the index is always 0.
                        Connector.Signalindex = 0

                        Connectors.Add(Connector)
                    Else
                        Continue For
                    End If 'engineeringunit </>""
                Else 'canbus
                    ' CAN rows keep the connector index in column 3 and its JSON in column 4, then
                    ' groups of four columns per signal: name, signal index, unit, channel JSON.
                    ' Signal k uses columns 5+4k to 8+4k, so k = 2 reads columns 13 to 16.
                    Dim KoeffA, KoeffB As Object
                    KoeffB = 0
                    KoeffA = 4
                    'If canbus-property is channel then get connectorindex, connectorname, channelname, signalindex until end of channels
                    Do While astrLconnectors(i, (5 + (KoeffA * KoeffB))) <> ""
                        Dim lConnector As New Connector

                        ' Each signal repeats the row's connector index; non-numeric text makes
                        ' CInt throw.
                        lConnector.Connectorindex = CInt(astrLconnectors(i, 3).Trim)
                        lConnector.Type = 3
                        ' Only the first signal carries the connector JSON, and later signals get
                        ' an empty string.
                        If KoeffB = 0 Then
                            lConnector.JSONStringConnector = astrLconnectors(i, 4).Trim
                        Else
                            lConnector.JSONStringConnector = ""
                        End If

                        lConnector.Channelname = astrLconnectors(i, (5 + (KoeffA * KoeffB))).Trim
                        If wDebugLevel > 3 Then
                            strToDebug = "Client: Lib: Channelname - " & lConnector.Channelname
                            OutputDebugString(strToDebug)
                        End If
                        lConnector.Signalindex = CInt(astrLconnectors(i, (6 + KoeffA * KoeffB)).Trim) 'neu
                        If wDebugLevel > 3 Then
                            strToDebug = "Client: Lib: 2Connectorindex - " & lConnector.Connectorindex
                            OutputDebugString(strToDebug)

                        End If
                        lConnector.Sensor.EngineeringUnit = astrLconnectors(i, (7 + (KoeffA * KoeffB))).Trim
                        If wDebugLevel > 3 Then
                            strToDebug = "Client: Lib: EngineeringUnit - " & lConnector.Sensor.EngineeringUnit
                            OutputDebugString(strToDebug)
                        End If
                        lConnector.JSONStringChannel = astrLconnectors(i, (8 + (KoeffA * KoeffB))).Trim
                        Connectors.Add(lConnector)

                        ' Moves to the next four-column group.
                        KoeffB = KoeffB + 1
                    Loop

                End If


            Next
        End If
    End Sub

End Class
