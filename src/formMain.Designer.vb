<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain))
        Me.buttonRemove = New System.Windows.Forms.Button
        Me.buttonSettings = New System.Windows.Forms.Button
        Me.labelVersion = New System.Windows.Forms.Label
        Me.tooltipRemoveButton = New System.Windows.Forms.ToolTip(Me.components)
        Me.tooltipSettings = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'buttonRemove
        '
        Me.buttonRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonRemove.Location = New System.Drawing.Point(45, 12)
        Me.buttonRemove.Name = "buttonRemove"
        Me.buttonRemove.Size = New System.Drawing.Size(250, 100)
        Me.buttonRemove.TabIndex = 1
        Me.buttonRemove.Text = "Remove TC2000v7 or TeleChart" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.buttonRemove.UseVisualStyleBackColor = True
        '
        'buttonSettings
        '
        Me.buttonSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonSettings.Location = New System.Drawing.Point(45, 118)
        Me.buttonSettings.Name = "buttonSettings"
        Me.buttonSettings.Size = New System.Drawing.Size(250, 100)
        Me.buttonSettings.TabIndex = 2
        Me.buttonSettings.Text = "Settings for TC2000v7 or TeleChart"
        Me.buttonSettings.UseVisualStyleBackColor = True
        '
        'labelVersion
        '
        Me.labelVersion.AutoSize = True
        Me.labelVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelVersion.Location = New System.Drawing.Point(246, 230)
        Me.labelVersion.Name = "labelVersion"
        Me.labelVersion.Size = New System.Drawing.Size(82, 13)
        Me.labelVersion.TabIndex = 3
        Me.labelVersion.Text = "buld: xx.xx.xx.xx"
        '
        'tooltipRemoveButton
        '
        Me.tooltipRemoveButton.IsBalloon = True
        '
        'tooltipSettings
        '
        Me.tooltipSettings.IsBalloon = True
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 243)
        Me.Controls.Add(Me.labelVersion)
        Me.Controls.Add(Me.buttonSettings)
        Me.Controls.Add(Me.buttonRemove)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "App Title"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents buttonRemove As System.Windows.Forms.Button
    Friend WithEvents buttonSettings As System.Windows.Forms.Button
    Friend WithEvents labelVersion As System.Windows.Forms.Label
    Friend WithEvents tooltipRemoveButton As System.Windows.Forms.ToolTip
    Friend WithEvents tooltipSettings As System.Windows.Forms.ToolTip

End Class
