' Shared helpers and module-wide state for a card-layout printing program: small string trimmers,
' OleDb readers that load Excel sheets into DataTables, an XML save/load pair for a page layout
' and its list of DrawItem records, and registration-number routines. SaveXmlLayout and xmlread
' use the same element names, so a saved layout loads back into LoadedPageLayout plus an ArrayList
' of boxed DrawItem values, with font style stored as an index into fsty. Each Excel reader picks
' the Jet or ACE provider from the file extension and opens its own connection per call. The
' serial and count-file routines map decimal digits to characters through fixed alphabets, and
' EncodeSerial and DecodeSerial need InitCipherKeysA to have set CodePrefix and DigitAlphabet
' first.
Imports System.Text
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Management

Module Module2
    ''' <summary>
    ''' One positioned element of a layout; xmlread and SaveXmlLayout persist every field except
    ''' Url.
    ''' </summary>
    Public Structure DrawItem
        Public Kind As String '对象类型
        Public BoxSize As Size '对象大小
        Public top As Single '对象上边距
        Public Left As Single '对象左边距
        Public TextFont As Font '对象字体
        Public TextColor As Color '对象颜色
        Public Text As String '文本
        Public ColumnIndex As Integer '列
        Public ImagePath As String '图片路径
        Public Tag As String '标志
        Public Underline As String '下划线
        Public Alignment As String '对齐
        Public Url As String
    End Structure
    ''' <summary>
    ''' Page and grid settings kept as text exactly as they appear in the layout XML; nothing here
    ''' converts them to numbers.
    ''' </summary>
    Public Structure PageLayout
        Public PageWidth As String '模板宽度
        Public PageHeight As String '模板长
        Public Landscape As String '横向
        Public PhotoDirectory As String '照片目录
        Public PhotoColumn As String '照片列
        Public PhotoExtension As String '照片扩展名
        Public martop As String '边界上
        Public marbut As String '边界下
        Public marleft As String '边界左
        Public marright As String '边界右
        Public BackgroundImage As String '底页图片
        Public hcot As String '横向张数
        Public scot As String '竖向张数
        Public HorizontalGap As String '横向间隔
        Public VerticalGap As String '竖向间隔
        Public CardWidth As String '卡证宽度
        Public CardHeight As String '卡证高度
    End Structure
    Public coltype() As String
    Public frow, lrow As Integer
    Public extable, sxtable As DataTable
    Public extablek, sxtablek As DataTable
    Public actable As String = ""
    Public ActiveCode As String = ""
    Public RowStep As Integer = 1
    Public DataStartRow As Integer = 2
    ''' <summary>
    ''' Placed between the success text and the saved path in SaveXmlLayout's message box.
    ''' </summary>
    Public Separator As String = vbTab + vbLf
    Public CipherKeyOne As String 'dyjsid'int
    Public CipherKeyTwo As String 'tableidfix
    Public CipherKeyThree As String 'UPDATE'varchar(50)
    Public CipherKeyFour As String '学生信息'varchar(50)
    Public CipherKeyFive As String 'select'varchar(50)
    Public CipherKeySix As String '是否打印'varchar(50)
    Public CipherKeySeven As String '打印张数'varchar(50)
    Public CipherKeyEight As String 'dywjds'varchar(50)
    Public CodePrefix As String '学号'varchar(50)
    Public CipherKeyNine As String '班级'varchar(50)
    Public CurrentItem, AltItem As DrawItem
    Public CurrentPageLayout, LoadedPageLayout As PageLayout
    Public AlternateAlphabet As String 'charset'varchar(500)
    Public DigitAlphabet As String
    Public RandomAlphabet As String
    Public CipherKeyTen As String
    Public TrialNoticeText As String = "示例软件 www.badgeprint.example 注册后本提示不显示！"
    Public RegistrationNoticeText As String = "亲爱的朋友，请您注册此软件！联系 QQ 10000000 注册后本提示不显示！"
    Public IsRegistered As Boolean = False
    Public IsDisplayedFlag As Boolean = False
    ''' <summary>
    ''' Both stay 0 until InitCipherKeysA assigns them; InitCipherKeysB leaves them unchanged.
    ''' </summary>
    Public PageWidthUnits As Integer = 0
    Public DefaultMargin As Integer = 0
    Public errcs As Integer = 0
    '去掉末尾的指定符号
    Public Function delast(ByVal st As String, ByRef f As String) As String
        ' Trimming comes first, so trailing spaces never hide the symbol: delast("a,b, ", ",")
        ' gives "a,b". At most one trailing symbol is removed.
        st = st.Trim
        ' Mid returns one character, so an f longer than one character never matches and st is
        ' returned trimmed only.
        If Len(st) > 0 AndAlso Mid(st, Len(st), 1) = f Then
            Return Mid(st, 1, Len(st) - 1)
        Else
            Return st
        End If
    End Function
    '去掉开头
    Public Function delfirst(ByVal st As String, ByRef f As String) As String
        st = st.Trim
        ' Mirror of delast: delfirst(" ,a,b", ",") trims to ",a,b" and returns "a,b".
        If Mid(st, 1, 1) = f Then
            Return Mid(st, 2, Len(st) - 1)
        Else
            Return st
        End If
    End Function
    '去除指定字符串中的所有指定字符
    Public Function RemoveChars(ByVal s As String, ByVal d As String) As String
        '去掉：)
        '只用于sql的in的内容！！！
        Dim st As String = ""
        Dim i As Integer = 1
        ' Keeps every character of s that appears nowhere in d, in order: RemoveChars("(1,2)",
        ' "()") gives "1,2".
        Do While (i <= s.Length)
            Dim ss As String = Mid(s, i, 1)
            If d.Contains(ss) Then
            Else
                st = st + ss
            End If
            i = i + 1
        Loop
        Return st
    End Function
    'sql语句获得的数据源
    Public Sub getable1(ByRef s As String)
        Try
            ' The query result replaces Grid1's data source; on failure the message is shown and
            ' the grid keeps its previous binding.
            Dim dt As DataTable = ClassDB.GetDataSet(s)
            Form1.Grid1.SetDataBinding(dt)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' The Finally part runs on success and on failure, so ClassDB.disp is always called
            ' and grid column 1 is always set to zero width.
            ClassDB.disp()
            Form1.Grid1.Column(1).Width = 0
        End Try
    End Sub
    '获取网卡地址
    Public Function GetMacAddress() As String
        ' Each network adapter configuration is visited; MacAddress is overwritten for every
        ' IP-enabled one, so the last such adapter wins.
        Dim objMC As New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
        Dim objMOC As ManagementObjectCollection = objMC.Get()
        Dim objMO As ManagementObject
        Dim strReturn As String
        Dim MacAddress As String
        strReturn = ""
        For Each objMO In objMOC
            If CType(objMO("IPEnabled"), Boolean) Then
                MacAddress = CType(objMO("MACAddress"), String)
            End If
        Next
        ' When no adapter is IP-enabled, MacAddress stays Nothing, which VB's string = treats as
        ' equal to "", so the fixed fallback value is returned.
        If MacAddress = "" Then
            strReturn = "A6D3F8E9G5V4"
        Else
            Dim i As Integer
            ' Colons are stripped: "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E".
            For i = 1 To Len(MacAddress)
                Dim s As String = Mid(MacAddress, i, 1)
                If s <> ":" Then strReturn = strReturn + s
            Next
        End If
        Return strReturn
    End Function
    Public Function GetExcelSheetNames(excelFile As String) As String()
        '得到Excel文件的sheetname
        Dim objConn As System.Data.OleDb.OleDbConnection = Nothing
        Dim dt As System.Data.DataTable = Nothing
        Dim fn As String = excelFile
        ' Extension is everything after the last dot: for "book.xlsx", Length 9 and LastIndexOf 4
        ' give leng 4 and fe "xlsx".
        Dim leng As Integer = fn.Length - (fn.LastIndexOf(".") + 1)
        Dim fe As String = fn.Substring(fn.LastIndexOf(".") + 1, leng)
        Try
            '连接字符串
            Dim connstring As String
            ' Only all-lowercase or all-uppercase extensions match; for "Xls" or any other
            ' extension connstring stays unset, Open fails and the Catch returns Nothing.
            If fe = "xls" Or fe = "xls".ToUpper Then connstring = "Provider=Microsoft.Jet.OleDb.4.0;data source=" & excelFile & ";Extended Properties='Excel 8.0; HDR=NO; IMEX=1'"
            If fe = "xlsx" Or fe = "xlsx".ToUpper Then connstring = "Provider=Microsoft.Ace.OleDb.12.0;data source=" & excelFile & ";Extended Properties='Excel 12.0; HDR=NO; IMEX=1'"

            objConn = New System.Data.OleDb.OleDbConnection(connstring)
            objConn.Open()
            ' The Tables schema lists the workbook's sheets as tables; their TABLE_NAME values are
            ' copied in schema order.
            dt = objConn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
            If dt Is Nothing Then Return Nothing
            Dim excelSheets(dt.Rows.Count - 1) As String
            Dim row As System.Data.DataRow
            Dim i As Integer = 0
            For Each row In dt.Rows
                excelSheets(i) = row("TABLE_NAME").ToString()
                i += 1
            Next
            Return excelSheets
        Catch ex As Exception
            ' Any failure, including an unreadable file, yields Nothing rather than an exception,
            ' so callers must check for Nothing.
            Return Nothing
        Finally
            If Not (objConn Is Nothing) Then
                objConn.Close()
                objConn.Dispose()
            End If
            If Not (dt Is Nothing) Then
                dt.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads a whole sheet with HDR=NO, so the first sheet row is data and columns get the
    ''' provider's default names; IMEX=1 asks the driver to read mixed-type columns as text.
    ''' </summary>
    Public Function GetExcelToDataTableBySheet(ByVal FileFullPath As String, ByVal SheetName As String) As DataTable
        Dim myConn As System.Data.OleDb.OleDbConnection = Nothing
        Try
            Dim fn As String = FileFullPath
            Dim leng As Integer = fn.Length - (fn.LastIndexOf(".") + 1)
            Dim fe As String = fn.Substring(fn.LastIndexOf(".") + 1, leng)
            Dim strConn As String
            If fe = "xls" Or fe = "xls".ToUpper Then strConn = "Provider=Microsoft.Jet.OleDb.4.0;data source=" & FileFullPath & ";Extended Properties='Excel 8.0; HDR=NO; IMEX=1'"
            If fe = "xlsx" Or fe = "xlsx".ToUpper Then strConn = "Provider=Microsoft.Ace.OleDb.12.0;data source=" & FileFullPath & ";Extended Properties='Excel 12.0; HDR=NO; IMEX=1'"
            myConn = New System.Data.OleDb.OleDbConnection(strConn)
            myConn.Open()
            Dim Ds As New DataSet
            Dim mySqlCmd As New System.Data.OleDb.OleDbDataAdapter( _
            String.Format("SELECT * FROM [{0}]", SheetName), myConn)
            ' Fill names the new table after SheetName; it is the only table in Ds, so Tables(0)
            ' is it.
            mySqlCmd.Fill(Ds, SheetName)
            myConn.Close()
            ' A failure reaches the caller, and the connection is closed either way.
            Return Ds.Tables(0)
        Finally
            If myConn IsNot Nothing Then myConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per distinct value of column fidname with its occurrence count in column 总数:
    ''' values A, A, B give rows (A, 2) and (B, 1).
    ''' </summary>
    Public Function GetExcelGroupCountsBySheet(ByVal FileFullPath As String, ByVal SheetName As String, ByVal fidname As String) As DataTable
        '按一个顶上的字符串，依次分页打印
        Dim myConn As System.Data.OleDb.OleDbConnection = Nothing
        Try
            Dim fn As String = FileFullPath
            Dim leng As Integer = fn.Length - (fn.LastIndexOf(".") + 1)
            Dim fe As String = fn.Substring(fn.LastIndexOf(".") + 1, leng)
            Dim strConn As String
            If fe = "xls" Or fe = "xls".ToUpper Then strConn = "Provider=Microsoft.Jet.OleDb.4.0;data source=" & FileFullPath & ";Extended Properties='Excel 8.0; HDR=NO; IMEX=1'"
            If fe = "xlsx" Or fe = "xlsx".ToUpper Then strConn = "Provider=Microsoft.Ace.OleDb.12.0;data source=" & FileFullPath & ";Extended Properties='Excel 12.0; HDR=NO; IMEX=1'"
            Dim tjagd As String
            ' fidname and SheetName are spliced into the SQL text, so they must be a valid column
            ' name and sheet name as the provider expects them.
            tjagd = "select [" & _
                    fidname & _
                    "], count([" & _
                    fidname & _
                    "]) as 总数 from [" & _
                    SheetName & _
                    "] GROUP BY " & _
                    fidname
            myConn = New System.Data.OleDb.OleDbConnection(strConn)
            myConn.Open()
            Dim Ds As New DataSet
            Dim mySqlCmd As New System.Data.OleDb.OleDbDataAdapter(tjagd, myConn)
            mySqlCmd.Fill(Ds, SheetName)
            myConn.Close()
            Return Ds.Tables(0)
        Finally
            If myConn IsNot Nothing Then myConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same connection rules as GetExcelToDataTableBySheet; only the query differs.
    ''' </summary>
    Public Function GetExcelFilteredRowsBySheet(ByVal FileFullPath As String, ByVal SheetName As String, ByVal wherst As String) As DataTable
        '根据给定的条件筛选Excel表id，返回filename
        Dim myConn As System.Data.OleDb.OleDbConnection = Nothing
        Try
            Dim fn As String = FileFullPath
            Dim leng As Integer = fn.Length - (fn.LastIndexOf(".") + 1)
            Dim fe As String = fn.Substring(fn.LastIndexOf(".") + 1, leng)
            Dim strConn As String
            If fe = "xls" Or fe = "xls".ToUpper Then strConn = "Provider=Microsoft.Jet.OleDb.4.0;data source=" & FileFullPath & ";Extended Properties='Excel 8.0; HDR=NO; IMEX=1'"
            If fe = "xlsx" Or fe = "xlsx".ToUpper Then strConn = "Provider=Microsoft.Ace.OleDb.12.0;data source=" & FileFullPath & ";Extended Properties='Excel 12.0; HDR=NO; IMEX=1'"
            Dim tjagd As String
            ' The query reads the sheet SheetName, which also names the filled table. wherst is
            ' appended as is and must be a complete condition.
            tjagd = "select * from [" & SheetName & "] where " + wherst
            myConn = New System.Data.OleDb.OleDbConnection(strConn)
            myConn.Open()
            Dim Ds As New DataSet
            Dim mySqlCmd As New System.Data.OleDb.OleDbDataAdapter(tjagd, myConn)
            mySqlCmd.Fill(Ds, SheetName)
            myConn.Close()
            Return Ds.Tables(0)
        Finally
            If myConn IsNot Nothing Then myConn.Dispose()
        End Try
    End Function
 
    ''' <summary>
    ''' Same extension handling as the other readers, so an extension other than xls or xlsx leaves
    ''' strConn unset and Open throws to the caller.
    ''' </summary>
    Public Function GetExcelToDataTableBySheetWithHeader(ByVal FileFullPath As String, ByVal SheetName As String) As DataTable
        Dim fn As String = FileFullPath
        Dim leng As Integer = fn.Length - (fn.LastIndexOf(".") + 1)
        Dim fe As String = fn.Substring(fn.LastIndexOf(".") + 1, leng)
        Dim strConn As String
        ' HDR=YES makes the first sheet row the column names. As in the readers above, errors reach
        ' the caller and the connection is closed either way.
        If fe = "xls" Or fe = "xls".ToUpper Then strConn = "Provider=Microsoft.Jet.OleDb.4.0;data source=" & FileFullPath & ";Extended Properties='Excel 8.0; HDR=YES; IMEX=1'"
        If fe = "xlsx" Or fe = "xlsx".ToUpper Then strConn = "Provider=Microsoft.Ace.OleDb.12.0;data source=" & FileFullPath & ";Extended Properties='Excel 12.0; HDR=YES; IMEX=1'"
        Using myConn As New System.Data.OleDb.OleDbConnection(strConn)
            myConn.Open()
            Dim Ds As New DataSet
            Dim mySqlCmd As New System.Data.OleDb.OleDbDataAdapter( _
            String.Format("SELECT * FROM [{0}]", SheetName), myConn)
            mySqlCmd.Fill(Ds, SheetName)
            myConn.Close()
            Return Ds.Tables(0)
        End Using
    End Function
#Region "设置块存储"
    Public SheetSetting As String = ""
    Public FileSetting As String = ""
    Public SavedSheetName As String = ""
    Public SavedFileName As String = ""
    Public Sub readsz()
        Try
            ' Values come from the per-user VB program settings store, defaulting to empty text
            ' when absent; errors are ignored and leave both fields as they were. SavedSheetName
            ' and SavedFileName are not touched here.
            SheetSetting = GetSetting("xkdy", "jdtbale", "sheet", "")
            FileSetting = GetSetting("xkdy", "jdtbale", "fname", "")
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "XML存储"
    Public Function xmlread(ByVal pt As String) As ArrayList
        ' With On Error Resume Next, a missing element or a failed conversion skips only that
        ' statement: the field keeps its earlier value and reading continues.
        On Error Resume Next
        Dim xmlDnode, mbnode As XmlNode
        Dim myxml As XmlDocument
        Dim xnode As XmlNode
        myxml = New XmlDocument
        myxml.Load(pt)
        xnode = myxml.DocumentElement
        ' The page settings are read from the first bmxx element and stored in the module-level
        ' LoadedPageLayout, not returned.
        mbnode = xnode.SelectSingleNode("descendant::bmxx")
        LoadedPageLayout.PageWidth = mbnode.SelectSingleNode("./pw").InnerText
        LoadedPageLayout.PageHeight = mbnode.SelectSingleNode("./ph").InnerText
        LoadedPageLayout.Landscape = mbnode.SelectSingleNode("./lac").InnerText
        LoadedPageLayout.PhotoDirectory = mbnode.SelectSingleNode("./pho").InnerText
        LoadedPageLayout.PhotoColumn = mbnode.SelectSingleNode("./phocol").InnerText
        LoadedPageLayout.PhotoExtension = mbnode.SelectSingleNode("./kzm").InnerText
        LoadedPageLayout.martop = mbnode.SelectSingleNode("./mtop").InnerText
        LoadedPageLayout.marbut = mbnode.SelectSingleNode("./mbut").InnerText
        LoadedPageLayout.marleft = mbnode.SelectSingleNode("./mleft").InnerText
        LoadedPageLayout.marright = mbnode.SelectSingleNode("./mright").InnerText
        LoadedPageLayout.hcot = mbnode.SelectSingleNode("./hcot").InnerText
        LoadedPageLayout.scot = mbnode.SelectSingleNode("./scot").InnerText
        LoadedPageLayout.HorizontalGap = mbnode.SelectSingleNode("./hjg").InnerText
        LoadedPageLayout.VerticalGap = mbnode.SelectSingleNode("./sjg").InnerText
        LoadedPageLayout.CardWidth = mbnode.SelectSingleNode("./carw").InnerText
        LoadedPageLayout.CardHeight = mbnode.SelectSingleNode("./carh").InnerText
        LoadedPageLayout.BackgroundImage = mbnode.SelectSingleNode("./bjph").InnerText
        Dim newdx As ArrayList = New ArrayList
        ' dx1 is declared once, and Add stores a boxed copy each pass, so any field not reassigned
        ' in a pass (TextFont or TextColor when their text is empty, and Url) carries over from
        ' the previous item.
        Dim dx1 As DrawItem = New DrawItem
        xmlDnode = xnode.SelectSingleNode("descendant::dxxx")
        ' Every child of dxxx is read as one item, whatever its element name; SaveXmlLayout writes
        ' them as dx elements in list order.
        For Each xtnode As XmlNode In xmlDnode.ChildNodes
            dx1.Kind = xtnode.SelectSingleNode("./lx").InnerText
            dx1.top = xtnode.SelectSingleNode("./top").InnerText
            dx1.Left = xtnode.SelectSingleNode("./lef").InnerText
            dx1.BoxSize.Width = xtnode.SelectSingleNode("./dw").InnerText
            dx1.BoxSize.Height = xtnode.SelectSingleNode("./dh").InnerText
            dx1.Text = xtnode.SelectSingleNode("./dtx").InnerText
            dx1.ColumnIndex = xtnode.SelectSingleNode("./dcol").InnerText
            dx1.ImagePath = xtnode.SelectSingleNode("./img").InnerText
            dx1.Tag = xtnode.SelectSingleNode("./tag").InnerText
            Dim t As String = xtnode.SelectSingleNode("./dfont").InnerText
            If t <> "" Then
                ' Expects "name,size,styleIndex", e.g. "Arial,12,1" gives a 12-point Arial in
                ' fsty(1), Bold; an empty index gives Val 0, Regular.
                Dim d1() As String = t.Split(",")
                Dim ffs As Integer = CInt(Val(d1(2)))
                Dim s As Single = (d1(1))
                Dim f As Font = New Font(d1(0), s, fsty(ffs))
                dx1.TextFont = f
            End If
            Dim c As String = xtnode.SelectSingleNode("./dcor").InnerText
            If c <> "" Then
                ' The four numbers go to FromArgb in file order, which it takes as alpha, red,
                ' green, blue; this matches the A,R,G,B order SaveXmlLayout writes.
                Dim dd() As String = c.Split(",")
                Dim ddr As Integer = dd(0)
                Dim ddg As Integer = dd(1)
                Dim ddb As Integer = dd(2)
                Dim dda As Integer = dd(3)
                Dim coor As Color = System.Drawing.Color.FromArgb(ddr, ddg, ddb, dda)
                dx1.TextColor = coor
            End If
            dx1.Underline = xtnode.SelectSingleNode("./nyr").InnerText
            dx1.Alignment = xtnode.SelectSingleNode("./alm").InnerText
            newdx.Add(dx1)
        Next
        Return newdx
    End Function
    ''' <summary>
    ''' Builds the XML from scratch each time and overwrites pths; any failure is shown in a message
    ''' box instead of being raised.
    ''' </summary>
    Public Sub SaveXmlLayout(ByVal xx As PageLayout, ByVal dxx As ArrayList, ByVal pths As String)
        Try
            Dim newxnode As XmlNode
            Dim attr() As String = {"lx", "top", "dw", "dh", "dtx", "dcol", "dfnt", "dcor"}
            Dim xml As New XmlDocument
            Dim str As New System.Text.StringBuilder
            ' XmlDocument.Save writes the file in the encoding named in this declaration.
            str.Append("<?xml version=""1.0"" encoding=""gb2312""?> ")
            str.Append("<mybb>")
            str.Append("</mybb>")
            xml.LoadXml(str.ToString())
            newxnode = xml.DocumentElement
            ' bmxx holds the page settings and dxxx holds one dx element per item; xmlread looks
            ' both up by name.
            Dim mbnode As XmlElement = xml.CreateElement("bmxx")
            Dim dxxx As XmlElement = xml.CreateElement("dxxx")
            Dim mypw As XmlElement = xml.CreateElement("pw")
            mypw.InnerText = xx.PageWidth
            mbnode.AppendChild(mypw)
            Dim myph As XmlElement = xml.CreateElement("ph")
            myph.InnerText = xx.PageHeight
            mbnode.AppendChild(myph)
            Dim mylac As XmlElement = xml.CreateElement("lac")
            mylac.InnerText = xx.Landscape
            mbnode.AppendChild(mylac)
            Dim myphsu As XmlElement = xml.CreateElement("pho")
            myphsu.InnerText = xx.PhotoDirectory
            mbnode.AppendChild(myphsu)
            Dim myphcol As XmlElement = xml.CreateElement("phocol")
            myphcol.InnerText = xx.PhotoColumn
            mbnode.AppendChild(myphcol)
            Dim myzkm As XmlElement = xml.CreateElement("kzm")
            myzkm.InnerText = xx.PhotoExtension
            mbnode.AppendChild(myzkm)
            Dim mymartop As XmlElement = xml.CreateElement("mtop")
            mymartop.InnerText = xx.martop
            mbnode.AppendChild(mymartop)
            Dim mybut As XmlElement = xml.CreateElement("mbut")
            mybut.InnerText = xx.marbut
            mbnode.AppendChild(mybut)
            Dim myleft As XmlElement = xml.CreateElement("mleft")
            myleft.InnerText = xx.marleft
            mbnode.AppendChild(myleft)
            Dim myright As XmlElement = xml.CreateElement("mright")
            myright.InnerText = xx.marright
            mbnode.AppendChild(myright)
            Dim myhcot As XmlElement = xml.CreateElement("hcot")
            myhcot.InnerText = xx.hcot
            mbnode.AppendChild(myhcot)
            Dim myscot As XmlElement = xml.CreateElement("scot")
            myscot.InnerText = xx.scot
            mbnode.AppendChild(myscot)
            Dim myhjg As XmlElement = xml.CreateElement("hjg")
            myhjg.InnerText = xx.HorizontalGap
            mbnode.AppendChild(myhjg)
            Dim mysjg As XmlElement = xml.CreateElement("sjg")
            mysjg.InnerText = xx.VerticalGap
            mbnode.AppendChild(mysjg)
            Dim mycarw As XmlElement = xml.CreateElement("carw")
            mycarw.InnerText = xx.CardWidth
            mbnode.AppendChild(mycarw)
            Dim mycarh As XmlElement = xml.CreateElement("carh")
            mycarh.InnerText = xx.CardHeight
            mbnode.AppendChild(mycarh)
            Dim mybjph As XmlElement = xml.CreateElement("bjph")
            mybjph.InnerText = xx.BackgroundImage
            mbnode.AppendChild(mybjph)
            newxnode.AppendChild(mbnode)
            Dim coun As Integer = 1
            For Each obj As DrawItem In dxx
                Dim tn As XmlElement
                tn = xml.CreateElement("dx")
                ' The id attribute counts items from 1 in list order; xmlread does not read it.
                tn.SetAttribute("id", coun)
                Dim btn As XmlElement
                btn = xml.CreateElement("lx")
                btn.InnerText = obj.Kind
                tn.AppendChild(btn)
                btn = xml.CreateElement("lef")
                btn.InnerText = obj.Left
                tn.AppendChild(btn)
                btn = xml.CreateElement("top")
                btn.InnerText = obj.top
                tn.AppendChild(btn)
                btn = xml.CreateElement("dw")
                btn.InnerText = obj.BoxSize.Width
                tn.AppendChild(btn)
                btn = xml.CreateElement("dh")
                btn.InnerText = obj.BoxSize.Height
                tn.AppendChild(btn)
                btn = xml.CreateElement("dtx")
                btn.InnerText = obj.Text
                tn.AppendChild(btn)
                btn = xml.CreateElement("dcol")
                btn.InnerText = obj.ColumnIndex
                tn.AppendChild(btn)
                btn = xml.CreateElement("dfont")
                Dim rintstr As String = ""
                ' Stores the position of the first fsty entry equal to the font's style. A
                ' combined style such as Bold plus Italic equals no single entry, so the index is
                ' written as empty and reads back as Regular.
                For i = fsty.GetLowerBound(0) To fsty.GetUpperBound(0)
                    If obj.TextFont.Style = fsty(i) Then
                        rintstr = i
                        Exit For
                    End If
                Next
                ' TextFont must be set on every item; a Nothing font makes this line throw and the
                ' whole save ends in the message box.
                btn.InnerText = obj.TextFont.Name & "," & obj.TextFont.Size & "," & rintstr
                tn.AppendChild(btn)
                btn = xml.CreateElement("dcor")
                btn.InnerText = obj.TextColor.A & "," & obj.TextColor.R & "," & obj.TextColor.G & "," & obj.TextColor.B
                tn.AppendChild(btn)
                btn = xml.CreateElement("img")
                btn.InnerText = obj.ImagePath
                tn.AppendChild(btn)
                btn = xml.CreateElement("tag")
                btn.InnerText = obj.Tag
                tn.AppendChild(btn)
                dxxx.AppendChild(tn)
                btn = xml.CreateElement("nyr")
                btn.InnerText = obj.Underline
                tn.AppendChild(btn)
                btn = xml.CreateElement("alm")
                btn.InnerText = obj.Alignment
                tn.AppendChild(btn)
                coun = coun + 1
                dxxx.AppendChild(tn)
            Next
            newxnode.AppendChild(dxxx)
            xml.Save(pths)
            MsgBox("保存成功" + Separator + pths)
        Catch mye As System.Exception
            MsgBox(mye.Message)
        End Try
    End Sub
#End Region
    Public opexce As Boolean = False
    Private ftyb As Drawing.FontStyle = FontStyle.Bold
    Private ftyi As Drawing.FontStyle = FontStyle.Italic
    Private ftys As Drawing.FontStyle = FontStyle.Strikeout
    Private ftyr As Drawing.FontStyle = FontStyle.Regular
    Private ftyu As Drawing.FontStyle = FontStyle.Underline
    ''' <summary>
    ''' The order here is the style index stored in layout files, so reordering this array changes
    ''' how existing files load.
    ''' </summary>
    Dim fsty() As Drawing.FontStyle = {ftyr, ftyb, ftyi, ftys, ftyu}
    Public DrawItemList As New ArrayList
    Public DrawItemListAlt As New ArrayList
    ''' <summary>
    ''' All three are created with NoClip only; nothing in this module sets their alignment.
    ''' </summary>
    Public LeftFormat As New StringFormat(StringFormatFlags.NoClip)
    Public CenterFormat As New StringFormat(StringFormatFlags.NoClip)
    Public RightFormat As New StringFormat(StringFormatFlags.NoClip)


