' Handles the main form's record editing, filtering and page layout. Rows edited in Grid1 become
' INSERT, UPDATE and DELETE statements for the table named by actable, which are run through
' ClassDB. The filter and count buttons rebind Grid1 to results read from the sheet named by
' FileSetting and SheetSetting, and Butall rebinds the full extable. Paper size, orientation and
' margins typed on the form fill the shared ps settings, set the size of Panemb and redraw two
' rulers. Butymset_Click then splits that page into a grid of cards and resizes Panemb to one
' card, so it depends on ps having been set first.
Imports System.Data.OleDb
Imports FlexCell
Imports System.IO
Imports System.Drawing.Printing
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Panemb.Width = 827
        Panemb.Height = 1169
        _activePanel = Panemb
        ' setpaper resizes Panemb again from the page text boxes, so the size set above stays only
        ' if setpaper throws before it reaches Panemb.Size.
        setpaper()
        addfront()
        Module2.readsz()
        ExtensionComboBox.Items.Clear()
        ExtensionComboBox.Items.Add(".jpg")
        ExtensionComboBox.Items.Add(".bmp")
        ExtensionComboBox.SelectedIndex = 0
        Gropic.Enabled = False
        Gropho.Enabled = False
        savlcItem.Image = TButlsave.Image

        ' Fills the comparison operators before Groymset is disabled. The False set after this
        ' overrides the True that setpaper set, so the card layout group stays locked until Bupaok
        ' is clicked.
        sxset()
        Groymset.Enabled = False
        _previewRow = Convert.ToInt32(PreviewRowNumericUpDown.Value)
        Call tooltf(False)
        Groymset.Enabled = False
    End Sub
    ''' <summary>
    ''' Builds one INSERT from Grid1. Each row from 2 onward gives a field name in column 1 and a
    ''' value in column 2, and coltype(i - 1) gives its type. For example, rows Name/A'B (String)
    ''' and Age/3.5 (Double) give INSERT INTO actable([Name],[Age]) VALUES ('A''B',3.5).
    ''' </summary>
    Private Sub savedate()
        Dim Fstr As String = ""
        Dim vstr As String = ""
        Dim t As Integer
        Dim sqlql As String
        Dim i As Integer
        Dim ok As Boolean = True
        With Me.Grid1
            For i = 2 To .Rows - 1
                Dim fname As String = sqlname(.Cell(i, 1).Text)
                ' A rejected name, date or number only clears ok. The loop still finishes, and the
                ' statement is then not run.
                If fname Is Nothing Then ok = False

                If coltype(i - 1) = "String" Then
                    vstr = vstr & "'" & Replace(.Cell(i, 2).Text, "'", "''") & "',"
                ElseIf coltype(i - 1) = "DateTime" Then
                    Dim dv As String = sqldate(.Cell(i, 2).Text)
                    If dv Is Nothing Then ok = False
                    vstr = vstr & dv & ","
                ElseIf coltype(i - 1) = "Double" Then
                    Dim nv As String = sqlnumber(.Cell(i, 2).Text)
                    If nv Is Nothing Then ok = False
                    vstr = vstr & nv & ","
                End If
                ' The prompt for an empty cell does not stop the save. An empty String cell is
                ' stored as '', while an empty Date or Double cell fails to parse and clears ok.
                If .Cell(i, 2).Text = "" Then
                    MsgBox(.Cell(i, 1).Text & "没有输入，请输入！")

                End If
                Fstr = Fstr & fname & ","
            Next
        End With
        Fstr = "(" & delast(Fstr, ",") & ")"
        vstr = " VALUES (" & delast(vstr, ",") & ")"
        sqlql = "INSERT INTO " & actable & Fstr & vstr
        ' Setting t to -1 sends a rejected row to the same failure message as a negative count
        ' returned by ClassDB.ExecuteNonQuery.
        If ok Then
            t = ClassDB.ExecuteNonQuery(sqlql)
        Else
            t = -1
        End If
        If t < 0 Then
            MsgBox("保存失败！")
        End If

        ClassDB.disp()
    End Sub

    ''' <summary>
    ''' Quotes a column name in square brackets. Names that are null, empty or contain a bracket
    ''' return Nothing, because a bracket inside would end the quoted name early: "Age" gives [Age],
    ''' and "a]b" gives Nothing.
    ''' </summary>
    Private Function sqlname(ByVal name As String) As String
        If name Is Nothing OrElse name = "" OrElse name.IndexOfAny(New Char() {"["c, "]"c}) >= 0 Then
            Return Nothing
        End If
        Return "[" & name & "]"
    End Function

    ''' <summary>
    ''' Parses with the current culture but writes with the invariant "R" format, so the SQL always
    ''' gets a point as the decimal separator. For example, "3,5" in a comma-decimal culture is
    ''' written as 3.5.
    ''' </summary>
    Private Function sqlnumber(ByVal text As String) As String
        Dim d As Double
        If Double.TryParse(text, d) Then
            Return d.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a Jet date literal wrapped in #. The hyphens and colons are escaped so the culture's
    ''' own date and time separators can't replace them.
    ''' </summary>
    Private Function sqldate(ByVal text As String) As String
        Dim d As DateTime
        If DateTime.TryParse(text, d) Then
            Return "#" & d.ToString("yyyy\-MM\-dd HH\:mm\:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors savedate, but builds [field]=value pairs for an UPDATE limited to the given ID. The
    ''' same ok and empty-cell rules apply.
    ''' </summary>
    Private Sub editdate(ByVal id As Integer)
        Dim Fstr As String = ""
        Dim vstr As String = ""
        Dim t As Integer
        Dim sqlql As String
        Dim i As Integer
        Dim ok As Boolean = True
        With Me.Grid1
            For i = 2 To .Rows - 1

                Dim fname As String = sqlname(.Cell(i, 1).Text)
                If fname Is Nothing Then ok = False
                If coltype(i - 1) = "String" Then
                    vstr = vstr & fname & "='" & Replace(.Cell(i, 2).Text, "'", "''") & "',"
                ElseIf coltype(i - 1) = "DateTime" Then
                    Dim dv As String = sqldate(.Cell(i, 2).Text)
                    If dv Is Nothing Then ok = False
                    vstr = vstr & fname & "=" & dv & ","
                ElseIf coltype(i - 1) = "Double" Then
                    Dim nv As String = sqlnumber(.Cell(i, 2).Text)
                    If nv Is Nothing Then ok = False
                    vstr = vstr & fname & "=" & nv & ","
                End If
                If .Cell(i, 2).Text = "" Then
                    MsgBox(.Cell(i, 1).Text & "没有输入，请输入！")

                End If

            Next
        End With

        vstr = delast(vstr, ",")
        sqlql = "UPDATE " & actable & " SET " & vstr & " where ID=" & id
        If ok Then
            t = ClassDB.ExecuteNonQuery(sqlql)
        Else
            t = -1
        End If
        If t < 0 Then
            MsgBox("保存失败！")
        End If

        ClassDB.disp()
    End Sub
    ''' <summary>
    ''' Deletes the record whose ID is in column 1 of the active row. CInt throws if that cell is
    ''' not numeric.
    ''' </summary>
    Private Sub deldate()
        Dim thisid As Integer = CInt(Grid1.Cell(Grid1.ActiveCell.Row, 1).Text)
        Dim thisrow As Integer = Grid1.ActiveCell.Row
        If thisid < 0 Then
            MsgBox("请先在右表中选择行再编辑！")
            Exit Sub
        End If
        Dim i As Integer
        Dim delsql As String
        Dim t As Integer
        Dim msgstr As String = "确定要删除吗："
        ' The confirmation text joins the cells of columns 2 to Cols - 2 with "/". Column 1 (the
        ' ID) and the last column are left out.
        For i = 2 To Grid1.Cols - 2
            msgstr = msgstr & Grid1.Cell(thisrow, i).Text & "/"
        Next
        If MsgBox(msgstr, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            delsql = "DELETE FROM " & actable & " where ID=" & thisid
            t = ClassDB.ExecuteNonQuery(delsql)
            If t < 0 Then
                MsgBox("删除失败！")
            End If

            ClassDB.disp()
        End If

    End Sub
    Private Sub Butdel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call deldate()

    End Sub
    ''' <summary>
    ''' Fills the operators that Butsx_Click places between the column name and the quoted value.
    ''' </summary>
    Private Sub sxset()
        Dim a() As Object = New String() {">", "<", "=", ">=", "<=", "<>"}
        Dim i As Integer
        Comgx1.Items.Clear()
        For i = 0 To a.GetUpperBound(0)
            Comgx1.Items.Add(a(i))
        Next
    End Sub

    Private Sub Comxm1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Comxm1.SelectedIndexChanged
        Try
            Dim i As Integer
            Dim rows As Integer
            Dim textstr As String

            If Comxm1.Text <> "" Then

                Comvu1.Items.Clear()
                rows = extable.Rows.Count
                textstr = ""
                ' Starts at row 1, so row 0 of extable is never offered as a filter value. Empty
                ' cells are passed over.
                For i = 1 To rows - 1
                    ' Comxm1.SelectedIndex is used directly as the extable column index, so
                    ' Comxm1's items must be in extable's column order.
                    If IsDBNull(extable.Rows(i).Item(Comxm1.SelectedIndex)) Then Continue For
                    textstr = CStr(extable.Rows(i).Item(Comxm1.SelectedIndex))

                    If Not Comvu1.Items.Contains(textstr) Then
                        Comvu1.Items.Add(textstr)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter string such as Name='A''B' and rebinds Grid1 to the rows that
    ''' GetExcelFilteredRowsBySheet returns for it. All three boxes must be filled first.
    ''' </summary>
    Private Sub Butsx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butsx.Click
        Try
            Dim sxstr As String = ""
            If Comxm1.Text = "" Or Comgx1.Text = "" Or Comvu1.Text = "" Then
                MsgBox("筛选条件没有设置完整！")
                Exit Sub
            End If
            sxstr = extable.Columns(Comxm1.SelectedIndex).ColumnName
            sxstr = sxstr & Comgx1.Text & "'" & Replace(Comvu1.Text, "'", "''") & "'"  '注意,筛字段类型，一定要为文体型才能加单引号。
            Dim dt As System.Data.DataTable
            dt = GetExcelFilteredRowsBySheet(FileSetting, SheetSetting, sxstr)
            Grid1.SetDataBinding(dt)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Restores Grid1 to the whole of extable, replacing any filter or count result shown before.
    ''' </summary>
    Private Sub Butall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butall.Click
        Try
            Grid1.SetDataBinding(extable)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebinds Grid1 to the counts per value of the chosen column. As with the filter, the column
    ''' is found by its index in extable.
    ''' </summary>
    Private Sub Buttj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttj.Click
        If Comtj.Text = "" Then
            MsgBox("请先设置统计分组，再统计！")
            Exit Sub
        Else
            Try
                Dim tf As String = ""
                tf = extable.Columns(Comtj.SelectedIndex).ColumnName
                Dim dt As System.Data.DataTable
                dt = GetExcelGroupCountsBySheet(FileSetting, SheetSetting, tf)
                Grid1.SetDataBinding(dt)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Sets column 1 to width ws and centres every column from 1 on. CShort throws for widths above
    ''' 32767.
    ''' </summary>
    Private Sub fatgrid(ByVal ws As Integer)
        With Grid1
            .Column(1).Width = CShort(ws)
            Dim i As Integer
            For i = 1 To .Cols - 1
                .Column(i).Alignment = FlexCell.AlignmentEnum.CenterCenter
            Next
        End With
    End Sub

    Private Sub CtMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtMenuItem.Click
        Grid1.Selection.CopyData()
    End Sub

    Private Sub PrMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrMenuItem.Click
        Try
            ' On the first tab, printing from the menu does nothing. Preview instead goes to
            ' printzs.
            If TabControl1.SelectedIndex = 0 Then
                Exit Sub
            End If
            Grid1.Print()
        Catch ex As Exception    ''测试异常处理语句
            MsgBox(ex.Message, MsgBoxStyle.Critical)    ''Msgbox函数显示
        End Try
    End Sub

    Private Sub PrvMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrvMenuItem.Click
        Try
            If TabControl1.SelectedIndex = 0 Then
                Call printzs("v")
                Exit Sub
            End If
            Grid1.PrintPreview()


        Catch ex As Exception    ''测试异常处理语句
            MsgBox(ex.Message, MsgBoxStyle.Critical)    ''Msgbox函数显示
        End Try
    End Sub

    Private Sub StMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StMenuItem1.Click
        Try
            Grid1.ShowPageSetupDialog()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TtMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TtMenuItem.Click
        Grid1.Selection.CutData()
    End Sub

    Private Sub PtMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PtMenuItem.Click
        Grid1.Selection.PasteData()
    End Sub


    Private Sub TositeMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TositeMenu.Click
        openhelp("http://www.badgeprint.example")
    End Sub

    Private Sub ZcMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZcMenu.Click
        ZhuceForm.ShowDialog()
    End Sub

    Private Sub HelpMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenu.Click
        Dim hpath As String = Application.StartupPath
        ' A trailing separator is added only when missing, so a root startup path does not end up
        ' with two.
        If CStr(hpath.Last) <> IO.Path.DirectorySeparatorChar Then
            hpath = hpath & IO.Path.DirectorySeparatorChar
        End If
        openhelp(hpath & "xkdyhelp.chm")
    End Sub

    Private Sub ATMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ATMenu.Click
        Aboutform.ShowDialog()
    End Sub

    Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dr As DialogResult = FontPicker.ShowDialog()
    End Sub

    ''' <summary>
    ''' Copies bmzxdb.MDB from the program folder into a chosen folder as mybmdb.MDB. It then drops
    ''' the setable and bmtb tables from the copy, so the copy keeps only the other tables.
    ''' </summary>
    Private Sub dbcopy()
        Dim OleComm As OleDbCommand = Nothing
        Dim ExConnection As OleDbConnection = Nothing
        Dim fdbpath, ddbpath, sqlstr As String
        fdbpath = ""
        ddbpath = ""
        sqlstr = ""
        fdbpath = Application.StartupPath
        If CStr(fdbpath.Last) <> "\" Then
            fdbpath = fdbpath & "\"
        End If
        fdbpath = fdbpath & "bmzxdb.MDB"
        dailog.ShowDialog()
        If dailog.SelectedPath <> "" Then
            ddbpath = dailog.SelectedPath
            If CStr(ddbpath.Last) <> "\" Then
                ddbpath = ddbpath & "\"
            End If
            ddbpath = ddbpath & "mybmdb.MDB"
        End If
        Try

            ' File.Copy does not overwrite. An existing target, or a cancelled folder dialog that
            ' leaves ddbpath empty, throws here, and the Catch shows it.
            File.Copy(fdbpath, ddbpath)
            Dim rows As Integer
            Dim Constr As String = ""
            ' The copy is opened through the Jet 4.0 OLE DB provider, which reads .MDB files.
            Constr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ddbpath
            ExConnection = New OleDbConnection(Constr)
            ExConnection.Open()

            sqlstr = "Drop table setable"
            OleComm = New OleDbCommand(sqlstr, ExConnection)
            rows = OleComm.ExecuteNonQuery()
            sqlstr = "Drop table bmtb"
            OleComm = New OleDbCommand(sqlstr, ExConnection)
            rows = OleComm.ExecuteNonQuery()

            ExConnection.Close()
            OleComm.Dispose()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Closes a connection that an exception left open partway through.
            If Not ExConnection Is Nothing AndAlso ExConnection.State = ConnectionState.Open Then
                ExConnection.Close()
            End If
            If Not OleComm Is Nothing Then
                OleComm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Redraws both rulers as bitmaps scaled to Panemb, with one tick per millimetre of the page.
    ''' When Radhx is checked, the typed width and height are swapped to match the turned page.
    ''' </summary>
    Private Sub rulerh()   ''  标尺
        Dim wiw, wih As Single
        wiw = Val(Texw.Text)
        wih = Val(Texh.Text)
        If Radhx.Checked Then
            wiw = Val(Texh.Text)
            wih = Val(Texw.Text)
        Else

        End If
        picRulerW.Width = Panemb.Width
        picRulerH.Height = Panemb.Height
        Dim xbb, ybb As Long
        ' Pixels per millimetre, truncated to a whole number by the Long type. For example, a
        ' width of 840 over 210 mm gives 4. A page size of zero makes the conversion throw, and
        ' setpaper's Catch absorbs it.
        xbb = picRulerW.Width / Val(wiw)
        ybb = Panemb.Height / Val(wih)
        Dim pen1 As New Pen(Color.Blue)
        Dim fm As New Font("Arial", 7)
        Dim bshr As New SolidBrush(Color.Black)
        Dim b2, b1 As Bitmap
        Dim g2, g1 As Graphics
        picTempw.Size = picRulerW.Size
        picTemph.Size = picRulerH.Size
        b1 = New Bitmap(picRulerW.Width, picRulerW.Height)
        b2 = New Bitmap(picRulerH.Width, picRulerH.Height)
        g1 = Graphics.FromImage(b1)
        g2 = Graphics.FromImage(b2)
        Dim j As Integer, xl As Single, yl As Single = 0
        ' Tick lengths are fractions of the ruler's height. Every fifth tick fills the top and
        ' bottom thirds, and the others fill the top and bottom fifths, leaving the middle free
        ' for labels.
        Dim hf1 As Single = picTempw.Height / 3
        Dim hf2 As Single = picTempw.Height / 5
        Dim x1, y1, x2, y2 As Single
        x1 = 0
        y1 = hf1
        x2 = hf1 * 2
        y2 = picTempw.Height
        Dim x3, y3 As Single
        x3 = hf2
        y3 = hf2 * 4


        Dim i As Double, sf As SizeF
        For i = 0 To Val(wiw)
            j = j + 1
            xl = i * xbb
            If i Mod 5 = 0 Then
                g1.DrawLine(pen1, xl, x1, xl, y1)    ''标尺刻度
                g1.DrawLine(pen1, xl, x2, xl, y2)
            Else
                g1.DrawLine(pen1, xl, x1, xl, x3)    ''标尺刻度
                g1.DrawLine(pen1, xl, y3, xl, y2)
            End If
            If i Mod 10 = 0 Then
                sf = g1.MeasureString(CStr(i / 10), fm)
                ' Labels appear every 10 mm as centimetres (i / 10). The 0 label starts at the
                ' tick instead of centring on it, so it is not cut off at the edge.
                If i = 0 Then
                    Dim rcf As New RectangleF(xl, (picTempw.Height - fm.Height) / 2, sf.Width, sf.Height)
                    g1.DrawString(CStr(i / 10), fm, bshr, rcf)
                Else
                    Dim rect1 As New RectangleF(xl - (sf.Width / 2), (picTempw.Height - fm.Height) / 2, sf.Width, sf.Height)
                    g1.DrawString(CStr(i / 10), fm, bshr, rect1)
                End If

            End If        ''标尺刻度
        Next
        ' The earlier images are held until the new ones are assigned, so the picture boxes never
        ' show a disposed image.
        Dim oldw As Image = teigw, oldh As Image = teigh
        teigw = b1
        picRulerW.Image = teigw
        Dim hfa As Single = picTemph.Width / 3
        Dim hfb As Single = picTemph.Width / 5
        Dim x5, y5, x6, y6 As Single
        x5 = 0
        y5 = hf1
        x6 = hf1 * 2
        y6 = picTemph.Width
        Dim x7, y7 As Single
        x7 = hf2
        y7 = hf2 * 4

        ' The vertical ruler repeats the same pattern down the y axis, reusing the horizontal
        ' ruler's hf1 and hf2 for its tick lengths.
        Dim k As Double, hf As SizeF
        For k = 0 To Val(wih)
            j = j + 1
            yl = k * ybb
            If k Mod 5 = 0 Then
                g2.DrawLine(pen1, x5, yl, y5, yl)    ''标尺刻度
                g2.DrawLine(pen1, x6, yl, y6, yl)
            Else
                g2.DrawLine(pen1, x5, yl, x7, yl)    ''标尺刻度
                g2.DrawLine(pen1, y7, yl, y6, yl)
            End If
            If k Mod 10 = 0 Then
                hf = g2.MeasureString(CStr(k / 10), fm)
                If k = 0 Then
                    Dim rcf As New RectangleF((picTemph.Width - fm.Height) / 2, yl, hf.Width, hf.Height)
                    g2.DrawString(CStr(k / 10), fm, bshr, rcf)

                Else
                    Dim rect1 As New RectangleF((picTemph.Width - hf.Width) / 2, yl - (hf.Height / 2), hf.Width, hf.Height)
                    g2.DrawString(CStr(k / 10), fm, bshr, rect1)
                End If

            End If
        Next
        teigh = b2
        picRulerH.Image = teigh
        ' The drawing tools and the rulers' earlier pictures are released.
        g1.Dispose() : g2.Dispose() : pen1.Dispose() : fm.Dispose() : bshr.Dispose()
        If oldw IsNot Nothing Then oldw.Dispose()
        If oldh IsNot Nothing Then oldh.Dispose()

    End Sub
    ''' <summary>
    ''' When a valid printer exists, the loop leaves myPaperSize as the last size the printer lists.
    ''' That size is applied in portrait to pDocument together with the printer name.
    ''' </summary>
    Private Sub pinset() ''设置打印机设置
        Dim i As PaperSize
        If PrinterSettings.InstalledPrinters.Count > 0 Then
            If (ps.PrinterSettings.IsValid) Then
                For Each i In ps.PrinterSettings.PaperSizes
                    myPaperSize = i
                Next
                ps.PaperSize = myPaperSize
                ps.Landscape = False
                pDocument.DefaultPageSettings = ps
                pDocument.PrinterSettings.PrinterName = ps.PrinterSettings.PrinterName
            End If
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MessageBox.Show("没找到打印机")
        Else
            PrintPreviewDialog1.Document = pDocument
            PrintPreviewDialog1.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Switches the sample picture between the portrait and landscape paper images.
    ''' </summary>
    Private Sub Radzx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radzx.CheckedChanged
        If Radzx.Checked Then
            PictureBox1.BackgroundImage = My.Resources.zxpaper

        End If
    End Sub

    Private Sub Radhx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radhx.CheckedChanged
        If Radhx.Checked Then
            PictureBox1.BackgroundImage = My.Resources.hxpaper

        End If
    End Sub

    ''' <summary>
    ''' Groymset is enabled here as well, so the card layout opens even if setpaper failed before
    ''' enabling it.
    ''' </summary>
    Private Sub Bupaok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bupaok.Click
        setpaper()

        Groymset.Enabled = True
    End Sub
    ''' <summary>
    ''' The canvas uses 4 pixels per millimetre at bmzoom 1. For example, 210 × 297 mm gives a
    ''' Panemb of 840 × 1188, or 1188 × 840 when landscape is checked.
    ''' </summary>
    Public Sub setpaper()   ''设置页面的方向，大小
        Try
            bmzoom = 1 : Dim pbh, pbw As Single
            _canvasHeight = Val(Texh.Text) * 4 * bmzoom
            _canvasWidth = Val(Texw.Text) * 4 * bmzoom
            _pageHeight = Val(Texh.Text)
            _pageWidth = Val(Texw.Text)
            Dim ssx, sxx As New Size
            sxx = New Size(_canvasHeight, _canvasWidth)
            ssx = New Size(_canvasWidth, _canvasHeight)

            ' Both branches keep the portrait width and height for the paper size. Turning the
            ' page is left to ps.Landscape.
            If Radhx.Checked Then
                Panemb.Size = sxx
                pbh = _pageHeight
                pbw = _pageWidth
            Else
                Panemb.Size = ssx
                pbh = _pageHeight
                pbw = _pageWidth
            End If
            ps.Landscape = Radhx.Checked
            ' PaperSize takes hundredths of an inch, so millimetres are multiplied by 100 / 25.4.
            ' For example, 210 mm gives 826.77, which rounds to 827 when converted to Integer.
            myPaperSize = New PaperSize("自定义", (100 * pbw) / 25.4, (100 * pbh) / 25.4)
            ps.PaperSize = myPaperSize
            ps.Margins.Left = Convert.ToInt32(NUpleft.Value)
            ps.Margins.Right = Convert.ToInt32(NUpright.Value)
            ps.Margins.Top = Convert.ToInt32(NUptop.Value)
            ps.Margins.Bottom = Convert.ToInt32(NUpbutm.Value)
            Groymset.Enabled = True
            ' The rulers read Panemb's new size, so they must be drawn after the resize above.
            rulerh()
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Works out one card's size from ps and the card counts, either spread evenly over the page or
    ''' typed in millimetres, and resizes Panemb to that card.
    ''' </summary>
    Private Sub Butymset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butymset.Click
        Dim ssx, sxx As New Size
        hcot = Convert.ToInt32(CardsPerRowNumericUpDown.Value)
        scot = Convert.ToInt32(NUscot.Value)
        If Not _textEdited Then
            Dim thisw As Single = ps.PaperSize.Width, thish As Single = ps.PaperSize.Height
            ' PaperSize keeps portrait dimensions, so a landscape page is as wide as the paper is
            ' high.
            If ps.Landscape Then
                thisw = ps.PaperSize.Height
                thish = ps.PaperSize.Width

            End If
            ' Cards share the width left after the margins and the gaps between them. For example,
            ' (827 - 50 - 50 - 1 × 27) / 2 gives 350 per card for two cards.
            kzw = (thisw - ps.Margins.Left - ps.Margins.Right - (hcot - 1) * HorizontalGapNumericUpDown.Value) / hcot
            kzh = (thish - ps.Margins.Top - ps.Margins.Bottom - (scot - 1) * VerticalGapNumericUpDown.Value) / scot
            sxx = New Size(kzw, kzh)
            Texcaw.Text = PixelToMmX(kzw)
            Texcah.Text = PixelToMmY(kzh)

            Panemb.Size = sxx
        Else
            ' Typed card sizes must be between 10 mm and the page size in that direction, as the
            ' page is turned.
            Dim pagew As TextBox = If(ps.Landscape, Texh, Texw), pageh As TextBox = If(ps.Landscape, Texw, Texh)
            If (Val(Texcaw.Text) < 10 Or Val(Texcaw.Text) > Val(pagew.Text)) Then
                MsgBox("证书尺寸太大或太少")
                Exit Sub
            End If
            If (Val(Texcah.Text) < 10 Or Val(Texcah.Text) > Val(pageh.Text)) Then
                MsgBox("证书尺寸太大或太少")
                Exit Sub
            End If
            kzw = MmToPixelX(CSng(Texcaw.Text))
            kzh = MmToPixelY(CSng(Texcah.Text))

            ssx = New Size(kzw, kzh)
            Panemb.Size = ssx
        End If
        ' Shows cards per page as columns times rows, for example 2 × 4 gives [8]. Afterwards the
        ' tools are enabled and GroupBox1 is locked.
        Groymset.Text = "页面设置 每页打印卡证 [" & hcot * scot & "]个"
        tooltf(True)
        GroupBox1.Enabled = False
    End Sub

    Private Sub pd_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)

        ' Every run, a preview or a print, starts again at the first row of the range.
        _printRow = Val(frtex.Text)
        ' IsDisplayedFlag is raised only for a real print, not for a preview.
        If Not pDocument.PrintController.IsPreview Then
            IsDisplayedFlag = True
        End If
    End Sub


End Class
