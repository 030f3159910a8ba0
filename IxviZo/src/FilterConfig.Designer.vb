<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterConfig
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnHelp = New System.Windows.Forms.Button
        Me.txtError = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.txtFreq = New System.Windows.Forms.Label
        Me.txtType = New System.Windows.Forms.Label
        Me.cbxType = New System.Windows.Forms.ComboBox
        Me.cbxFilterFreq = New System.Windows.Forms.ComboBox
        Me.DlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.frm1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnHelp.FlatAppearance.BorderSize = 0
        Me.btnHelp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnHelp.Location = New System.Drawing.Point(320, 227)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(70, 26)
        Me.btnHelp.TabIndex = 73
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'txtError
        '
        Me.txtError.AutoSize = True
        Me.txtError.ForeColor = System.Drawing.Color.Red
        Me.txtError.Location = New System.Drawing.Point(8, 206)
        Me.txtError.Name = "txtError"
        Me.txtError.Size = New System.Drawing.Size(42, 13)
        Me.txtError.TabIndex = 71
        Me.txtError.Text = "Fehler: "
        Me.txtError.Visible = False
        '
        'btnOk
        '
        Me.btnOk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnOk.Location = New System.Drawing.Point(151, 227)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(70, 26)
        Me.btnOk.TabIndex = 68
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'frm1
        '
        Me.frm1.BackColor = System.Drawing.Color.Transparent
        Me.frm1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.frm1.Controls.Add(Me.txtFreq)
        Me.frm1.Controls.Add(Me.txtType)
        Me.frm1.Controls.Add(Me.cbxType)
        Me.frm1.Controls.Add(Me.cbxFilterFreq)
        Me.frm1.Location = New System.Drawing.Point(12, 12)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(378, 186)
        Me.frm1.TabIndex = 70
        Me.frm1.TabStop = False
        '
        'txtFreq
        '
        Me.txtFreq.AutoSize = True
        Me.txtFreq.Location = New System.Drawing.Point(12, 110)
        Me.txtFreq.Name = "txtFreq"
        Me.txtFreq.Size = New System.Drawing.Size(92, 13)
        Me.txtFreq.TabIndex = 55
        Me.txtFreq.Text = "Filterfrequenz [Hz]"
        '
        'txtType
        '
        Me.txtType.AutoSize = True
        Me.txtType.Location = New System.Drawing.Point(12, 48)
        Me.txtType.Name = "txtType"
        Me.txtType.Size = New System.Drawing.Size(43, 13)
        Me.txtType.TabIndex = 54
        Me.txtType.Text = "Filtertyp"
        '
        'cbxType
        '
        Me.cbxType.FormattingEnabled = True
        Me.cbxType.Location = New System.Drawing.Point(15, 73)
        Me.cbxType.Name = "cbxType"
        Me.cbxType.Size = New System.Drawing.Size(339, 21)
        Me.cbxType.TabIndex = 53
        '
        'cbxFilterFreq
        '
        Me.cbxFilterFreq.FormattingEnabled = True
        Me.cbxFilterFreq.Location = New System.Drawing.Point(15, 138)
        Me.cbxFilterFreq.Name = "cbxFilterFreq"
        Me.cbxFilterFreq.Size = New System.Drawing.Size(339, 21)
        Me.cbxFilterFreq.TabIndex = 52
        '
        'DlgOpenFile
        '
        Me.DlgOpenFile.FileName = "FileName"
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAbbrechen.FlatAppearance.BorderSize = 0
        Me.btnAbbrechen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAbbrechen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAbbrechen.Location = New System.Drawing.Point(227, 227)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(70, 26)
        Me.btnAbbrechen.TabIndex = 74
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'FilterConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 266)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.txtError)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.frm1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximumSize = New System.Drawing.Size(418, 305)
        Me.MinimumSize = New System.Drawing.Size(418, 305)
        Me.Name = "FilterConfig"
        Me.Text = "ChannelConfig"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents txtError As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents cbxFilterFreq As System.Windows.Forms.ComboBox
    Friend WithEvents cbxType As System.Windows.Forms.ComboBox
    Friend WithEvents txtFreq As System.Windows.Forms.Label
    Friend WithEvents txtType As System.Windows.Forms.Label
End Class
