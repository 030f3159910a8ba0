Partial Class ConfigDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Windows Form-Designer Unterstützung
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigDialog))
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtAusgewSig = New System.Windows.Forms.Label()
        Me.xtbAusgewSig = New System.Windows.Forms.DataGridView()
        Me.Terminal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.KanalName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.iKanalnamen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Index = New IxviZo.DataGridViewDisableButtonColumn()
        Me.Aktiv = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DeviceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VariableName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EngineeringUnit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Filtertype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FilterFrequency = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Port = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Family = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtVerfSig = New System.Windows.Forms.Label()
        Me.treeVerfSig = New System.Windows.Forms.TreeView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAddDevice = New System.Windows.Forms.Button()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnInListe = New System.Windows.Forms.Button()
        Me.btnAuf = New System.Windows.Forms.Button()
        Me.btnAb = New System.Windows.Forms.Button()
        Me.btnAusListe = New System.Windows.Forms.Button()
        Me.txtError = New System.Windows.Forms.Label()
        Me.txtVersion = New System.Windows.Forms.Label()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.DlgOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.DlgSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.btnScan = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnSearchChannel = New System.Windows.Forms.Button()
        Me.DataGridViewDisableButtonColumn1 = New IxviZo.DataGridViewDisableButtonColumn()
        Me.btnConfigDevices = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.InfoIcon = New System.Windows.Forms.Button()
        Me.cbxSaveFilter = New System.Windows.Forms.CheckBox()
        CType(Me.xtbAusgewSig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtAusgewSig
        '
        Me.txtAusgewSig.AutoSize = True
        Me.txtAusgewSig.Location = New System.Drawing.Point(345, 8)
        Me.txtAusgewSig.Name = "txtAusgewSig"
        Me.txtAusgewSig.Size = New System.Drawing.Size(104, 13)
        Me.txtAusgewSig.TabIndex = 46
        Me.txtAusgewSig.Text = "Ausgewählte Kanäle"
        '
        'xtbAusgewSig
        '
        Me.xtbAusgewSig.AllowUserToAddRows = False
        Me.xtbAusgewSig.AllowUserToDeleteRows = False
        Me.xtbAusgewSig.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xtbAusgewSig.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.xtbAusgewSig.BackgroundColor = System.Drawing.Color.White
        Me.xtbAusgewSig.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.xtbAusgewSig.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.xtbAusgewSig.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.xtbAusgewSig.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Terminal, Me.KanalName, Me.iKanalnamen, Me.Index, Me.Aktiv, Me.DeviceName, Me.VariableName, Me.IPAddress, Me.EngineeringUnit, Me.Filtertype, Me.FilterFrequency, Me.Port, Me.Family})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.xtbAusgewSig.DefaultCellStyle = DataGridViewCellStyle2
        Me.xtbAusgewSig.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.xtbAusgewSig.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.xtbAusgewSig.Location = New System.Drawing.Point(348, 28)
        Me.xtbAusgewSig.MinimumSize = New System.Drawing.Size(525, 318)
        Me.xtbAusgewSig.Name = "xtbAusgewSig"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.xtbAusgewSig.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.xtbAusgewSig.RowHeadersVisible = False
        Me.xtbAusgewSig.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.xtbAusgewSig.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.xtbAusgewSig.Size = New System.Drawing.Size(649, 322)
        Me.xtbAusgewSig.TabIndex = 2
        '
        'Terminal
        '
        Me.Terminal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Terminal.HeaderText = "Kanal-Nr."
        Me.Terminal.Name = "Terminal"
        Me.Terminal.ReadOnly = True
        Me.Terminal.Width = 60
        '
        'KanalName
        '
        Me.KanalName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.KanalName.HeaderText = "Kanalname"
        Me.KanalName.Name = "KanalName"
        Me.KanalName.ReadOnly = True
        Me.KanalName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.KanalName.Width = 195
        '
        'iKanalnamen
        '
        Me.iKanalnamen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.iKanalnamen.HeaderText = "DIAdem-Kanalname"
        Me.iKanalnamen.Name = "iKanalnamen"
        Me.iKanalnamen.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.iKanalnamen.Width = 195
        '
        'Index
        '
        Me.Index.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        Me.Index.DefaultCellStyle = DataGridViewCellStyle4
        Me.Index.HeaderText = "Filter"
        Me.Index.Name = "Index"
        Me.Index.ReadOnly = True
        Me.Index.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Index.Width = 140
        '
        'Aktiv
        '
        Me.Aktiv.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Aktiv.FalseValue = "0"
        Me.Aktiv.HeaderText = "Aktiv"
        Me.Aktiv.Name = "Aktiv"
        Me.Aktiv.TrueValue = "1"
        Me.Aktiv.Width = 40
        '
        'DeviceName
        '
        Me.DeviceName.HeaderText = "DeviceName"
        Me.DeviceName.Name = "DeviceName"
        Me.DeviceName.ReadOnly = True
        Me.DeviceName.Visible = False
        Me.DeviceName.Width = 94
        '
        'VariableName
        '
        Me.VariableName.HeaderText = "VariableName"
        Me.VariableName.Name = "VariableName"
        Me.VariableName.ReadOnly = True
        Me.VariableName.Visible = False
        Me.VariableName.Width = 98
        '
        'IPAddress
        '
        Me.IPAddress.HeaderText = "IPAddress"
        Me.IPAddress.Name = "IPAddress"
        Me.IPAddress.ReadOnly = True
        Me.IPAddress.Visible = False
        Me.IPAddress.Width = 80
        '
        'EngineeringUnit
        '
        Me.EngineeringUnit.HeaderText = "EngineeringUnit"
        Me.EngineeringUnit.Name = "EngineeringUnit"
        Me.EngineeringUnit.Visible = False
        Me.EngineeringUnit.Width = 107
        '
        'Filtertype
        '
        Me.Filtertype.HeaderText = "Filtertype"
        Me.Filtertype.Name = "Filtertype"
        Me.Filtertype.Visible = False
        Me.Filtertype.Width = 74
        '
        'FilterFrequency
        '
        Me.FilterFrequency.HeaderText = "FilterFrequency"
        Me.FilterFrequency.Name = "FilterFrequency"
        Me.FilterFrequency.Visible = False
        Me.FilterFrequency.Width = 104
        '
        'Port
        '
        Me.Port.HeaderText = "Port"
        Me.Port.Name = "Port"
        Me.Port.Visible = False
        Me.Port.Width = 51
        '
        'Family
        '
        Me.Family.HeaderText = "Family"
        Me.Family.Name = "Family"
        Me.Family.Visible = False
        Me.Family.Width = 61
        '
        'txtVerfSig
        '
        Me.txtVerfSig.AutoSize = True
        Me.txtVerfSig.Location = New System.Drawing.Point(9, 9)
        Me.txtVerfSig.Name = "txtVerfSig"
        Me.txtVerfSig.Size = New System.Drawing.Size(95, 13)
        Me.txtVerfSig.TabIndex = 0
        Me.txtVerfSig.Text = "Verfügbare Kanäle"
        '
        'treeVerfSig
        '
        Me.treeVerfSig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.treeVerfSig.Location = New System.Drawing.Point(12, 30)
        Me.treeVerfSig.MinimumSize = New System.Drawing.Size(285, 318)
        Me.treeVerfSig.Name = "treeVerfSig"
        Me.treeVerfSig.Size = New System.Drawing.Size(285, 322)
        Me.treeVerfSig.TabIndex = 0
        '
        'btnAddDevice
        '
        Me.btnAddDevice.BackgroundImage = CType(resources.GetObject("btnAddDevice.BackgroundImage"), System.Drawing.Image)
        Me.btnAddDevice.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAddDevice.FlatAppearance.BorderSize = 0
        Me.btnAddDevice.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAddDevice.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAddDevice.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddDevice.Location = New System.Drawing.Point(136, 6)
        Me.btnAddDevice.Name = "btnAddDevice"
        Me.btnAddDevice.Size = New System.Drawing.Size(18, 18)
        Me.btnAddDevice.TabIndex = 2
        Me.btnAddDevice.UseVisualStyleBackColor = True
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbbrechen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnAbbrechen.FlatAppearance.BorderSize = 0
        Me.btnAbbrechen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAbbrechen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAbbrechen.Location = New System.Drawing.Point(840, 356)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(70, 26)
        Me.btnAbbrechen.TabIndex = 7
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnOk.Location = New System.Drawing.Point(764, 356)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(70, 26)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnInListe
        '
        Me.btnInListe.BackgroundImage = CType(resources.GetObject("btnInListe.BackgroundImage"), System.Drawing.Image)
        Me.btnInListe.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnInListe.FlatAppearance.BorderSize = 0
        Me.btnInListe.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnInListe.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnInListe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInListe.Location = New System.Drawing.Point(309, 174)
        Me.btnInListe.Name = "btnInListe"
        Me.btnInListe.Size = New System.Drawing.Size(28, 28)
        Me.btnInListe.TabIndex = 1
        Me.btnInListe.UseVisualStyleBackColor = True
        '
        'btnAuf
        '
        Me.btnAuf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAuf.BackgroundImage = CType(resources.GetObject("btnAuf.BackgroundImage"), System.Drawing.Image)
        Me.btnAuf.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnAuf.FlatAppearance.BorderSize = 0
        Me.btnAuf.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAuf.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAuf.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAuf.Location = New System.Drawing.Point(943, -1)
        Me.btnAuf.Name = "btnAuf"
        Me.btnAuf.Size = New System.Drawing.Size(28, 28)
        Me.btnAuf.TabIndex = 4
        Me.btnAuf.UseVisualStyleBackColor = True
        '
        'btnAb
        '
        Me.btnAb.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAb.BackgroundImage = CType(resources.GetObject("btnAb.BackgroundImage"), System.Drawing.Image)
        Me.btnAb.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnAb.FlatAppearance.BorderSize = 0
        Me.btnAb.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAb.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAb.Location = New System.Drawing.Point(969, -1)
        Me.btnAb.Name = "btnAb"
        Me.btnAb.Size = New System.Drawing.Size(28, 28)
        Me.btnAb.TabIndex = 3
        Me.btnAb.UseVisualStyleBackColor = True
        '
        'btnAusListe
        '
        Me.btnAusListe.BackgroundImage = CType(resources.GetObject("btnAusListe.BackgroundImage"), System.Drawing.Image)
        Me.btnAusListe.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnAusListe.FlatAppearance.BorderSize = 0
        Me.btnAusListe.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAusListe.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnAusListe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAusListe.Location = New System.Drawing.Point(308, 208)
        Me.btnAusListe.Name = "btnAusListe"
        Me.btnAusListe.Size = New System.Drawing.Size(28, 28)
        Me.btnAusListe.TabIndex = 5
        Me.btnAusListe.UseVisualStyleBackColor = True
        '
        'txtError
        '
        Me.txtError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtError.AutoSize = True
        Me.txtError.ForeColor = System.Drawing.Color.Red
        Me.txtError.Location = New System.Drawing.Point(367, 359)
        Me.txtError.Name = "txtError"
        Me.txtError.Size = New System.Drawing.Size(36, 13)
        Me.txtError.TabIndex = 59
        Me.txtError.Text = "Fehler"
        Me.txtError.Visible = False
        '
        'txtVersion
        '
        Me.txtVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtVersion.AutoSize = True
        Me.txtVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVersion.Location = New System.Drawing.Point(13, 362)
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.Size = New System.Drawing.Size(206, 13)
        Me.txtVersion.TabIndex = 63
        Me.txtVersion.Text = "Version 0.2.100.100 / Version 0.2.100.100"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnHelp.FlatAppearance.BorderSize = 0
        Me.btnHelp.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnHelp.Location = New System.Drawing.Point(927, 356)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(70, 26)
        Me.btnHelp.TabIndex = 66
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'DlgOpenFile
        '
        Me.DlgOpenFile.FileName = "Filename"
        '
        'btnScan
        '
        Me.btnScan.BackgroundImage = CType(resources.GetObject("btnScan.BackgroundImage"), System.Drawing.Image)
        Me.btnScan.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnScan.FlatAppearance.BorderSize = 0
        Me.btnScan.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnScan.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnScan.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnScan.Location = New System.Drawing.Point(113, 6)
        Me.btnScan.Name = "btnScan"
        Me.btnScan.Size = New System.Drawing.Size(18, 18)
        Me.btnScan.TabIndex = 69
        Me.btnScan.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.BackgroundImage = CType(resources.GetObject("btnReset.BackgroundImage"), System.Drawing.Image)
        Me.btnReset.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnReset.FlatAppearance.BorderSize = 0
        Me.btnReset.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnReset.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Location = New System.Drawing.Point(279, 5)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(18, 18)
        Me.btnReset.TabIndex = 70
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnSearchChannel
        '
        Me.btnSearchChannel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearchChannel.BackgroundImage = CType(resources.GetObject("btnSearchChannel.BackgroundImage"), System.Drawing.Image)
        Me.btnSearchChannel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSearchChannel.FlatAppearance.BorderSize = 0
        Me.btnSearchChannel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnSearchChannel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnSearchChannel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearchChannel.Location = New System.Drawing.Point(919, 5)
        Me.btnSearchChannel.Name = "btnSearchChannel"
        Me.btnSearchChannel.Size = New System.Drawing.Size(18, 18)
        Me.btnSearchChannel.TabIndex = 74
        Me.btnSearchChannel.UseVisualStyleBackColor = True
        '
        'DataGridViewDisableButtonColumn1
        '
        Me.DataGridViewDisableButtonColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle11.ForeColor = System.Drawing.Color.Black
        Me.DataGridViewDisableButtonColumn1.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewDisableButtonColumn1.HeaderText = "Filter"
        Me.DataGridViewDisableButtonColumn1.Name = "DataGridViewDisableButtonColumn1"
        Me.DataGridViewDisableButtonColumn1.ReadOnly = True
        Me.DataGridViewDisableButtonColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewDisableButtonColumn1.Width = 140
        '
        'btnConfigDevices
        '
        Me.btnConfigDevices.BackgroundImage = CType(resources.GetObject("btnConfigDevices.BackgroundImage"), System.Drawing.Image)
        Me.btnConfigDevices.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnConfigDevices.FlatAppearance.BorderSize = 0
        Me.btnConfigDevices.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnConfigDevices.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnConfigDevices.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConfigDevices.Location = New System.Drawing.Point(199, 6)
        Me.btnConfigDevices.Name = "btnConfigDevices"
        Me.btnConfigDevices.Size = New System.Drawing.Size(18, 18)
        Me.btnConfigDevices.TabIndex = 76
        Me.btnConfigDevices.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.BackgroundImage = CType(resources.GetObject("btnRefresh.BackgroundImage"), System.Drawing.Image)
        Me.btnRefresh.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnRefresh.FlatAppearance.BorderSize = 0
        Me.btnRefresh.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnRefresh.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefresh.Location = New System.Drawing.Point(161, 6)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(18, 18)
        Me.btnRefresh.TabIndex = 77
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'InfoIcon
        '
        Me.InfoIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfoIcon.BackgroundImage = CType(resources.GetObject("InfoIcon.BackgroundImage"), System.Drawing.Image)
        Me.InfoIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.InfoIcon.FlatAppearance.BorderSize = 0
        Me.InfoIcon.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.InfoIcon.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.InfoIcon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.InfoIcon.Location = New System.Drawing.Point(342, 350)
        Me.InfoIcon.Name = "InfoIcon"
        Me.InfoIcon.Size = New System.Drawing.Size(28, 28)
        Me.InfoIcon.TabIndex = 78
        Me.InfoIcon.UseVisualStyleBackColor = True
        Me.InfoIcon.Visible = False
        '
        'cbxSaveFilter
        '
        Me.cbxSaveFilter.AutoSize = True
        Me.cbxSaveFilter.Location = New System.Drawing.Point(607, 7)
        Me.cbxSaveFilter.Name = "cbxSaveFilter"
        Me.cbxSaveFilter.Size = New System.Drawing.Size(215, 17)
        Me.cbxSaveFilter.TabIndex = 79
        Me.cbxSaveFilter.Text = "Filtereinstellungen aus Gerät verwenden"
        Me.cbxSaveFilter.UseVisualStyleBackColor = True
        '
        'ConfigDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1038, 410)
        Me.ControlBox = False
        Me.Controls.Add(Me.cbxSaveFilter)
        Me.Controls.Add(Me.InfoIcon)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnConfigDevices)
        Me.Controls.Add(Me.btnSearchChannel)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnScan)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.txtError)
        Me.Controls.Add(Me.btnAusListe)
        Me.Controls.Add(Me.btnAb)
        Me.Controls.Add(Me.btnAuf)
        Me.Controls.Add(Me.btnInListe)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnAddDevice)
        Me.Controls.Add(Me.txtAusgewSig)
        Me.Controls.Add(Me.xtbAusgewSig)
        Me.Controls.Add(Me.txtVerfSig)
        Me.Controls.Add(Me.treeVerfSig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-1, -1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1040, 422)
        Me.Name = "ConfigDialog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SELDAVIK"
        CType(Me.xtbAusgewSig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
