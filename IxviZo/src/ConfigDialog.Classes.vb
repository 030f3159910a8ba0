' Handles the button clicks of the configuration form and declares plain data classes for
' variables, connectors and their sensor settings. Both action handlers first check
' blnDeviceDeleted and, when it is set, only show the "Disabled" message and return. The device
' button asks for confirmation, then stores 5 in intReturn and closes the form; the refresh button
' calls EditTreeItems and keeps the form open. The data classes hold public fields only and have
' no behavior of their own.
Imports System.Windows.Forms
Imports Seldavik.Api.Common
Imports Seldavik.Api.QuantumX

Partial Public Class ConfigDialog
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Eventhandlers actions"

    Private Sub btnConfigDevices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigDevices.Click
        If blnDeviceDeleted Then
            MsgBox(MeldungAktual("Disabled"), MsgBoxStyle.OkOnly, "")
            Exit Sub
        End If
        ' intReturn is set before Close, so it already holds 5 when the form closes; answering No
        ' leaves the form open and intReturn untouched here.
        If MsgBox(MeldungAktual("Msg21"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
            intReturn = 5
            Me.Close()
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        If blnDeviceDeleted Then
            ' This MsgBox gets only a prompt, so it shows the default OK button and the
            ' application title.
            MsgBox(MeldungAktual("Disabled"))
            Exit Sub
        End If
        EditTreeItems()
    End Sub


    Private Sub txtVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVersion.Click
    End Sub

    Private Sub InfoIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoIcon.Click
    End Sub

    Private Sub txtError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtError.Click
    End Sub
#End Region



End Class

#Region "Klassendeklarationen"
''' <summary>
''' Index is a UInteger and cannot be negative, unlike SubIndex; unset strings stay Nothing.
''' </summary>
Public Class Variable
    Public Terminal As Integer
    Public Index As UInteger
    Public SubIndex As Integer
    Public Name As String
    Public SignalName As String
    Public VUnit As String
    Public DeviceIndex As Integer
    Public DeviceName As String
    Public DataType As String
    Public LittleEndian As Boolean
    Public Active As Boolean
End Class

Public Class SELDAVIKSensor
    Public EngineeringUnit As String
    Public FilterType As String
    ''' <summary>
    ''' The filter frequency is kept as a String, not as a number.
    ''' </summary>
    Public FilterFrequency As String
    Public UseAutofilter As Boolean
End Class

Public Class Connector
    Public Type As Integer 'Extension / Amplifier / Weather-Station / CT
    Public Channelname As String
    Public Signalname As String
    Public Devicename As String
    Public Deviceindex As Integer
    Public Connectorindex As Integer
    Public Signalindex As Integer
    Public Terminal As Integer
    Public blnUsed As Boolean = False
    Public UsedBy As String
    Public Active As Boolean
    ''' <summary>
    ''' Each Connector gets its own SELDAVIKSensor, so Sensor is not Nothing after construction and
    ''' connectors never share sensor settings.
    ''' </summary>
    Public Sensor As New SELDAVIKSensor
    Public JSONStringConnector As String
    Public JSONStringChannel As String
End Class

''' <summary>
''' Connector.Type values of CAN connectors.
''' </summary>
Public Class HBMCANFavorite
    ''' <summary>
    ''' The values are explicit and not contiguous (2, 3, 101, 102), so comparing them with the
    ''' Integer Connector.Type needs a cast.
    ''' </summary>
    Public Enum ConnectorTypes
        CanSensor = 2
        CanBridge = 3
        CanModule = 101
        CanletInSensor = 102
    End Enum
End Class
#End Region
