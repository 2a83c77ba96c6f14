' Holds the state of a designer-generated Windows form: page settings, a print document, a custom
' paper size, a print preview dialog, bitmaps, drag and paste coordinates, and counters. The
' constructor only runs InitializeComponent, and no other logic is declared here.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports FlexCell
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with a Handles clause on Label15 receive its events once
    ''' InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents Label15 As System.Windows.Forms.Label

    '声明一个页面设置对象和一个打印文档对象
    Dim ps As New PageSettings
    Dim pDocument As PrintDocument
    '声明一个自定义纸张对象
    Dim myPaperSize As PaperSize
    Dim _pageHeight, _pageWidth As Single '纸张长
    Dim _canvasHeight, _canvasWidth As Single  '定义高，宽
    Dim bmzoom As Single '定义比例
    '声明一个打印预览对象
    Dim pv As New PrintPreviewDialog
    Dim teigw As Bitmap
    Dim teigh As Image
    Dim teigw1 As Bitmap
    Dim teigh1 As Image
    Dim _dragStartX As Integer
    Dim _dragStartY As Integer
    Dim ACrol As Control
    Dim cour As Boolean = False
    Dim accolt As Integer = 0
    Dim _placeKind As Integer = 0
    ' The first and last rows and the column that the photo check marked.
    Dim _checkedFirst, _checkedLast, _checkedCol As Integer
    ''' <summary>
    ''' Entry i holds the text of digit i, so z(7) is "7".
    ''' </summary>
    Dim z() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}

    Dim mmti As Single = 3.937008
    ''' <summary>
    ''' ybw, ybh and ybjg are 8, 9 and 2 times mmti, so ybw is 31.496064.
    ''' </summary>
    Dim ybw As Single = 8 * mmti
    Dim ybh As Single = 9 * mmti
    Dim ybjg As Single = 2 * mmti
    Dim _copiedControl As Control
    ''' <summary>
    ''' Created at construction, so it is never Nothing before reassignment.
    ''' </summary>
    Dim _activePanel As New Panel
    Dim bmpatst As String = ""
    Dim bmpatst1 As String = ""
    Dim bmpatst2 As String = ""
    Dim pm1 As Boolean = True
    Dim pm2 As Boolean = False
    Dim _previewRow As Integer = 0

    Public zcrec As Drawing.Rectangle
    Public zcrec1 As Drawing.Rectangle
    Public bjrec As Drawing.Rectangle
    Dim zsms As Boolean = False
    Dim zsms1 As Boolean = True

    Dim _selectedX As Integer = 0
    Dim _selectedY As Integer = 0
    Dim _textEdited As Boolean = False
    Dim hcot As Integer = 0
    Dim scot As Integer = 0

    Dim kzw As Single = 0
    Dim kzh As Single = 0

    Dim bjimgpt As String = ""
    Dim _printRow As Integer = 0
    Dim senls As Integer = 0
    Dim bjimgg As Image
    Dim _pasteOffset As Integer = 0
    Dim _pasteX As Integer = 0
    Dim _pasteY As Integer = 0

    ''' <summary>
    ''' Field initializers such as pv and _activePanel run before this body.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
