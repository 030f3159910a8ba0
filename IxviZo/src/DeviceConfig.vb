' Shows a modal dialog that takes a device family and an IP address, connects through the Seldavik
' DAQ API to read the device's identity, and hands the result back to the caller.
' ShowDeviceConfigDialog prepares the form and blocks on ShowDialog. The Connect and OK handlers
' both go through ConnectDevice, which fills TInternDevice and sets blnDeviceConnected. The OK
' handler also sets intReturn and closes the form. Only when intReturn is 0 does
' ShowDeviceConfigDialog copy TInternDevice into the caller's device. Dialog texts and tooltips
' come from resources looked up in the culture set at the start.
Imports System.Globalization
Imports Seldavik.Api.SensorDB
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports Seldavik.Api.Common.Entities
Imports Seldavik.Api.QuantumX

Imports Seldavik.Api.Common.Entities.Problems
Imports Seldavik.Api.Common


Public Class DeviceConfig

    'Debug-Funktion Output
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)


    ''' <summary>
    ''' Result code shared between the button handlers and ShowDeviceConfigDialog: 0 accepted, -1 OK
    ''' pressed without a usable connection, -2 cancelled.
    ''' </summary>
    Dim intReturn As Integer
    Dim intNumberOfDevices As Integer
    Dim blnCheckName As Boolean
    ''' <summary>
    ''' Set only by ConnectDevice; while true, the OK handler reuses the last read instead of
    ''' connecting again, even if the IP address was edited since.
    ''' </summary>
    Dim blnDeviceConnected As Boolean
    Private wDebugLevel As Integer
    Private _sensorDBManagerForSeldavikSensorDatabase As ISensorDB
    ''' <summary>
    ''' Rebuilt by each ConnectDevice call; an empty SerialNumber marks a failed read.
    ''' </summary>
    Public TInternDevice As Device

    ''' <summary>
    ''' Used as a set of the names already in the caller's list; the values are always 0.
    ''' </summary>
    Private dictSDeviceNames As New Dictionary(Of String, Integer)
    Private API As New MileTra.Exlib
    Public TempDevices As List(Of Device)
    Public TempDevice As Device
    Public TCaller As ConfigDialog

    Function ShowDeviceConfigDialog(ByRef TDevice As Device, ByRef Devices As List(Of Device), _
                                    ByVal isInput As Boolean, ByVal bIsNew As Boolean, _
                                    ByRef Family As String, ByVal wPDebugLevel As Integer, ByVal isSilent As Boolean) As Integer


        Dim ElemDevice As Device

        wDebugLevel = wPDebugLevel

        ' Resource lookups in MeldungAktual and TexteAktual use this culture, so German texts are
        ' chosen whatever the system setting is.
        Application.CurrentCulture = CultureInfo.CreateSpecificCulture("de-DE")

        intNumberOfDevices = Devices.Count
        txtConnect.Visible = False
        blnDeviceConnected = False

        If TDevice.Name = "" Then
            blnCheckName = True
            ebxIPAddress.Text = TDevice.IPAddress
        Else
            blnCheckName = False

            ebxIPAddress.Text = TDevice.IPAddress
        End If

        cbxFamily.Items.Clear()
        cbxFamily.Items.Add("QuantumX")
        cbxFamily.Items.Add("PMX")
        cbxFamily.Items.Add("MGCplus")

        ' Selected by default; the Family parameter below may override it.
        cbxFamily.SelectedIndex = 0

        If bIsNew Then
            Me.Text = MeldungAktual("Txt1")
            btnOk.Text = MeldungAktual("Txt2")

            btnOk.Width = 70
            btnOk.Left = 164

        Else
            Me.Text = Replace(MeldungAktual("Txt3"), "{}", TDevice.Name)
            btnOk.Text = MeldungAktual("Txt4")

            btnOk.Width = 80
            btnOk.Left = 154

        End If

        ' Family must be lowercase to match a case. An unknown value leaves QuantumX selected, but
        ' the box is still locked.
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

        ' Returns 0 without showing the form or copying anything into TDevice.
        If isSilent Then
            intReturn = 0
            Return intReturn

        End If

        ' Names in Devices must be distinct, because Dictionary.Add throws on a repeated key.
        For Each ElemDevice In Devices
            dictSDeviceNames.Add(ElemDevice.Name, 0)
        Next

        ' The close box counts as cancel.
        intReturn = -2
        ShowDialog()

        ' If the user closes the window after a failed OK attempt, intReturn still holds -1, so
        ' the caller gets -1 rather than -2.
        If intReturn = 0 Then
            TDevice.SerialNumber = TInternDevice.SerialNumber
            TDevice.Family = TInternDevice.Family
            TDevice.IPAddress = TInternDevice.IPAddress
            TDevice.Port = TInternDevice.Port
            TDevice.Name = TInternDevice.Name
            TDevice.FirmwareVersion = TInternDevice.FirmwareVersion
            TDevice.HardwareVersion = TInternDevice.HardwareVersion
            TDevice.Model = TInternDevice.Model
            ' Writes the family back in the same lowercase form that the Select Case above
            ' accepts, e.g. "PMX" becomes "pmx".
            Family = cbxFamily.SelectedItem.ToLower()
        End If

        ShowDeviceConfigDialog = intReturn

    End Function

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click

        intReturn = -2
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        If ebxIPAddress.Text = "" Then
            MsgBox(MeldungAktual("Msg22"))

            Exit Sub
        End If

        ' Stays -1 if the connection fails, so the form stays open with that value.
        intReturn = -1

        Cursor = System.Windows.Forms.Cursors.WaitCursor

        If blnDeviceConnected = False Then

            Call ConnectDevice()

        End If

        If blnDeviceConnected = True Then

            ' A device whose read name matches an existing device is refused. The form stays open,
            ' and blnDeviceConnected stays true, so the next OK skips the reconnect.
            If dictSDeviceNames.ContainsKey(TInternDevice.Name) Then
                Cursor = System.Windows.Forms.Cursors.Default
                MsgBox(MeldungAktual("Msg23"), MsgBoxStyle.Exclamation)

                Exit Sub

            End If

            ' A connection that reported no serial number closes the form with -1.
            If TInternDevice.SerialNumber <> "" Then

                intReturn = 0

            End If

            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Returns the resource string for the key in the current culture, or an empty string when the
    ''' key is missing.
    ''' </summary>
    Private Function MeldungAktual(ByVal txtMeldung As Object)
        Dim objCultureInfo As CultureInfo
        Dim txtTemp As String

        objCultureInfo = Application.CurrentCulture
        MeldungAktual = ""

        txtTemp = My.Resources.ResourceManager.GetString(txtMeldung, objCultureInfo)

        If Not IsNothing(txtTemp) Then

            MeldungAktual = txtTemp

        End If

    End Function


    ''' <summary>
    ''' Expects resource values of the form "Property;Text" under the control's name, with
    ''' ".ToolTip" appended for tooltips. The text is applied only when the first field equals
    ''' txtEigensch, and such a value must contain a semicolon.
    ''' </summary>
    Private Sub TexteAktual(ByVal objDialogObj As Object, ByVal txtEigensch As Object)
        Dim objCultureInfo As CultureInfo
        Dim txtTemp As String
        Dim TextWahl As String()
        Dim ObjText As String

        objCultureInfo = Application.CurrentCulture
        ObjText = objDialogObj.Name

        If txtEigensch = "ToolTipText" Then
            ObjText = ObjText & ".ToolTip"
        End If

        txtTemp = My.Resources.ResourceManager.GetString(ObjText, objCultureInfo)

        If Not IsNothing(txtTemp) Then

            TextWahl = Split(txtTemp, ";")

            Select Case TextWahl(0)

                Case txtEigensch
                    If txtEigensch = "Text" Then
                        objDialogObj.Text = TextWahl(1)
                    ElseIf txtEigensch = "ToolTipText" Then
                        ToolTip1.SetToolTip(objDialogObj, TextWahl(1))
                    End If

            End Select

        End If

    End Sub


    Private Sub DeviceConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Sprachübersetzung der Tooltips
        Dim i As Integer

        ' Only top-level controls are visited; controls nested inside containers get no tooltip.
        For i = 0 To Me.Controls.Count - 1
            Call TexteAktual(Me.Controls(i), "ToolTipText")
        Next
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpProvider1.HelpNamespace = "HBMDIAdem.chm"
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TopicId, "200")

    End Sub

    ''' <summary>
    ''' Lets the user test the address before pressing OK; a successful test means OK will not
    ''' connect again.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        If ebxIPAddress.Text = "" Then
            MsgBox(MeldungAktual("Msg22"))

            Exit Sub
        End If

        Call ConnectDevice()

    End Sub


    Private Sub ConnectDevice()
        Dim seldavikDevice As Seldavik.Api.Common.Entities.Device
        Dim seldavikProblems As New List(Of Seldavik.Api.Common.Entities.Problems.Problem)
        Dim seldavikProblemsTemp As Seldavik.Api.Common.Entities.Problems.Problem
        Dim Seldavik_environment As Seldavik.Api.Common.DaqEnvironment

        Dim IPAddress As String

        txtConnect.Visible = False

        ' A fresh object with an empty serial number, so a failed attempt leaves no data from an
        ' earlier read.
        TInternDevice = New Device
        TInternDevice.SerialNumber = ""

        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Repaints the wait cursor and hidden status label before the blocking connect call.
        Application.DoEvents()

        IPAddress = ebxIPAddress.Text

        ' Each family maps to its own device class and fixed port: QuantumX 5001, PMX 55000,
        ' MGCplus 7.
        Select Case cbxFamily.SelectedIndex
            Case 0
                If wDebugLevel > 3 Then
                    OutputDebugString(String.Format("Lib: Trying to Connect QuantumX at IP {0}", IPAddress))
                End If
                seldavikDevice = New Seldavik.Api.QuantumX.QuantumXDevice(IPAddress, 5001, -1, -1)
            Case 1
                If wDebugLevel > 3 Then
                    OutputDebugString(String.Format("Lib: Trying to Connect Pmx at IP {0}", IPAddress))
                End If
                seldavikDevice = New Seldavik.Api.Pmx.PmxDevice(IPAddress, 55000)
            Case 2
                If wDebugLevel > 3 Then
                    OutputDebugString(String.Format("Lib: Trying to Connect MgcPlus at IP {0}", IPAddress))
                End If
                seldavikDevice = New Seldavik.Api.Mgc.MgcDevice(IPAddress, 7)
        End Select

        Seldavik_environment = Seldavik.Api.Common.DaqEnvironment.GetInstance()

        ' Connect reports success as its result and adds any failures to seldavikProblems.
        If (Seldavik_environment.Connect(seldavikDevice, seldavikProblems) = True) Then
            Trace.WriteLine(String.Format("Lib: Device {0} is connected with {1} connectors.", seldavikDevice.Name, seldavikDevice.Connectors.Count))

            txtConnect.Text = String.Format("Gerät {0} ist verbunden.", seldavikDevice.Name)
            txtConnect.Visible = True

            TInternDevice.SerialNumber = seldavikDevice.SerialNo
            TInternDevice.Family = seldavikDevice.FamilyName.ToLower()
            TInternDevice.IPAddress = IPAddress
            TInternDevice.Port = TryCast(seldavikDevice.ConnectionInfo, Seldavik.Api.Common.Entities.ConnectionInfos.EthernetConnectionInfo).Port
            TInternDevice.Name = seldavikDevice.Name
            TInternDevice.FirmwareVersion = seldavikDevice.FirmwareVersion
            TInternDevice.HardwareVersion = seldavikDevice.HardwareVersion
            TInternDevice.Model = seldavikDevice.Model

            blnDeviceConnected = True

            ' The connection is used only to read identity data and is closed right away.
            Seldavik_environment.Disconnect(seldavikDevice)
        Else
            ' Each problem overwrites the status label, so the last problem's text is shown unless
            ' the matching message below ends the loop first.
            For Each seldavikProblemsTemp In seldavikProblems
                ' This problem still counts as a read and copies the data, but the port is not
                ' copied. The serial number it copies marks the device as connected below.
                If seldavikProblemsTemp.Message = "Communication failed during setting or getting the ConnectionInfo of the device." Then
                    Trace.WriteLine(String.Format("Lib: Device {0} is connected.", seldavikDevice.Name))

                    txtConnect.Text = String.Format("Gerät {0} ist verbunden.", seldavikDevice.Name)
                    txtConnect.Visible = True

                    TInternDevice.SerialNumber = seldavikDevice.SerialNo
                    TInternDevice.Family = seldavikDevice.FamilyName.ToLower()
                    TInternDevice.IPAddress = IPAddress
                    TInternDevice.Name = seldavikDevice.Name
                    TInternDevice.FirmwareVersion = seldavikDevice.FirmwareVersion
                    TInternDevice.HardwareVersion = seldavikDevice.HardwareVersion
                    TInternDevice.Model = seldavikDevice.Model

                    Seldavik_environment.Disconnect(seldavikDevice)

                    Exit For
                End If
                ' InStr returns the match position, which is non-zero and so true when the text
                ' occurs anywhere in the message.
                If InStr(seldavikProblemsTemp.Message, "Failed to connect to") Then
                    txtConnect.Text = MeldungAktual("Txt5")
                    txtConnect.Visible = True

                Else
                    txtConnect.Text = MeldungAktual("Txt6")
                    txtConnect.Visible = True

                End If

                ' Problem messages go to the debugger only above debug level 3, like the connect
                ' traces.
                If wDebugLevel > 3 Then
                    OutputDebugString(String.Format("Lib: Problem: {0}", seldavikProblemsTemp.Message))
                End If

            Next
            ' On this path the connection counts as made only if the special problem above copied
            ' a serial number.
            blnDeviceConnected = (TInternDevice.SerialNumber <> "")
        End If

        ' Resets the cursor for both outcomes; btnOk_Click sets the wait cursor again before
        ' calling here.
        Cursor = System.Windows.Forms.Cursors.Default

    End Sub

End Class
