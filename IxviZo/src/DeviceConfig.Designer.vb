<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceConfig
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceConfig))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.DlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.txtFamily = New System.Windows.Forms.Label
        Me.txtConnect = New System.Windows.Forms.Label
        Me.btnConnect = New System.Windows.Forms.Button
        Me.cbxFamily = New System.Windows.Forms.ComboBox
        Me.txtIPAddress = New System.Windows.Forms.Label
        Me.ebxIPAddress = New System.Windows.Forms.TextBox
        Me.btnHelp = New System.Windows.Forms.Button
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.frm1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnOk.Location = New System.Drawing.Point(164, 145)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(70, 26)
        Me.btnOk.TabIndex = 8
        Me.btnOk.Text = "Hinzufügen"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAbbrechen.FlatAppearance.BorderSize = 0
        Me.btnAbbrechen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAbbrechen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAbbrechen.Location = New System.Drawing.Point(240, 145)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(70, 26)
        Me.btnAbbrechen.TabIndex = 9
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'DlgOpenFile
        '
        Me.DlgOpenFile.FileName = "FileName"
        '
        'frm1
        '
        Me.frm1.BackColor = System.Drawing.Color.Transparent
        Me.frm1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.frm1.Controls.Add(Me.txtFamily)
        Me.frm1.Controls.Add(Me.txtConnect)
        Me.frm1.Controls.Add(Me.btnConnect)
        Me.frm1.Controls.Add(Me.cbxFamily)
        Me.frm1.Controls.Add(Me.txtIPAddress)
        Me.frm1.Controls.Add(Me.ebxIPAddress)
        Me.frm1.Location = New System.Drawing.Point(20, 12)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(376, 127)
        Me.frm1.TabIndex = 18
        Me.frm1.TabStop = False
        '
        'txtFamily
        '
        Me.txtFamily.AutoSize = True
        Me.txtFamily.Location = New System.Drawing.Point(154, 34)
        Me.txtFamily.Name = "txtFamily"
        Me.txtFamily.Size = New System.Drawing.Size(74, 13)
        Me.txtFamily.TabIndex = 70
        Me.txtFamily.Text = "Geräte-Familie"
        '
        'txtConnect
        '
        Me.txtConnect.AutoSize = True
        Me.txtConnect.ForeColor = System.Drawing.Color.Black
        Me.txtConnect.Location = New System.Drawing.Point(8, 102)
        Me.txtConnect.Name = "txtConnect"
        Me.txtConnect.Size = New System.Drawing.Size(114, 13)
        Me.txtConnect.TabIndex = 69
        Me.txtConnect.Text = "Kein Gerät verbunden."
        '
        'btnConnect
        '
        Me.btnConnect.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnConnect.FlatAppearance.BorderSize = 0
        Me.btnConnect.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnConnect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnConnect.Location = New System.Drawing.Point(297, 50)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(70, 21)
        Me.btnConnect.TabIndex = 68
        Me.btnConnect.Text = "Verbinden"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'cbxFamily
        '
        Me.cbxFamily.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFamily.FormattingEnabled = True
        Me.cbxFamily.Location = New System.Drawing.Point(157, 51)
        Me.cbxFamily.Name = "cbxFamily"
        Me.cbxFamily.Size = New System.Drawing.Size(121, 21)
        Me.cbxFamily.TabIndex = 48
        '
        'txtIPAddress
        '
        Me.txtIPAddress.AutoSize = True
        Me.txtIPAddress.Location = New System.Drawing.Point(8, 34)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(64, 13)
        Me.txtIPAddress.TabIndex = 47
        Me.txtIPAddress.Text = "IP-Addresse"
        '
        'ebxIPAddress
        '
        Me.ebxIPAddress.Location = New System.Drawing.Point(11, 52)
        Me.ebxIPAddress.Name = "ebxIPAddress"
        Me.ebxIPAddress.Size = New System.Drawing.Size(131, 20)
        Me.ebxIPAddress.TabIndex = 19
        '
        'btnHelp
        '
        Me.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnHelp.FlatAppearance.BorderSize = 0
        Me.btnHelp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnHelp.Location = New System.Drawing.Point(326, 145)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(70, 26)
        Me.btnHelp.TabIndex = 67
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox2.InitialImage = Nothing
        Me.PictureBox2.Location = New System.Drawing.Point(317, -815)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(93, 22)
        Me.PictureBox2.TabIndex = 63
        Me.PictureBox2.TabStop = False
        '
        'DeviceConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 180)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.frm1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximumSize = New System.Drawing.Size(431, 219)
        Me.MinimumSize = New System.Drawing.Size(431, 219)
        Me.Name = "DeviceConfig"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Gerät hinzufügen"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents ebxIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddress As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbxFamily As System.Windows.Forms.ComboBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents txtConnect As System.Windows.Forms.Label
    Friend WithEvents txtFamily As System.Windows.Forms.Label
End Class
