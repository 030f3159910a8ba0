' Lets the user pick the filter of one analog input connector on a measuring device and writes
' that choice to the hardware. ShowFilterConfigDialog opens its own connection for the device
' family, reads the first signal's current filter and Autofilter flag, preselects them in cbxType
' and cbxFilterFreq, then shows the form modally. cbxType_SelectedIndexChanged fills the frequency
' list from the filters the device supports. btnOk_Click sends the choice with AssignChannel and
' copies it into the caller's connector sensor, while btnAbbrechen_Click writes the saved original
' back if Ok had already sent something. The connection is closed once the form closes, and
' intReturn carries the outcome back.
Imports Seldavik.Api.SensorDB
Imports System.Collections.Generic
Imports Seldavik.Api
Imports Seldavik.Api.Common
Imports System.Linq
Imports Seldavik.Api.Common.Entities.Devices
Imports Seldavik.Api.Common.Entities
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms.Control

Partial Public Class FilterConfig
    Dim intReturn As Integer
    Dim intNumberOfDevices As Integer
    Dim blnCheckName As Boolean
    Dim TCDevice As Device
    Dim TCConnector As Connector
    ''' <summary>
    ''' Filter read from the device before the form opens; btnAbbrechen_Click writes it back
    ''' together with blnOriginalAutofilter.
    ''' </summary>
    Dim OriginalFilter As Seldavik.Api.Common.Entities.Filters.Filter
    Dim sensorOriginal As Seldavik.Api.SensorDB.Entities.Sensor
    ''' <summary>
    ''' Set once Ok has sent a choice to the device, even when the device then reports an error; it
    ''' tells Abbrechen that a restore is needed.
    ''' </summary>
    Dim blnOk As Boolean
    Dim wDebugLevel As Integer
    ''' <summary>
    ''' Device object for this dialog's own connection, separate from the caller's TCDevice;
    ''' TempConnector is its analog input connector.
    ''' </summary>
    Dim TempDevice As Seldavik.Api.Common.Entities.Device
    Dim TempConnector As Seldavik.Api.Common.Entities.Connectors.AnalogInConnector
    Dim TempEnvironment As Seldavik.Api.Common.DaqEnvironment
    'Für ComboBox:
    Dim cbxNofilterIndex As Integer       'Combobox index der Vorgabemöglichkeit "Kein Filter"
    ''' <summary>
    ''' The five indexes are the return values of Items.Add in ShowFilterConfigDialog, so they
    ''' follow the order of adding; FilterOfType maps them back to filter classes.
    ''' </summary>
    Dim cbxIIRBesselIndex As Integer      'Combobox index der Vorgabemöglichkeit "IIR Bessel"
    Dim cbxIIRButterworthIndex As Integer 'Combobox index der Vorgabemöglichkeit "IIR Butterworth"
    Dim cbxFIRButterworthIndex As Integer 'Combobox index der Vorgabemöglichkeit "FIR Buttersworth"
    Dim cbxAutofilterIndex As Integer     'Combobox index der Vorgabemöglichkeit "Autofilter"
    ''' <summary>
    ''' Holds the last valid index so cbxFilterFreq_TextChanged can return to it; it is reset to 0
    ''' whenever the list is refilled.
    ''' </summary>
    DIm cbxFilterSelIndex As Integer      'Combobox index des ausgewählten Filters
    Dim blnRestored As Boolean          'Zur Unterscheidung des Zustandes, wenn das Fenster mittels "Abbrechen" geschlossen wird.
    Private API As New MileTra.Exlib
    Public TempDevices As List(Of Device)

    Dim blnOriginalAutofilter As Boolean

    ''' <summary>
    ''' Used here only to send the library's problem messages to an attached debugger when
    ''' wDebugLevel is above 3.
    ''' </summary>
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

    ''' <summary>
    ''' Shows the filter of the connector's first signal as the device has it and lets the user
    ''' choose another. Returns 0 after Ok, with FilterType, FilterFrequency and UseAutofilter of
    ''' TConnector.Sensor set; -2 after Abbrechen; -1 if the device can't be reached.
    ''' </summary>
    Public Function ShowFilterConfigDialog(ByRef TDevice As Device, ByVal Devices As List(Of Device), ByRef TConnector As Connector, ByVal isInput As Boolean, ByVal wPDebugLevel As Integer) As Integer
        Dim problems As New List(Of Seldavik.Api.Common.Entities.Problems.Problem)
        TCDevice = TDevice
        TCConnector = TConnector
        TempDevices = Devices
        wDebugLevel = wPDebugLevel
        ' Stays -2 unless Ok succeeds, so any other way of closing the form reports a cancel.
        intReturn = -2
        blnOk = False
        blnRestored = False
        txtError.Visible = False
        Me.Text = "Filter: " & TConnector.Channelname & " (" & TDevice.Name & ")"

        ' A new device object of the family's class is built from the IP address instead of using
        ' TDevice, so the dialog reaches the hardware over its own connection; mgcplus and pmx use
        ' fixed ports, the others the device's own port.
        If TDevice.Family = "mgcplus" Then
            TempDevice = New Seldavik.Api.Mgc.MgcDevice(TDevice.IPAddress, 7)
        ElseIf TDevice.Family = "pmx" Then
            TempDevice = New Seldavik.Api.Pmx.PmxDevice(TDevice.IPAddress, 55000)
        Else
            TempDevice = New Seldavik.Api.QuantumX.QuantumXDevice(TDevice.IPAddress, TDevice.Port, -1, -1)
        End If
        TempEnvironment = Seldavik.Api.Common.DaqEnvironment.GetInstance()
        ' On failure the problems are only logged; the user sees the Msg2 text and nothing is
        ' changed.
        If Not TempEnvironment.Connect(TempDevice, problems) Then
            For Each problem As Seldavik.Api.Common.Entities.Problems.Problem In problems
                If wDebugLevel > 3 Then OutputDebugString(String.Format("Lib: Problem: {0}", problem.Message))
            Next
            MsgBox(MeldungAktual("Msg2"), MsgBoxStyle.Exclamation, "")
            Return -1
        End If
        ' TryCast yields Nothing when the connector at that index isn't an analog input; this is
        ' handled like a failed connection, but only after disconnecting.
        TempConnector = TryCast(TempDevice.Connectors(TConnector.Connectorindex), Seldavik.Api.Common.Entities.Connectors.AnalogInConnector)
        If IsNothing(TempConnector) Then
            TempEnvironment.Disconnect(TempDevice)
            MsgBox(MeldungAktual("Msg2"), MsgBoxStyle.Exclamation, "")
            Return -1
        End If
        ' Only channel 0, signal 0 is read and later written; other channels of the connector are
        ' left alone.
        OriginalFilter = TempConnector.Channels(0).Signals(0).Filter
        blnOriginalAutofilter = TempConnector.Channels(0).Signals(0).AutoFilter

        cbxType.Items.Clear()
        cbxNofilterIndex = cbxType.Items.Add("Kein Filter")
        cbxIIRBesselIndex = cbxType.Items.Add("IIR Bessel")
        cbxIIRButterworthIndex = cbxType.Items.Add("IIR Butterworth")
        cbxFIRButterworthIndex = cbxType.Items.Add("FIR Butterworth")
        cbxAutofilterIndex = cbxType.Items.Add("Autofilter")
        ' Autofilter takes precedence over the filter's class. Setting SelectedIndex raises
        ' cbxType_SelectedIndexChanged, which fills cbxFilterFreq before the frequency is looked
        ' up below. A filter class not listed here leaves cbxType at -1 and the frequency list
        ' empty.
        If blnOriginalAutofilter Then
            cbxType.SelectedIndex = cbxAutofilterIndex
        ElseIf TypeOf OriginalFilter Is Seldavik.Api.Common.Entities.Filters.BesselFilter Then
            cbxType.SelectedIndex = cbxIIRBesselIndex
        ElseIf TypeOf OriginalFilter Is Seldavik.Api.Common.Entities.Filters.ButterworthFilter Then
            cbxType.SelectedIndex = cbxIIRButterworthIndex
        ElseIf TypeOf OriginalFilter Is Seldavik.Api.Common.Entities.Filters.ButterworthFirFilter Then
            cbxType.SelectedIndex = cbxFIRButterworthIndex
        ElseIf TypeOf OriginalFilter Is Seldavik.Api.Common.Entities.Filters.NoFilter Then
            cbxType.SelectedIndex = cbxNofilterIndex
        End If
        If Not IsNothing(OriginalFilter) Then
            ' The frequency is formatted the same way as the list entries so IndexOf can match
            ' them: a Bessel filter at 12.5 becomes "12.5" and selects that entry, while a
            ' frequency the list lacks gives -1 and no selection.
            cbxFilterFreq.SelectedIndex = cbxFilterFreq.Items.IndexOf(OriginalFilter.CutOffFrequency.ToString("0.###", Globalization.CultureInfo.InvariantCulture))
        End If

        ' Blocks until Ok or Abbrechen calls Close or the user closes the form.
        Me.ShowDialog()
        TempEnvironment.Disconnect(TempDevice)
        Return intReturn
    End Function

    ''' <summary>
    ''' The filter class of a cbxType entry; Nothing for Autofilter.
    ''' </summary>
    Private Function FilterOfType(ByVal intIndex As Integer) As Seldavik.Api.Common.Entities.Filters.Filter
        ' Select Case compares against the indexes stored when the list was filled; the Autofilter
        ' index and -1 fall through to Nothing.
        Select Case intIndex
            Case cbxIIRBesselIndex
                Return New Seldavik.Api.Common.Entities.Filters.BesselFilter
            Case cbxIIRButterworthIndex
                Return New Seldavik.Api.Common.Entities.Filters.ButterworthFilter
            Case cbxFIRButterworthIndex
                Return New Seldavik.Api.Common.Entities.Filters.ButterworthFirFilter
            Case cbxNofilterIndex
                Return New Seldavik.Api.Common.Entities.Filters.NoFilter
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the frequencies the device offers for the chosen type; none for Kein Filter and
    ''' Autofilter.
    ''' </summary>
    Private Sub cbxType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxType.SelectedIndexChanged
        Dim filterType As Seldavik.Api.Common.Entities.Filters.Filter = FilterOfType(cbxType.SelectedIndex)
        cbxFilterFreq.Items.Clear()
        cbxFilterSelIndex = 0
        ' Kein Filter gets a NoFilter instance but no frequencies, so both it and Autofilter leave
        ' the list empty and disabled.
        If Not IsNothing(filterType) AndAlso cbxType.SelectedIndex <> cbxNofilterIndex Then
            For Each filter As Seldavik.Api.Common.Entities.Filters.Filter In TempDevice.GetSupportedFilters(TempConnector.Channels(0).Signals(0))
                ' Only an exact runtime type match is listed. The text uses invariant culture so
                ' btnOk_Click can parse it back with the same culture.
                If filter.GetType() Is filterType.GetType() Then cbxFilterFreq.Items.Add(filter.CutOffFrequency.ToString("0.###", Globalization.CultureInfo.InvariantCulture))
            Next
        End If
        cbxFilterFreq.Enabled = cbxFilterFreq.Items.Count > 0
        If cbxFilterFreq.Enabled Then cbxFilterFreq.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Applies the chosen filter to the device and hands it to the connector in the forms
    ''' ConfigDialog reads, the frequency in the current culture. A problem of the device keeps
    ''' the dialog open. With no entry chosen (a filter type the list lacks, or typed text) Ok
    ''' changes nothing, as Abbrechen.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim problems As List(Of Seldavik.Api.Common.Entities.Problems.Problem) = Nothing
        ' Having no type chosen is handled the same way as Abbrechen.
        If cbxType.SelectedIndex < 0 Then
            btnAbbrechen_Click(sender, e)
            Exit Sub
        End If
        Dim signal As Seldavik.Api.Common.Entities.Signals.Signal = TempConnector.Channels(0).Signals(0)
        Dim filter As Seldavik.Api.Common.Entities.Filters.Filter = FilterOfType(cbxType.SelectedIndex)
        ' AutoFilter is on exactly when the Autofilter entry was chosen; in that case
        ' signal.Filter keeps its current value.
        signal.AutoFilter = IsNothing(filter)
        If Not IsNothing(filter) Then
            ' Without a selected frequency, the new filter keeps whatever cutoff its constructor
            ' gives.
            If cbxFilterFreq.SelectedIndex >= 0 Then filter.CutOffFrequency = Decimal.Parse(cbxFilterFreq.Text, Globalization.CultureInfo.InvariantCulture)
            signal.Filter = filter
        End If
        blnOk = True
        ' blnOk is set before this call, so if the device rejects the channel and the user then
        ' cancels, Abbrechen still restores the original.
        TempDevice.AssignChannel(TempConnector.Channels(0), problems)
        If Seldavik.Api.Common.Entities.Problems.ProblemExtensions.HasError(problems) Then
            ' Only the first problem's message is shown, and the form stays open for another try;
            ' double-clicking the text hides it.
            txtError.Text = "Fehler: " & problems(0).Message
            txtError.Visible = True
            Exit Sub
        End If

        If IsNothing(filter) Then
            TCConnector.Sensor.FilterType = "Autofilter"
            TCConnector.Sensor.FilterFrequency = ""
        Else
            ' The type name comes from the class name: BesselFilter becomes "Bessel",
            ' ButterworthFilter becomes "Butterworth" and ButterworthFirFilter becomes
            ' "ButterworthFir"; NoFilter is kept whole as "NoFilter".
            TCConnector.Sensor.FilterType = If(TypeOf filter Is Seldavik.Api.Common.Entities.Filters.NoFilter, "NoFilter", filter.GetType().Name.Replace("Filter", ""))
            ' No culture is passed here, so the current culture applies: 12.5 becomes "12,5" under
            ' German settings, unlike the invariant text in the list.
            TCConnector.Sensor.FilterFrequency = If(TypeOf filter Is Seldavik.Api.Common.Entities.Filters.NoFilter, "", filter.CutOffFrequency.ToString("0.###"))
        End If
        TCConnector.Sensor.UseAutofilter = IsNothing(filter)
        intReturn = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' Puts the original filter back if Ok already handed a choice to the device.
    ''' </summary>
    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        Dim problems As List(Of Seldavik.Api.Common.Entities.Problems.Problem) = Nothing
        ' Restores only when something was sent and has not yet been restored, so a second
        ' Abbrechen doesn't write to the device again.
        If blnOk AndAlso Not blnRestored Then
            TempConnector.Channels(0).Signals(0).Filter = OriginalFilter
            TempConnector.Channels(0).Signals(0).AutoFilter = blnOriginalAutofilter
            TempDevice.AssignChannel(TempConnector.Channels(0), problems)
            blnRestored = True
        End If
        intReturn = -2
        Me.Close()
    End Sub
    ''' <summary>
    ''' Looks up a message by resource key in the application's current culture and returns "" when
    ''' the key is missing.
    ''' </summary>
    Private Function MeldungAktual(ByVal txtMeldung) As Object
        Dim txtAktMsg As String
        Dim AktCulture As Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture
        MeldungAktual = ""
        txtAktMsg = My.Resources.ResourceManager.GetString(txtMeldung, AktCulture)
        If Not IsNothing(txtAktMsg) Then
            MeldungAktual = txtAktMsg
        End If
    End Function
    ''' <summary>
    ''' Resource values take the form "Property;Text", keyed by control name with ".ToolTip"
    ''' appended for tooltips; for example, key "btnOk.ToolTip" holding "ToolTipText;Übernehmen"
    ''' sets that tooltip. Values whose first part names another property are ignored.
    ''' </summary>
    Private Sub TexteAktual(ByVal objDialogObj, ByVal txtEigensch)
        Dim txtAktMeldung As String
        Dim txtResStrings() As String
        Dim AktCulture As Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture
        Dim KeyString As String = objDialogObj.Name
        If txtEigensch = "ToolTipText" Then
            KeyString = KeyString & ".ToolTip"
        End If
        txtAktMeldung = My.Resources.ResourceManager.GetString(KeyString, AktCulture)
        If Not IsNothing(txtAktMeldung) Then
            txtResStrings = Split(txtAktMeldung, ";")
            Select Case txtResStrings(0)
                Case txtEigensch
                    If txtEigensch = "Text" Then
                        objDialogObj.Text = txtResStrings(1)
                    ElseIf txtEigensch = "ToolTipText" Then
                        ToolTip1.SetToolTip(objDialogObj, txtResStrings(1))
                    End If
                Case Else
            End Select
        End If
    End Sub
    Private Sub FilterConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Textfelder anpassen (Text aus Ressource)
        Dim wControl As Integer
        ' Only the form's direct child controls are visited, and only their tooltips are taken
        ' from resources.
        For wControl = 0 To Me.Controls.Count - 1
            Call TexteAktual(Controls.Item(wControl), "ToolTipText")
        Next
    End Sub

    Private Sub txtError_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtError.DoubleClick
        txtError.Text = ""
        txtError.Visible = False
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpProvider1.HelpNamespace = "ZendaVel.chm"
        ' Opens the help file named in HelpNamespace at a fixed topic id.
        Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TopicId, "200")
    End Sub

    Private Sub cbxFilterFreq_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFilterFreq.TextChanged
        ' Typing text that matches no entry drops SelectedIndex to -1; this snaps back to the last
        ' valid entry so Ok parses a listed value.
        If cbxFilterFreq.SelectedIndex < 0 Then
            cbxFilterFreq.SelectedIndex = cbxFilterSelIndex
        End If
        cbxFilterSelIndex = cbxFilterFreq.SelectedIndex

    End Sub
End Class
