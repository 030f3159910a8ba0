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
    Dim OriginalFilter As Seldavik.Api.Common.Entities.Filters.Filter
    Dim sensorOriginal As Seldavik.Api.SensorDB.Entities.Sensor
    Dim blnOk As Boolean
    Dim wDebugLevel As Integer
    Dim TempDevice As Seldavik.Api.Common.Entities.Device
    Dim TempConnector As Seldavik.Api.Common.Entities.Connectors.AnalogInConnector
    Dim TempEnvironment As Seldavik.Api.Common.DaqEnvironment
    'Für ComboBox:
    Dim cbxNofilterIndex As Integer       'Combobox index der Vorgabemöglichkeit "Kein Filter"
    Dim cbxIIRBesselIndex As Integer      'Combobox index der Vorgabemöglichkeit "IIR Bessel"
    Dim cbxIIRButterworthIndex As Integer 'Combobox index der Vorgabemöglichkeit "IIR Butterworth"
    Dim cbxFIRButterworthIndex As Integer 'Combobox index der Vorgabemöglichkeit "FIR Buttersworth"
    Dim cbxAutofilterIndex As Integer     'Combobox index der Vorgabemöglichkeit "Autofilter"
    DIm cbxFilterSelIndex As Integer      'Combobox index des ausgewählten Filters
    Dim blnRestored As Boolean          'Zur Unterscheidung des Zustandes, wenn das Fenster mittels "Abbrechen" geschlossen wird.
    Private API As New MileTra.Exlib
    Public TempDevices As List(Of Device)

    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    ''' <summary>
    ''' Returns "" when the key has no resource for the current culture, never Nothing.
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
    ''' The resource key is the control name, plus ".ToolTip" for tooltips. Resource values have the
    ''' form "Property;Text", and an entry whose first part differs from txtEigensch is ignored.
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
        ' Only direct children of the form are visited, so controls inside frm1 get no tooltip
        ' here.
        For wControl = 0 To Me.Controls.Count - 1
            Call TexteAktual(Controls.Item(wControl), "ToolTipText")
        Next
    End Sub

    ''' <summary>
    ''' Double-click both empties and hides the error label.
    ''' </summary>
    Private Sub txtError_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtError.DoubleClick
        txtError.Text = ""
        txtError.Visible = False
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpProvider1.HelpNamespace = "ZendaVel.chm"
        Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace, HelpNavigator.TopicId, "200")
    End Sub

    ''' <summary>
    ''' Text that is not in the list leaves SelectedIndex at -1, so the last valid index is put
    ''' back. Setting SelectedIndex raises TextChanged again, but then the index is valid and the
    ''' handler stops there.
    ''' </summary>
    Private Sub cbxFilterFreq_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFilterFreq.TextChanged
        If cbxFilterFreq.SelectedIndex < 0 Then
            cbxFilterFreq.SelectedIndex = cbxFilterSelIndex
        End If
        ' This starts at 0, so item 0 is the fallback until a valid choice is made.
        cbxFilterSelIndex = cbxFilterFreq.SelectedIndex

    End Sub
End Class
