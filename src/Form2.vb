''' <summary>
''' Sets FirstPostalCode.PostalCode to a fixed string when Button1 is clicked.
''' </summary>
Public Class Form2

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        FirstPostalCode.PostalCode = "123e56"

    End Sub
End Class
