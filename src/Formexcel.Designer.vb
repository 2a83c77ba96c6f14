<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Formexcel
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Texfile = New System.Windows.Forms.TextBox()
        Me.Butbrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Lissheet = New System.Windows.Forms.ListBox()
        Me.Butok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Excel数据表文件："
        '
        'Texfile
        '
        Me.Texfile.Location = New System.Drawing.Point(12, 35)
        Me.Texfile.Name = "Texfile"
        Me.Texfile.Size = New System.Drawing.Size(330, 21)
        Me.Texfile.TabIndex = 1
        '
        'Butbrowse
        '
        Me.Butbrowse.Location = New System.Drawing.Point(348, 34)
        Me.Butbrowse.Name = "Butbrowse"
        Me.Butbrowse.Size = New System.Drawing.Size(60, 23)
        Me.Butbrowse.TabIndex = 2
        Me.Butbrowse.Text = "浏览..."
        Me.Butbrowse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "工作表："
        '
        'Lissheet
        '
        Me.Lissheet.FormattingEnabled = True
        Me.Lissheet.ItemHeight = 12
        Me.Lissheet.Location = New System.Drawing.Point(12, 86)
        Me.Lissheet.Name = "Lissheet"
        Me.Lissheet.Size = New System.Drawing.Size(396, 112)
        Me.Lissheet.TabIndex = 4
        '
        'Butok
        '
        Me.Butok.Location = New System.Drawing.Point(333, 208)
        Me.Butok.Name = "Butok"
        Me.Butok.Size = New System.Drawing.Size(75, 23)
        Me.Butok.TabIndex = 5
        Me.Butok.Text = "确定"
        Me.Butok.UseVisualStyleBackColor = True
        '
        'Formexcel
        '
        Me.AcceptButton = Me.Butok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 243)
        Me.Controls.Add(Me.Butok)
        Me.Controls.Add(Me.Lissheet)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Butbrowse)
        Me.Controls.Add(Me.Texfile)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Formexcel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择Excel数据表"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Texfile As System.Windows.Forms.TextBox
    Friend WithEvents Butbrowse As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Lissheet As System.Windows.Forms.ListBox
    Friend WithEvents Butok As System.Windows.Forms.Button
End Class
