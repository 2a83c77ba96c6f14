' Lets a user load a worksheet into Grid1, arrange card objects on a design panel, point them at
' grid columns, and load or clear saved templates. Each placed object is a control whose Tag
' starts with a kind letter A to F. For most kinds the next three digits hold a grid column
' number; after Butp_Click, a C tag holds an image path instead. whodx, dxindex and intotag read
' and write this tag format, and the menu, combo and template code all depend on it.
' TButopen_Click fills the column lists that Comcol_SelectedIndexChanged, getphopht and
' ItemContextMenu_ItemClicked index into, so opening a sheet comes before column assignment.
Imports FlexCell.Grid
Imports System
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Management

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub TButopen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButopen.Click
        Dim bt As String = FileSetting
        Dim yb As String = SheetSetting

        ' An empty path or sheet name, or a missing file, opens Formexcel so the user can set them
        ' again, and nothing is loaded.
        If bt = "" Or yb = "" Then
            Formexcel.ShowDialog()
            Exit Sub
        End If
        If File.Exists(bt) = False Then
            Formexcel.ShowDialog()
            Exit Sub
        End If
        ' A sheet that cannot be read is shown in a message, leaving opexce and the lists unchanged.
        Try
            extable = GetExcelToDataTableBySheet(bt, yb)
            ' sxtable and extable refer to the same DataTable object, not to two copies.
            sxtable = extable
            Grid1.SetDataBinding(extable)
            Comcol.Items.Clear()
            ' The blank first entry makes a Comcol index equal to a Grid1 column number, since the
            ' loop below starts at column 1. getphopht and Comcol_SelectedIndexChanged use the
            ' index directly as that column.
            Comcol.Items.Add("")
            ItemContextMenu.Items.Clear()
            Comxm1.Items.Clear()
            Comtj.Items.Clear()
            ' Row 1 of the bound grid holds the column headers, so each list gets one entry per
            ' data column, from 1 to Cols - 1.
            For i As Integer = 1 To Grid1.Cols - 1
                Comcol.Items.Add(Grid1.Cell(1, i).Text)
                Comxm1.Items.Add(Grid1.Cell(1, i).Text)
                Comtj.Items.Add(Grid1.Cell(1, i).Text)
                ' This "index.name" form is parsed back in ItemContextMenu_ItemClicked, so the number must
                ' stay before the dot.
                ItemContextMenu.Items.Add(CStr(i) + "." + Grid1.Cell(1, i).Text)
            Next
            Texbt.Text = bt
            ' Presets the print row range from DataStartRow. With more than 10 rows the end row is
            ' 6, with 6 to 10 rows it is 3, and with 5 rows or fewer both boxes keep their old
            ' values.
            If Grid1.Rows > 10 Then
                frtex.Text = DataStartRow
                lrtex.Text = 6
            ElseIf Grid1.Rows > 5 Then
                frtex.Text = DataStartRow
                lrtex.Text = 3
            End If
            getdycol()
            opexce = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Sub menclick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ExcelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelMenu.Click
        Formexcel.ShowDialog()
    End Sub

    ''' <summary>
    ''' Every step button clamps the step to 1..5, but an out-of-range value becomes 1, not the
    ''' nearest limit; a value of 8 steps by 1. Raddx chooses resizing (towith/toheight); otherwise
    ''' the object is moved (toleft/totop).
    ''' </summary>
    Private Sub Butright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butright.Click
        Dim di As Integer
        di = StepNumericUpDown.Value
        If di > 5 Or di < 1 Then
            di = 1
        End If
        If Raddx.Checked = True Then
            towith(di)
        Else
            toleft(di)
        End If
    End Sub

    Private Sub Butleft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butleft.Click
        Dim di As Integer
        di = StepNumericUpDown.Value
        If di > 5 Or di < 1 Then
            di = 1
        End If
        If Raddx.Checked = True Then
            towith(-di)
        Else
            toleft(-di)
        End If
    End Sub

    Private Sub Buttop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttop.Click
        Dim di As Integer
        di = StepNumericUpDown.Value
        If di > 5 Or di < 1 Then
            di = 1
        End If
        ' The signs differ by mode. In resize mode Buttop passes +di to toheight, while in move
        ' mode it passes -di to totop, so "up" lowers Top.
        If Raddx.Checked = True Then
            toheight(di)
        Else
            totop(-di)
        End If
    End Sub

    Private Sub Butboot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butboot.Click
        Dim di As Integer
        di = StepNumericUpDown.Value
        If di > 5 Or di < 1 Then
            di = 1
        End If
        If Raddx.Checked = True Then
            toheight(-di)
        Else
            totop(di)
        End If
    End Sub

    ''' <summary>
    ''' Each placement button shows a cross cursor on Panemb and TabPage5, sets cour, and stores a
    ''' kind number in _placeKind. This one and Butbp_Click both store 4.
    ''' </summary>
    Private Sub Butpho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Panemb.Cursor = Cursors.Cross
        TabPage5.Cursor = Cursors.Cross
        cour = True
        _placeKind = 4
    End Sub

    Private Sub Butgt_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Butgt.MouseMove

    End Sub

    Private Sub Butgt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butgt.Click
        Panemb.Cursor = Cursors.Cross
        TabPage5.Cursor = Cursors.Cross
        cour = True
        _placeKind = 1
    End Sub

    Private Sub Butbt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butbt.Click
        Panemb.Cursor = Cursors.Cross
        TabPage5.Cursor = Cursors.Cross
        cour = True
        _placeKind = 2
    End Sub

    Private Sub Butgp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butgp.Click
        Panemb.Cursor = Cursors.Cross
        TabPage5.Cursor = Cursors.Cross
        cour = True
        _placeKind = 3
    End Sub

    Private Sub Butbp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butbp.Click
        Panemb.Cursor = Cursors.Cross
        TabPage5.Cursor = Cursors.Cross
        cour = True
        _placeKind = 4
    End Sub

    ''' <summary>
    ''' Loads an image file into the selected object only when its tag kind is C. The tag then
    ''' becomes "C" plus the full path, so it no longer holds a three-digit column.
    ''' </summary>
    Private Sub Butp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butp.Click
        Dim myimg As PictureBox
        Dim ofdg As New OpenFileDialog()
        ofdg.Filter = "图片文件 (*.bmp)|*.bmp|图片文件 (*.jpg)|*.jpg|所有文件 (*.*)|*.*"
        ofdg.RestoreDirectory = True
        ofdg.FileName = ""
        If ofdg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Labph.Text = ofdg.FileName
            If Labph.Text = "" Then Exit Sub
            If File.Exists(Labph.Text) = False Then Exit Sub
            If ACrol Is Nothing Then Exit Sub
            If whodx(ACrol.Tag) = "C" Then
                If TypeOf ACrol Is PictureBox Then
                    myimg = CType(ACrol, PictureBox)
                    ' Image.FromFile keeps the file open for as long as the Image exists.
                    myimg.Image = Image.FromFile(Labph.Text)
                    myimg.SizeMode = PictureBoxSizeMode.StretchImage
                End If
                ACrol.Tag = "C" + Labph.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the dialog is cancelled, SelectedPath is normally empty and the directory box keeps its
    ''' text. Setting Texphdir.Text fires Texphdir_TextChanged, which refreshes the photo path
    ''' preview.
    ''' </summary>
    Private Sub Butpicdir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butpicdir.Click
        Dim fd As New FolderBrowserDialog
        fd.ShowDialog()
        If fd.SelectedPath <> "" Then
            Texphdir.Text = fd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Returns the tag's kind letter. An empty tag, and a Nothing tag (VB compares Nothing equal to
    ''' ""), gives "N", which matches none of the kinds A to F.
    ''' </summary>
    Public Function whodx(ByVal s As String) As String
        If s <> "" Then
            Return s.Substring(0, 1)
        End If
        Return "N"
    End Function

    ''' <summary>
    ''' Reads characters 1 to 3 of a tag as its column number, so "B045" gives 45. Tags shorter than
    ''' four characters give 0.
    ''' </summary>
    Public Function dxindex(ByVal s As String) As Integer
        If s.Length < 4 Then Return 0
        Return Val(s.Substring(1, 3))
    End Function

    ''' <summary>
    ''' Keeps the kind letter of d and writes s as three zero-padded digits. For example, intotag(7,
    ''' "B012") gives "B007" and intotag(45, "D") gives "D045". Values outside 0..999 fall back to
    ''' "001".
    ''' </summary>
    Public Function intotag(ByVal s As Integer, ByVal d As String) As String
        Dim abc As String = whodx(d)
        Dim tt As String = "001"
        If s > -1 And s < 10 Then
            tt = "00" + CStr(s)
        End If
        If s > 9 And s < 100 Then
            tt = "0" + CStr(s)
        End If
        If s > 99 And s < 1000 Then
            tt = CStr(s)
        End If
        Return abc + tt
    End Function

    ''' <summary>
    ''' A missing selection (-1) is treated as index 0. Only kind D tags take the column, so
    ''' choosing index 4 makes a D tag "D004"; tags of other kinds are left alone.
    ''' </summary>
    Private Sub Comcol_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Comcol.SelectedIndexChanged
        Dim i As Integer

        If ACrol Is Nothing Then Exit Sub
        i = Comcol.SelectedIndex
        If i < 0 Then
            i = 0
        End If
        If whodx(ACrol.Tag) = "D" Then
            ACrol.Tag = intotag(i, ACrol.Tag)
        End If
        Labphopht.Text = getphopht()
    End Sub

    ''' <summary>
    ''' Builds the photo path from the directory, the cell in row DataStartRow of the chosen column,
    ''' and the extension. For example, directory "C:\pics", a cell value of "1024" and ".jpg" give
    ''' "C:\pics\1024.jpg". A missing directory or column returns an error message instead of a
    ''' path.
    ''' </summary>
    Public Function getphopht() As String
        Dim dir As String = Texphdir.Text
        Dim dirt As String = ""
        Dim kmz As String = ""
        Dim colint As Integer

        colint = Comcol.SelectedIndex
        If dir = "" Then
            Return "照片文件设置错误！没有设置照片存入的目录。"
        End If
        ' Adds a backslash only when one is missing, so "C:\pics" and "C:\pics\" give the same
        ' result.
        If dir.LastOrDefault <> "\" Then
            dirt = dir + "\"
        Else
            dirt = dir
        End If
        If colint < 0 Then
            Return "照片文件设置错误！没有设置照片文件名对应的列。"
        End If

        kmz = Grid1.Cell(DataStartRow, colint).Text + ExtensionComboBox.Text
        Return dirt + kmz
    End Function

    Private Sub ExtensionComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExtensionComboBox.SelectedIndexChanged
        Labphopht.Text = getphopht()
    End Sub

    Private Sub Texphdir_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Texphdir.TextChanged
        Labphopht.Text = getphopht()
    End Sub

    ''' <summary>
    ''' Menu items read "column.name". The part before the first dot is the grid column index written
    ''' into the selected object's tag.
    ''' </summary>
    Private Sub ItemContextMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ItemContextMenu.ItemClicked
        Dim items As String = e.ClickedItem.Text
        ' IndexOf finds the first dot, and the test po > 0 below also rejects items that begin
        ' with a dot. Header text that contains dots is therefore kept whole after the index.
        Dim po As Integer = items.IndexOf(".")
        Dim col1 As String = ""
        Dim col2 As String = ""
        Dim bm As String = ""
        ' _previewRow must be a data row, so it has to stay below Grid1.Rows - 1.
        If _previewRow > Grid1.Rows - 1 Then
            MsgBox("填充项设置错误！，请在软件左下角，点击[设置]进入设置选项卡，在填充对象显示 中设置一个小于数据表中总行数的值。")
            Exit Sub
        End If
        If po > 0 Then
            col1 = items.Substring(0, po)
            col2 = items.Substring(po + 1)
            If ACrol Is Nothing Then
                MsgBox("没有选择对象，请选在对象右下角（鼠标为十字时）单击选择。")
                Exit Sub
            End If
            If whodx(ACrol.Tag) = "B" Then
                ' Only kind B (label) and kind E (postal code control) objects take a column from
                ' this menu; other kinds are left unchanged. Val("3") gives column 3, so the tag
                ' becomes "B003".
                ACrol.Tag = intotag(Val(col1), ACrol.Tag)
                If Val(col1) >= 0 Then
                    ' The label previews the value from row _previewRow of the chosen column.
                    ACrol.Text = Grid1.Cell(_previewRow, Val(col1)).Text
                End If
            End If
            If whodx(ACrol.Tag) = "E" Then
                ACrol.Tag = intotag(Val(col1), ACrol.Tag)
                Dim myyzbm As PostalCodeControl = CType(ACrol, PostalCodeControl)
                If Val(col1) >= 0 Then
                    bm = Grid1.Cell(_previewRow, Val(col1)).Text
                    myyzbm.PostalCode = bm
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a trailing separator to the startup folder only when it lacks one, then opens the help
    ''' file stored next to the executable.
    ''' </summary>
    Private Sub PostalCodeHelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PostalCodeHelpButton.Click
        Dim path As String = Application.StartupPath
        If path.Last <> IO.Path.DirectorySeparatorChar Then
            path += IO.Path.DirectorySeparatorChar
        End If
        openhelp(path + "xkdyhelp.chm")
    End Sub

    ''' <summary>
    ''' Toggles the background of the visible design panel: Panemb on the first tab, otherwise
    ''' _activePanel. An existing image is disposed and cleared; otherwise a picked file is loaded.
    ''' The button caption shows what the next click will do.
    ''' </summary>
    Private Sub Butrec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butrec.Click
        Dim mypan As Panel
        If TabControl2.SelectedIndex = 0 Then
            mypan = Panemb
        Else
            mypan = _activePanel
        End If
        If mypan.BackgroundImage IsNot Nothing Then
            Butrec.Text = "背景"
            mypan.BackgroundImage.Dispose()
            mypan.BackgroundImage = Nothing
        Else
            Dim bjimg As String
            Dim ofdbj As New OpenFileDialog()
            ofdbj.Filter = "图片文件 (*.jpg)|*.jpg|图片文件 (*.bmp)|*.bmp|所有文件 (*.*)|*.*"
            ofdbj.RestoreDirectory = True
            ofdbj.FileName = ""
            If ofdbj.ShowDialog = Windows.Forms.DialogResult.OK Then
                bjimg = ofdbj.FileName
                If File.Exists(bjimg) = False Then Exit Sub
                mypan.BackgroundImage = Bitmap.FromFile(bjimg)
                mypan.BackgroundImageLayout = ImageLayout.Stretch
                ' bjimgpt records the loaded background path for use outside this handler.
                bjimgpt = bjimg
                Butrec.Text = "清除"
            End If
        End If
    End Sub

    Private Sub ObjectGroupBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectGroupBox.Enter

    End Sub

    Private Sub TButbrowe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButbrowe.Click
        printzs("v")
    End Sub

    ''' <summary>
    ''' Copies the grid selection into the row range boxes and shows the count. Selecting rows 3 to
    ''' 7 shows 7 - 3 + 1 = 5 rows.
    ''' </summary>
    Private Sub Grid1_MouseUp(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid1.MouseUp
        frtex.Text = CStr(Grid1.Selection.FirstRow)
        lrtex.Text = CStr(Grid1.Selection.LastRow)
        TSLabrow.Text = "共[" + CStr(Val(lrtex.Text) - Val(frtex.Text) + 1) + "]行"
    End Sub

    ''' <summary>
    ''' Recounts from the text boxes rather than the grid, so rows typed by hand are counted too.
    ''' Val turns non-numeric text into 0.
    ''' </summary>
    Sub getdycol()
        TSLabrow.Text = "共[" + CStr(Val(lrtex.Text) - Val(frtex.Text) + 1) + "]行"
    End Sub

    Private Sub frtex_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles frtex.LostFocus
        getdycol()
    End Sub

    Private Sub lrtex_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lrtex.LostFocus
        getdycol()
    End Sub

    Private Sub TButlsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButlsave.Click
        savemb("o")
    End Sub

    Private Sub TButsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButsave.Click
        savemb("s")
    End Sub

    ''' <summary>
    ''' The End statement stops the process at once, without the normal form closing events.
    ''' </summary>
    Private Sub 退出XToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 退出XToolStripMenuItem.Click
        End
    End Sub

    ''' <summary>
    ''' Loads a template: page settings go to the layout controls, then the panel's old kind A to F
    ''' objects are replaced with ones rebuilt from the saved items. Any exception is shown in a
    ''' message box and the load stops at that point.
    ''' </summary>
    Private Sub opmb()
        Dim mbstr As String
        Try
            Dim exmess As String = "Excel数据表还没有打开！请先打开与本模板对应的Excel数据表（点击工具栏上的第一个打开按钮）" + Separator + Separator
            exmess = exmess + "在Excel数据表还没有打开的情况下，要打开模板吗？"
            ' Without an open worksheet the user may still continue. Previews for kinds B and E
            ' then depend on whatever Grid1 holds.
            If opexce = False Then
                If MsgBox(exmess, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Else
                    Exit Sub
                End If
            End If
            Dim ofdg As New OpenFileDialog()
            Dim mbstra As String = ""
            ofdg.Filter = "胸卡模板文件 (*.xkm)|*.xkm|All files (*.*)|*.*"
            ofdg.RestoreDirectory = True
            If ofdg.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            Dim dxlx As String() = {"A", "B", "C", "D", "E", "F"}
            mbstra = ofdg.FileName
            If mbstra = "" Then
                Exit Sub
            End If
            ' pk holds the saved DrawItem entries, and the page values below are then read from
            ' LoadedPageLayout.
            Dim pk As ArrayList = xmlread(mbstra)
            GroupBox1.Enabled = True
            Texw.Text = LoadedPageLayout.PageWidth
            Texh.Text = LoadedPageLayout.PageHeight
            If LoadedPageLayout.Landscape.ToLower = "true" Then
                Radhx.Checked = True
            Else
                Radzx.Checked = True
            End If
            Texphdir.Text = LoadedPageLayout.PhotoDirectory
            ' The saved photo column is selected only if Comcol has that many entries, which
            ' depends on a sheet being open.
            If Comcol.Items.Count > LoadedPageLayout.PhotoColumn Then
                Comcol.SelectedIndex = LoadedPageLayout.PhotoColumn
            End If
            ExtensionComboBox.Text = LoadedPageLayout.PhotoExtension
            NUptop.Value = LoadedPageLayout.martop
            NUpbutm.Value = LoadedPageLayout.marbut
            NUpleft.Value = LoadedPageLayout.marleft
            NUpright.Value = LoadedPageLayout.marright
            ' The margin click runs only after all four margins are set, and Butymset runs after
            ' the card counts, gaps and sizes, so each apply step sees the new values.
            Bupaok.PerformClick()
            CardsPerRowNumericUpDown.Value = LoadedPageLayout.hcot
            NUscot.Value = LoadedPageLayout.scot
            HorizontalGapNumericUpDown.Value = LoadedPageLayout.HorizontalGap
            VerticalGapNumericUpDown.Value = LoadedPageLayout.VerticalGap
            Texcaw.Text = LoadedPageLayout.CardWidth
            Texcah.Text = LoadedPageLayout.CardHeight
            _textEdited = True
            Butymset.PerformClick()
            mbstr = LoadedPageLayout.BackgroundImage
            If mbstr <> "" Then
                ' A missing background image stops the load here, before old objects are removed
                ' and before Butrec's caption changes.
                If File.Exists(mbstr) = False Then
                    MsgBox("背景图片没有找到：" + vbCrLf + mbstr)
                    Exit Sub
                Else
                    Panemb.BackgroundImage = Bitmap.FromFile(mbstr)
                    Panemb.BackgroundImageLayout = ImageLayout.Stretch
                    bjimgpt = mbstr
                End If
            End If
            Butrec.Text = "清除"
            ' An empty item list also returns early, so the panel's existing objects stay in
            ' place.
            If pk.Count < 1 Then Exit Sub

            Dim deletecol As New ArrayList

            ' Controls to remove are gathered first and removed afterwards, because removing
            ' inside this For Each would change the collection being enumerated.
            For Each con As Control In _activePanel.Controls
                Dim who As String = whodx(con.Tag)
                If dxlx.Contains(who) Then
                    deletecol.Add(con)
                End If
            Next

            If deletecol.Count > 0 Then
                For i As Integer = 0 To deletecol.Count - 1
                    _activePanel.Controls.Remove(deletecol.Item(i))
                Next
            End If

            bmpatst = mbstra
            ' Each object is added to the panel before its position and size are set. Every kind
            ' gets the same downbut, movebut and norecbut handlers so it can be selected and
            ' dragged.
            For Each hm As DrawItem In pk
                Dim xl = hm.Kind
                If xl = "A" Then
                    Dim tex As New TextBox
                    tex.Text = hm.Text
                    tex.Font = hm.TextFont
                    tex.ForeColor = hm.TextColor
                    tex.BorderStyle = BorderStyle.FixedSingle
                    tex.Multiline = True
                    _activePanel.Controls.Add(tex)
                    tex.Left = hm.Left
                    tex.Top = hm.top

                    tex.Size = hm.BoxSize
                    ' Kind A text boxes get the bare tag "A", which carries no column number.
                    tex.Tag = "A"
                    AddHandler tex.MouseDown, AddressOf downbut
                    AddHandler tex.MouseMove, AddressOf movebut
                    AddHandler tex.Move, AddressOf norecbut
                End If
                If xl = "B" Then
                    Dim lab As New Label
                    lab.ContextMenuStrip = ItemContextMenu
                    lab.AutoSize = False
                    lab.BorderStyle = BorderStyle.FixedSingle
                    ' The preview uses the saved column only if it exists in the current grid;
                    ' otherwise the label shows the text stored in the template.
                    If hm.ColumnIndex < Grid1.Cols Then
                        lab.Text = Grid1.Cell(_previewRow, hm.ColumnIndex).Text
                    Else
                        lab.Text = hm.Text
                    End If

                    ' Underline and alignment are kept in the label's accessibility properties so
                    ' they stay with the control.
                    lab.AccessibleName = hm.Underline
                    lab.AccessibleDescription = hm.Alignment
                    lab.Font = hm.TextFont
                    lab.ForeColor = hm.TextColor
                    lab.BackColor = Color.Gainsboro
                    _activePanel.Controls.Add(lab)
                    lab.Left = hm.Left
                    lab.Top = hm.top
                    lab.Size = hm.BoxSize
                    lab.Tag = hm.Tag
                    AddHandler lab.MouseDown, AddressOf downbut
                    AddHandler lab.MouseMove, AddressOf movebut
                    AddHandler lab.Move, AddressOf norecbut
                End If
                If xl = "C" Then
                    Dim pho As New PictureBox
                    pho.Font = hm.TextFont
                    pho.BorderStyle = BorderStyle.FixedSingle
                    _activePanel.Controls.Add(pho)
                    pho.Left = hm.Left
                    pho.Top = hm.top
                    pho.Size = hm.BoxSize
                    pho.Tag = hm.Tag
                    ' A missing image file falls back to tp.jpg in the startup folder, so the
                    ' object stays visible.
                    If File.Exists(hm.ImagePath) Then
                        pho.Image = Image.FromFile(hm.ImagePath)
                    Else
                        pho.Image = Image.FromFile(IO.Path.Combine(Application.StartupPath, "tp.jpg"))
                    End If

                    AddHandler pho.MouseDown, AddressOf downbut
                    AddHandler pho.MouseMove, AddressOf movebut
                    AddHandler pho.Move, AddressOf norecbut
                End If
                If xl = "D" Then
                    Dim pho As New PictureBox
                    pho.Font = hm.TextFont
                    pho.BorderStyle = BorderStyle.FixedSingle
                    _activePanel.Controls.Add(pho)
                    pho.Left = hm.Left
                    pho.Top = hm.top
                    pho.Size = hm.BoxSize
                    pho.Tag = hm.Tag
                    ' Kind D always shows the ph.jpg placeholder, stretched to fit; its tag holds
                    ' the column number.
                    pho.Image = Image.FromFile(IO.Path.Combine(Application.StartupPath, "ph.jpg"))
                    pho.SizeMode = PictureBoxSizeMode.StretchImage

                    AddHandler pho.MouseDown, AddressOf downbut
                    AddHandler pho.MouseMove, AddressOf movebut
                    AddHandler pho.Move, AddressOf norecbut
                End If
                If xl = "E" Then
                    Dim myyzbm As New PostalCodeControl
                    If hm.ColumnIndex < Grid1.Cols Then
                        myyzbm.PostalCode = Grid1.Cell(_previewRow, hm.ColumnIndex).Text
                    Else
                        ' When the saved column is not in the grid, the control shows this fixed
                        ' value.
                        myyzbm.PostalCode = "744300"
                    End If

                    myyzbm.Font = hm.TextFont
                    myyzbm.PopupMenu = ItemContextMenu
                    _activePanel.Controls.Add(myyzbm)
                    myyzbm.Tag = hm.Tag
                    myyzbm.Left = hm.Left
                    myyzbm.Top = hm.top
                    myyzbm.Size = hm.BoxSize
                    AddHandler myyzbm.MouseDown, AddressOf downbut
                    AddHandler myyzbm.MouseMove, AddressOf movebut
                    AddHandler myyzbm.Move, AddressOf norecbut
                End If

                ' Kind F entries create no control.
                If xl = "F" Then
                End If
            Next
            ToLab1.Text = mbstra
            ' The background above always goes to Panemb, while objects go to _activePanel. The
            ' template path is stored per tab in bmpatst1 or bmpatst2.
            If TabControl2.SelectedIndex = 0 Then
                bmpatst1 = mbstra
            Else
                bmpatst2 = mbstra
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TemplateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemplateButton.Click
        opmb()
    End Sub

    ''' <summary>
    ''' Removes the kind A to F objects from a panel in the same two-step way as opmb, then disposes
    ''' and clears the panel's background. Controls with other tags, or no tag, are kept.
    ''' </summary>
    Private Sub mbcelear(ByVal pan As Panel)
        Dim deletecol As New ArrayList
        Dim dxlx As String() = {"A", "B", "C", "D", "E", "F"}
        For Each con As Control In pan.Controls
            Dim who As String = whodx(con.Tag)
            If dxlx.Contains(who) Then
                deletecol.Add(con)
            End If
        Next

        If deletecol.Count > 0 Then
            For i As Integer = 0 To deletecol.Count - 1
                pan.Controls.Remove(deletecol.Item(i))
            Next
        End If
        If pan.BackgroundImage IsNot Nothing Then pan.BackgroundImage.Dispose()
        pan.BackgroundImage = Nothing
    End Sub

    Private Sub TButcopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TButcopy.Click
        If ACrol Is Nothing Then
            MsgBox("没有选定对象")
            Exit Sub
        End If
        ' A Control is a reference type, so this keeps a reference to the selected object itself,
        ' not a copy. The paste offset starts at 15, and the Paste menu is enabled from then on.
        _copiedControl = ACrol
        _pasteOffset = 15
        PastMenuItem.Enabled = True
    End Sub

End Class
