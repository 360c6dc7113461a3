<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formSettings))
        Me.Label1 = New System.Windows.Forms.Label
        Me.listboxSettings = New System.Windows.Forms.ListBox
        Me.buttonRestore = New System.Windows.Forms.Button
        Me.buttonBackup = New System.Windows.Forms.Button
        Me.buttonDeleteSelected = New System.Windows.Forms.Button
        Me.buttonBack = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(100, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Available Settings"
        '
        'listboxSettings
        '
        Me.listboxSettings.FormattingEnabled = True
        Me.listboxSettings.Location = New System.Drawing.Point(10, 21)
        Me.listboxSettings.Name = "listboxSettings"
        Me.listboxSettings.Size = New System.Drawing.Size(320, 95)
        Me.listboxSettings.TabIndex = 0
        Me.listboxSettings.TabStop = False
        '
        'buttonRestore
        '
        Me.buttonRestore.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonRestore.Location = New System.Drawing.Point(10, 122)
        Me.buttonRestore.Name = "buttonRestore"
        Me.buttonRestore.Size = New System.Drawing.Size(135, 55)
        Me.buttonRestore.TabIndex = 1
        Me.buttonRestore.Text = "Restore Settings"
        Me.buttonRestore.UseVisualStyleBackColor = True
        '
        'buttonBackup
        '
        Me.buttonBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonBackup.Location = New System.Drawing.Point(10, 183)
        Me.buttonBackup.Name = "buttonBackup"
        Me.buttonBackup.Size = New System.Drawing.Size(135, 55)
        Me.buttonBackup.TabIndex = 2
        Me.buttonBackup.Text = "Backup Settings"
        Me.buttonBackup.UseVisualStyleBackColor = True
        '
        'buttonDeleteSelected
        '
        Me.buttonDeleteSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonDeleteSelected.Location = New System.Drawing.Point(195, 122)
        Me.buttonDeleteSelected.Name = "buttonDeleteSelected"
        Me.buttonDeleteSelected.Size = New System.Drawing.Size(135, 55)
        Me.buttonDeleteSelected.TabIndex = 3
        Me.buttonDeleteSelected.Text = "Delete Selected Settings"
        Me.buttonDeleteSelected.UseVisualStyleBackColor = True
        '
        'buttonBack
        '
        Me.buttonBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonBack.Location = New System.Drawing.Point(195, 183)
        Me.buttonBack.Name = "buttonBack"
        Me.buttonBack.Size = New System.Drawing.Size(135, 55)
        Me.buttonBack.TabIndex = 4
        Me.buttonBack.Text = "Back"
        Me.buttonBack.UseVisualStyleBackColor = True
        '
        'formSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 243)
        Me.Controls.Add(Me.buttonBack)
        Me.Controls.Add(Me.buttonDeleteSelected)
        Me.Controls.Add(Me.buttonBackup)
        Me.Controls.Add(Me.buttonRestore)
        Me.Controls.Add(Me.listboxSettings)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "App Title"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents listboxSettings As System.Windows.Forms.ListBox
    Friend WithEvents buttonRestore As System.Windows.Forms.Button
    Friend WithEvents buttonBackup As System.Windows.Forms.Button
    Friend WithEvents buttonDeleteSelected As System.Windows.Forms.Button
    Friend WithEvents buttonBack As System.Windows.Forms.Button
End Class
