Imports System.Drawing.Printing
Imports WindowsApplication1

''' <summary>The cards of the print range, as printzs lays them out and fills them.</summary>
Public Class PrintTests

    ''' <summary>The pages of a document, drawn as a preview draws them.</summary>
    Public Shared Function Pages(ByVal doc As PrintDocument) As List(Of Bitmap)
        Dim pc As New PreviewPrintController()
        doc.PrintController = pc
        doc.Print()
        Return pc.GetPreviewPageInfo().Select(Function(p) CType(p.Image, Bitmap)).ToList()
    End Function

    ''' <summary>
    ''' The students' sheet, cards 2 x 2 to a page, with a fill-in label bound to the names and a
    ''' photo named by the numbers; only 1001 has a photo, a red one.
    ''' </summary>
    Private Shared Function Designed(ByRef label As Control, ByRef photo As Control) As Form1
        DataTests.Choose(DataTests.Students)
        Dim f As Form1 = LayoutTests.LaidOut()
        f.TButopen.PerformClick()
        label = LayoutTests.Place(f, f.Butbt, 20, 20, 200, 40)
        UI.Mouse(label, "Down", 5, 5)
        UI.Invoke(f.ItemContextMenu, "OnItemClicked", New ToolStripItemClickedEventArgs(f.ItemContextMenu.Items(1)))
        photo = LayoutTests.Place(f, f.Butbp, 250, 20, 60, 80)
        UI.Mouse(photo, "Down", 5, 5)
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "photos" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Using red As New Bitmap(30, 40)
            Graphics.FromImage(red).Clear(Color.Red)
            red.Save(IO.Path.Combine(dir, "1001.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        f.Texphdir.Text = dir
        f.Comcol.SelectedIndex = 1
        f.frtex.Text = "2"
        f.lrtex.Text = "6"
        Return f
    End Function

    ''' <summary>The number of files the PDF printer has written.</summary>
    Public Shared Function PdfCount() As Integer
        Dim dir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Return If(IO.Directory.Exists(dir), IO.Directory.GetFiles(dir, "*.pdf").Length, 0)
    End Function

    ''' <summary>Waits up to 20 seconds for the PDF printer to write a file more than n.</summary>
    Public Shared Sub WaitForPdf(ByVal n As Integer)
        Dim t As Date = Now
        Do While PdfCount() <= n
            Assert.True(Now < t.AddSeconds(20), "nothing printed")
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Shared Function Previewed(ByVal f As Form1) As List(Of Bitmap)
        UI.Previews.Clear()
        f.TButbrowe.PerformClick()
        Return Pages(UI.Previews.Single())
    End Function

    <Fact>
    Public Sub FiveRowsTwoByTwoGiveTwoPagesOfFilledCards()
        UI.Run(Sub()
                   Dim label As Control = Nothing, photo As Control = Nothing
                   Dim f As Form1 = Designed(label, photo)
                   Dim pgs As List(Of Bitmap) = Previewed(f)
                   Assert.Equal(2, pgs.Count)
                   ' The first card's label shows row 2's name, drawn as printzs draws text.
                   Using expected As Bitmap = Drawn("张三", label, label.Font, Module2.LeftFormat, pgs(0).Size)
                       Assert.True(Same(pgs(0), expected, OnPage(label.Bounds)))
                   End Using
                   ' Row 2's photo is found; row 3's (1002) is not, so its place stays white.
                   Dim mid As Point = OnPage(New Rectangle(photo.Left + 30, photo.Top + 40, 0, 0)).Location
                   Assert.True(pgs(0).GetPixel(mid.X, mid.Y).R > 200 And pgs(0).GetPixel(mid.X, mid.Y).G < 60)
                   Dim second As Integer = OnPage(New Rectangle(photo.Left + 30 + f.Panemb.Width, 0, 0, 0)).X
                   Assert.Equal(Color.White.ToArgb(), pgs(0).GetPixel(second, mid.Y).ToArgb())
                   ' The trial notice is on every page, in red near its foot.
                   For Each pg As Bitmap In pgs
                       Assert.True(Notice(pg, pg.Height))
                   Next
                   ' A preview run again starts again at the first row of the range.
                   Assert.Equal(2, Previewed(f).Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub TypedCardPrintsAtItsSizeWithFixedTextAligned()
        UI.Run(Sub()
                   Dim label As Control = Nothing, photo As Control = Nothing
                   Dim f As Form1 = Designed(label, photo)
                   f.Texcaw.Text = "85"
                   f.Texcah.Text = "54"
                   f.Butymset.PerformClick()
                   f.Chectline.Checked = True
                   Dim a As Control = LayoutTests.Place(f, f.Butgt, 20, 120, 200, 40)
                   UI.Mouse(a, "Down", 5, 5)
                   f.RightAlignButton.PerformClick()
                   f.TButuline.PerformClick()
                   Dim pg As Bitmap = Previewed(f)(0)
                   ' The cut lines of the cards, 85 x 54 mm, lie 335 x 213 hundredths of an inch apart.
                   Dim dark = Function(x As Integer, y As Integer) pg.GetPixel(x, y).R < 128
                   Assert.Equal(New Integer() {335, 670}, Enumerable.Range(100, 600).Where(Function(x) dark(x, 100)).ToArray())
                   Assert.Equal(New Integer() {213, 426}, Enumerable.Range(100, 400).Where(Function(y) dark(100, y)).ToArray())
                   ' A fixed text keeps its alignment and underline.
                   Using expected As Bitmap = Drawn(a.Text, a, New Font(a.Font, FontStyle.Underline), Module2.RightFormat, pg.Size)
                       Assert.True(Same(pg, expected, OnPage(a.Bounds)))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub LandscapePageHoldsThreeCardsAcross()
        UI.Run(Sub()
                   DataTests.Choose(DataTests.Students)
                   Dim f As Form1 = LayoutTests.NewForm1()
                   f.Radhx.Checked = True
                   f.Bupaok.PerformClick()
                   f.CardsPerRowNumericUpDown.Value = 3
                   f.NUscot.Value = 2
                   f.Butymset.PerformClick()
                   f.TButopen.PerformClick()
                   f.Chectline.Checked = True
                   f.frtex.Text = "2"
                   f.lrtex.Text = "4"
                   ' The third card's right cut line, 389 canvas pixels after it starts at 2 x 389, and
                   ' the trial notice 30 above the foot of the turned page.
                   Dim whole = Function(pg As Bitmap) Enumerable.Range(1145, 10).Any(Function(x) pg.GetPixel(x, 100).R < 128) And Notice(pg, 827)
                   Dim shown As Bitmap = Previewed(f).Single()
                   Assert.Equal(New Size(1169, 827), shown.Size)
                   Assert.True(whole(shown))
                   ' Printed, Mono gives the landscape page the bounds of the paper as it stands.
                   Using paper As New Bitmap(1169, 1169)
                       Dim g As Graphics = Graphics.FromImage(paper)
                       g.Clear(Color.White)
                       Dim ps As PageSettings = CType(UI.Field(f, "ps"), PageSettings)
                       UI.Invoke(f, "pd_BeginPrint", f, New PrintEventArgs())
                       UI.Invoke(f, "pd_PrintPage", f, New PrintPageEventArgs(g, ps.Bounds, New Rectangle(0, 0, 827, 1169), ps))
                       Assert.True(whole(paper))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RangeOutsideTheDataRowsIsRefused()
        UI.Run(Sub()
                   Dim label As Control = Nothing, photo As Control = Nothing
                   Dim f As Form1 = Designed(label, photo)
                   f.lrtex.Text = "7"
                   UI.Previews.Clear()
                   f.TButbrowe.PerformClick()
                   Assert.StartsWith("打印范围设置错误", UI.Messages.Last())
                   Assert.Empty(UI.Previews)
               End Sub)
    End Sub

    ''' <summary>
    ''' Text drawn as printzs draws the first card of a page with margins of 1: three times as fine,
    ''' from canvas pixels to hundredths of an inch, then scaled down.
    ''' </summary>
    Private Shared Function Drawn(ByVal s As String, ByVal c As Control, ByVal font As Font, ByVal sf As StringFormat, ByVal size As Size) As Bitmap
        Dim page As New Bitmap(size.Width, size.Height)
        Using fine As New Bitmap(size.Width * 3, size.Height * 3)
            Using g As Graphics = Graphics.FromImage(fine)
                g.ScaleTransform(3, 3)
                g.TranslateTransform(1, 1)
                g.ScaleTransform(ToInch, ToInch)
                g.TranslateTransform(-1, -1)
                g.DrawString(s, font, Brushes.Black, New RectangleF(1 + c.Left, 1 + c.Top, c.Width, c.Height), sf)
            End Using
            Using g As Graphics = Graphics.FromImage(page)
                g.Clear(Color.White)
                g.DrawImage(fine, 0, 0, size.Width, size.Height)
            End Using
        End Using
        Return page
    End Function

    ''' <summary>Hundredths of an inch to a canvas pixel, at 4 pixels to the mm.</summary>
    Private Const ToInch As Single = 100 / 25.4F / 4

    ''' <summary>Where a box on the first card lies on a page with margins of 1.</summary>
    Private Shared Function OnPage(ByVal r As Rectangle) As Rectangle
        Return Rectangle.Round(New RectangleF(1 + r.X * ToInch, 1 + r.Y * ToInch, r.Width * ToInch, r.Height * ToInch))
    End Function

    ''' <summary>Whether the trial notice stands in red 30 above the foot of a page.</summary>
    Private Shared Function Notice(ByVal pg As Bitmap, ByVal foot As Integer) As Boolean
        Return Enumerable.Range(foot - 30, 15).Any(Function(y) Enumerable.Range(0, 300).Any(Function(x) pg.GetPixel(x, y).R > 200 And pg.GetPixel(x, y).G < 100))
    End Function

    Private Shared Function Same(ByVal a As Bitmap, ByVal b As Bitmap, ByVal r As Rectangle) As Boolean
        For y As Integer = r.Top To r.Bottom - 1
            For x As Integer = r.Left To r.Right - 1
                If a.GetPixel(x, y).ToArgb() <> b.GetPixel(x, y).ToArgb() Then Return False
            Next
        Next
        Return True
    End Function
End Class
