Public Class PostalCodeControl
    Public _postalCodeText As String   '总邮政编码字符
    Public Fontyb As Font    '邮政编码控件字体
    Public ForeColoryb As Color  '邮政编码控件颜色
    ''' <summary>
    ''' Allowed characters for each position; the setter checks every character against this list,
    ''' so only the digits 0 to 9 pass.
    ''' </summary>
    Dim sz() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
    Private cem As ContextMenuStrip
    Property PopupMenu() As ContextMenuStrip
        Get
            Return Nothing
        End Get
        Set(ByVal e As ContextMenuStrip)
            ' Stores the menu that each digit box's right-click handler attaches to itself.
            cem = e
        End Set
    End Property
    Property PostalCode() As String
        Get
            Dim bmstr As String
            ' The code is rebuilt on every read from the six boxes in order, so text typed
            ' directly into a box shows up here.
            bmstr = T1.Text & T2.Text & T3.Text & T4.Text & T5.Text & T6.Text
            Return bmstr
        End Get
        Set(ByVal value As String)
            ' The raw value is kept in _postalCodeText even when the checks below reject it and
            ' the boxes stay unchanged.
            _postalCodeText = value
            If _postalCodeText.Length = 6 Then
                For i As Integer = 0 To _postalCodeText.Length - 1
                    ' One non-digit anywhere rejects the whole value before any box is written, so
                    ' the boxes never hold a half-applied code.
                    If sz.Contains(_postalCodeText.Substring(i, 1)) = False Then
                        MsgBox("邮政编码不符合要求！")
                        Exit Property
                    End If

                Next
                ' Each character goes to its own box; for example "510630" puts "5" in T1, "1" in
                ' T2 and "0" in T6.
                T1.Text = _postalCodeText.Substring(0, 1)
                T2.Text = _postalCodeText.Substring(1, 1)
                T3.Text = _postalCodeText.Substring(2, 1)
                T4.Text = _postalCodeText.Substring(3, 1)
                T5.Text = _postalCodeText.Substring(4, 1)
                T6.Text = _postalCodeText.Substring(5, 1)
            Else
                ' Any length other than six, such as "51063", only shows the message and leaves
                ' the boxes as they were.
                MsgBox("邮政编码不符合要求！")
            End If
        End Set
    End Property
    Public Overrides Property Font() As Font    '定义字体属性
        Get
            Return T1.Font
        End Get
        Set(ByVal value As Font)
            Fontyb = value          '取得属性设置值字体
            ' T1 takes the font first and the other five copy it, so the getter, which reads T1,
            ' reports the font shared by all six.
            T1.Font = Fontyb        '设置邮政编码控件的字体
            T2.Font = T1.Font
            T3.Font = T1.Font
            T4.Font = T1.Font
            T5.Font = T1.Font
            T6.Font = T1.Font
        End Set
    End Property
    Public Overrides Property ForeColor() As Color '定义文本颜色
        Get
            Return T1.ForeColor
        End Get
        Set(ByVal value As Color)
            ForeColoryb = value      '取得属性设置值颜色
            ' The color goes to all six boxes, and the getter reads it back from T1.
            T1.ForeColor = ForeColoryb  '设置编码控件的颜色
            T2.ForeColor = ForeColoryb
            T3.ForeColor = ForeColoryb
            T4.ForeColor = ForeColoryb
            T5.ForeColor = ForeColoryb
            T6.ForeColor = ForeColoryb
        End Set
    End Property

    Private Sub T1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T1.MouseDown
        ' Only a right-click attaches the stored menu; if PopupMenu was never set, cem is Nothing
        ' and the box gets no menu.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T1.Enabled = False
            T1.ContextMenuStrip = cem
            T1.Enabled = True
        End If

    End Sub

    Private Sub T2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T2.MouseDown
        ' Same right-click handling as T1, for the second box.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T2.Enabled = False
            T2.ContextMenuStrip = cem
            T2.Enabled = True
        End If
    End Sub

    Private Sub T3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T3.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T3.Enabled = False
            T3.ContextMenuStrip = cem
            T3.Enabled = True
        End If
    End Sub

    Private Sub T4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T4.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T4.Enabled = False
            T4.ContextMenuStrip = cem
            T4.Enabled = True
        End If
    End Sub

    Private Sub T5_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T5.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T5.Enabled = False
            T5.ContextMenuStrip = cem
            T5.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same right-click handling, for the sixth and last box.
    ''' </summary>
    Private Sub T6_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles T6.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            T6.Enabled = False
            T6.ContextMenuStrip = cem
            T6.Enabled = True
        End If
    End Sub
End Class
