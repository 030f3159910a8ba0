Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Seldavik.Api.SensorDB
Imports System.Security.Permissions
Imports System.Runtime.InteropServices


Imports Seldavik.Api.Common    ' Common restricted data
Imports Seldavik.Api.QuantumX  ' QuantumX restricted data
Imports Seldavik.Api.Pmx       ' Pmx restricted data


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
Global.Microsoft.VisualBasic.ComClass(ConfigDialog.ClassId, ConfigDialog.InterfaceId, ConfigDialog.EventsId)> _
Partial Public Class ConfigDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its window handle and controls even when
        ' disposing the component list throws.
        Try
            ' The component list is only touched when called with disposing set to True; on the
            ' finalizer path other managed objects may already be gone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields let Handles clauses bind to these controls; assigning another control to a
    ''' field moves its handlers to the new instance.
    ''' </summary>
    Friend WithEvents txtAusgewSig As System.Windows.Forms.Label
    Friend WithEvents xtbAusgewSig As System.Windows.Forms.DataGridView
    Friend WithEvents txtVerfSig As System.Windows.Forms.Label
    Friend WithEvents treeVerfSig As System.Windows.Forms.TreeView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnAddDevice As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnInListe As System.Windows.Forms.Button
    Friend WithEvents btnAuf As System.Windows.Forms.Button
    Friend WithEvents btnAb As System.Windows.Forms.Button
    Friend WithEvents btnAusListe As System.Windows.Forms.Button
    Friend WithEvents txtError As System.Windows.Forms.Label
    Friend WithEvents txtVersion As System.Windows.Forms.Label
    Friend WithEvents SignalName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents iSignalnamen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnSearchChannel As System.Windows.Forms.Button
    Friend WithEvents DataGridViewDisableButtonColumn1 As DataGridViewDisableButtonColumn
    Friend WithEvents btnConfigDevices As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents InfoIcon As System.Windows.Forms.Button
    Friend WithEvents cbxSaveFilter As System.Windows.Forms.CheckBox
    Friend WithEvents Terminal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents KanalName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents iKanalnamen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Index As DataGridViewDisableButtonColumn
    Friend WithEvents Aktiv As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DeviceName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VariableName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EngineeringUnit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Filtertype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FilterFrequency As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Port As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Family As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Konstanten"
    ''' <summary>
    ''' Explicitly define the GUID of this objet.
    ''' </summary>
    Public Const ClassId As String = "4B995B9E-4E76-471C-AD8D-2D55106B36C1"
    ''' <summary>
    ''' Define the GUID of the object's interface.
    ''' </summary>
    Public Const InterfaceId As String = "F54D6251-FCFD-45B0-A931-1DB6AB89A10D"
    ''' <summary>
    ''' Define the GUID of the object's event interface (which is used to notify the client of events captured in this object).
    ''' </summary>
    Public Const EventsId As String = "54237DDC-3DEA-4BC4-97C6-CE5F9EBF7329"

#End Region

#Region "Variablen"
    'OUTPUT DEBUG
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    'HTMLHELP
    Private Declare Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As IntPtr) As IntPtr
    ''' <summary>
    ''' The same HtmlHelpA export is declared a second time with a String last parameter, so a topic
    ''' name can be passed where HtmlHelp takes a number.
    ''' </summary>
    Private Declare Function HtmlHelpTopic Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWnd As IntPtr, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As String) As IntPtr
    ''' <summary>
    ''' The HTML Help command that opens a single topic, meant as the command argument to
    ''' HtmlHelpTopic.
    ''' </summary>
    Const HH_DISPLAY_TOPIC As Int32 = &H0

    ' Kontextmenü
    Dim mItem1 As ToolStripMenuItem
    Dim mItem2 As ToolStripMenuItem
    Dim mItem3 As ToolStripMenuItem

    ' Objekt zum Aufbau der Verbindung zum ALE3062-4KBF-PCI

    'List of All connected devices
    '------------------------------------------------------------------
    ''' <summary>
    ''' Declared without a type, so this is an Object and every use of it is late-bound.
    ''' </summary>
    Private strXmlPfad
    ' global für  Zustand von SelectOne
    Private blnVerfSigSelAkt
    Private blnAusgewSigSelAkt
    Private lngAktDeakt As Integer
    Dim isInput As Boolean
    Dim wDebugLevel As Integer
    Dim intReturn As Integer

    'File Informations
    Private strXMLFileName As String
    Private strBlockName As String
    Private GpiDllVersion As String

    'Dictionary for TreeView
    '------------------------------------------------------------------

    ' Status von Control, Shift
    Dim blnCtrlSel, blnShift
    ''' <summary>
    ''' These are also Object values, so arithmetic on them is resolved at run time.
    ''' </summary>
    Dim intNodeCurrentIndex
    Dim intNodeLastIndex

    'Fill TreeView with connected devices
    '------------------------------------------------------------------
    Private strSelectedFamily As String

    'Sensordatenbank
    '------------------------------------------------------------------

    Dim seldavikSensorDatabaseFullFilename As String
    Dim SensorDBManager As Seldavik.Api.SensorDB.ISensorDB

    Private strTsdTrenner As String
    Private strDezimalTrenner As String

    Private MultipleChannelNames As String

    'Used to show if device gets deleted, to update list of current saved devices
    Private blnDeviceDeleted As Boolean

#End Region

#Region "Suchfunktionen"
    ' The predicates passed to Find and FindIndex compare with these fields, which their callers
    ' set: the device and channel names from the tree (btnInListe), the table row and the device
    ' being added.
    Private strAktDev As String
    Private strAktKonnector As String
    Private intAktRow As Integer
    Private TAktDevice As Device

    ' Table row intAktRow: 1 channel name, 5 serial number, 6 connector index, 7 IP address, 11 port
    Private Function FindDevice(ByVal d As Device) As Boolean
        Return d.SerialNumber = xtbAusgewSig(5, intAktRow).Value AndAlso Not d.blnIsDeleted
    End Function

    Private Function FindDeviceIPAddressPortQuantumX(ByVal d As Device) As Boolean
        Return d.IPAddress = xtbAusgewSig(7, intAktRow).Value AndAlso d.Port = xtbAusgewSig(11, intAktRow).Value
    End Function

    ' Deleted devices stay in the XML, so the rows of their channels are saved as well.
    Private Function FindDeviceAllowSavedDevice(ByVal d As Device) As Boolean
        Return d.SerialNumber = xtbAusgewSig(5, intAktRow).Value
    End Function

    Private Function FindConnector(ByVal c As Connector) As Boolean
        Return c.Channelname = xtbAusgewSig(1, intAktRow).Value
    End Function

    Private Function FindConnectorOnly(ByVal c As Connector) As Boolean
        Return c.Connectorindex = xtbAusgewSig(6, intAktRow).Value
    End Function

    Private Function FindConnectorDifferentiated(ByVal c As Connector) As Boolean
        Return FindConnector(c) AndAlso FindConnectorOnly(c)
    End Function

    ' The connector that now sits where the row's channel was
    Private Function FindConnectorRemoved(ByVal c As Connector) As Boolean
        Return FindConnectorOnly(c)
    End Function

    Private Function FindConnectorAllowSavedDevice(ByVal c As Connector) As Boolean
        Return FindConnector(c)
    End Function

    Private Function FindConnectorTermin(ByVal c As Connector) As Boolean
        Return FindConnector(c)
    End Function

    ' A device is listed in the tree under its name and in the table under its serial number.
    Private Function FindDeviceListname(ByVal d As Device) As Boolean
        Return d.Name = strAktDev OrElse d.SerialNumber = strAktDev
    End Function

    Private Function FindConnectorListname(ByVal c As Connector) As Boolean
        Return c.Channelname = strAktKonnector
    End Function

    ' Device TAktDevice
    Private Function FindDeviceSerialNumberQuantumX(ByVal d As Device) As Boolean
        Return d.SerialNumber = TAktDevice.SerialNumber
    End Function

    ' A QuantumX base has the fixed port 5001, a module a port above it that the device assigns.
    Private Function FindDeviceSerialNumberQuantumXFix(ByVal d As Device) As Boolean
        Return FindDeviceSerialNumberQuantumX(d) AndAlso d.Port <= 5001
    End Function

    Private Function FindDeviceSerialNumberAutoPortFix(ByVal d As Device) As Boolean
        Return FindDeviceSerialNumberQuantumX(d) AndAlso d.Port > 5001
    End Function

    Private Function FindDeviceNumberIP(ByVal d As Device) As Boolean
        Return FindDeviceSerialNumberQuantumX(d) AndAlso d.IPAddress = TAktDevice.IPAddress
    End Function

    Private Function FindAnySimilarDevice(ByVal d As Device) As Boolean
        Return FindDeviceSerialNumberQuantumX(d) OrElse d.Name = TAktDevice.Name OrElse (d.IPAddress = TAktDevice.IPAddress AndAlso d.Port = TAktDevice.Port)
    End Function

    Private Function FindDeviceIndex(ByVal d As Device) As Boolean
        Return d.DeviceIndex = TAktDevice.DeviceIndex
    End Function

    Private Function FindDeviceIndexExclusive(ByVal d As Device) As Boolean
        Return FindDeviceIndex(d) AndAlso d IsNot TAktDevice
    End Function
#End Region

End Class
