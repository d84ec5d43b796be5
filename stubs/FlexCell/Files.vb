' Part of the working replacement of the grid library (see Grid.vb): new document, the grid's own
' file format (.flx, an XML document of everything the grid shows) and the exports.
' An empty file name asks with a dialog; cancel returns False and changes nothing.
' The two Booleans of ExportToExcel and ExportToCSV say whether the fixed rows (the first) and the
' fixed columns (the second) are written too: the Designer, whose fixed row and column only number
' the cells, passes False twice.

Imports System.IO
Imports System.Xml
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util

Partial Public Class Grid

    Private Shared Function AskName(ByVal name As String, ByVal save As Boolean, ByVal filter As String) As String
        If name <> "" Then Return name
        Using dlg As FileDialog = If(save, CType(New SaveFileDialog(), FileDialog), New OpenFileDialog())
            dlg.Filter = filter & "|All Files (*.*)|*.*"
            If dlg.ShowDialog() <> DialogResult.OK Then Return ""
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>An empty grid of the default size and settings.</summary>
    Public Sub NewFile()
        CloseEditor()
        RowList.Clear() : ColList.Clear() : Merges.Clear() : Charts.Clear()
        m_Table = Nothing : m_BindSource = Nothing : m_SortCol = -1
        m_Images.Items.Clear()
        Filename = ""
        m_TopRow = m_FixedRows : m_LeftCol = m_FixedCols
        SetSize(50, 10)
    End Sub

    ''' <summary>A new document whose root element Grid holds the grid's size, the open edit committed first.</summary>
    Private Function GridDocument() As XmlDocument
        CommitEdit()
        Dim doc As New XmlDocument()
        Dim root As XmlElement = doc.CreateElement("Grid")
        doc.AppendChild(root)
        root.SetAttribute("Rows", Rows.ToString()) : root.SetAttribute("Cols", Cols.ToString())
        Return doc
    End Function

    Public Function SaveFile(ByVal name As String) As Boolean
        name = AskName(name, True, "Grid Files (*.flx)|*.flx")
        If name = "" Then Return False
        Dim doc As XmlDocument = GridDocument()
        Dim root As XmlElement = doc.DocumentElement
        root.SetAttribute("FixedRows", m_FixedRows.ToString()) : root.SetAttribute("FixedCols", m_FixedCols.ToString())
        For c As Integer = 0 To Cols - 1
            Dim cd As ColData = ColList(c)
            Add(root, "Col", "Index", c, "Width", cd.Width, "Visible", cd.Visible, "Align", cd.Align, "CellType", cd.CellType, "Mask", cd.Mask, _
                "DecimalLength", cd.DecimalLength, "MaxLength", cd.MaxLength, "Locked", cd.Locked, "FormatString", cd.FormatString)
        Next
        For r As Integer = 0 To Rows - 1
            Dim rd As RowData = RowList(r)
            Add(root, "Row", "Index", r, "Height", rd.Height, "Visible", rd.Visible)
            For c As Integer = 0 To rd.Cells.Count - 1
                Dim d As CellData = rd.Cells(c)
                If d Is Nothing Then Continue For
                Dim font As String = If(d.Font Is Nothing, "", d.Font.Name & ";" & d.Font.Size.ToString(Globalization.CultureInfo.InvariantCulture) & ";" & CInt(d.Font.Style))
                Add(root, "Cell", "Row", r, "Col", c, "Text", d.Text, "Align", d.Align, "Fore", ColorText(d.Fore), "Back", ColorText(d.Back), "Font", font, _
                    "Wrap", d.Wrap, "Locked", d.Locked, "Printable", d.Printable, "CellType", d.CellType, "Mask", d.Mask, "Image", d.ImageKey, "Edges", String.Join(",", d.Edges))
            Next
        Next
        For Each m As MergeArea In Merges
            Add(root, "Merge", "R1", m.R1, "C1", m.C1, "R2", m.R2, "C2", m.C2)
        Next
        For Each kv As KeyValuePair(Of String, Image) In m_Images.Items
            Using ms As New MemoryStream()
                kv.Value.Save(ms, Imaging.ImageFormat.Png)
                Add(root, "Image", "Key", kv.Key, "Data", Convert.ToBase64String(ms.ToArray()))
            End Using
        Next
        doc.Save(name)
        Filename = name
        Return True
    End Function

    Private Shared Sub Add(ByVal parent As XmlElement, ByVal tag As String, ByVal ParamArray pairs() As Object)
        Dim el As XmlElement = parent.OwnerDocument.CreateElement(tag)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            If pairs(i + 1) IsNot Nothing Then el.SetAttribute(CStr(pairs(i)), Convert.ToString(pairs(i + 1), Globalization.CultureInfo.InvariantCulture))
        Next
        parent.AppendChild(el)
    End Sub

    Private Shared Function ColorText(ByVal c As Color) As String
        Return If(c.IsEmpty, "", c.ToArgb().ToString())
    End Function

    Private Shared Function ParseColor(ByVal s As String) As Color
        Return If(s = "", Color.Empty, Color.FromArgb(CInt(s)))
    End Function

    ''' <summary>Opens a .flx file; a file that is not one throws with a message.</summary>
    Public Function OpenFile(ByVal name As String) As Boolean
        name = AskName(name, False, "Grid Files (*.flx)|*.flx")
        If name = "" Then Return False
        Dim doc As New XmlDocument()
        doc.Load(name)
        Dim root As XmlElement = doc.DocumentElement
        If root.Name <> "Grid" Then Throw New InvalidDataException(name & " is not a grid file.")
        Dim n As Func(Of XmlElement, String, Integer) = Function(el, a) CInt(el.GetAttribute(a))
        Dim b As Func(Of XmlElement, String, Boolean) = Function(el, a) el.GetAttribute(a) = "True"
        NewFile()
        m_FixedRows = n(root, "FixedRows") : m_FixedCols = n(root, "FixedCols")
        SetSize(n(root, "Rows"), n(root, "Cols"))
        For Each el As XmlElement In root.ChildNodes
            Select Case el.Name
                Case "Col"
                    Dim cd As ColData = ColList(n(el, "Index"))
                    cd.Width = n(el, "Width") : cd.Visible = b(el, "Visible") : cd.Align = n(el, "Align") : cd.CellType = n(el, "CellType")
                    cd.Mask = n(el, "Mask") : cd.DecimalLength = n(el, "DecimalLength") : cd.MaxLength = n(el, "MaxLength")
                    cd.Locked = b(el, "Locked") : cd.FormatString = el.GetAttribute("FormatString")
                Case "Row"
                    Dim rd As RowData = RowList(n(el, "Index"))
                    rd.Height = n(el, "Height") : rd.Visible = b(el, "Visible")
                Case "Cell"
                    Dim d As CellData = GetData(n(el, "Row"), n(el, "Col"), True)
                    d.Text = el.GetAttribute("Text") : d.Align = n(el, "Align") : d.Fore = ParseColor(el.GetAttribute("Fore")) : d.Back = ParseColor(el.GetAttribute("Back"))
                    Dim f() As String = el.GetAttribute("Font").Split(";"c)
                    If f.Length = 3 Then d.Font = New Font(f(0), Single.Parse(f(1), Globalization.CultureInfo.InvariantCulture), CType(CInt(f(2)), FontStyle))
                    d.Wrap = b(el, "Wrap") : d.Locked = b(el, "Locked") : d.Printable = b(el, "Printable")
                    d.CellType = n(el, "CellType") : d.Mask = n(el, "Mask")
                    If el.HasAttribute("Image") Then d.ImageKey = el.GetAttribute("Image")
                    Dim edges() As String = el.GetAttribute("Edges").Split(","c)
                    For i As Integer = 0 To Math.Min(5, edges.Length - 1) : d.Edges(i) = CByte(edges(i)) : Next
                Case "Merge"
                    Merges.Add(New MergeArea(n(el, "R1"), n(el, "C1"), n(el, "R2"), n(el, "C2")))
                Case "Image"
                    Using ms As New MemoryStream(Convert.FromBase64String(el.GetAttribute("Data")))
                        m_Images.Add(Image.FromStream(ms), el.GetAttribute("Key"))
                    End Using
            End Select
        Next
        Filename = name
        Redraw()
        Return True
    End Function

    ''' <summary>The block of cells that an export writes: all, or all but the fixed rows/columns.</summary>
    Private Sub ExportBlock(ByVal fixedRows As Boolean, ByVal fixedCols As Boolean, ByRef r0 As Integer, ByRef c0 As Integer)
        CommitEdit()
        r0 = If(fixedRows, 0, m_FixedRows) : c0 = If(fixedCols, 0, m_FixedCols)
    End Sub

    Public Function ExportToExcel(ByVal name As String, ByVal fixedRows As Boolean, ByVal fixedCols As Boolean) As Boolean
        name = AskName(name, True, "Excel Files (*.xls)|*.xls")
        If name = "" Then Return False
        Dim r0, c0 As Integer
        ExportBlock(fixedRows, fixedCols, r0, c0)
        Dim book As New HSSFWorkbook()
        Dim sheet As NPOI.SS.UserModel.ISheet = book.CreateSheet("Sheet1")
        For r As Integer = r0 To Rows - 1
            Dim xr As NPOI.SS.UserModel.IRow = sheet.CreateRow(r - r0)
            For c As Integer = c0 To Cols - 1
                Dim t As String = DisplayText(r, c), v As Double
                If t = "" Then Continue For
                If Double.TryParse(t, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then xr.CreateCell(c - c0).SetCellValue(v) Else xr.CreateCell(c - c0).SetCellValue(t)
            Next
        Next
        For c As Integer = c0 To Cols - 1 : sheet.SetColumnWidth(c - c0, ColW(c) * 256 \ 7) : Next
        For Each m As MergeArea In Merges
            If m.R1 >= r0 AndAlso m.C1 >= c0 Then sheet.AddMergedRegion(New CellRangeAddress(m.R1 - r0, m.R2 - r0, m.C1 - c0, m.C2 - c0))
        Next
        Using fs As New FileStream(name, FileMode.Create)
            book.Write(fs)
        End Using
        Return True
    End Function

    Public Function ExportToCSV(ByVal name As String, ByVal fixedRows As Boolean, ByVal fixedCols As Boolean) As Boolean
        name = AskName(name, True, "CSV Files (*.csv)|*.csv")
        If name = "" Then Return False
        Dim r0, c0 As Integer
        ExportBlock(fixedRows, fixedCols, r0, c0)
        Using w As New StreamWriter(name, False, New Text.UTF8Encoding(False))
            For r As Integer = r0 To Rows - 1
                Dim fields As New List(Of String)
                For c As Integer = c0 To Cols - 1
                    Dim t As String = DisplayText(r, c)
                    If t.IndexOfAny({","c, """"c, ChrW(10), ChrW(13)}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                    fields.Add(t)
                Next
                w.WriteLine(String.Join(",", fields))
            Next
        End Using
        Return True
    End Function

    ''' <summary>An HTML table of the cells right of and below the fixed ones, merged blocks as
    ''' colspan/rowspan, with their alignment and colours.</summary>
    Public Function ExportToHTML(ByVal name As String) As Boolean
        name = AskName(name, True, "HTML Files (*.htm;*.html)|*.htm;*.html")
        If name = "" Then Return False
        CommitEdit()
        Dim sb As New Text.StringBuilder("<html><head><meta charset=""utf-8""></head><body>" & vbLf & "<table border=""1"" cellspacing=""0"" style=""border-collapse:collapse"">" & vbLf)
        For r As Integer = m_FixedRows To Rows - 1
            If Not RowList(r).Visible Then Continue For
            sb.AppendFormat("<tr style=""height:{0}px"">", RowList(r).Height)
            For c As Integer = m_FixedCols To Cols - 1
                If Not ColList(c).Visible Then Continue For
                Dim m As MergeArea = FindMerge(r, c)
                If m IsNot Nothing AndAlso (m.R1 <> r OrElse m.C1 <> c) Then Continue For
                Dim d As CellData = GetData(r, c, False)
                Dim text As String = DisplayText(r, c)
                Dim h As Integer = CInt(EffAlign(r, c)) \ 4, v As Integer = CInt(EffAlign(r, c)) Mod 4
                Dim style As String = String.Format("width:{0}px;text-align:{1};vertical-align:{2}", ColList(c).Width, {If(IsNumeric(text), "right", "left"), "left", "center", "right"}(h), {"middle", "top", "middle", "bottom"}(v))
                If d IsNot Nothing AndAlso Not d.Back.IsEmpty Then style &= ";background-color:" & ColorTranslator.ToHtml(d.Back)
                If d IsNot Nothing AndAlso Not d.Fore.IsEmpty Then style &= ";color:" & ColorTranslator.ToHtml(d.Fore)
                sb.Append("<td")
                If m IsNot Nothing Then sb.AppendFormat(" colspan=""{0}"" rowspan=""{1}""", m.C2 - m.C1 + 1, m.R2 - m.R1 + 1)
                sb.AppendFormat(" style=""{0}"">{1}</td>", style, If(text = "", "&nbsp;", Net.WebUtility.HtmlEncode(text).Replace(vbLf, "<br>")))
            Next
            sb.Append("</tr>" & vbLf)
        Next
        sb.Append("</table></body></html>" & vbLf)
        File.WriteAllText(name, sb.ToString())
        Return True
    End Function

    ''' <summary>The cell texts as XML: the grid's size and one element per cell with text.</summary>
    Public Function ExportToXML(ByVal name As String) As Boolean
        name = AskName(name, True, "XML Files (*.xml)|*.xml")
        If name = "" Then Return False
        Dim doc As XmlDocument = GridDocument()
        Dim root As XmlElement = doc.DocumentElement
        For r As Integer = 0 To Rows - 1
            For c As Integer = 0 To Cols - 1
                Dim t As String = DisplayText(r, c)
                If t = "" Then Continue For
                Dim el As XmlElement = doc.CreateElement("Cell")
                el.SetAttribute("Row", r.ToString()) : el.SetAttribute("Col", c.ToString())
                el.InnerText = t
                root.AppendChild(el)
            Next
        Next
        doc.Save(name)
        Return True
    End Function

    Public Function LoadFromXML(ByVal name As String) As Boolean
        name = AskName(name, False, "XML Files (*.xml)|*.xml")
        If name = "" Then Return False
        Dim doc As New XmlDocument()
        doc.Load(name)
        Dim root As XmlElement = doc.DocumentElement
        NewFile()
        SetSize(CInt(root.GetAttribute("Rows")), CInt(root.GetAttribute("Cols")))
        For Each el As XmlElement In root.GetElementsByTagName("Cell")
            GetData(CInt(el.GetAttribute("Row")), CInt(el.GetAttribute("Col")), True).Text = el.InnerText
        Next
        Redraw()
        Return True
    End Function
End Class
