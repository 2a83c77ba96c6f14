Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' Hundredths of an inch to a canvas pixel, at the canvas's 4 pixels to the mm.
    Private Const pxtoin As Single = 100 / 25.4 / 4

    ''' <summary>
    ''' Saves the page and the design objects of _activePanel as a template (.xkm). "o" always asks
    ''' for the file; "s" saves to the template last opened or saved and asks only when there is
    ''' none. Every field here is one that opmb restores.
    ''' </summary>
    Private Sub savemb(ByVal sv As String)
        Dim mbpath As String = bmpatst1
        If sv = "o" Or mbpath = "" Then
            Dim sfdg As New SaveFileDialog()
            sfdg.Filter = "胸卡模板文件 (*.xkm)|*.xkm"
            sfdg.RestoreDirectory = True
            If sfdg.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            mbpath = sfdg.FileName
        End If
        CurrentPageLayout.PageWidth = Texw.Text
        CurrentPageLayout.PageHeight = Texh.Text
        CurrentPageLayout.Landscape = Radhx.Checked.ToString
        CurrentPageLayout.PhotoDirectory = Texphdir.Text
        CurrentPageLayout.PhotoColumn = Comcol.SelectedIndex
        CurrentPageLayout.PhotoExtension = ExtensionComboBox.Text
        CurrentPageLayout.martop = NUptop.Value
        CurrentPageLayout.marbut = NUpbutm.Value
        CurrentPageLayout.marleft = NUpleft.Value
        CurrentPageLayout.marright = NUpright.Value
        CurrentPageLayout.hcot = CardsPerRowNumericUpDown.Value
        CurrentPageLayout.scot = NUscot.Value
        CurrentPageLayout.HorizontalGap = HorizontalGapNumericUpDown.Value
        CurrentPageLayout.VerticalGap = VerticalGapNumericUpDown.Value
        CurrentPageLayout.CardWidth = Texcaw.Text
        CurrentPageLayout.CardHeight = Texcah.Text
        ' A background cleared by Butrec or by New is not saved.
        CurrentPageLayout.BackgroundImage = If(_activePanel.BackgroundImage Is Nothing, "", bjimgpt)
        DrawItemList.Clear()
        For Each con As Control In _activePanel.Controls
            Dim who As String = whodx(con.Tag)
            If Array.IndexOf(New String() {"A", "B", "C", "D", "E", "F"}, who) >= 0 Then
                Dim dx As New DrawItem
                dx.Kind = who
                dx.Left = con.Left
                dx.top = con.Top
                dx.BoxSize = con.Size
                dx.TextFont = con.Font
                dx.TextColor = con.ForeColor
                dx.Text = con.Text
                dx.ColumnIndex = dxindex(con.Tag)
                ' A picture's tag holds its image path after the letter.
                If who = "C" Then dx.ImagePath = CStr(con.Tag).Substring(1)
                dx.Tag = con.Tag
                dx.Underline = con.AccessibleName
                dx.Alignment = con.AccessibleDescription
                DrawItemList.Add(dx)
            End If
        Next
        Module2.SaveXmlLayout(CurrentPageLayout, DrawItemList, mbpath)
        bmpatst1 = mbpath
        ToLab1.Text = mbpath
    End Sub

    ''' <summary>
    ''' Opens a document with the program that the system gives it. Mono hands a document that is
    ''' not executable to no viewer, so there it goes to xdg-open.
    ''' </summary>
    Private Sub openhelp(ByVal fn As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & fn & """")
        Else
            Process.Start(fn)
        End If
    End Sub

    ''' <summary>
    ''' Prints ("v": previews) the cards of the grid rows frtex to lrtex, hcot × scot to a page,
    ''' each filled from its row.
    ''' </summary>
    Private Sub printzs(ByVal pv As String)
        If opexce = False Then
            MsgBox("Excel数据表还没有打开！请先打开与本模板对应的Excel数据表（点击工具栏上的第一个打开按钮）")
            Exit Sub
        End If
        ' Row 1 holds the titles, so the range runs over the data rows 2 to Grid1.Rows - 1.
        If Val(frtex.Text) < DataStartRow Or Val(frtex.Text) > Val(lrtex.Text) Or Val(lrtex.Text) > Grid1.Rows - 1 Then
            MsgBox("打印范围设置错误！请在数据表中用鼠标拖动选择要打印的行，或在工具栏的打印范围中输入。")
            Exit Sub
        End If
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MessageBox.Show("没找到打印机")
            Exit Sub
        End If
        CenterFormat.Alignment = StringAlignment.Center
        RightFormat.Alignment = StringAlignment.Far
        pDocument = New PrintDocument
        pDocument.DefaultPageSettings = ps
        AddHandler pDocument.BeginPrint, AddressOf pd_BeginPrint
        AddHandler pDocument.PrintPage, AddressOf pd_PrintPage
        AddHandler pDocument.QueryPageSettings, AddressOf turnpreview
        If pv = "v" Then
            ' Mono's preview dialog gives its print button no action: a click on it prints the document here.
            For Each tb As ToolBar In PrintPreviewDialog1.Controls.OfType(Of ToolBar)()
                RemoveHandler tb.MouseUp, AddressOf previewprint
                AddHandler tb.MouseUp, AddressOf previewprint
            Next
            PrintPreviewDialog1.Document = pDocument
            PrintPreviewDialog1.ShowDialog()
        Else
            pDocument.Print()
        End If
    End Sub

    Private Sub previewprint(ByVal sender As Object, ByVal e As MouseEventArgs)
        If CType(sender, ToolBar).Buttons(0).Rectangle.Contains(e.Location) Then
            ' The preview leaves its own controller on the document.
            PrintPreviewDialog1.Document.PrintController = New StandardPrintController
            PrintPreviewDialog1.Document.Print()
        End If
    End Sub

    ''' <summary>
    ''' Mono's preview draws each page on a picture of the paper as it stands, so a landscape page
    ''' is previewed on the paper turned.
    ''' </summary>
    Private Sub turnpreview(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs)
        If e.PageSettings.Landscape And CType(sender, PrintDocument).PrintController.IsPreview Then
            e.PageSettings.PaperSize = New PaperSize(e.PageSettings.PaperSize.PaperName, e.PageSettings.PaperSize.Height, e.PageSettings.PaperSize.Width)
            e.PageSettings.Landscape = False
        End If
    End Sub

    ''' <summary>
    ''' One page: from the margins, card after card across and then down, from row _printRow on. The
    ''' page is drawn three times as fine on a picture first and that picture printed, since Mono's printer
    ''' graphics measure text and pictures in different units.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim lr As Integer = Val(lrtex.Text)
        ' Mono gives a landscape page the bounds of the paper as it stands, so they are turned.
        Dim pb As Size = e.PageBounds.Size
        If e.PageSettings.Landscape Then pb = New Size(Math.Max(pb.Width, pb.Height), Math.Min(pb.Width, pb.Height))
        Using pg As New Bitmap(pb.Width * 3, pb.Height * 3)
            Using g As Graphics = Graphics.FromImage(pg)
                g.ScaleTransform(3, 3)
                For sr As Integer = 0 To scot - 1
                    For hr As Integer = 0 To hcot - 1
                        If _printRow > lr Then Exit For
                        Dim x As Single = ps.Margins.Left + hr * (kzw * pxtoin + HorizontalGapNumericUpDown.Value)
                        Dim y As Single = ps.Margins.Top + sr * (kzh * pxtoin + VerticalGapNumericUpDown.Value)
                        printcard(g, x, y, _printRow)
                        _printRow += 1
                    Next
                Next
                If Not IsRegistered Then
                    g.DrawString(TrialNoticeText, New Font("宋体", 10), Brushes.Red, ps.Margins.Left, pb.Height - 30)
                End If
            End Using
            e.Graphics.DrawImage(pg, 0, 0, pb.Width, pb.Height)
        End Using
        e.HasMorePages = _printRow <= lr And hcot * scot > 0
    End Sub

    ''' <summary>
    ''' Draws one card at (x, y) in hundredths of an inch, scaled from the canvas's 4 pixels to
    ''' the mm, with the objects of _activePanel filled from grid row r.
    ''' </summary>
    Private Sub printcard(ByVal g As Graphics, ByVal x As Single, ByVal y As Single, ByVal r As Integer)
        Dim gs As GraphicsState = g.Save()
        g.TranslateTransform(x, y)
        g.ScaleTransform(pxtoin, pxtoin)
        g.TranslateTransform(-x, -y)
        If Chemb2.Checked And _activePanel.BackgroundImage IsNot Nothing Then
            g.DrawImage(_activePanel.BackgroundImage, x, y, kzw, kzh)
        End If
        ' The last control in the collection lies lowest, so it is drawn first.
        For i As Integer = _activePanel.Controls.Count - 1 To 0 Step -1
            Dim con As Control = _activePanel.Controls(i)
            Dim rc As New RectangleF(x + con.Left, y + con.Top, con.Width, con.Height)
            Dim br As New SolidBrush(con.ForeColor)
            ' Texts keep their alignment and underline, fixed and fill-in alike.
            Dim sf As StringFormat = LeftFormat
            If con.AccessibleDescription = "C" Then sf = CenterFormat
            If con.AccessibleDescription = "R" Then sf = RightFormat
            Dim f As Font = con.Font
            If tftobe(con.AccessibleName) Then f = New Font(f, f.Style Or FontStyle.Underline)
            Select Case whodx(con.Tag)
                Case "A"
                    g.DrawString(con.Text, f, br, rc, sf)
                    If FixedTextBorderCheckBox.Checked Then g.DrawRectangle(Pens.Black, rc.X, rc.Y, rc.Width, rc.Height)
                Case "B"
                    g.DrawString(Grid1.Cell(r, dxindex(con.Tag)).Text, f, br, rc, sf)
                    If Chetcfk.Checked Then g.DrawRectangle(Pens.Black, rc.X, rc.Y, rc.Width, rc.Height)
                Case "C"
                    Dim img As Image = CType(con, PictureBox).Image
                    If img IsNot Nothing Then g.DrawImage(img, rc)
                Case "D"
                    Dim fn As String = IO.Path.Combine(Texphdir.Text, Grid1.Cell(r, dxindex(con.Tag)).Text & ExtensionComboBox.Text)
                    If IO.File.Exists(fn) Then
                        Using img As Image = Image.FromFile(fn)
                            g.DrawImage(img, rc)
                        End Using
                    End If
                Case "E"
                    Dim bm As String = Grid1.Cell(r, dxindex(con.Tag)).Text
                    For k As Integer = 0 To 5
                        Dim bx As New RectangleF(rc.X + k * (ybw + ybjg), rc.Y, ybw, ybh)
                        If Cheyb.Checked Then g.DrawRectangle(Pens.Black, bx.X, bx.Y, bx.Width, bx.Height)
                        If k < bm.Length Then g.DrawString(bm.Substring(k, 1), con.Font, br, bx, CenterFormat)
                    Next
            End Select
        Next
        If Chectline.Checked Then
            Dim pn As New Pen(Butcol.BackColor, CulineNupd.Value)
            pn.DashStyle = {DashStyle.Solid, DashStyle.Dash, DashStyle.Dot, DashStyle.DashDot}(Math.Max(Comcutline.SelectedIndex, 0))
            g.DrawRectangle(pn, x, y, kzw, kzh)
        End If
        g.Restore(gs)
    End Sub
End Class
