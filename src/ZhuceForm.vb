''' <summary>
''' Shows the registration notice and takes a registration code. The rule that issues codes is not
''' part of the program, so no code is accepted and IsRegistered stays False.
''' </summary>
Public Class ZhuceForm

    Private Sub ZhuceForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Labnotice.Text = RegistrationNoticeText
    End Sub

    Private Sub Butzc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butzc.Click
        If Texcode.Text = "" Then
            MsgBox("请输入注册码！")
        Else
            MsgBox("注册码错误！")
        End If
    End Sub
End Class
