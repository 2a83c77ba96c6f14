<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Aboutform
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
        Me.Labtitle = New System.Windows.Forms.Label()
        Me.Labversion = New System.Windows.Forms.Label()
        Me.Labsite = New System.Windows.Forms.Label()
        Me.Butok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Labtitle
        '
        Me.Labtitle.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Labtitle.Location = New System.Drawing.Point(12, 15)
        Me.Labtitle.Name = "Labtitle"
        Me.Labtitle.Size = New System.Drawing.Size(300, 20)
        Me.Labtitle.TabIndex = 0
        Me.Labtitle.Text = "胸卡设计打印"
        '
        'Labversion
        '
        Me.Labversion.Location = New System.Drawing.Point(12, 45)
        Me.Labversion.Name = "Labversion"
        Me.Labversion.Size = New System.Drawing.Size(300, 16)
        Me.Labversion.TabIndex = 1
        '
        'Labsite
        '
        Me.Labsite.Location = New System.Drawing.Point(12, 68)
        Me.Labsite.Name = "Labsite"
        Me.Labsite.Size = New System.Drawing.Size(300, 16)
        Me.Labsite.TabIndex = 2
        Me.Labsite.Text = "www.badgeprint.example"
        '
        'Butok
        '
        Me.Butok.Location = New System.Drawing.Point(237, 95)
        Me.Butok.Name = "Butok"
        Me.Butok.Size = New System.Drawing.Size(75, 23)
        Me.Butok.TabIndex = 3
        Me.Butok.Text = "确定"
        Me.Butok.UseVisualStyleBackColor = True
        '
        'Aboutform
        '
        Me.AcceptButton = Me.Butok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 130)
        Me.Controls.Add(Me.Butok)
        Me.Controls.Add(Me.Labsite)
        Me.Controls.Add(Me.Labversion)
        Me.Controls.Add(Me.Labtitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Aboutform"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "关于"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Labtitle As System.Windows.Forms.Label
    Friend WithEvents Labversion As System.Windows.Forms.Label
    Friend WithEvents Labsite As System.Windows.Forms.Label
    Friend WithEvents Butok As System.Windows.Forms.Button
End Class