#Region "注册码序列号算法"
    ''' <summary>
    ''' Sets the module keys, PageWidthUnits, DefaultMargin and the three alphabets; EncodeSerial,
    ''' DecodeSerial and getzcstr read the alphabets, so this must run before them.
    ''' </summary>
    Sub InitCipherKeysA()
        '自动生成资料
        CipherKeyOne = "jvdiijmp" '打印次数记录
        CipherKeyTwo = "uhvurfs" '表id的固定值如：id或pid、xsid
        CipherKeyThree = "kiueyhy" 'UPDATE
        CipherKeyFour = "queypjbs" '学生信息
        CipherKeyFive = "fqwsxpjfg" 'select
        CipherKeySix = "yrtdvljsw" '是否打印
        CipherKeySeven = "uwttkdw" '打印张数
        CipherKeyEight = "iueyhds" 'dywjds
        CodePrefix = "yetrazxf" '学号
        CipherKeyNine = "owiuwtd" '班级
        CipherKeyTen = "wfxjgd" 'sfz
        PageWidthUnits = 2130
        DefaultMargin = 35 '每日最多打印张数
        AlternateAlphabet = "WSXZqQ267E3CDRcvVBGTbnFYswH18J5UNioMLOPmlkzAaxjhde4gf90rKuptyI" '字库（62位）
        DigitAlphabet = "D67NdEWjhSZqQ2ioMtfXCc8J3y1nFgvlkeRbVIKG0Tx4rULOPmYBswHaup95zA" '数字序列
        RandomAlphabet = "qQioDNWZdjCcJfhSEMtXy1nFGeRbkIKgvVTxPmYrULHaupzAOBsw"
    End Sub
    ''' <summary>
    ''' Replaces the keys and CodePrefix only; PageWidthUnits, DefaultMargin, CipherKeyTen and the
    ''' alphabets keep whatever InitCipherKeysA set, or stay unset if it never ran.
    ''' </summary>
    Sub InitCipherKeysB()
        '自动解读资料，解除限制
        CipherKeyOne = "jgfricd" '打印次数记录
        CipherKeyTwo = "wrvrghf" '表id的固定值如：id或pid、xsid
        CipherKeyThree = "xvruii" 'UPDATE
        CipherKeyFour = "qsxqwdhn" '学生信息
        CipherKeyFive = "qazdewswed" 'select
        CipherKeySix = "utrbvbtg" '是否打印
        CipherKeySeven = "eexswvn" '打印张数
        CipherKeyEight = "khwqcb" 'dywjds
        CodePrefix = "qwaszm" '学号
        CipherKeyNine = "gruwcn" '班级
    End Sub
    ''' <summary>
    ''' Inverse of EncodeSerial: drops CodePrefix.Length characters, then writes each remaining
    ''' character's position in DigitAlphabet as decimal text and converts the result with Val.
    ''' </summary>
    Public Function DecodeSerial(ByVal s As String) As Integer
        Try
            If s = "" Then Return -1
            ' Input shorter than the prefix makes Substring throw, which the Catch turns into -1;
            ' empty input returns -1 directly.
            Dim c As String = s.Substring(CodePrefix.Length) '删掉头部前缀字符
            Dim d As String = "" '临时存放一个字
            Dim e As Integer = 0 '临时存放一个字在数字序列中的序号
            Dim g As String = ""
            For i = 0 To c.Length - 1 '把后面的字串放到指定字串中找序号，成一个字串
                d = c.Substring(i, 1)
                ' Positions 0 to 9 add one digit each, so characters produced by EncodeSerial
                ' decode back exactly: positions 3, 0, 5 give "305", which is 305. A higher
                ' position adds two digits, and a character not found adds "-1".
                e = DigitAlphabet.IndexOf(d)
                g += e.ToString
            Next
            Return (Val(g)) '转化成数字输出
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Each decimal digit d of t becomes the character at position d of DigitAlphabet, and
    ''' CodePrefix goes in front: 305 becomes the prefix plus the characters at positions 3, 0 and
    ''' 5.
    ''' </summary>
    Public Function EncodeSerial(ByVal t As Integer) As String
        Try
            Dim a As String = t.ToString.Trim
            Dim b As Integer = 0 '传过来的数字，要变成序号
            Dim c As String = "" '
            Dim e As String = ""
            For i = 0 To a.Length - 1 '把后面的字串放到指定字串中找序号，成一个字串
                ' For a negative t the minus sign gives Val 0, so it is encoded as position 0 and
                ' the sign is lost.
                b = (Val(a.Substring(i, 1)))
                c = DigitAlphabet.Substring(b, 1)
                e += c.Trim
            Next
            Return CodePrefix + e
        Catch ex As Exception
            ' Errors give an empty result instead of an exception.
            Return ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns 8 characters, each picked independently from RandomAlphabet; arr(7) has 8 slots,
    ''' indices 0 to 7.
    ''' </summary>
    Public Function getzcstr()
        Dim l As Integer = RandomAlphabet.Length
        Dim sdz As Integer = 7
        Dim arr(7) As Integer '比实际位数少1
        ' A new Random is seeded from the clock, so calls made very close together can return the
        ' same string.
        Dim rm As New Random
        Dim abt As String = ""
        '先生成8个0-length-1的数值放到数组中。
        For i = 0 To sdz
            ' Next's upper bound is exclusive, so every index falls within 0 to Length-1 and
            ' Substring cannot overrun.
            arr(i) = rm.Next(0, l)
        Next
        For j = 0 To sdz '根据8个0-length-1的数值生成8位字符，放到指定字串中找序号，成一个字串
            abt = abt + RandomAlphabet.Substring(arr(j), 1)
        Next
        Return abt
    End Function

    ''' <summary>
    ''' Stores cot in mycots.txt beside the executable, with each decimal digit replaced by the
    ''' character at that position in msg; retzcs reverses this and must use the same ten
    ''' characters.
    ''' </summary>
    Public Sub WriteRegFile(ByVal cot As Integer)
        Try
            Dim msg As String = "fg@#jh*7S8"  '0～9             
            Dim fn As String = Application.StartupPath + "\" + "mycots.txt"
            ' The old file is deleted first, so the file always holds only the latest count.
            If System.IO.File.Exists(fn) Then '如果文件存在就删除文件
                System.IO.File.Delete(fn)
            End If
            Dim cott As String = cot.ToString
            Dim ct As String = ""
            For i = 0 To cott.Length - 1
                ' Example: cot = 12 writes msg's characters at positions 1 and 2. A minus sign
                ' gives Val 0 and is written as position 0.
                ct = ct + msg.Substring((Val(cott.Substring(i, 1))), 1)
            Next
            ' Write, Flush and Close run in order; an exception in between skips Close and goes to
            ' the message box.
            Dim sw As IO.StreamWriter = System.IO.File.CreateText(fn)
            sw.Write(ct)
            sw.Flush()   '将缓冲区中的内容镜像到当前存储介质，并同时清除缓冲区
            sw.Close() '关闭文件
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads mycots.txt and turns each character back into its position in msb, joined as decimal
    ''' text: the file written for 12 reads back as "12".
    ''' </summary>
    Public Function retzcs() As String
        Try
            Dim fn As String = Application.StartupPath + "\" + "mycots.txt"
            Dim msb As String = "fg@#jh*7S8" '0～9     
            ' When the file is missing, or reading fails, control falls off the end and the
            ' function returns Nothing.
            If System.IO.File.Exists(fn) Then '如果文件存在就读文件
                Dim sr As IO.StreamReader = System.IO.File.OpenText(fn)
                Dim myline As String = sr.ReadToEnd() '文件内容一次性放到一行，因为只有一行。
                Dim mysx As String = ""
                sr.Close() '关闭文件
                For i = 0 To myline.Length - 1
                    ' A character not in msb gives IndexOf -1, which adds "-1" to the result text.
                    mysx += msb.IndexOf(myline.Substring(i, 1)).ToString
                Next
                Return mysx '如此生成一个字串
            End If
        Catch ex As Exception
        End Try
    End Function
#End Region

End Module
