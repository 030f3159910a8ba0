<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigWarning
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
        Me.btnInfo = New System.Windows.Forms.Button
        Me.btnYes = New System.Windows.Forms.Button
        Me.btnNo = New System.Windows.Forms.Button
        Me.txtWarning01 = New System.Windows.Forms.Label
        Me.txtWarning = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtWarning02 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnInfo
        '
        Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnInfo.FlatAppearance.BorderSize = 0
        Me.btnInfo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnInfo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnInfo.Location = New System.Drawing.Point(205, 224)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(70, 26)
        Me.btnInfo.TabIndex = 69
        Me.btnInfo.Text = "Info"
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'btnYes
        '
        Me.btnYes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnYes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnYes.FlatAppearance.BorderSize = 0
        Me.btnYes.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnYes.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnYes.Location = New System.Drawing.Point(27, 224)
        Me.btnYes.Name = "btnYes"
        Me.btnYes.Size = New System.Drawing.Size(70, 26)
        Me.btnYes.TabIndex = 67
        Me.btnYes.Text = "Ja"
        Me.btnYes.UseVisualStyleBackColor = True
        '
        'btnNo
        '
        Me.btnNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnNo.FlatAppearance.BorderSize = 0
        Me.btnNo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnNo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnNo.Location = New System.Drawing.Point(103, 224)
        Me.btnNo.Name = "btnNo"
        Me.btnNo.Size = New System.Drawing.Size(70, 26)
        Me.btnNo.TabIndex = 68
        Me.btnNo.Text = "Nein"
        Me.btnNo.UseVisualStyleBackColor = True
        '
        'txtWarning01
        '
        Me.txtWarning01.Location = New System.Drawing.Point(25, 47)
        Me.txtWarning01.Name = "txtWarning01"
        Me.txtWarning01.Size = New System.Drawing.Size(239, 109)
        Me.txtWarning01.TabIndex = 70
        Me.txtWarning01.Text = "Beim Laden des Schaltplans wird die Konfiguration an die angeschlossenen Geräte g" & _
            "esendet. (...)"
        '
        'txtWarning
        '
        Me.txtWarning.AutoSize = True
        Me.txtWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWarning.ForeColor = System.Drawing.Color.Red
        Me.txtWarning.Location = New System.Drawing.Point(23, 9)
        Me.txtWarning.Name = "txtWarning"
        Me.txtWarning.Size = New System.Drawing.Size(116, 29)
        Me.txtWarning.TabIndex = 71
        Me.txtWarning.Text = "Warnung"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(25, 181)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(239, 31)
        Me.Label1.TabIndex = 72
        '
        'txtWarning02
        '
        Me.txtWarning02.Location = New System.Drawing.Point(25, 186)
        Me.txtWarning02.Name = "txtWarning02"
        Me.txtWarning02.Size = New System.Drawing.Size(239, 30)
        Me.txtWarning02.TabIndex = 73
        Me.txtWarning02.Text = "Question"
        '
        'ConfigWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtWarning02)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtWarning)
        Me.Controls.Add(Me.txtWarning01)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnYes)
        Me.Controls.Add(Me.btnNo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigWarning"
        Me.ShowIcon = False
        Me.Text = "SELDAVIK"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents btnYes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button
    Friend WithEvents txtWarning01 As System.Windows.Forms.Label
    Friend WithEvents txtWarning As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWarning02 As System.Windows.Forms.Label
End Class
