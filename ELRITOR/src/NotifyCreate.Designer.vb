<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotifyCreate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblNotifyCreateMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblNotifyCreateMessage
        '
        Me.lblNotifyCreateMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblNotifyCreateMessage.CausesValidation = False
        Me.lblNotifyCreateMessage.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotifyCreateMessage.Location = New System.Drawing.Point(16, 8)
        Me.lblNotifyCreateMessage.Name = "lblNotifyCreateMessage"
        Me.lblNotifyCreateMessage.Size = New System.Drawing.Size(251, 51)
        Me.lblNotifyCreateMessage.TabIndex = 0
        Me.lblNotifyCreateMessage.Text = "AutoFocus - DRAREBEX Interface file has been created and sent to the selected folder l" & _
            "ocation."
        '
        'NotifyCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Yellow
        Me.ClientSize = New System.Drawing.Size(283, 67)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblNotifyCreateMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "NotifyCreate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "  AutoFocus - DRAREBEX Interface Message"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNotifyCreateMessage As System.Windows.Forms.Label
End Class
