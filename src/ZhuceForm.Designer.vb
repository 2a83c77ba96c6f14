<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZhuceForm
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
        Me.Labnotice = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Texcode = New System.Windows.Forms.TextBox()
        Me.Butzc = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Labnotice
        '
        Me.Labnotice.Location = New System.Drawing.Point(12, 12)
        Me.Labnotice.Name = "Labnotice"
        Me.Labnotice.Size = New System.Drawing.Size(336, 48)
        Me.Labnotice.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "注册码："
        '
        'Texcode
        '
        Me.Texcode.Location = New System.Drawing.Point(12, 90)
        Me.Texcode.Name = "Texcode"
        Me.Texcode.Size = New System.Drawing.Size(336, 21)
        Me.Texcode.TabIndex = 2
        '
        'Butzc
        '
        Me.Butzc.Location = New System.Drawing.Point(273, 122)
        Me.Butzc.Name = "Butzc"
        Me.Butzc.Size = New System.Drawing.Size(75, 23)
        Me.Butzc.TabIndex = 3
        Me.Butzc.Text = "注册"
        Me.Butzc.UseVisualStyleBackColor = True
        '
        'ZhuceForm
        '
        Me.AcceptButton = Me.Butzc
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 157)
        Me.Controls.Add(Me.Butzc)
        Me.Controls.Add(Me.Texcode)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Labnotice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZhuceForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "软件注册"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Labnotice As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Texcode As System.Windows.Forms.TextBox
    Friend WithEvents Butzc As System.Windows.Forms.Button
End Class
