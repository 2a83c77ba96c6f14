Imports System.IO.Compression

''' <summary>Writes a small .xlsx workbook: each sheet a name and rows of text cells.</summary>
Public Class Workbook
    ''' <summary>
    ''' Writes the minimal package parts into a new, uniquely named temp .xlsx and returns its path.
    ''' The parts are content types, the package relationship, the workbook, its relationships, and
    ''' one worksheet per sheet.
    ''' </summary>
    Public Shared Function Make(ByVal ParamArray sheets() As KeyValuePair(Of String, String()())) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "book" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using zip As ZipArchive = ZipFile.Open(path, ZipArchiveMode.Create)
            Dim ns As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
            Dim rel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
            Dim types As String = "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/>"
            Dim books As String = "", rels As String = ""
            ' Sheets are numbered from 1, and sheet i gets part sheet{i}.xml, sheetId i and
            ' relationship rId{i}, so each workbook entry matches its relationship. For example,
            ' the second sheet becomes sheet2.xml, sheetId 2, rId2.
            For i As Integer = 1 To sheets.Length
                types &= "<Override PartName=""/xl/worksheets/sheet" & i & ".xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/>"
                books &= "<sheet name=""" & sheets(i - 1).Key & """ sheetId=""" & i & """ r:id=""rId" & i & """/>"
                rels &= "<Relationship Id=""rId" & i & """ Type=""" & rel & "/worksheet"" Target=""worksheets/sheet" & i & ".xml""/>"
                Dim data As String = ""
                For Each row As String() In sheets(i - 1).Value
                    ' Each value becomes an inline-string cell. Rows and cells carry no reference
                    ' attribute, so their position comes from their order.
                    data &= "<row>" & String.Concat(row.Select(Function(v) "<c t=""inlineStr""><is><t>" & v & "</t></is></c>")) & "</row>"
                Next
                Put(zip, "xl/worksheets/sheet" & i & ".xml", "<worksheet xmlns=""" & ns & """><sheetData>" & data & "</sheetData></worksheet>")
            Next
            ' The content-types list is closed only after the loop, once an Override for every
            ' worksheet has been added.
            Put(zip, "[Content_Types].xml", types & "</Types>")
            Put(zip, "_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""" & rel & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            Put(zip, "xl/workbook.xml", "<workbook xmlns=""" & ns & """ xmlns:r=""" & rel & """><sheets>" & books & "</sheets></workbook>")
            Put(zip, "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" & rels & "</Relationships>")
        End Using
        ' The path is returned after Using has closed the archive, so the file is complete when
        ' the caller reads it.
        Return path
    End Function

    Private Shared Sub Put(ByVal zip As ZipArchive, ByVal name As String, ByVal xml As String)
        ' Each entry starts with an XML declaration naming UTF-8, which matches the StreamWriter's
        ' default encoding.
        Using w As New IO.StreamWriter(zip.CreateEntry(name).Open())
            w.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & xml)
        End Using
    End Sub

    ''' <summary>
    ''' Pairs a sheet name with its rows for Make. Each inner array is one row of cell texts.
    ''' </summary>
    Public Shared Function Sheet(ByVal name As String, ByVal ParamArray rows As String()()) As KeyValuePair(Of String, String()())
        Return New KeyValuePair(Of String, String()())(name, rows)
    End Function
End Class
