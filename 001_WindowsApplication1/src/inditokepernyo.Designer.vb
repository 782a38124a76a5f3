<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class inditokepernyo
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
        Me.ButtonSzerverek = New System.Windows.Forms.Button()
        Me.ButtonSwitch = New System.Windows.Forms.Button()
        Me.ButtonEgyeb = New System.Windows.Forms.Button()
        Me.ButtonGep = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButtonSzerverek
        '
        Me.ButtonSzerverek.Location = New System.Drawing.Point(12, 12)
        Me.ButtonSzerverek.Name = "ButtonSzerverek"
        Me.ButtonSzerverek.Size = New System.Drawing.Size(200, 40)
        Me.ButtonSzerverek.TabIndex = 0
        Me.ButtonSzerverek.Text = "Szerverek"
        Me.ButtonSzerverek.UseVisualStyleBackColor = True
        '
        'ButtonSwitch
        '
        Me.ButtonSwitch.Location = New System.Drawing.Point(12, 58)
        Me.ButtonSwitch.Name = "ButtonSwitch"
        Me.ButtonSwitch.Size = New System.Drawing.Size(200, 40)
        Me.ButtonSwitch.TabIndex = 1
        Me.ButtonSwitch.Text = "Switch"
        Me.ButtonSwitch.UseVisualStyleBackColor = True
        '
        'ButtonEgyeb
        '
        Me.ButtonEgyeb.Location = New System.Drawing.Point(12, 104)
        Me.ButtonEgyeb.Name = "ButtonEgyeb"
        Me.ButtonEgyeb.Size = New System.Drawing.Size(200, 40)
        Me.ButtonEgyeb.TabIndex = 2
        Me.ButtonEgyeb.Text = "Egyéb"
        Me.ButtonEgyeb.UseVisualStyleBackColor = True
        '
        'ButtonGep
        '
        Me.ButtonGep.Location = New System.Drawing.Point(12, 162)
        Me.ButtonGep.Name = "ButtonGep"
        Me.ButtonGep.Size = New System.Drawing.Size(200, 30)
        Me.ButtonGep.TabIndex = 3
        Me.ButtonGep.Text = "Gép megjegyzése"
        Me.ButtonGep.UseVisualStyleBackColor = True
        '
        'inditokepernyo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(224, 204)
        Me.Controls.Add(Me.ButtonSzerverek)
        Me.Controls.Add(Me.ButtonSwitch)
        Me.Controls.Add(Me.ButtonEgyeb)
        Me.Controls.Add(Me.ButtonGep)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "inditokepernyo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Melnezo SPD"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonSzerverek As System.Windows.Forms.Button
    Friend WithEvents ButtonSwitch As System.Windows.Forms.Button
    Friend WithEvents ButtonEgyeb As System.Windows.Forms.Button
    Friend WithEvents ButtonGep As System.Windows.Forms.Button
End Class
