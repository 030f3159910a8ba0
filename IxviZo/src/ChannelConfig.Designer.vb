<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChannelConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChannelConfig))
        Me.btnHelp = New System.Windows.Forms.Button
        Me.txtError = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.btnInListe = New System.Windows.Forms.Button
        Me.SensorPg2 = New IxviZo.ReadOnlyPropertyGrid
        Me.SeldavikSensorDatabaseTv = New System.Windows.Forms.TreeView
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
        Me.btnHelp.Location = New System.Drawing.Point(773, 405)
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
        Me.txtError.Location = New System.Drawing.Point(9, 384)
        Me.txtError.Name = "txtError"
        Me.txtError.Size = New System.Drawing.Size(333, 13)
        Me.txtError.TabIndex = 71
        Me.txtError.Text = "Fehler: Com port konfigurationenenen konnten nicht gelesen werden."
        Me.txtError.Visible = False
        '
        'btnOk
        '
        Me.btnOk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnOk.Location = New System.Drawing.Point(610, 405)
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
        Me.frm1.Controls.Add(Me.btnInListe)
        Me.frm1.Controls.Add(Me.SensorPg2)
        Me.frm1.Controls.Add(Me.SeldavikSensorDatabaseTv)
        Me.frm1.Location = New System.Drawing.Point(12, 12)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(831, 349)
        Me.frm1.TabIndex = 70
        Me.frm1.TabStop = False
        '
        'btnInListe
        '
        Me.btnInListe.BackgroundImage = CType(resources.GetObject("btnInListe.BackgroundImage"), System.Drawing.Image)
        Me.btnInListe.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnInListe.FlatAppearance.BorderSize = 0
        Me.btnInListe.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnInListe.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnInListe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInListe.Location = New System.Drawing.Point(404, 138)
        Me.btnInListe.Name = "btnInListe"
        Me.btnInListe.Size = New System.Drawing.Size(28, 28)
        Me.btnInListe.TabIndex = 51
        Me.btnInListe.UseVisualStyleBackColor = True
        '
        'SensorPg2
        '
        Me.SensorPg2.HelpVisible = False
        Me.SensorPg2.Location = New System.Drawing.Point(438, 22)
        Me.SensorPg2.Name = "SensorPg2"
        Me.SensorPg2.ReadOnly = False
        Me.SensorPg2.Size = New System.Drawing.Size(382, 311)
        Me.SensorPg2.TabIndex = 50
        Me.SensorPg2.ToolbarVisible = False
        '
        'SeldavikSensorDatabaseTv
        '
        Me.SeldavikSensorDatabaseTv.HideSelection = False
        Me.SeldavikSensorDatabaseTv.Location = New System.Drawing.Point(16, 22)
        Me.SeldavikSensorDatabaseTv.Name = "SeldavikSensorDatabaseTv"
        Me.SeldavikSensorDatabaseTv.Size = New System.Drawing.Size(382, 311)
        Me.SeldavikSensorDatabaseTv.TabIndex = 50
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
        Me.btnAbbrechen.Location = New System.Drawing.Point(686, 405)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(70, 26)
        Me.btnAbbrechen.TabIndex = 74
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'ChannelConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(863, 447)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.txtError)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.frm1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ChannelConfig"
        Me.Text = "ChannelConfig"
        Me.frm1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents txtError As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents SensorPg2 As IxviZo.ReadOnlyPropertyGrid
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Private WithEvents SeldavikSensorDatabaseTv As System.Windows.Forms.TreeView
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnInListe As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
End Class
