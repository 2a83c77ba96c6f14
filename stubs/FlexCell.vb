' Stand-in for the FlexCell grid control, which no package registry serves. It is built on the
' framework's DataGridView and has only the members that Form1, Module2 and the designer use.
' Like FlexCell, row 0 and column 0 are the fixed header row and column, so Cell(1, 1) is the
' first cell of the bound table.
Imports System.Drawing.Printing

Namespace Global.FlexCell

    Public Enum AlignmentEnum
        CenterCenter
    End Enum

    Public Class Grid
        Inherits System.Windows.Forms.DataGridView

        Public Property CheckedImage As Bitmap
        Public Property UncheckedImage As Bitmap
        Public Property DisplayRowNumber As Boolean
        Private ReadOnly _document As New PrintDocument
        Private _printRow As Integer

        Public Sub New()
            AllowUserToAddRows = False
            AddHandler _document.BeginPrint, Sub() _printRow = 0
            AddHandler _document.PrintPage, AddressOf PrintGridPage
            ' Mono's preview draws each page on a picture of the paper as it stands, so a landscape
            ' page is previewed on the paper turned.
            AddHandler _document.QueryPageSettings,
                Sub(s, e)
                    If e.PageSettings.Landscape And _document.PrintController.IsPreview Then
                        e.PageSettings.PaperSize = New PaperSize(e.PageSettings.PaperSize.PaperName, e.PageSettings.PaperSize.Height, e.PageSettings.PaperSize.Width)
                        e.PageSettings.Landscape = False
                    End If
                End Sub
        End Sub

        Public Sub SetDataBinding(ByVal table As DataTable)
            DataSource = table
        End Sub

        ' The rows are made again whenever the binding completes, so they are numbered then.
        Protected Overrides Sub OnDataBindingComplete(ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs)
            If DisplayRowNumber Then
                For Each r As System.Windows.Forms.DataGridViewRow In MyBase.Rows
                    r.HeaderCell.Value = CStr(r.Index + 1)
                Next
            End If
            MyBase.OnDataBindingComplete(e)
        End Sub

        Public Shadows ReadOnly Property Rows As Integer
            Get
                Return MyBase.Rows.Count + 1
            End Get
        End Property

        Public ReadOnly Property Cols As Integer
            Get
                Return Columns.Count + 1
            End Get
        End Property

        Public Shadows Property DefaultFont As Font
            Get
                Return DefaultCellStyle.Font
            End Get
            Set(ByVal value As Font)
                DefaultCellStyle.Font = value
            End Set
        End Property

        Public Property NullText As String
            Get
                Return CStr(DefaultCellStyle.NullValue)
            End Get
            Set(ByVal value As String)
                DefaultCellStyle.NullValue = value
            End Set
        End Property

        Public Function Cell(ByVal row As Integer, ByVal col As Integer) As Cell
            Return New Cell(Me, row, col)
        End Function

        Public Function Column(ByVal col As Integer) As Column
            Return New Column(Columns(col - 1))
        End Function

        Public ReadOnly Property ActiveCell As Cell
            Get
                If CurrentCell Is Nothing Then Return New Cell(Me, 0, 0)
                Return New Cell(Me, CurrentCell.RowIndex + 1, CurrentCell.ColumnIndex + 1)
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(Me)
            End Get
        End Property

        ' The text a cell shows: the header texts in the fixed row, the row numbers in the fixed
        ' column, and "" outside the grid.
        Friend Function CellText(ByVal row As Integer, ByVal col As Integer) As String
            If row < 0 Or col < 0 Or row >= Rows Or col >= Cols Then Return ""
            If row = 0 Then Return If(col = 0, "", Columns(col - 1).HeaderText)
            If col = 0 Then Return CStr(row)
            Dim v As Object = Item(col - 1, row - 1).Value
            If v Is Nothing OrElse v Is DBNull.Value Then Return NullText
            Return CStr(v)
        End Function

        ' A preview leaves its own controller on the document, so printing and each preview begin
        ' with a standard one.
        Public Sub Print()
            _document.PrintController = New StandardPrintController
            _document.Print()
        End Sub

        Public Sub PrintPreview()
            Using dlg As New PrintPreviewDialog
                _document.PrintController = New StandardPrintController
                dlg.Document = _document
                dlg.ClientSize = New Size(900, 700)
                ' Mono's preview dialog gives its print button no action: a click on it prints the grid.
                For Each tb As System.Windows.Forms.ToolBar In dlg.Controls.OfType(Of System.Windows.Forms.ToolBar)()
                    AddHandler tb.MouseUp, Sub(s, e) If tb.Buttons(0).Rectangle.Contains(e.Location) Then Print()
                Next
                dlg.ShowDialog()
            End Using
        End Sub

        Public Sub ShowPageSetupDialog()
            Using dlg As New PageSetupDialog
                dlg.Document = _document
                dlg.ShowDialog()
            End Using
        End Sub

        ' Prints the header row and then the data rows as a table of boxes, as many rows to a page
        ' as fit between the margins. The page is drawn three times as fine on a picture first, since Mono's
        ' printer graphics measure text and pictures in different units.
        Private Sub PrintGridPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            ' Mono gives a landscape page the bounds of the paper as it stands, so they are turned.
            Dim pb As Size = e.PageBounds.Size
            If e.PageSettings.Landscape Then pb = New Size(Math.Max(pb.Width, pb.Height), Math.Min(pb.Width, pb.Height))
            Using pg As New Bitmap(pb.Width * 3, pb.Height * 3)
                Using g As Graphics = Graphics.FromImage(pg)
                    g.ScaleTransform(3, 3)
                    Dim f As Font = If(DefaultCellStyle.Font, Font)
                    Dim h As Single = f.GetHeight(g) + 6
                    Dim y As Single = e.MarginBounds.Top
                    PrintGridRow(g, e.MarginBounds.Left, 0, y, h, f)
                    y += h
                    Do While _printRow < MyBase.Rows.Count AndAlso y + h <= e.MarginBounds.Bottom
                        _printRow += 1
                        PrintGridRow(g, e.MarginBounds.Left, _printRow, y, h, f)
                        y += h
                    Loop
                End Using
                e.Graphics.DrawImage(pg, 0, 0, pb.Width, pb.Height)
            End Using
            e.HasMorePages = _printRow < MyBase.Rows.Count
        End Sub

        Private Sub PrintGridRow(ByVal g As Graphics, ByVal x As Single, ByVal row As Integer, ByVal y As Single, ByVal h As Single, ByVal f As Font)
            For c As Integer = 1 To Cols - 1
                If Columns(c - 1).Visible Then
                    Dim r As New RectangleF(x, y, Columns(c - 1).Width, h)
                    g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
                    g.DrawString(CellText(row, c), f, Brushes.Black, New RectangleF(r.X + 3, r.Y + 3, r.Width - 6, r.Height - 6))
                    x += r.Width
                End If
            Next
        End Sub
    End Class

    Public Class Cell
        Private ReadOnly _grid As Grid
        Private ReadOnly _row, _col As Integer

        Friend Sub New(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer)
            _grid = grid
            _row = row
            _col = col
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return _grid.CellText(_row, _col)
            End Get
        End Property

        Public WriteOnly Property ForeColor As Color
            Set(ByVal value As Color)
                _grid.Item(_col - 1, _row - 1).Style.ForeColor = value
            End Set
        End Property
    End Class

    Public Class Column
        Private ReadOnly _column As System.Windows.Forms.DataGridViewColumn

        Friend Sub New(ByVal column As System.Windows.Forms.DataGridViewColumn)
            _column = column
        End Sub

        ' A width of 0 hides the column, as FlexCell does.
        Public WriteOnly Property Width As Short
            Set(ByVal value As Short)
                _column.Visible = value > 0
                If value > 0 Then _column.Width = value
            End Set
        End Property

        Public WriteOnly Property Alignment As AlignmentEnum
            Set(ByVal value As AlignmentEnum)
                _column.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
            End Set
        End Property
    End Class

    ' The block of selected cells, with grid rows counted from 1 as in Cell.
    Public Class Selection
        Private ReadOnly _grid As Grid
        Private ReadOnly _cells As New List(Of System.Windows.Forms.DataGridViewCell)

        Friend Sub New(ByVal grid As Grid)
            _grid = grid
            For Each c As System.Windows.Forms.DataGridViewCell In grid.SelectedCells
                _cells.Add(c)
            Next
            If _cells.Count = 0 AndAlso grid.CurrentCell IsNot Nothing Then _cells.Add(grid.CurrentCell)
        End Sub

        Public ReadOnly Property FirstRow As Integer
            Get
                Return If(_cells.Count = 0, 0, _cells.Min(Function(c) c.RowIndex) + 1)
            End Get
        End Property

        Public ReadOnly Property LastRow As Integer
            Get
                Return If(_cells.Count = 0, 0, _cells.Max(Function(c) c.RowIndex) + 1)
            End Get
        End Property

        ' The selected block as tab-separated lines on the clipboard.
        Public Sub CopyData()
            If _cells.Count = 0 Then Exit Sub
            Dim c0 As Integer = _cells.Min(Function(c) c.ColumnIndex)
            Dim c1 As Integer = _cells.Max(Function(c) c.ColumnIndex)
            Dim lines As New List(Of String)
            For r As Integer = FirstRow To LastRow
                Dim vals As New List(Of String)
                For c As Integer = c0 + 1 To c1 + 1
                    vals.Add(_grid.CellText(r, c))
                Next
                lines.Add(String.Join(vbTab, vals))
            Next
            Clipboard.SetText(String.Join(vbCrLf, lines))
        End Sub

        Public Sub CutData()
            CopyData()
            For Each c As System.Windows.Forms.DataGridViewCell In _cells
                If Not c.ReadOnly Then c.Value = DBNull.Value
            Next
        End Sub

        ' Writes the clipboard's tab-separated lines into the grid from the selection's top-left
        ' cell, leaving out what falls outside the grid.
        Public Sub PasteData()
            If _cells.Count = 0 OrElse Not Clipboard.ContainsText() Then Exit Sub
            Dim r0 As Integer = FirstRow - 1
            Dim c0 As Integer = _cells.Min(Function(c) c.ColumnIndex)
            Dim lines() As String = Clipboard.GetText().Replace(vbCrLf, vbLf).TrimEnd(vbLf(0)).Split(vbLf(0))
            For i As Integer = 0 To lines.Length - 1
                Dim vals() As String = lines(i).Split(vbTab(0))
                For j As Integer = 0 To vals.Length - 1
                    If r0 + i < _grid.Rows - 1 AndAlso c0 + j < _grid.Cols - 1 Then
                        _grid.Item(c0 + j, r0 + i).Value = vals(j)
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace
