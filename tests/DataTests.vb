Imports WindowsApplication1

''' <summary>The spreadsheet jobs: choosing, opening, filtering, statistics, the clipboard, printing.</summary>
Public Class DataTests
    ''' <summary>
    ''' The first row is the header and five students follow. Their classes come out as two, two and
    ''' one, which is what the statistics test counts.
    ''' </summary>
    Public Shared ReadOnly Students As String()() = {
        New String() {"学号", "姓名", "班级"},
        New String() {"1001", "张三", "一班"},
        New String() {"1002", "李四", "二班"},
        New String() {"1003", "王五", "一班"},
        New String() {"1004", "赵六", "三班"},
        New String() {"1005", "钱七", "二班"}}

    ''' <summary>A workbook whose data sheet is not the first, chosen as Formexcel saves it.</summary>
    Public Shared Function Choose(ByVal rows As String()()) As String
        ' A cover sheet comes first, so the data sits on the second sheet. A program that read the
        ' first sheet instead of the saved sheet setting would fail every test built on this.
        Dim path As String = Workbook.Make(Workbook.Sheet("封面", New String() {"说明"}), Workbook.Sheet("学生", rows))
        SaveSetting("xkdy", "jdtbale", "fname", path)
        ' The sheet name carries the trailing "$", the same form that Formexcel lists and saves in
        ' the test below.
        SaveSetting("xkdy", "jdtbale", "sheet", "学生$")
        ' readsz runs only after both settings are written.
        Module2.readsz()
        Return path
    End Function

    ''' <summary>A new Form1 with the students' sheet opened by TButopen, on the data tab.</summary>
    Public Shared Function Opened() As Form1
        Choose(Students)
        Dim f As Form1 = LayoutTests.NewForm1()
        ' A fresh form and a fresh choice come before the open, so no grid content carries over
        ' from an earlier test.
        f.TButopen.PerformClick()
        f.TabControl1.SelectedIndex = 1
        Return f
    End Function

    Private Shared Function Column(ByVal f As Form1, ByVal c As Integer) As String()
        ' The loop runs from row 1 to Rows - 1, which skips grid row 0. With the 7 rows of the
        ' students' sheet that gives 6 strings: the sheet's header and the five numbers.
        Return Enumerable.Range(1, f.Grid1.Rows - 1).Select(Function(r) f.Grid1.Cell(r, c).Text).ToArray()
    End Function

    <Fact>
    Public Sub FormexcelSavesTheChosenWorkbookAndSheet()
        UI.Run(Sub()
                   Dim path As String = Workbook.Make(Workbook.Sheet("封面", New String() {"说明"}), Workbook.Sheet("学生", Students))
                   UI.Messages.Clear()
                   ' Setting the My.Forms instance to Nothing makes the next read create a new
                   ' Formexcel, so no path or list survives from another test.
                   WindowsApplication1.My.MyProject.Forms.Formexcel = Nothing
                   Dim fx As Formexcel = WindowsApplication1.My.MyProject.Forms.Formexcel
                   fx.Show()
                   fx.Texfile.Text = ""
                   ' With an empty path, OK only reports the message and the form stays as it is.
                   fx.Butok.PerformClick()
                   Assert.Equal("请选择Excel数据表文件！", UI.Messages.Last())
                   fx.Texfile.Text = path
                   ' The sheet list fills as soon as the path is typed, in workbook order, before
                   ' OK is pressed.
                   Assert.Equal(New Object() {"封面$", "学生$"}, fx.Lissheet.Items.Cast(Of Object)().ToArray())
                   fx.Lissheet.SelectedIndex = 1
                   fx.Butok.PerformClick()
                   Assert.Equal(path, Module2.FileSetting)
                   Assert.Equal("学生$", Module2.SheetSetting)
                   Assert.Equal(path, GetSetting("xkdy", "jdtbale", "fname"))
                   Assert.False(fx.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpeningFillsTheGridListsAndPrintRange()
        UI.Run(Sub()
                   Dim f As Form1 = Opened()
                   Assert.True(Module2.opexce)
                   ' The grid holds one more row and one more column than the sheet's 6 x 3. Its
                   ' data starts at Cell(1, 1), which holds the header.
                   Assert.Equal(7, f.Grid1.Rows)
                   Assert.Equal(4, f.Grid1.Cols)
                   Assert.Equal(New String() {"学号", "1001", "1002", "1003", "1004", "1005"}, Column(f, 1))
                   ' The column list starts with an empty entry, then the sheet's three headers.
                   Assert.Equal(New Object() {"", "学号", "姓名", "班级"}, f.Comcol.Items.Cast(Of Object)().ToArray())
                   Assert.Equal(3, f.Comtj.Items.Count)
                   Assert.Equal("2.姓名", f.ItemContextMenu.Items(1).Text)
                   Assert.Equal(Module2.FileSetting, f.Texbt.Text)
                   Assert.Equal("共[2]行", f.TSLabrow.Text)
                   ' Rows picked in the grid become the print range.
                   f.Grid1.ClearSelection()
                   For r As Integer = 2 To 4
                       ' Item(column, row) lands on Cell(row + 1, column + 1). Selecting Item rows
                       ' 2 to 4 therefore gives a print range of 3 to 5 and a count of 3.
                       f.Grid1.Item(0, r).Selected = True
                   Next
                   UI.Mouse(f.Grid1, "Up", 5, 5)
                   Assert.Equal("3", f.frtex.Text)
                   Assert.Equal("5", f.lrtex.Text)
                   Assert.Equal("共[3]行", f.TSLabrow.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub FilterShowsTheRowsThatMeetTheCondition()
        UI.Run(Sub()
                   Dim f As Form1 = Opened()
                   f.Comxm1.SelectedIndex = 2
                   f.Comgx1.Text = "="
                   f.Butsx.PerformClick()
                   ' A missing value stops the filter before it runs, and the grid keeps its 7
                   ' rows.
                   Assert.Equal("筛选条件没有设置完整！", UI.Messages.Last())
                   Assert.Equal(7, f.Grid1.Rows)
                   f.Comvu1.Text = "一班"
                   f.Butsx.PerformClick()
                   ' The header row is tested like any data row. Its class cell does not equal the
                   ' value, so "=" drops it.
                   Assert.Equal(New String() {"1001", "1003"}, Column(f, 1))
                   f.Comgx1.Text = "<>"
                   f.Butsx.PerformClick()
                   ' With "<>", the header's class cell differs from the value, so the header
                   ' stays on as the first of four rows.
                   Assert.Equal(New String() {"学号", "1002", "1004", "1005"}, Column(f, 1))
                   f.Butall.PerformClick()
                   Assert.Equal(7, f.Grid1.Rows)
                   ' An empty cell does not end the list of values.
                   Choose({New String() {"学号", "姓名"}, New String() {"1001"}, New String() {"1002", "李四"}})
                   ' The same form opens the new workbook, so this also checks that a second open
                   ' replaces the value lists.
                   f.TButopen.PerformClick()
                   f.Comxm1.SelectedIndex = 1
                   ' The name column has a gap in its first data row. The list still picks up the
                   ' name after the gap and leaves the empty cell out.
                   Assert.Equal(New Object() {"李四"}, f.Comvu1.Items.Cast(Of Object)().ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub StatisticsCountTheRowsOfEachValue()
        UI.Run(Sub()
                   Dim f As Form1 = Opened()
                   f.Buttj.PerformClick()
                   Assert.Equal("请先设置统计分组，再统计！", UI.Messages.Last())
                   ' Index 2 of the three grouping entries picks the class column.
                   f.Comtj.SelectedIndex = 2
                   f.Buttj.PerformClick()
                   Assert.Equal("总数", f.Grid1.Cell(0, 2).Text)
                   ' ToDictionary throws on a repeated key, so this line also proves that each
                   ' value appears on one row only. The fourth row is one more than the three
                   ' classes.
                   Dim counts = Enumerable.Range(1, f.Grid1.Rows - 1).ToDictionary(Function(r) f.Grid1.Cell(r, 1).Text, Function(r) f.Grid1.Cell(r, 2).Text)
                   Assert.Equal("2", counts("一班"))
                   Assert.Equal("2", counts("二班"))
                   Assert.Equal("1", counts("三班"))
                   Assert.Equal(4, counts.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub EditMenuCutsCopiesAndPastesCells()
        UI.Run(Sub()
                   Dim f As Form1 = Opened()
                   f.Grid1.ClearSelection()
                   f.Grid1.Item(1, 1).Selected = True
                   f.Grid1.Item(2, 1).Selected = True
                   ' Item(1,1) and Item(2,1) are Cell(2,2) and Cell(2,3): the first student's name
                   ' and class. Pasting at Item(1,4) writes them to Cell(5,2) and Cell(5,3).
                   f.CtMenuItem.PerformClick()
                   f.Grid1.ClearSelection()
                   f.Grid1.Item(1, 4).Selected = True
                   f.PtMenuItem.PerformClick()
                   Assert.Equal("张三", f.Grid1.Cell(5, 2).Text)
                   Assert.Equal("一班", f.Grid1.Cell(5, 3).Text)
                   ' The selection is still the single pasted cell, so the cut clears only
                   ' Cell(5,2) and puts its text alone on the clipboard.
                   f.TtMenuItem.PerformClick()
                   Assert.Equal("", f.Grid1.Cell(5, 2).Text)
                   Assert.Equal("张三", Clipboard.GetText())
               End Sub)
    End Sub

    <Fact>
    Public Sub FileMenuPrintsTheGridOverPages()
        UI.Run(Sub()
                   ' 120 data rows of two columns give a grid long enough to run over several
                   ' pages.
                   Choose(Enumerable.Range(0, 120).Select(Function(i) New String() {CStr(i), "名" & i}).ToArray())
                   Dim f As Form1 = LayoutTests.NewForm1()
                   f.TButopen.PerformClick()
                   f.TabControl1.SelectedIndex = 1
                   UI.Shown.Clear()
                   f.PrvMenuItem.PerformClick()
                   f.PrvMenuItem.PerformClick()
                   ' Both previews record the same 3, so a second preview does not carry on from
                   ' where the first one stopped.
                   Assert.Equal(New Integer() {3, 3}, UI.Shown.ToArray())
                   ' After a preview the menu still prints.
                   Dim n As Integer = PrintTests.PdfCount()
                   f.PrMenuItem.PerformClick()
                   PrintTests.WaitForPdf(n)
               End Sub)
    End Sub
End Class
