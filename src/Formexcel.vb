''' <summary>
''' Chooses the workbook and the sheet that TButopen opens, and keeps both in the settings that
''' Module2.readsz reads.
''' </summary>
Public Class Formexcel

    Private Sub Formexcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texfile.Text = FileSetting
        ' Setting the text lists the sheets; the remembered one is chosen again.
        Lissheet.SelectedItem = SheetSetting
    End Sub

    Private Sub Butbrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butbrowse.Click
        Dim ofdg As New OpenFileDialog()
        ofdg.Filter = "Excel数据表 (*.xls;*.xlsx)|*.xls;*.xlsx"
        ofdg.RestoreDirectory = True
        If ofdg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Texfile.Text = ofdg.FileName
        End If
    End Sub

    ''' <summary>
    ''' Clearing first means a path that is not an existing file leaves the list empty, so
    ''' Butok_Click then refuses with the sheet message; the handler runs on each keystroke in
    ''' Texfile, so a typed path is read only once it names a file.
    ''' </summary>
    Private Sub Texfile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Texfile.TextChanged
        Lissheet.Items.Clear()
        If Not IO.File.Exists(Texfile.Text) Then Exit Sub
        Dim sheets() As String = GetExcelSheetNames(Texfile.Text)
        If sheets IsNot Nothing Then Lissheet.Items.AddRange(sheets)
        ' Choosing the first sheet lets OK be pressed at once; Formexcel_Load then replaces this
        ' choice with the remembered sheet.
        If Lissheet.Items.Count > 0 Then Lissheet.SelectedIndex = 0
    End Sub

    Private Sub Butok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butok.Click
        If Texfile.Text = "" Then
            MsgBox("请选择Excel数据表文件！")
            Exit Sub
        End If
        If Lissheet.SelectedIndex < 0 Then
            MsgBox("请选择工作表！")
            Exit Sub
        End If
        ' Both settings are written before readsz runs, so readsz reads the new file and sheet.
        SaveSetting("xkdy", "jdtbale", "fname", Texfile.Text)
        SaveSetting("xkdy", "jdtbale", "sheet", Lissheet.SelectedItem)
        Module2.readsz()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
