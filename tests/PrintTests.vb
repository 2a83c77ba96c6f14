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
                   Dim at As New Point(1 + label.Left, 1 + label.Top)
                   Using expected As Bitmap = Drawn("张三", label.Font, New RectangleF(at, label.Size), pgs(0).Size)
                       Assert.True(Same(pgs(0), expected, New Rectangle(at, label.Size)))
                   End Using
                   ' Row 2's photo is found; row 3's (1002) is not, so its place stays white.
                   Dim mid As New Point(1 + photo.Left + 30, 1 + photo.Top + 40)
                   Assert.True(pgs(0).GetPixel(mid.X, mid.Y).R > 200 And pgs(0).GetPixel(mid.X, mid.Y).G < 60)
                   Dim second As Integer = mid.X + f.Panemb.Width
                   Assert.Equal(Color.White.ToArgb(), pgs(0).GetPixel(second, mid.Y).ToArgb())
                   ' The trial notice is on every page, in red near its foot.
                   For Each pg As Bitmap In pgs
                       Assert.True(Enumerable.Range(pg.Height - 30, 15).Any(Function(y) Enumerable.Range(0, 300).Any(Function(x) pg.GetPixel(x, y).R > 200 And pg.GetPixel(x, y).G < 100)))
                   Next
                   ' A preview run again starts again at the first row of the range.
                   Assert.Equal(2, Previewed(f).Count)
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

    ''' <summary>Text drawn as printzs draws a page: three times as fine, then scaled down.</summary>
    Private Shared Function Drawn(ByVal s As String, ByVal font As Font, ByVal r As RectangleF, ByVal size As Size) As Bitmap
        Dim page As New Bitmap(size.Width, size.Height)
        Using fine As New Bitmap(size.Width * 3, size.Height * 3)
            Using g As Graphics = Graphics.FromImage(fine)
                g.ScaleTransform(3, 3)
                g.DrawString(s, font, Brushes.Black, r, Module2.format1)
            End Using
            Using g As Graphics = Graphics.FromImage(page)
                g.Clear(Color.White)
                g.DrawImage(fine, 0, 0, size.Width, size.Height)
            End Using
        End Using
        Return page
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
