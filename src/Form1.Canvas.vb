' Lets the user place items on a design panel, then select, drag and size them, with positions
' shown in page units scaled from canvas pixels. A placement button sets the cour flag and
' _placeKind, pressing on Panemb anchors the Rec rubber band, moving stretches it, and releasing
' creates the chosen control or shape over Rec and clears the mode. Each created item gets the
' same three handlers: downbut makes it the selection ACrol and fills the property fields, movebut
' drags it, and its Move event hides the Rec1 marker. The position and size boxes are converted
' back to pixels when they lose focus, through the four scaling helpers.
Imports FlexCell
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Management


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Panemb_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panemb.MouseMove
        ' The guide labels sit on the rulers, so the pointer offset is shifted by the ruler
        ' thickness; they only follow once the pointer is past the ruler.
        Dim pclrh As New Point(e.X + picRulerH.Width, 0)
        Dim pcrlw As New Point(0, e.Y + picRulerW.Height)
        If e.X > picRulerH.Width Then XPositionLabel.Location = pclrh
        If e.Y > picRulerW.Height Then YPositionLabel.Location = pcrlw
        ' Shows the pointer in page units, truncated; with a canvas 800 wide and a page 210 wide,
        ' e.X = 401 gives Int(105.26) = 105.
        Lamous.Text = (Int(e.X / _canvasWidth * _pageWidth)) & "," & (Int(e.Y / _canvasHeight * _pageHeight))
        If e.Button = MouseButtons.Left Then
            ' While placing with the left button held, Rec's far corner follows the pointer from
            ' the corner fixed in Panemb_MouseDown.
            If cour Then
                Rec.Height = e.Y - Rec.Top
                Rec.Width = e.X - Rec.Left
            End If
        End If
    End Sub
    ''' <summary>
    ''' Records the grab point the same way downbut does for placed items.
    ''' </summary>
    Private Sub Button2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _dragStartX = e.X
        _dragStartY = e.Y
    End Sub
    ''' <summary>
    ''' Enters placement mode for kind 1, a fixed-text TextBox; the item itself is built in
    ''' Panemb_MouseUp.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Panemb.Cursor = System.Windows.Forms.Cursors.Cross
        TabPage5.Cursor = System.Windows.Forms.Cursors.Cross
        cour = True
        _placeKind = 1
    End Sub
    Private Sub Button3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    ''' <summary>
    ''' Finishes placement: builds the item chosen by _placeKind over Rec. The first letter of each
    ''' Tag is what downbut compares against, after passing the tag through whodx, to choose the
    ''' status text and enabled groups.
    ''' </summary>
    Private Sub Panemb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panemb.MouseUp
        If cour Then
            Rec.Visible = False
            Panemb.Cursor = System.Windows.Forms.Cursors.Default
            TabPage5.Cursor = System.Windows.Forms.Cursors.Default
            Dim twjh As New Font("宋体", 14)
            Dim fztxt As New Font("宋体", 22)
            If _placeKind = 1 Then
                Dim txd As New TextBox
                txd.Text = "固定文本"
                txd.Font = twjh
                txd.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                txd.TextAlign = HorizontalAlignment.Left
                txd.Multiline = True
                ' Added to Panemb first, then positioned, so Rec's panel coordinates apply
                ' directly.
                Panemb.Controls.Add(txd)
                txd.Left = Rec.Left
                txd.Top = Rec.Top
                txd.Size = Rec.Size
                txd.Tag = "A"
                AddHandler txd.MouseDown, AddressOf downbut
                AddHandler txd.MouseMove, AddressOf movebut
                AddHandler txd.Move, AddressOf norecbut
            End If
            If _placeKind = 2 Then
                Dim txp As New Label
                txp.ContextMenuStrip = ItemContextMenu
                txp.AutoSize = False
                txp.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                txp.Text = "填充文本"
                txp.Font = twjh
                txp.BackColor = System.Drawing.Color.Gainsboro
                ' tftobe treats only "T" as true, so "-1" starts a new fill-text label with
                ' underline unchecked when it is selected.
                txp.AccessibleName = "-1"
                Panemb.Controls.Add(txp)
                txp.Left = Rec.Left
                txp.Top = Rec.Top
                txp.Size = Rec.Size
                txp.Tag = "B001"
                AddHandler txp.MouseDown, AddressOf downbut
                AddHandler txp.MouseMove, AddressOf movebut
                AddHandler txp.Move, AddressOf norecbut
            End If
            If _placeKind = 3 Then
                Dim txi As New PictureBox
                txi.Font = twjh
                txi.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                Panemb.Controls.Add(txi)
                txi.Left = Rec.Left
                txi.Top = Rec.Top
                txi.Size = Rec.Size
                txi.Tag = "C"
                ' Image.FromFile throws if the file is absent from the startup folder, and nothing
                ' here catches it.
                txi.Image = Image.FromFile(IO.Path.Combine(Application.StartupPath, "tp.jpg"))
                AddHandler txi.MouseDown, AddressOf downbut
                AddHandler txi.MouseMove, AddressOf movebut
                AddHandler txi.Move, AddressOf norecbut
            End If
            If _placeKind = 4 Then
                Dim txf As New PictureBox
                txf.Font = twjh
                txf.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                Panemb.Controls.Add(txf)
                txf.Left = Rec.Left
                txf.Top = Rec.Top
                txf.Size = Rec.Size
                txf.Tag = "D001"
                txf.Image = Image.FromFile(IO.Path.Combine(Application.StartupPath, "ph.jpg"))
                ' Photos are stretched to fill the drawn rectangle, while kind 3 pictures keep the
                ' default size mode.
                txf.SizeMode = PictureBoxSizeMode.StretchImage
                AddHandler txf.MouseDown, AddressOf downbut
                AddHandler txf.MouseMove, AddressOf movebut
                AddHandler txf.Move, AddressOf norecbut
            End If
            If _placeKind = 5 Then
                Dim txyzbm As New PostalCodeControl
                txyzbm.PostalCode = "744300"
                txyzbm.Font = fztxt
                txyzbm.PopupMenu = ItemContextMenu
                Panemb.Controls.Add(txyzbm)
                txyzbm.Tag = "E001"
                txyzbm.Left = Rec.Left
                txyzbm.Top = Rec.Top
                txyzbm.Size = Rec.Size
                AddHandler txyzbm.MouseDown, AddressOf downbut
                AddHandler txyzbm.MouseMove, AddressOf movebut
                AddHandler txyzbm.Move, AddressOf norecbut
            End If
            If _placeKind = 6 Then
                ' A RectangleShape is not a Control, so it goes into ShapeContainer1's shape
                ' collection rather than Panemb.Controls.
                Dim txyj As New RectangleShape
                txyj.Left = Rec.Left
                txyj.Top = Rec.Top
                txyj.Size = Rec.Size
                txyj.Tag = "F001"
                ShapeContainer1.Shapes.Add(txyj)
                AddHandler txyj.MouseDown, AddressOf downbut
                AddHandler txyj.MouseMove, AddressOf movebut
                AddHandler txyj.Move, AddressOf norecbut
            End If
            ' Leaves placement mode after one item, and resets the copied item, paste offset and
            ' Paste menu entry.
            cour = False
            _copiedControl = Nothing
            _pasteOffset = 0
            PastMenuItem.Enabled = False
        End If
    End Sub
    Private Sub Panemb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panemb.MouseDown
        If cour Then
            ' Fixes the rubber band's top-left corner at the press point; its size is set by
            ' Panemb_MouseMove.
            Rec.Visible = True
            Rec.Left = e.X
            Rec.Top = e.Y
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right-click records where a paste should land.
            _pasteX = e.X
            _pasteY = e.Y
        End If
    End Sub
    Sub clickbut(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf (ACrol) Is ComboBox Then
            ' The cast is on sender while the type test is on ACrol, so it throws
            ' InvalidCastException whenever sender is not a ComboBox.
            Dim combob As ComboBox = CType(sender, ComboBox)
        End If
    End Sub
    Sub movebut(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Typed as Object so the same handler can drive controls and shapes through late binding.
        Dim ctrol As Object = sender
        ' Only the lower-right zone drags: for a 100 × 40 item, X must exceed 80 and Y must exceed
        ' 20.
        If e.X > ctrol.Width * 0.8 And e.Y > ctrol.Height * 0.5 Then
            ctrol.Cursor = Cursors.SizeAll
            If e.Button = MouseButtons.Left Then
                ' e is relative to the item, so after each step the pointer is back near the grab
                ' point saved by downbut and the next delta is small.
                ctrol.Left = ctrol.Left + (e.X - _dragStartX)
                ctrol.Top = ctrol.Top + (e.Y - _dragStartY)
                Dim ppl As New Point(ctrol.Left + picRulerH.Width, 0)
                Dim plp As New Point(0, ctrol.Top + picRulerW.Height)
                XPositionLabel.Location = ppl
                YPositionLabel.Location = plp
                Me.Texleft.Text = PixelToMmX(ctrol.Left)
                Me.Textop.Text = PixelToMmY(ctrol.Top)
                ' With the first tab of TabControl2 showing, the marker is hidden while dragging.
                If TabControl2.SelectedIndex = 0 Then
                    Rec1.Left = 0
                    Rec1.Visible = False
                Else
                End If
            End If
        Else
            ctrol.Cursor = Cursors.Default
        End If

    End Sub
    Sub downbut(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The grab point is stored before the Control check, so a rectangle shape can still be
        ' dragged by movebut without becoming the selection.
        _dragStartX = e.X
        _dragStartY = e.Y
        ' A shape, such as a rectangle, is not a control and cannot be the selection.
        If TypeOf sender IsNot Control Then Exit Sub
        ACrol = CType(sender, Control)
        If e.Button = MouseButtons.Left Then
            ' A 6 × 6 marker placed just above the item's top-left corner, Top − 6.
            Rec1.Width = 6
            Rec1.Height = 6
            Rec1.Left = ACrol.Left
            Rec1.Top = ACrol.Top - Rec1.Height
            Rec1.Visible = True
        End If
        ' Fills the position and size boxes in page units; topleft and acsize read them back.
        Texleft.Text = PixelToMmX(ACrol.Left)
        Textop.Text = PixelToMmY(ACrol.Top)
        STexw.Text = PixelToMmX(ACrol.Width)
        STexh.Text = PixelToMmY(ACrol.Height)
        Slfsize.Text = ACrol.Font.Size
        FontNameLabel.Text = ACrol.Font.Name
        _selectedX = ACrol.Left
        _selectedY = ACrol.Top
        TButcolor.ForeColor = ACrol.ForeColor
        Dim whodxs As String
        whodxs = whodx(ACrol.Tag)
        ' Everything kind-specific is reset first, so no setting carries over from the previous
        ' selection.
        Gropic.Enabled = False
        Gropho.Enabled = False
        LeftAlignButton.Checked = False
        CenterAlignButton.Checked = False
        RightAlignButton.Checked = False
        TButuline.Checked = False
        If whodxs = "C" Then
            Gropic.Enabled = True : ObjectStatusLabel.Text = "图片 " & ACrol.Tag
        ElseIf whodxs = "D" Then
            Gropho.Enabled = True : ObjectStatusLabel.Text = "照片 " & ACrol.Tag
        ElseIf whodxs = "B" Then
            ObjectStatusLabel.Text = "填充文本 " & ACrol.Tag
            ' Control.AccessibleDescription starts as Nothing, which VB compares equal to "", so a
            ' label never aligned counts as left-aligned.
            If ACrol.AccessibleDescription = "" Or ACrol.AccessibleDescription = "L" Then
                LeftAlignButton.Checked = True
            ElseIf ACrol.AccessibleDescription = "C" Then
                CenterAlignButton.Checked = True
            ElseIf ACrol.AccessibleDescription = "R" Then
                RightAlignButton.Checked = True
            End If
            TButuline.Checked = tftobe(ACrol.AccessibleName)
        ElseIf whodxs = "A" Then
            ObjectStatusLabel.Text = "固定文本 " & ACrol.Tag
            TButuline.Checked = tftobe(ACrol.AccessibleName)
        ElseIf whodxs = "E" Then
            ObjectStatusLabel.Text = "邮政编码 " & ACrol.Tag
        Else
            ObjectStatusLabel.Text = "对象错误！"
        End If
    End Sub
    ''' <summary>
    ''' Only "T" gives True; Nothing, "" and "-1" all give False.
    ''' </summary>
    Public Function tftobe(ByVal tf As String) As Boolean
        Return tf = "T"
    End Function
    ''' <summary>
    ''' Any move of an item, including one typed into the boxes, hides the marker until the next
    ''' downbut.
    ''' </summary>
    Sub norecbut(ByVal sender As Object, ByVal e As System.EventArgs)
        Rec1.Visible = False
    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Rec1.Left = 300
        Rec1.Top = 300
    End Sub
    Private Sub Textop_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Textop.Leave
        ' Leaving either position box applies both values together.
        topleft()
    End Sub
    Private Sub Texleft_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Texleft.Leave
        topleft()
    End Sub
    ''' <summary>
    ''' All four helpers scale by canvas size over page size and truncate with Int, so a round trip
    ''' can drift: pixel 401 → 105 → Int(105 × 800 / 210) = 400.
    ''' </summary>
    Private Function PixelToMmX(ByVal x As Single)
        Return Int(x / _canvasWidth * _pageWidth)
    End Function
    Private Function PixelToMmY(ByVal y As Single)
        Return Int(y / _canvasHeight * _pageHeight)
    End Function
    Private Function MmToPixelX(ByVal mmx As Single)
        Return Int(mmx * _canvasWidth / _pageWidth)
    End Function
    Private Function MmToPixelY(ByVal mmy As Single)
        Return Int(mmy * _canvasHeight / _pageHeight)
    End Function
    Private Sub Rec1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rec1.Click
        Rec1.Left = 0
        Rec1.Visible = False
    End Sub
    Private Sub Rec1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Rec1.MouseMove
    End Sub
    ''' <summary>
    ''' Both boxes are read with Val, so "12abc" gives 12, and the Double is rounded into Integer. A
    ''' zero or negative value on either axis, or one not below the page size, leaves the item where
    ''' it is.
    ''' </summary>
    Private Sub topleft()
        If ACrol Is Nothing Then Exit Sub
        Dim ppx As Integer = Val(Texleft.Text)
        Dim ppy As Integer = Val(Textop.Text)
        If ppx <= 0 Then Exit Sub
        If ppy <= 0 Then Exit Sub
        If ppx < _pageWidth And ppy < _pageHeight Then
            ACrol.Left = MmToPixelX(ppx)
            ACrol.Top = MmToPixelY(ppy)
        End If
    End Sub
    ''' <summary>
    ''' Shifts the selection by x page units; the move is applied only while the new left stays
    ''' above 0 and the right edge stays inside the canvas, but the boxes are refreshed either way.
    ''' The Try also absorbs the exception raised when nothing is selected.
    ''' </summary>
    Private Sub toleft(ByVal x As Single)
        Try
            Dim lt As Integer = ACrol.Left + MmToPixelX(x)
            If lt < 0 Then Exit Sub
            If lt + ACrol.Width < _canvasWidth And lt > 0 Then ACrol.Left = lt
            Texleft.Text = PixelToMmX(ACrol.Left)
            Textop.Text = PixelToMmY(ACrol.Top)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The vertical counterpart of toleft, bounded by the canvas height.
    ''' </summary>
    Private Sub totop(ByVal y As Single)
        Try
            Dim tp As Integer = ACrol.Top + MmToPixelY(y)
            If tp < 0 Then Exit Sub
            If tp + ACrol.Height < _canvasHeight And tp > 0 Then ACrol.Top = tp
            Texleft.Text = PixelToMmX(ACrol.Left)
            Textop.Text = PixelToMmY(ACrol.Top)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Grows or shrinks the width by x page units; the result must exceed 5 pixels and keep the
    ''' right edge inside the canvas.
    ''' </summary>
    Private Sub towith(ByVal x As Single)
        Try
            Dim lt As Integer = ACrol.Width + MmToPixelX(x)
            If lt < 0 Then Exit Sub
            If ACrol.Left + lt < _canvasWidth And lt > 5 Then ACrol.Width = lt
            STexw.Text = PixelToMmX(ACrol.Width)
            STexh.Text = PixelToMmY(ACrol.Height)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The vertical counterpart of towith: the height must exceed 5 pixels and the bottom edge must
    ''' stay inside the canvas.
    ''' </summary>
    Private Sub toheight(ByVal y As Single)
        Try
            Dim tp As Integer = ACrol.Height + MmToPixelY(y)
            If tp < 0 Then Exit Sub
            If ACrol.Top + tp < _canvasHeight And tp > 5 Then ACrol.Height = tp
            STexw.Text = PixelToMmX(ACrol.Width)
            STexh.Text = PixelToMmY(ACrol.Height)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub acsize()
        If ACrol Is Nothing Then Exit Sub
        ' ppw holds the height box and ppx the width box; each must be positive and below the page
        ' height or width respectively.
        Dim ppw As Integer = Val(STexh.Text)
        Dim ppx As Integer = Val(STexw.Text)
        If ppw <= 0 Then Exit Sub
        If ppx <= 0 Then Exit Sub
        If ppx < _pageWidth And ppw < _pageHeight Then
            ACrol.Width = MmToPixelX(ppx)
            ACrol.Height = MmToPixelY(ppw)
        End If
    End Sub
    Private Sub STexh_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles STexh.Leave
        acsize()
    End Sub
    Private Sub STexw_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles STexw.Leave
        acsize()
    End Sub
    Private Sub addfront()
    End Sub
    Private Sub TButzt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myFont As New Font("mvboil", 6, FontStyle.Bold)
    End Sub
    ''' <summary>
    ''' Applies a fixed bold font to the selection; there is no ACrol check here, so the caller must
    ''' have one selected.
    ''' </summary>
    Private Sub setfont()

        Dim myFont As New Font("mvboil", 6, FontStyle.Bold)
        ACrol.Font = myFont
    End Sub
    Private Sub TButcolor_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cD As New ColorDialog

        cD.AllowFullOpen = True

        cD.ShowDialog()
    End Sub
    Private Sub Slfont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Slfont.Click

        Try
            If ACrol Is Nothing Then
                MsgBox("请先选择一个对象，再设置") : Exit Sub
            End If
            Dim fD As New FontDialog
            fD.ShowColor = True
            ' The dialog opens on the selection's current font and colour, so OK with no change
            ' keeps them.
            fD.Font = ACrol.Font
            fD.Color = ACrol.ForeColor
            ' On Cancel the item keeps its look.
            If fD.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            ACrol.Font = fD.Font
            ACrol.ForeColor = fD.Color
            TButcolor.ForeColor = fD.Color
            ' The toolbar toggles are synced from the chosen font, so they match what the dialog
            ' set.
            BoldButton.CheckState = If(fD.Font.Bold, CheckState.Checked, CheckState.Unchecked)
            ItalicButton.CheckState = If(fD.Font.Italic, CheckState.Checked, CheckState.Unchecked)
            TButuline.CheckState = If(fD.Font.Underline, CheckState.Checked, CheckState.Unchecked)
            Slfsize.Text = fD.Font.Size
            FontNameLabel.Text = fD.Font.Name
            Slfsize.ForeColor = fD.Color
            FontNameLabel.ForeColor = fD.Color
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Enters placement mode for kind 2, a fill-text Label.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Panemb.Cursor = System.Windows.Forms.Cursors.Cross
        TabPage5.Cursor = System.Windows.Forms.Cursors.Cross
        cour = True
        _placeKind = 2
    End Sub
    Private Sub TButcut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TButcut.Click
        Try
            ' Removes the selection from _activePanel's controls; ACrol still refers to the
            ' removed control afterwards.
            _activePanel.Controls.Remove(ACrol)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Enters placement mode for kind 3, a picture loaded from the startup folder.
    ''' </summary>
    Private Sub Butimg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Panemb.Cursor = System.Windows.Forms.Cursors.Cross
        TabPage5.Cursor = System.Windows.Forms.Cursors.Cross
        cour = True
        _placeKind = 3
    End Sub
End Class
