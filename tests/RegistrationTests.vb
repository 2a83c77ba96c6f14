Imports WindowsApplication1

Public Class RegistrationTests
    <Fact>
    Public Sub NoCodeRegisters()
        UI.Run(Sub()
                   UI.Messages.Clear()
                   ' Setting the default instance to Nothing makes the next read of
                   ' My.MyProject.Forms.ZhuceForm build a new form, so no text typed in an earlier
                   ' test is carried over.
                   WindowsApplication1.My.MyProject.Forms.ZhuceForm = Nothing
                   Dim z As ZhuceForm = WindowsApplication1.My.MyProject.Forms.ZhuceForm
                   z.Show()
                   Assert.Equal(Module2.RegistrationNoticeText, z.Labnotice.Text)
                   z.Butzc.PerformClick()
                   z.Texcode.Text = "ABCD1234"
                   z.Butzc.PerformClick()
                   ' One message per click, in click order: the first press had an empty code box,
                   ' and the second had a code the form rejects.
                   Assert.Equal(New String() {"请输入注册码！", "注册码错误！"}, UI.Messages.ToArray())
                   Assert.False(Module2.IsRegistered)
                   z.Close()
               End Sub)
    End Sub
End Class
