' Modal dialog, exposed to COM, that asks whether configuration should run and reports the answer
' as 1 or 0. A caller invokes ShowWarning, which presets the answer to 1, shows the form modally
' and copies the shared field back through its ByRef argument once the form closes. The Yes and No
' handlers overwrite that field before closing. On Load, each top-level control's caption is
' replaced from the resource table for the current UI culture, keyed by the control's name.
<Global.Microsoft.VisualBasic.ComClass(ConfigWarning.ClassId, ConfigWarning.InterfaceId, ConfigWarning.EventsId)> _
Partial Public Class ConfigWarning
    Inherits System.Windows.Forms.Form


#Region "Automatisch generierter GUID-Code "

    ''' <summary>
    ''' The ComClass attribute takes these. Changing either one alters the COM identity that
    ''' registered clients look up.
    ''' </summary>
    Public Const ClassId As String = "48263322-9A89-4F04-BE44-4903A7C3B17A"
    Public Const InterfaceId As String = "03445A0F-07EF-4926-8FDD-6D7DEBC83AB8"
    Public Const EventsId As String = "E03572B8-A03A-41AA-AD8A-1AABE9DFD2E9"

#End Region
    ''' <summary>
    ''' Answer shared between ShowWarning and the button handlers: 1 means configure, 0 means do
    ''' not.
    ''' </summary>
    Dim intDoConfig As Long
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    '


    '--- Interface Sub's and Function's ---
    Public Sub ShowWarning(ByRef blnDoConfigP As Long)
        ' Preset to 1, so closing the dialog without Yes or No, for example from the title bar,
        ' still reports 1.
        intDoConfig = 1
        Me.ShowDialog()
        ' Runs only after ShowDialog returns, so it picks up whatever the clicked button stored.
        blnDoConfigP = intDoConfig
    End Sub
    '--------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    '--------------------------------------------------------------------------------
    Private Sub WarningDialog_Initialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Integer
        ' Only direct children of the form are visited; controls nested inside containers keep
        ' their designer text.
        For I = 0 To Controls.Count - 1
            TexteAktual(Controls.Item(I), "Text")
            TexteAktual(Controls.Item(I), "ToolTipText")
        Next
        Me.Refresh()
    End Sub
    '--------------------------------------------------------------------------------
    Private Function MeldungAktual(ByVal txtMeldung As Object) As Object
        Dim CultureInfo As System.Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture
        MeldungAktual = ""
        Dim strInfo As String
        strInfo = My.Resources.ResourceManager.GetString(CStr(txtMeldung), CultureInfo)
        ' An empty string, not Nothing, is returned when neither the culture nor its fallbacks has
        ' the key.
        If Not IsNothing(strInfo) Then MeldungAktual = strInfo
    End Function
    '---------------------------------------------------------------------------------
    Private Sub TexteAktual(ByVal objDialogObj As Object, ByVal txtEigensch As Object)
        Dim CultureInfo As System.Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture
        ' The key is the control's name, with ".ToolTip" appended for tool tips; a control named
        ' btnYes is looked up as btnYes and btnYes.ToolTip.
        Dim res As String = CStr(objDialogObj.Name)
        If txtEigensch = "ToolTipText" Then res = res & ".ToolTip"
        Dim strInfo As String = My.Resources.ResourceManager.GetString(res, CultureInfo)
        If Not IsNothing(strInfo) Then
            ' Entries have the form property;text, such as "Text;Yes", so a found value needs a
            ' semicolon for txtSplit(1) to exist; the text is applied only when the first part
            ' equals the requested property.
            Dim txtSplit() As String = Split(strInfo, ";")
            Select Case txtSplit(0)
                Case = txtEigensch
                    If txtEigensch = "Text" Then
                        objDialogObj.Text = txtSplit(1)
                    ElseIf txtEigensch = "ToolTipText" Then
                    End If
            End Select
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ConfigWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim I As Integer
        ' Handles the same Load event as WarningDialog_Initialize and applies the Text lookup to
        ' each top-level control.
        For I = 0 To Me.Controls.Count - 1
            TexteAktual(Controls.Item(I), "Text")
        Next
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        intDoConfig = 1
        ' Closing after setting the field lets ShowDialog return to ShowWarning with this answer.
        Me.Close()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        intDoConfig = 0
        Me.Close()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim CultureInfo As System.Globalization.CultureInfo = System.Windows.Forms.Application.CurrentCulture
        MsgBox(My.Resources.ResourceManager.GetString("txtInfo01", CultureInfo), MsgBoxStyle.OkOnly, "SELDAVIK")
    End Sub
End Class
