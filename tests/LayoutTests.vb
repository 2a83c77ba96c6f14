Imports WindowsApplication1

''' <summary>The main window as the program creates it: paper, card layout and placing objects.</summary>
Public Class LayoutTests

    ''' <summary>A new Form1 from My.Forms, shown, with no spreadsheet open.</summary>
    Public Shared Function NewForm1() As Form1
        ' Setting the My.Forms instance to Nothing forces a new Form1. Resetting opexce and the
        ' messages keeps an earlier test's open workbook and last message out of this one.
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        Module2.opexce = False
        UI.Messages.Clear()
        Dim f As Form1 = WindowsApplication1.My.MyProject.Forms.Form1
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub LoadDrawsRulersAndLocksToolbar()
        UI.Run(Sub()
                   Dim f As Form1 = NewForm1()
                   ' The default page is 210 x 297 mm at 4 canvas pixels to the mm, so 840 x 1188.
                   ' Each ruler image matches one side.
                   Assert.Equal(New Size(840, 1188), f.Panemb.Size)
                   Assert.NotNull(f.picRulerW.Image)
                   Assert.Equal(840, f.picRulerW.Image.Width)
                   Assert.Equal(1188, f.picRulerH.Image.Height)
                   Dim unlocked = f.ToolStrip1.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Enabled).Select(Function(i) i.Name)
                   ' Until a layout is set, only the two open buttons are enabled and the page
                   ' group stays locked.
                   Assert.Equal(New String() {"TButopen", "TBuopmb"}, unlocked.ToArray())
                   Assert.False(f.Groymset.Enabled)
               End Sub)
    End Sub
    ''' <summary>Paper, then a 2 x 2 card layout, which unlocks the toolbar and the objects.</summary>
    Public Shared Function LaidOut() As Form1
        Dim f As Form1 = NewForm1()
        ' Bupaok accepts the default paper, which enables the card layout. Butymset then needs
        ' cards per row and NUscot, the number of rows down.
        f.Bupaok.PerformClick()
        f.CardsPerRowNumericUpDown.Value = 2
        f.NUscot.Value = 2
        f.Butymset.PerformClick()
        Return f
    End Function

    ''' <summary>Arms a kind of object with its button, then presses, drags and releases on Panemb.</summary>
    Public Shared Function Place(ByVal f As Form1, ByVal button As Button, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Control
        button.PerformClick()
        UI.Mouse(f.Panemb, "Down", x, y)
        UI.Mouse(f.Panemb, "Move", x + w \ 2, y + h \ 2)
        ' The rubber-band rectangle shows only while dragging and is hidden again on release.
        Assert.True(f.Rec.Visible)
        UI.Mouse(f.Panemb, "Move", x + w, y + h)
        UI.Mouse(f.Panemb, "Up", x + w, y + h)
        Assert.False(f.Rec.Visible)
        ' The new control's top-left corner is the press point. First throws if no control was
        ' created there.
        Return f.Panemb.Controls.Cast(Of Control)().First(Function(c) c.Location = New Point(x, y))
    End Function

    <Fact>
    Public Sub PaperAndCardLayoutSizeTheCanvas()
        UI.Run(Sub()
                   Dim f As Form1 = NewForm1()
                   f.Texw.Text = "100"
                   f.Texh.Text = "150"
                   f.Bupaok.PerformClick()
                   ' 100 x 150 mm at 4 pixels to the mm gives 400 x 600.
                   Assert.Equal(New Size(400, 600), f.Panemb.Size)
                   Assert.True(f.Groymset.Enabled)
                   f.Texw.Text = "210"
                   f.Texh.Text = "297"
                   f.Bupaok.PerformClick()
                   f.CardsPerRowNumericUpDown.Value = 2
                   f.NUscot.Value = 2
                   f.Butymset.PerformClick()
                   ' A4 is 827 x 1169 hundredths of an inch; less margins of 1, split in two.
                   Assert.Equal(New Size(412, 584), f.Panemb.Size)
                   Assert.True(f.TButsave.Enabled)
                   Assert.True(f.ObjectGroupBox.Enabled)
                   Assert.False(f.GroupBox1.Enabled)
                   f.Texcaw.Text = "9"
                   f.Texcah.Text = "50"
                   f.Butymset.PerformClick()
                   ' A card 9 mm wide is refused, and the canvas keeps its last size.
                   Assert.Equal("证书尺寸太大或太少", UI.Messages.Last())
                   Assert.Equal(New Size(412, 584), f.Panemb.Size)
                   f.Texcaw.Text = "50"
                   f.Butymset.PerformClick()
                   ' Once both sides are 50 mm, the typed card size replaces the split of the
                   ' page: 50 x 4 = 200 each way.
                   Assert.Equal(New Size(200, 200), f.Panemb.Size)
               End Sub)
    End Sub

    <Fact>
    Public Sub DraggingOnTheCanvasPlacesFixedText()
        UI.Run(Sub()
                   Dim f As Form1 = LaidOut()
                   Dim t As Control = Place(f, f.Butgt, 100, 100, 200, 60)
                   Assert.IsType(Of TextBox)(t)
                   ' A fixed text is a TextBox tagged "A", at its dragged size, with default text.
                   Assert.Equal("A", t.Tag)
                   Assert.Equal(New Size(200, 60), t.Size)
                   Assert.Equal("固定文本", t.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ArrowButtonsMoveAndResizeTheSelection()
        UI.Run(Sub()
                   Dim f As Form1 = LaidOut()
                   Dim t As Control = Place(f, f.Butgt, 100, 100, 200, 60)
                   UI.Mouse(t, "Down", 5, 5)
                   Assert.True(f.Rec1.Visible)
                   ' The selection marker sits at the control's left, 6 pixels above its top of
                   ' 100.
                   Assert.Equal(New Point(100, 94), f.Rec1.Location)
                   ' One millimetre is 4 canvas pixels; resizing is the default.
                   f.Butright.PerformClick()
                   f.Buttop.PerformClick()
                   ' In resize mode, right adds 4 to the width and top adds 4 to the height: 200
                   ' to 204 and 60 to 64.
                   Assert.Equal(New Size(204, 64), t.Size)
                   f.PositionRadioButton.Checked = True
                   f.Butright.PerformClick()
                   f.Butboot.PerformClick()
                   ' In position mode, right and down each move the control 4 pixels; top and left
                   ' then undo the move.
                   Assert.Equal(New Point(104, 104), t.Location)
                   f.Buttop.PerformClick()
                   f.Butleft.PerformClick()
                   Assert.Equal(New Point(100, 100), t.Location)
               End Sub)
    End Sub
    <Fact>
    Public Sub TypedBoxesPlaceAndSizeTheSelection()
        UI.Run(Sub()
                   Dim f As Form1 = LaidOut()
                   Dim t As Control = Place(f, f.Butbt, 100, 100, 200, 60)
                   UI.Mouse(t, "Down", 5, 5)
                   ' The boxes show the canvas values divided by 4: 100, 100, 200 and 60 become
                   ' 25, 25, 50 and 15 mm.
                   Assert.Equal("25,25,50,15", String.Join(",", f.Texleft.Text, f.Textop.Text, f.STexw.Text, f.STexh.Text))
                   f.Texleft.Text = "30"
                   f.Textop.Text = "40"
                   ' Only Texleft's Leave is raised, yet both typed values apply: 30 x 4 = 120 and
                   ' 40 x 4 = 160. Leaving one box therefore reads both.
                   UI.Invoke(f.Texleft, "OnLeave", EventArgs.Empty)
                   Assert.Equal(New Point(120, 160), t.Location)
                   f.STexw.Text = "60"
                   f.STexh.Text = "20"
                   ' Leaving the height box applies the width too: 60 and 20 mm become 240 x 80.
                   UI.Invoke(f.STexh, "OnLeave", EventArgs.Empty)
                   Assert.Equal(New Size(240, 80), t.Size)
               End Sub)
    End Sub

    <Fact>
    Public Sub LandscapeCardsShareTheTurnedPage()
        UI.Run(Sub()
                   Dim f As Form1 = NewForm1()
                   f.Radhx.Checked = True
                   For Each m As NumericUpDown In {f.NUptop, f.NUpbutm, f.NUpleft, f.NUpright}
                       m.Value = 20
                   Next
                   f.Bupaok.PerformClick()
                   f.CardsPerRowNumericUpDown.Value = 3
                   f.NUscot.Value = 2
                   f.HorizontalGapNumericUpDown.Value = 10
                   f.VerticalGapNumericUpDown.Value = 10
                   f.Butymset.PerformClick()
                   ' Three across the 1169 of the turned page, two down its 827.
                   Assert.Equal("92,97", f.Texcaw.Text & "," & f.Texcah.Text)
                   ' A typed card is measured against the page as turned.
                   f.Texcaw.Text = "250"
                   f.Texcah.Text = "50"
                   f.Butymset.PerformClick()
                   ' A 250 x 50 mm card fits across the turned page, so the canvas becomes 1000 x
                   ' 200.
                   Assert.Equal(New Size(1000, 200), f.Panemb.Size)
                   f.Texcah.Text = "250"
                   f.Butymset.PerformClick()
                   ' A height of 250 mm does not fit down the turned page, so the card is refused.
                   Assert.Equal("证书尺寸太大或太少", UI.Messages.Last())
               End Sub)
    End Sub

    <Fact>
    Public Sub ToolbarPastesOnlyWhatWasCopied()
        UI.Run(Sub()
                   Dim f As Form1 = LaidOut()
                   Dim t As Control = Place(f, f.Butgt, 100, 100, 200, 60)
                   ' Placing drops what was copied, so paste does nothing.
                   f.TButpase.PerformClick()
                   ' Nothing was copied since the placing, so the paste adds no second TextBox.
                   Assert.Equal(1, f.Panemb.Controls.OfType(Of TextBox)().Count())
                   UI.Mouse(t, "Down", 5, 5)
                   f.TButcopy.PerformClick()
                   f.TButpase.PerformClick()
                   ' The copy lands 15 pixels right and down from the original at (100, 100).
                   Assert.Equal(New Point(115, 115), f.Panemb.Controls.OfType(Of TextBox)().Single(Function(c) c IsNot t).Location)
               End Sub)
    End Sub

    <Fact>
    Public Sub PostalCodeBoxesTakeOneDigitEach()
        UI.Run(Sub()
                   Dim f As New Form2()
                   f.Show()
                   ' T1 is emptied first, so the typed keys are all it holds.
                   f.FirstPostalCode.T1.Text = ""
                   UI.Type(f.FirstPostalCode.T1, "98" & vbCr)
                   Assert.Equal("945678", f.FirstPostalCode.PostalCode)
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub FontDialogAppliesOnlyOnOK()
        UI.Run(Sub()
                   Dim f As Form1 = LaidOut()
                   Dim t As Control = Place(f, f.Butgt, 100, 100, 200, 60)
                   UI.Mouse(t, "Down", 5, 5)
                   Dim before As Font = t.Font
                   UI.Answer = DialogResult.Cancel
                   Try
                       f.Slfont.PerformClick()
                   Finally
                       ' Finally restores OK even if the click throws, so later tests never answer
                       ' Cancel.
                       UI.Answer = DialogResult.OK
                   End Try
                   ' Cancel leaves the font exactly as it was before the dialog.
                   Assert.Equal(before, t.Font)
                   f.Slfont.PerformClick()
                   ' OK applies the picked font and sets the italic button to match its style.
                   Assert.Equal(UI.PickedFont, t.Font)
                   Assert.True(f.ItalicButton.Checked)
               End Sub)
    End Sub
End Class
