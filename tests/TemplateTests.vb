Imports WindowsApplication1

''' <summary>Saving a template with savemb and opening it again with opmb.</summary>
Public Class TemplateTests

    ''' <summary>Each design object as a line of what a template keeps of it.</summary>
    Private Shared Function Objects(ByVal f As Form1) As String()
        ' Only controls whose Tag is a String count as design objects. Each line joins the type,
        ' tag, bounds, font, colour, accessible name and description, and the text of text boxes.
        ' Sorting the lines makes the comparison ignore the order of controls in Panemb.
        Return f.Panemb.Controls.Cast(Of Control)().Where(Function(c) TypeOf c.Tag Is String) _
            .Select(Function(c) String.Join("|", c.GetType().Name, c.Tag, c.Bounds, c.Font.Name, c.Font.Size, c.Font.Style, c.ForeColor.ToArgb(), c.AccessibleName, c.AccessibleDescription, If(TypeOf c Is TextBox, c.Text, ""))) _
            .OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub SavedTemplateOpensWithTheSamePageAndObjects()
        UI.Run(Sub()
                   DataTests.Choose(DataTests.Students)
                   Dim f As Form1 = LayoutTests.NewForm1()
                   ' The page gets top margin 20, left margin 30 and Radhx, applied with Bupaok.
                   ' After TButnew these are changed, so only opening the template can bring them
                   ' back for the later asserts.
                   f.NUptop.Value = 20
                   f.NUpleft.Value = 30
                   f.Radhx.Checked = True
                   f.Bupaok.PerformClick()
                   ' Two cards per row with a gap of 10, applied with Butymset; both must be
                   ' restored by the template.
                   f.CardsPerRowNumericUpDown.Value = 2
                   f.HorizontalGapNumericUpDown.Value = 10
                   f.Butymset.PerformClick()
                   f.TButopen.PerformClick()
                   ' Text, bold style and red colour are set on this object so that font and
                   ' colour are part of what Objects compares.
                   Dim a As Control = LayoutTests.Place(f, f.Butgt, 10, 10, 120, 30)
                   a.Text = "工作证"
                   a.Font = New Font(a.Font, FontStyle.Bold)
                   a.ForeColor = Color.Red
                   Dim b As Control = LayoutTests.Place(f, f.Butbt, 10, 50, 120, 30)
                   ' Pressing on b selects it, so the context-menu item and centre alignment act
                   ' on b. Its Tag is then expected to be B002.
                   UI.Mouse(b, "Down", 5, 5)
                   UI.Invoke(f.ItemContextMenu, "OnItemClicked", New ToolStripItemClickedEventArgs(f.ItemContextMenu.Items(1)))
                   f.CenterAlignButton.PerformClick()
                   f.TButuline.PerformClick()
                   Dim c As Control = LayoutTests.Place(f, f.Butgp, 150, 10, 60, 60)
                   UI.Mouse(c, "Down", 5, 5)
                   ' The file dialog for the picture object answers with tp.jpg. The object's Tag
                   ' then becomes "C" followed by that path.
                   UI.FileName = IO.Path.Combine(Application.StartupPath, "tp.jpg")
                   f.Butp.PerformClick()
                   Dim d As Control = LayoutTests.Place(f, f.Butbp, 150, 80, 60, 80)
                   UI.Mouse(d, "Down", 5, 5)
                   ' The photo directory and the selected column are part of the template. Comcol
                   ' index 1 is checked again after opening.
                   f.Texphdir.Text = IO.Path.GetTempPath()
                   f.Comcol.SelectedIndex = 1
                   ' No button places a postal code: it is added as opmb adds one, bound to no column of the sheet.
                   Dim e As New PostalCodeControl With {.Tag = "E009", .Location = New Point(10, 100)}
                   f.Panemb.Controls.Add(e)
                   ' This snapshot is taken before saving and compared with the objects rebuilt by
                   ' opening the template.
                   Dim before As String() = Objects(f)
                   Assert.Equal(New String() {"B002", "C" & UI.FileName, "D001"}, {b.Tag, c.Tag, d.Tag})
                   ' The background is a copy in a uniquely named temp file. It can be overwritten
                   ' later to test an unreadable background without changing tp.jpg.
                   Dim bg As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
                   IO.File.Copy(IO.Path.Combine(Application.StartupPath, "tp.jpg"), bg)
                   UI.FileName = bg
                   f.Butrec.PerformClick()
                   ' A unique .xkm path is given to the save dialog. The save must report success
                   ' and show that path in ToLab1.
                   Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xkm")
                   UI.FileName = path
                   f.TButlsave.PerformClick()
                   Assert.StartsWith("保存成功", UI.Messages.Last())
                   Assert.Equal(path, f.ToLab1.Text)

                   ' TButnew must leave no design objects. The page values set next all differ
                   ' from the saved ones, so each restored value can be told apart.
                   f.TButnew.PerformClick()
                   Assert.Empty(Objects(f))
                   f.Texw.Text = "100"
                   f.NUptop.Value = 1
                   f.NUpleft.Value = 1
                   f.Radzx.Checked = True
                   f.Bupaok.PerformClick()
                   f.CardsPerRowNumericUpDown.Value = 1
                   ' UI.FileName still holds the saved path here, so the open dialog picks the
                   ' template. Resetting it afterwards makes later dialogs cancel.
                   f.TemplateButton.PerformClick()
                   UI.FileName = Nothing
                   Assert.Equal(before, Objects(f))
                   ' The width typed after TButnew was 100, so reading 210 shows the template's
                   ' page width replaced it.
                   Assert.Equal("210", f.Texw.Text)
                   Assert.True(f.Radhx.Checked)
                   Assert.Equal(20D, f.NUptop.Value)
                   Assert.Equal(30D, f.NUpleft.Value)
                   ' The paper takes the template's margins.
                   Assert.Equal(30, CType(UI.Field(f, "ps"), Printing.PageSettings).Margins.Left)
                   Assert.Equal(2D, f.CardsPerRowNumericUpDown.Value)
                   Assert.Equal(10D, f.HorizontalGapNumericUpDown.Value)
                   Assert.Equal(1, f.Comcol.SelectedIndex)
                   ' Exactly one postal code object must come back, carrying the code it was saved
                   ' with.
                   Assert.Equal("744300", f.Panemb.Controls.OfType(Of PostalCodeControl)().Single().PostalCode)
                   Assert.NotNull(f.Panemb.BackgroundImage)
                   ' A background that cannot be read stops the load with a message.
                   IO.File.WriteAllText(bg, "x")
                   Dim n As Integer = UI.Messages.Count
                   UI.FileName = path
                   f.TemplateButton.PerformClick()
                   UI.FileName = Nothing
                   ' The failed open adds exactly one message.
                   Assert.Equal(n + 1, UI.Messages.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpeningWithNoSpreadsheetAsksFirst()
        UI.Run(Sub()
                   Dim f As Form1 = LayoutTests.NewForm1()
                   ' Message boxes shown while opening are answered No. Finally puts OK back even
                   ' if the click throws, so later tests do not keep answering No.
                   UI.Answer = DialogResult.No
                   UI.FileName = Nothing
                   Try
                       f.TemplateButton.PerformClick()
                   Finally
                       UI.Answer = DialogResult.OK
                   End Try
                   ' With no spreadsheet chosen, the only message expected is the one saying the
                   ' Excel sheet is not open.
                   Assert.StartsWith("Excel数据表还没有打开", UI.Messages.Single())
               End Sub)
    End Sub
End Class
