''' <summary>
''' Puts the application's version number, after a fixed prefix, into Labversion when the form
''' loads, and closes the form when Butok is clicked.
''' </summary>
Public Class Aboutform

    Private Sub Aboutform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Labversion.Text = "版本 " & My.Application.Info.Version.ToString
    End Sub

    Private Sub Butok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butok.Click
        Me.Close()
    End Sub
End Class
