<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FirstPostalCode = New WindowsApplication1.PostalCodeControl()
        Me.SecondPostalCode = New WindowsApplication1.PostalCodeControl()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(119, 188)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'FirstPostalCode
        '
        Me.FirstPostalCode.AutoSize = True
        Me.FirstPostalCode.BackColor = System.Drawing.Color.Transparent
        Me.FirstPostalCode.PostalCode = "345678"
        Me.FirstPostalCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FirstPostalCode.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FirstPostalCode.Location = New System.Drawing.Point(65, 40)
        Me.FirstPostalCode.Name = "FirstPostalCode"
        Me.FirstPostalCode.Size = New System.Drawing.Size(185, 38)
        Me.FirstPostalCode.TabIndex = 0
        '
        'SecondPostalCode
        '
        Me.SecondPostalCode.AutoSize = True
        Me.SecondPostalCode.BackColor = System.Drawing.Color.Transparent
        Me.SecondPostalCode.PostalCode = "658935"
        Me.SecondPostalCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SecondPostalCode.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.SecondPostalCode.Location = New System.Drawing.Point(65, 93)
        Me.SecondPostalCode.Name = "SecondPostalCode"
        Me.SecondPostalCode.Size = New System.Drawing.Size(185, 38)
        Me.SecondPostalCode.TabIndex = 2
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.SecondPostalCode)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.FirstPostalCode)
        Me.Name = "Form2"
        Me.Text = "Form2"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FirstPostalCode As PostalCodeControl
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents SecondPostalCode As WindowsApplication1.PostalCodeControl
End Class
