<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScanDialogue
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScanDialogue))
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.DlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.frm1 = New System.Windows.Forms.GroupBox
        Me.MultiSelectTreeView1 = New IxviZo.Tools.MultiSelectTreeView
        Me.xtblFoundDevices = New System.Windows.Forms.DataGridView
        Me.DeviceName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.IPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SerialNumber = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Family = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Port = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FirmwareVersion = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HardwareVersion = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Model = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txtFamily = New System.Windows.Forms.Label
        Me.cbxFamily = New System.Windows.Forms.ComboBox
        Me.btnHelp = New System.Windows.Forms.Button
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.frm1.SuspendLayout()
        CType(Me.xtblFoundDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAdd
        '
        Me.btnAdd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAdd.FlatAppearance.BorderSize = 0
        Me.btnAdd.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAdd.Location = New System.Drawing.Point(291, 293)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(70, 26)
        Me.btnAdd.TabIndex = 8
        Me.btnAdd.Text = "Hinzufügen"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAbbrechen.FlatAppearance.BorderSize = 0
        Me.btnAbbrechen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAbbrechen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAbbrechen.Location = New System.Drawing.Point(367, 293)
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
        Me.frm1.Controls.Add(Me.MultiSelectTreeView1)
        Me.frm1.Controls.Add(Me.xtblFoundDevices)
        Me.frm1.Controls.Add(Me.txtFamily)
        Me.frm1.Controls.Add(Me.cbxFamily)
        Me.frm1.Location = New System.Drawing.Point(12, 12)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(517, 275)
        Me.frm1.TabIndex = 18
        Me.frm1.TabStop = False
        '
        'MultiSelectTreeView1
        '
        Me.MultiSelectTreeView1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.MultiSelectTreeView1.HideSelection = False
        Me.MultiSelectTreeView1.Location = New System.Drawing.Point(6, 57)
        Me.MultiSelectTreeView1.Name = "MultiSelectTreeView1"
        Me.MultiSelectTreeView1.SelectedNodes = CType(resources.GetObject("MultiSelectTreeView1.SelectedNodes"), System.Collections.Generic.List(Of System.Windows.Forms.TreeNode))
        Me.MultiSelectTreeView1.Size = New System.Drawing.Size(505, 212)
        Me.MultiSelectTreeView1.TabIndex = 68
        '
        'xtblFoundDevices
        '
        Me.xtblFoundDevices.AllowUserToAddRows = False
        Me.xtblFoundDevices.AllowUserToDeleteRows = False
        Me.xtblFoundDevices.BackgroundColor = System.Drawing.SystemColors.Control
        Me.xtblFoundDevices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.xtblFoundDevices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DeviceName, Me.IPAddress, Me.SerialNumber, Me.Family, Me.Port, Me.FirmwareVersion, Me.HardwareVersion, Me.Model})
        Me.xtblFoundDevices.GridColor = System.Drawing.SystemColors.Control
        Me.xtblFoundDevices.Location = New System.Drawing.Point(355, 13)
        Me.xtblFoundDevices.Name = "xtblFoundDevices"
        Me.xtblFoundDevices.ReadOnly = True
        Me.xtblFoundDevices.RowHeadersVisible = False
        Me.xtblFoundDevices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.xtblFoundDevices.Size = New System.Drawing.Size(78, 37)
        Me.xtblFoundDevices.TabIndex = 71
        Me.xtblFoundDevices.Visible = False
        '
        'DeviceName
        '
        Me.DeviceName.HeaderText = "Name"
        Me.DeviceName.Name = "DeviceName"
        Me.DeviceName.ReadOnly = True
        Me.DeviceName.Width = 200
        '
        'IPAddress
        '
        Me.IPAddress.HeaderText = "IP-Adresse"
        Me.IPAddress.Name = "IPAddress"
        Me.IPAddress.ReadOnly = True
        Me.IPAddress.Width = 150
        '
        'SerialNumber
        '
        Me.SerialNumber.HeaderText = "Seriennummer"
        Me.SerialNumber.Name = "SerialNumber"
        Me.SerialNumber.ReadOnly = True
        Me.SerialNumber.Width = 150
        '
        'Family
        '
        Me.Family.HeaderText = "Family"
        Me.Family.Name = "Family"
        Me.Family.ReadOnly = True
        Me.Family.Visible = False
        '
        'Port
        '
        Me.Port.HeaderText = "Port"
        Me.Port.Name = "Port"
        Me.Port.ReadOnly = True
        Me.Port.Visible = False
        '
        'FirmwareVersion
        '
        Me.FirmwareVersion.HeaderText = "FirmwareVersion"
        Me.FirmwareVersion.Name = "FirmwareVersion"
        Me.FirmwareVersion.ReadOnly = True
        '
        'HardwareVersion
        '
        Me.HardwareVersion.HeaderText = "HardwareVersion"
        Me.HardwareVersion.Name = "HardwareVersion"
        Me.HardwareVersion.ReadOnly = True
        '
        'Model
        '
        Me.Model.HeaderText = "Model"
        Me.Model.Name = "Model"
        Me.Model.ReadOnly = True
        '
        'txtFamily
        '
        Me.txtFamily.AutoSize = True
        Me.txtFamily.Location = New System.Drawing.Point(3, 13)
        Me.txtFamily.Name = "txtFamily"
        Me.txtFamily.Size = New System.Drawing.Size(74, 13)
        Me.txtFamily.TabIndex = 70
        Me.txtFamily.Text = "Geräte-Familie"
        '
        'cbxFamily
        '
        Me.cbxFamily.FormattingEnabled = True
        Me.cbxFamily.Location = New System.Drawing.Point(6, 30)
        Me.cbxFamily.Name = "cbxFamily"
        Me.cbxFamily.Size = New System.Drawing.Size(121, 21)
        Me.cbxFamily.TabIndex = 48
        '
        'btnHelp
        '
        Me.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnHelp.FlatAppearance.BorderSize = 0
        Me.btnHelp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnHelp.Location = New System.Drawing.Point(459, 293)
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
        Me.PictureBox2.Location = New System.Drawing.Point(316, -750)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(93, 22)
        Me.PictureBox2.TabIndex = 63
        Me.PictureBox2.TabStop = False
        '
        'ScanDialogue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 363)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.frm1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximumSize = New System.Drawing.Size(558, 500)
        Me.MinimumSize = New System.Drawing.Size(558, 369)
        Me.Name = "ScanDialogue"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Geräte hinzufügen"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.xtblFoundDevices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbxFamily As System.Windows.Forms.ComboBox
    Friend WithEvents txtFamily As System.Windows.Forms.Label
    Friend WithEvents xtblFoundDevices As System.Windows.Forms.DataGridView
    Friend WithEvents MultiSelectTreeView1 As IxviZo.Tools.MultiSelectTreeView
    Friend WithEvents DeviceName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SerialNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Family As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Port As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FirmwareVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HardwareVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Model As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
