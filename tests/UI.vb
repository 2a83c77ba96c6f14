Imports System.Reflection
Imports System.Drawing.Printing
Imports System.Threading

''' <summary>
''' Runs test code on one UI thread with its own message loop, as the program's forms need, and
''' answers the modal dialogs the program opens: a message box is closed with Answer and its text
''' kept in Messages; a file dialog gets FileName (Cancel when it is Nothing); a font dialog gets
''' PickedFont and is closed with Answer; a print preview is drawn, the number of pages it shows
''' kept in Shown and its document in Previews, and closed.
''' </summary>
Public Class UI
    Public Shared ReadOnly Messages As New List(Of String)
    Public Shared ReadOnly Previews As New List(Of PrintDocument)
    Public Shared ReadOnly Shown As New List(Of Integer)
    Public Shared ReadOnly PickedFont As New Font(FontFamily.GenericSerif, 26, FontStyle.Italic)
    Public Shared Answer As DialogResult = DialogResult.OK
    Public Shared FileName As String
    Private Shared host As Form
    Private Shared ticker As System.Windows.Forms.Timer

    ' Started on the first Run, not in a Shared Sub New: the UI thread reads these Shared fields,
    ' which would wait for a type initializer that waits for it.
    Private Shared Sub Start()
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                host = New Form()
                                Dim h As IntPtr = host.Handle
                                ticker = New System.Windows.Forms.Timer() With {.Interval = 100}
                                AddHandler ticker.Tick, AddressOf CloseDialogs
                                ticker.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        ' Forms left open are disposed on their own thread before the process ends; their
        ' finalizers would otherwise reach a display connection that is already closed.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Run(Sub()
                                                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                                          f.Dispose()
                                                                      Next
                                                                  End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    Public Shared Sub Run(ByVal action As Action)
        If host Is Nothing Then Start()
        Dim err As Exception = Nothing
        host.Invoke(New MethodInvoker(Sub()
                                          Try
                                              action()
                                          Catch ex As Exception
                                              err = ex
                                          End Try
                                      End Sub))
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Private Shared Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim kind As String = f.GetType().Name
            If kind = "MessageBoxForm" Then
                Messages.Add(CStr(Field(f, "msgbox_text")))
                f.DialogResult = Answer
            ElseIf kind = "DialogForm" AndAlso TypeOf Field(f, "owner") Is FileDialog Then
                ' The file name is typed and the dialog's own open or save button pressed.
                Dim dlg As Object = Field(f, "owner")
                If FileName Is Nothing Then
                    f.DialogResult = DialogResult.Cancel
                Else
                    CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = FileName
                    CType(Field(dlg, "openSaveButton"), Button).PerformClick()
                End If
            ElseIf kind = "DialogForm" AndAlso TypeOf Field(f, "owner") Is FontDialog Then
                CType(Field(f, "owner"), FontDialog).Font = PickedFont
                f.DialogResult = Answer
            ElseIf TypeOf f Is PrintPreviewDialog AndAlso f.Visible Then
                ' The pages are made as the preview is first painted.
                Dim pv As PrintPreviewControl = CType(f, PrintPreviewDialog).PrintPreviewControl
                Invoke(pv, "GeneratePreview")
                Shown.Add(CType(Field(pv, "page_infos"), Array).Length)
                Previews.Add(CType(f, PrintPreviewDialog).Document)
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>A field of the object, private ones included, looked up through its base types.</summary>
    Public Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        Do While t IsNot Nothing
            Dim fi As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    ''' <summary>Calls a method of the object, private ones included.</summary>
    Public Shared Function Invoke(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    ''' <summary>Types the text into a control as the keyboard would, a key down and a character each.</summary>
    Public Shared Sub Type(ByVal c As Control, ByVal text As String)
        For Each ch As Char In text
            For Each msg As Integer In {&H100, &H102}
                Dim m As Message = Message.Create(c.Handle, msg, New IntPtr(AscW(ch)), IntPtr.Zero)
                Invoke(c, "WndProc", m)
            Next
        Next
    End Sub

    ''' <summary>Raises a mouse event on a control, as a press, a move or a release there would.</summary>
    Public Shared Sub Mouse(ByVal c As Control, ByVal what As String, ByVal x As Integer, ByVal y As Integer)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
        GetType(Control).GetMethod("OnMouse" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
    End Sub
End Class
