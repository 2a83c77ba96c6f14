<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PostalCodeControl
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.T6 = New System.Windows.Forms.TextBox()
        Me.T5 = New System.Windows.Forms.TextBox()
        Me.T4 = New System.Windows.Forms.TextBox()
        Me.T3 = New System.Windows.Forms.TextBox()
        Me.T2 = New System.Windows.Forms.TextBox()
        Me.T1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'T6
        '
        Me.T6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T6.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T6.Location = New System.Drawing.Point(159, 0)
        Me.T6.MaxLength = 1
        Me.T6.Name = "T6"
        Me.T6.Size = New System.Drawing.Size(28, 35)
        Me.T6.TabIndex = 5
        Me.T6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'T5
        '
        Me.T5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T5.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T5.Location = New System.Drawing.Point(126, 0)
        Me.T5.MaxLength = 1
        Me.T5.Name = "T5"
        Me.T5.Size = New System.Drawing.Size(28, 35)
        Me.T5.TabIndex = 4
        Me.T5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'T4
        '
        Me.T4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T4.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T4.Location = New System.Drawing.Point(94, 0)
        Me.T4.MaxLength = 1
        Me.T4.Name = "T4"
        Me.T4.Size = New System.Drawing.Size(28, 35)
        Me.T4.TabIndex = 3
        Me.T4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'T3
        '
        Me.T3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T3.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T3.Location = New System.Drawing.Point(63, 0)
        Me.T3.MaxLength = 1
        Me.T3.Name = "T3"
        Me.T3.Size = New System.Drawing.Size(28, 35)
        Me.T3.TabIndex = 2
        Me.T3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'T2
        '
        Me.T2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T2.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T2.Location = New System.Drawing.Point(31, 0)
        Me.T2.MaxLength = 1
        Me.T2.Name = "T2"
        Me.T2.Size = New System.Drawing.Size(28, 35)
        Me.T2.TabIndex = 1
        Me.T2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'T1
        '
        Me.T1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T1.Font = New System.Drawing.Font("宋体", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T1.Location = New System.Drawing.Point(0, 0)
        Me.T1.MaxLength = 1
        Me.T1.Name = "T1"
        Me.T1.Size = New System.Drawing.Size(28, 35)
        Me.T1.TabIndex = 0
        Me.T1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PostalCodeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.T1)
        Me.Controls.Add(Me.T2)
        Me.Controls.Add(Me.T3)
        Me.Controls.Add(Me.T4)
        Me.Controls.Add(Me.T5)
        Me.Controls.Add(Me.T6)
        Me.Name = "PostalCodeControl"
        Me.Size = New System.Drawing.Size(190, 38)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents T6 As System.Windows.Forms.TextBox
    Friend WithEvents T5 As System.Windows.Forms.TextBox
    Friend WithEvents T4 As System.Windows.Forms.TextBox
    Friend WithEvents T3 As System.Windows.Forms.TextBox
    Friend WithEvents T2 As System.Windows.Forms.TextBox
    Friend WithEvents T1 As System.Windows.Forms.TextBox

End Class
