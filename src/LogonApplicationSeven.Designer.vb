<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogonApplicationSeven
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogonApplicationSeven))
        Me.Logoncredential = New System.Windows.Forms.PictureBox()
        Me.apply = New System.Windows.Forms.Button()
        Me.about = New System.Windows.Forms.Button()
        Me.restore = New System.Windows.Forms.Button()
        CType(Me.Logoncredential, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Logoncredential
        '
        Me.Logoncredential.BackColor = System.Drawing.Color.Transparent
        Me.Logoncredential.Image = CType(resources.GetObject("Logoncredential.Image"), System.Drawing.Image)
        Me.Logoncredential.Location = New System.Drawing.Point(334, 97)
        Me.Logoncredential.Name = "Logoncredential"
        Me.Logoncredential.Size = New System.Drawing.Size(162, 216)
        Me.Logoncredential.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Logoncredential.TabIndex = 1
        Me.Logoncredential.TabStop = False
        '
        'apply
        '
        Me.apply.Location = New System.Drawing.Point(493, 335)
        Me.apply.Name = "apply"
        Me.apply.Size = New System.Drawing.Size(169, 26)
        Me.apply.TabIndex = 2
        Me.apply.Text = "Usar este Logon"
        Me.apply.UseVisualStyleBackColor = True
        '
        'about
        '
        Me.about.Location = New System.Drawing.Point(671, 335)
        Me.about.Name = "about"
        Me.about.Size = New System.Drawing.Size(64, 26)
        Me.about.TabIndex = 4
        Me.about.Text = "Acerca de"
        Me.about.UseVisualStyleBackColor = True
        '
        'restore
        '
        Me.restore.Location = New System.Drawing.Point(12, 335)
        Me.restore.Name = "restore"
        Me.restore.Size = New System.Drawing.Size(157, 26)
        Me.restore.TabIndex = 5
        Me.restore.Text = "Restaurar logon de Windows"
        Me.restore.UseVisualStyleBackColor = True
        '
        'LogonApplicationSeven
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.WindowFrame
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(742, 373)
        Me.Controls.Add(Me.restore)
        Me.Controls.Add(Me.about)
        Me.Controls.Add(Me.apply)
        Me.Controls.Add(Me.Logoncredential)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LogonApplication"
        Me.Text = "Logon a usar"
        CType(Me.Logoncredential, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Logoncredential As System.Windows.Forms.PictureBox
    Friend WithEvents apply As System.Windows.Forms.Button
    Friend WithEvents about As System.Windows.Forms.Button
    Friend WithEvents restore As System.Windows.Forms.Button

End Class
