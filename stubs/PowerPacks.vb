' Stand-in for Microsoft.VisualBasic.PowerPacks (ShapeContainer, Shape, RectangleShape), which no
' package registry serves. Only the members that Form1 uses are here. The container is a control
' of no size: it paints its shapes on its parent and passes a click on a shape to that shape, so
' the parent keeps all of its own mouse events.
Namespace Global.Microsoft.VisualBasic.PowerPacks

    Public Class ShapeContainer
        Inherits System.Windows.Forms.Control

        Public ReadOnly Shapes As New ShapeCollection(Me)
        Private _host As System.Windows.Forms.Control

        Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
            If _host IsNot Nothing Then
                RemoveHandler _host.Paint, AddressOf HostPaint
                RemoveHandler _host.MouseClick, AddressOf HostClick
            End If
            _host = Parent
            If _host IsNot Nothing Then
                AddHandler _host.Paint, AddressOf HostPaint
                AddHandler _host.MouseClick, AddressOf HostClick
            End If
            MyBase.OnParentChanged(e)
        End Sub

        Friend Sub Redraw()
            If _host IsNot Nothing Then _host.Invalidate()
        End Sub

        Private Sub HostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
            For Each s As Shape In Shapes
                If s.Visible Then s.Draw(e.Graphics)
            Next
        End Sub

        Private Sub HostClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            For i As Integer = Shapes.Count - 1 To 0 Step -1
                If Shapes(i).Visible AndAlso Shapes(i).Bounds.Contains(e.Location) Then
                    Shapes(i).RaiseClick()
                    Exit Sub
                End If
            Next
        End Sub
    End Class

    Public Class ShapeCollection
        Inherits System.Collections.Generic.List(Of Shape)

        Private ReadOnly _owner As ShapeContainer

        Public Sub New(ByVal owner As ShapeContainer)
            _owner = owner
        End Sub

        Public Shadows Sub Add(ByVal item As Shape)
            item.Container = _owner
            MyBase.Add(item)
            _owner.Redraw()
        End Sub

        Public Shadows Sub AddRange(ByVal items() As Shape)
            For Each s As Shape In items
                Add(s)
            Next
        End Sub
    End Class

    Public MustInherit Class Shape
        Public Event Click As System.EventHandler
        ''' <summary>
        ''' MouseDown and MouseMove are declared but never raised in this stub, because the
        ''' container passes on only clicks; the PowerPacks shapes raise them when the mouse acts
        ''' over a shape.
        ''' </summary>
        Public Event MouseDown As System.Windows.Forms.MouseEventHandler
        Public Event MouseMove As System.Windows.Forms.MouseEventHandler
        Public Event Move As System.EventHandler

        Friend Container As ShapeContainer
        Private _bounds As Rectangle
        Private _visible As Boolean = True
        Public Property Name As String
        Public Property Tag As Object
        Public Property BackColor As Color = Color.Transparent
        ''' <summary>
        ''' Cursor is stored but never applied in this stub, unlike PowerPacks, where the pointer
        ''' takes this cursor while it is over the shape.
        ''' </summary>
        Public Property Cursor As System.Windows.Forms.Cursor

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                Changed()
            End Set
        End Property

        Public Property Location As Point
            Get
                Return _bounds.Location
            End Get
            Set(ByVal value As Point)
                _bounds.Location = value
                Changed()
                RaiseEvent Move(Me, System.EventArgs.Empty)
            End Set
        End Property

        Public Property Size As Size
            Get
                Return _bounds.Size
            End Get
            Set(ByVal value As Size)
                _bounds.Size = value
                Changed()
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return _bounds.X
            End Get
            Set(ByVal value As Integer)
                Location = New Point(value, _bounds.Y)
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return _bounds.Y
            End Get
            Set(ByVal value As Integer)
                Location = New Point(_bounds.X, value)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _bounds.Width
            End Get
            Set(ByVal value As Integer)
                Size = New Size(value, _bounds.Height)
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return _bounds.Height
            End Get
            Set(ByVal value As Integer)
                Size = New Size(_bounds.Width, value)
            End Set
        End Property

        ' The area covered, border included, with a width or height dragged negative turned round.
        Friend ReadOnly Property Bounds As Rectangle
            Get
                Return Rectangle.FromLTRB(Math.Min(_bounds.Left, _bounds.Right), Math.Min(_bounds.Top, _bounds.Bottom), _
                                          Math.Max(_bounds.Left, _bounds.Right) + 1, Math.Max(_bounds.Top, _bounds.Bottom) + 1)
            End Get
        End Property

        Private Sub Changed()
            If Container IsNot Nothing Then Container.Redraw()
        End Sub

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, System.EventArgs.Empty)
        End Sub

        Friend MustOverride Sub Draw(ByVal g As Graphics)
    End Class

    Public Class RectangleShape
        Inherits Shape

        Friend Overrides Sub Draw(ByVal g As Graphics)
            Dim r As Rectangle = Bounds
            r.Width -= 1
            r.Height -= 1
            If BackColor.A > 0 Then
                Using b As New SolidBrush(BackColor)
                    g.FillRectangle(b, r)
                End Using
            End If
            g.DrawRectangle(Pens.Black, r)
        End Sub
    End Class
End Namespace
