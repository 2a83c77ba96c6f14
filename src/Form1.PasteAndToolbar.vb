' Handles Form1's toolbar and menu actions: pasting a copied control, calls to savemb, opmb and
' printzs, clearing the panel, alignment and underline settings, and a check that photo files
' exist for a range of grid rows. Pasting reads _copiedControl and adds a new TextBox or Label to
' _activePanel, with whodx of the source Tag choosing which, and _pasteOffset, _pasteX and _pasteY
' deciding where it lands. The alignment and underline buttons need ACrol set first and store
' their choice on it. The photo check toggles Butphotest between check and clear and remembers the
' checked range, so clearing undoes exactly those cells.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pastes the copied control onto _activePanel, offset by _pasteOffset from the source, so repeated
    ''' pastes cascade instead of stacking. The Tag decides the kind: "A" makes a text box and "B" a
    ''' label.
    ''' </summary>
    Private Sub TButpase_Click(sender As System.Object, e As System.EventArgs) Handles TButpase.Click
        ' Nothing is pasted until something is copied.
        If _copiedControl Is Nothing Then Exit Sub
        ' whodx maps the source Tag to a kind; any result other than "A" or "B" falls through the
        ' Select, so nothing is pasted and _pasteOffset stays unchanged.
        Select Case whodx(_copiedControl.Tag)
            Case "A"
                Dim t As New TextBox
                t.Text = _copiedControl.Text
                t.Font = _copiedControl.Font
                t.ForeColor = _copiedControl.ForeColor
                t.BorderStyle = BorderStyle.FixedSingle
                t.Multiline = True
                ' The box joins _activePanel before it is placed, so Left and Top are relative to
                ' that panel; the final position is the source position shifted by _pasteOffset,
                ' e.g. a source at Left 100 with an offset of 15 gives 115.
                _activePanel.Controls.Add(t)
                t.Left = 20
                t.Top = 20
                t.Left = _copiedControl.Left + _pasteOffset
                t.Top = _copiedControl.Top + _pasteOffset
                t.Size = _copiedControl.Size
                ' Copying the Tag lets whodx classify the pasted copy the same way, so a copy can
                ' itself be copied and pasted.
                t.Tag = _copiedControl.Tag
                ' Controls created here have no mouse or move handlers until these AddHandler
                ' calls attach downbut, movebut and norecbut.
                AddHandler t.MouseDown, AddressOf downbut
                AddHandler t.MouseMove, AddressOf movebut
                AddHandler t.Move, AddressOf norecbut
                ' Raising the offset by 15 after each paste makes the next copy of the same source
                ' land 15 pixels further right and down, e.g. offsets 15, 30 and 45 for three
                ' pastes.
                _pasteOffset = _pasteOffset + 15
            Case "B"
                Dim t2 As New Label
                t2.ContextMenuStrip = ItemContextMenu
                t2.AutoSize = False
                t2.BorderStyle = BorderStyle.FixedSingle
                t2.Text = _copiedControl.Text
                t2.Font = _copiedControl.Font
                t2.ForeColor = _copiedControl.ForeColor
                t2.BackColor = Color.Gainsboro
                ' The label is added before the bounds test, so each failing branch must remove it
                ' again before leaving.
                _activePanel.Controls.Add(t2)
                ' Only the top-left corner is tested: the label is kept when Left plus offset is
                ' below the panel width and Top plus offset is below its height, even if its size
                ' runs past the edge.
                If _copiedControl.Left + _pasteOffset < _activePanel.Width Then
                    t2.Left = _copiedControl.Left + _pasteOffset

                    If _copiedControl.Top + _pasteOffset < _activePanel.Height Then
                        t2.Top = _copiedControl.Top + _pasteOffset
                    Else
                        ' Reports that the paste would fall outside the template and gives up;
                        ' _pasteOffset is not advanced, so the next paste tries the same spot.
                        MsgBox("超出模板边界，不能粘贴！")
                        _activePanel.Controls.Remove(t2)
                        Exit Sub
                    End If

                Else
                    ' Same message and removal when the horizontal position is out of range.
                    MsgBox("超出模板边界，不能粘贴！")
                    _activePanel.Controls.Remove(t2)
                    Exit Sub
                End If

                t2.Size = _copiedControl.Size
                t2.Tag = _copiedControl.Tag
                AddHandler t2.MouseDown, AddressOf downbut
                AddHandler t2.MouseMove, AddressOf movebut
                AddHandler t2.Move, AddressOf norecbut
                _pasteOffset = _pasteOffset + 15
        End Select

    End Sub

    Private Sub TabControl2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TabControl2.SelectedIndexChanged
        ' Every tab change points the paste and clear target back at Panemb, whichever tab was
        ' chosen.
        _activePanel = Panemb

    End Sub

    Private Sub SaveItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveItem.Click
        ' SaveItem and savlcItem share savemb and differ only in the mode letter, "s" here and "o"
        ' below.
        savemb("s")

    End Sub

    Private Sub savlcItem_Click(sender As System.Object, e As System.EventArgs) Handles savlcItem.Click
        savemb("o")

    End Sub
    Private Sub OpmbMenu_Click(sender As System.Object, e As System.EventArgs) Handles OpmbMenu.Click
        opmb()

    End Sub


    Private Sub Panemb1_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Returns the part of date text dt chosen by f: 0 gives dt unchanged, 1 the raw text before
    ''' the first separator, 2 and 3 the numeric middle and last parts, 4 the first part as one
    ''' Chinese numeral per digit, 5 and 6 the middle and last parts in tens form. Text that isdade
    ''' rejects is also returned unchanged.
    ''' </summary>
    Private Function FormatChineseNumber(ByVal dt As String, ByVal f As Single) As String
        If f = 0 Then
            FormatChineseNumber = dt
            Exit Function
        End If
        If isdade(dt) = False Then
            FormatChineseNumber = dt
            Exit Function
        End If
        Dim a() As String = {"〇", "一", "二", "三", "四", "五", "六", "七", "八", "九"}
        Dim b() As String = {"-", "/", "\", "."}
        Dim c(9) As Single
        Dim d As String = ""
        ' When several of these separators occur, the later one in b wins, since each match
        ' overwrites d.
        For i = b.GetLowerBound(0) To b.GetUpperBound(0)
            If dt.Contains(b(i)) Then
                d = b(i)
            End If
        Next
        Dim n As Integer = 0

        ' c records the index of each occurrence of d in order; f values 1 to 6 read only c(0) and
        ' c(1).
        For m = 0 To dt.Length - 1
            If dt.Substring(m, 1) = d Then
                c(n) = m
                n += 1
            End If
        Next

        If f = 1 Then
            FormatChineseNumber = dt.Substring(0, c(0))
            Exit Function

        End If
        If f = 2 Then
            ' Val drops leading zeros, e.g. a middle part "05" gives "5".
            FormatChineseNumber = Val(dt.Substring(c(0) + 1, c(1) - c(0) - 1))
            Exit Function
        End If
        If f = 3 Then
            FormatChineseNumber = Val(dt.Substring(c(1) + 1))
            Exit Function
        End If
        If f = 4 Then
            ' Val first strips leading zeros, then each remaining digit indexes a, e.g. "12"
            ' becomes 一二 and "0" becomes 〇.
            Dim x As String = Val(dt.Substring(0, c(0)))
            Dim y As String = ""
            For z As Integer = 0 To x.Length - 1
                y &= a(Val(x.Substring(z, 1)))
            Next
            FormatChineseNumber = y
            Exit Function
        End If
        If f = 5 Then
            Dim x As String = Val(dt.Substring(c(0) + 1, c(1) - c(0) - 1))
            Dim y As String = ""
            ' Tens form for values up to 99: 25 gives 二十五, 20 gives 二十, 10 gives 十, 13 gives 十三,
            ' and a single digit such as 7 gives 七.
            If x.Length > 1 Then

                If Val(x) >= 20 Then
                    y = a(Val(x.First)) & "十"
                    If x.Substring(1, 1) <> "0" Then
                        y &= a(Val(x.Substring(1, 1)))
                    End If
                Else
                    If Val(x) = 10 Then
                        y = "十"
                    Else
                        y = "十" & a(Val(x.Substring(1, 1)))
                    End If
                End If
            Else
                y = a(Val(x))
            End If
            ' This branch does not exit, but f cannot also equal 6, so the value set here is what
            ' the function returns.
            FormatChineseNumber = y
        End If
        If f = 6 Then
            ' Same tens form as f = 5, applied to the text after the second separator.
            Dim x As String = Val(dt.Substring(c(1) + 1))
            Dim y As String = ""
            If x.Length > 1 Then

                If Val(x) >= 20 Then
                    y = a(Val(x.First)) & "十"
                    If x.Substring(1, 1) <> "0" Then
                        y &= a(Val(x.Substring(1, 1)))
                    End If
                Else
                    If Val(x) = 10 Then
                        y = "十"
                    Else
                        y = "十" & a(Val(x.Substring(1, 1)))
                    End If
                End If
            Else
                y = a(Val(x))
            End If
            FormatChineseNumber = y
        End If

    End Function

    ''' <summary>
    ''' Returns True when CDate can convert t, which follows the current culture's date formats; any
    ''' conversion exception yields False.
    ''' </summary>
    Private Function isdade(ByVal t As String) As Boolean
        isdade = False
        Try
            Dim dtt As Date = CDate(t)
            isdade = True
        Catch ex As Exception
            isdade = False
        End Try

    End Function

    Private Sub Panemb_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panemb.Paint

    End Sub

    Private Sub Butphotest_Click(sender As System.Object, e As System.EventArgs) Handles Butphotest.Click
        ' The button's caption doubles as its state: 检测照片 runs the check and 清除检测 undoes its
        ' colouring.
        If Butphotest.Text = "检测照片" Then
            If Texphdir.Text = "" Then
                MsgBox("没有设置存放照片的目录！", , "照片检测")
                Exit Sub

            End If
            ' Index 0 of Comcol counts as no column chosen, and the selected index is used
            ' directly as the grid column number.
            If Comcol.SelectedIndex < 1 Then
                MsgBox("没有设置数据表中对应的照片文件名所在的列！")
                Exit Sub

            End If
            If ExtensionComboBox.Text = "" Then
                MsgBox("没有设置照片文件名的扩展名!")
                Exit Sub
            End If

            ' The first row must not be below DataStartRow or above the last row; Val reads empty
            ' or non-numeric text as 0.
            If Val(frtex.Text) < DataStartRow Or Val(frtex.Text) > Val(lrtex.Text) Then
                MsgBox("数据表中检测范围设置错误！请在数据表中用鼠标拖动选择你要检测的行" & Separator & "可为多行，注册观察工具栏中的打印范围中的显示", , "照片检测")
                Exit Sub

            End If

            Dim dirf As String = Texphdir.Text
            ' Adds a trailing backslash when it is missing, so a file name can be appended
            ' directly.
            If Mid(dirf, dirf.Length, 1) = "\" Then

            Else
                dirf = dirf & "\"
            End If
            ' Directory, cell text and extension are joined with nothing between them, so the
            ' extension must carry its own dot, e.g. cell text A1 with .jpg gives A1.jpg in that
            ' directory; the message shows the first row's path as a sample.
            Dim kjk As String = "你想检测照片吗?" & Separator & "将在:" & dirf & "目录下" & Separator & "查找数据表中[" & Comcol.Text & "]列中，从第[" & frtex.Text & "]行到第[" & lrtex.Text & "]行的照片。" & Separator & "查找到照片的将数据表中" & Comcol.Text & "列中标记为蓝色" & Separator & Separator & "第 " & frtex.Text & "行中照片路径为：" & dirf & Grid1.Cell(Val(frtex.Text), Comcol.SelectedIndex).Text & ExtensionComboBox.Text
            If MsgBox(kjk, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim fn As String = ""
                Dim y As Integer = 0
                Dim n As Integer = 0
                ' Both ends of the range are checked; a found file turns its cell blue and counts
                ' in y, a missing one counts in n and keeps its colour.
                For m = Val(frtex.Text) To Val(lrtex.Text)
                    fn = dirf & Grid1.Cell(m, Comcol.SelectedIndex).Text & ExtensionComboBox.Text
                    If System.IO.File.Exists(fn) Then
                        Grid1.Cell(m, Comcol.SelectedIndex).ForeColor = Color.Blue

                        y += 1
                    Else
                        n += 1

                    End If
                Next
                MsgBox("检测完毕！找到照片[" & y & "]人，未找到照片[" & n & "]人" & Separator & "详细请切换到数据表中观察，标记为蓝色的是找到的。")


                Butphotest.Text = "清除检测"
                ' The range and column are saved so the clear branch recolours exactly the checked
                ' cells even if the fields change afterwards.
                _checkedFirst = Val(frtex.Text) : _checkedLast = Val(lrtex.Text) : _checkedCol = Comcol.SelectedIndex
            Else

            End If
        ElseIf Butphotest.Text = "清除检测" Then
            ' Recolours the rows and the column that the check marked.
            For m = _checkedFirst To _checkedLast
                ' Every cell in the saved range is set to black, found or not.
                Grid1.Cell(m, _checkedCol).ForeColor = Color.Black
            Next
            Butphotest.Text = "检测照片"
        Else

        End If

    End Sub

    Private Sub GroupBox1_MouseHover(sender As Object, e As System.EventArgs) Handles GroupBox1.MouseHover
        ' The prompt to open the data sheet first appears on each hover until opexce becomes True;
        ' the next two handlers do the same.
        If opexce = False Then
            MsgBox("请先打开Excel数据表，点击工具栏上的第一个打开按钮。")

        End If
    End Sub

    Private Sub Grsize_MouseHover(sender As Object, e As System.EventArgs) Handles Grsize.MouseHover
        If opexce = False Then
            MsgBox("请先打开Excel数据表，点击工具栏上的第一个打开按钮。")

        End If


    End Sub

    Private Sub ObjectGroupBox_MouseHover(sender As Object, e As System.EventArgs) Handles ObjectGroupBox.MouseHover
        If opexce = False Then
            MsgBox("请先打开Excel数据表，点击工具栏上的第一个打开按钮。")

        End If


    End Sub

    Private Sub PreviewRowNumericUpDown_ValueChanged(sender As Object, e As System.EventArgs) Handles PreviewRowNumericUpDown.ValueChanged
        ' Convert.ToInt32 rounds the Decimal value to the nearest integer, with halves going to
        ' the even number.
        _previewRow = Convert.ToInt32(PreviewRowNumericUpDown.Value)


    End Sub

    Private Sub TButnew_Click(sender As System.Object, e As System.EventArgs) Handles TButnew.Click
        ' Clears the active panel before setpaper runs, then enables GroupBox1.
        mbcelear(_activePanel)
        setpaper()
        GroupBox1.Enabled = True
    End Sub

    Private Sub Grsize_Enter(sender As System.Object, e As System.EventArgs) Handles Grsize.Enter

    End Sub

    Private Sub TButprint_Click(sender As System.Object, e As System.EventArgs) Handles TButprint.Click
        printzs("p")
    End Sub

    Private Sub ItemContextMenu_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ItemContextMenu.Opening

    End Sub

    Private Sub LeftAlignButton_Click(sender As System.Object, e As System.EventArgs) Handles LeftAlignButton.Click
        If ACrol Is Nothing Then
            MsgBox("请先选择一个对象，再设置")
            Exit Sub
        End If
        ' Alignment is kept on the selected control in AccessibleDescription: empty for left, "C"
        ' for centre and "R" for right.
        ACrol.AccessibleDescription = ""


    End Sub

    Private Sub CenterAlignButton_Click(sender As System.Object, e As System.EventArgs) Handles CenterAlignButton.Click
        If ACrol Is Nothing Then
            MsgBox("请先选择一个对象，再设置")
            Exit Sub
        End If
        ACrol.AccessibleDescription = "C"

    End Sub

    Private Sub RightAlignButton_Click(sender As System.Object, e As System.EventArgs) Handles RightAlignButton.Click
        If ACrol Is Nothing Then
            MsgBox("请先选择一个对象，再设置")
            Exit Sub
        End If
        ACrol.AccessibleDescription = "R"

    End Sub

    Private Sub TButuline_Click(sender As System.Object, e As System.EventArgs) Handles TButuline.Click

        If ACrol Is Nothing Then
            MsgBox("请先选择一个对象，再设置")
            Exit Sub
        End If
        ' AccessibleName holds "F" while the toolbar button is checked and "T" otherwise.
        If TButuline.Checked Then
            ACrol.AccessibleName = "F"
        Else
            ACrol.AccessibleName = "T"
        End If

    End Sub

    Private Sub NUscot_ValueChanged(sender As System.Object, e As System.EventArgs) Handles NUscot.ValueChanged

        ' _textEdited is cleared by the two numeric controls and set by Texcah and Texcaw, so it
        ' records which kind of input changed last.
        _textEdited = False

    End Sub

    Private Sub CardsPerRowNumericUpDown_ValueChanged(sender As System.Object, e As System.EventArgs) Handles CardsPerRowNumericUpDown.ValueChanged
        _textEdited = False
    End Sub

    Private Sub Texcah_TextChanged(sender As System.Object, e As System.EventArgs) Handles Texcah.TextChanged
        _textEdited = True
    End Sub

    Private Sub Texcaw_TextChanged(sender As System.Object, e As System.EventArgs) Handles Texcaw.TextChanged
        _textEdited = True
    End Sub
    ''' <summary>
    ''' Switches every toolbar item except TButopen and TemplateButton (named TBuopmb), which stay
    ''' usable in both states.
    ''' </summary>
    Public Sub tooltf(ByVal t As Boolean)
        ' mt is untyped, so Name and Enabled are late-bound; items with either of the two names
        ' are left as they are.
        For Each mt In ToolStrip1.Items
            If mt.name = "TButopen" Or mt.name = "TBuopmb" Then

            Else
                mt.Enabled = t
            End If

        Next
        ObjectGroupBox.Enabled = t
    End Sub

    Private Sub Menuid0_Click(sender As Object, e As System.EventArgs) Handles Menuid0.Click

    End Sub

    Private Sub PastMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PastMenuItem.Click

        ' Places the copy at _pasteX/_pasteY instead of at an offset from the source. Nothing
        ' happens while _pasteOffset is 0.
        If _pasteOffset > 0 Then
            ' Uses the same Tag dispatch and copy steps as the toolbar paste, without a bounds
            ' test.
            Select Case whodx(_copiedControl.Tag)
                Case "A"
                    Dim t As New TextBox
                    t.Text = _copiedControl.Text
                    t.Font = _copiedControl.Font
                    t.ForeColor = _copiedControl.ForeColor
                    t.BorderStyle = BorderStyle.FixedSingle
                    t.Multiline = True
                    _activePanel.Controls.Add(t)
                    t.Left = 20
                    t.Top = 20
                    t.Left = _pasteX
                    t.Top = _pasteY
                    t.Size = _copiedControl.Size
                    t.Tag = _copiedControl.Tag
                    AddHandler t.MouseDown, AddressOf downbut
                    AddHandler t.MouseMove, AddressOf movebut
                    AddHandler t.Move, AddressOf norecbut
                    _pasteOffset = _pasteOffset + 15

                Case "B"
                    Dim t2 As New Label
                    t2.ContextMenuStrip = ItemContextMenu
                    t2.AutoSize = False
                    t2.BorderStyle = BorderStyle.FixedSingle
                    t2.Text = _copiedControl.Text
                    t2.Font = _copiedControl.Font
                    t2.ForeColor = _copiedControl.ForeColor
                    t2.BackColor = Color.Gainsboro

                    _activePanel.Controls.Add(t2)
                    t2.Left = _pasteX
                    t2.Top = _pasteY
                    t2.Size = _copiedControl.Size
                    t2.Tag = _copiedControl.Tag
                    AddHandler t2.MouseDown, AddressOf downbut
                    AddHandler t2.MouseMove, AddressOf movebut
                    AddHandler t2.Move, AddressOf norecbut

            End Select
        End If

    End Sub

    Private Sub Chectline_CheckedChanged(sender As Object, e As System.EventArgs) Handles Chectline.CheckedChanged

        ' Checking and unchecking both select index 1 of Comcutline.
        Comcutline.SelectedIndex = 1

    End Sub

    Private Sub Butcol_Click(sender As System.Object, e As System.EventArgs) Handles Butcol.Click
        Dim kjk As New ColorDialog()
        ' Only an OK result changes the colour; the dialog is disposed either way, so the chosen
        ' colour survives only in Butcol.BackColor.
        If kjk.ShowDialog() = Windows.Forms.DialogResult.OK Then Butcol.BackColor = kjk.Color
        kjk.Dispose()

    End Sub
End Class
