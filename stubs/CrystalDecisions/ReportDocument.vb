' STAND-IN for the Crystal Reports runtime (a report engine and renderer with Windows-only
' parts), not the real one. It reads its own plain XML report file:
'
'   <report title="Ventas">
'     <text>Listado de ventas</text>
'     <section name="Detalle" />
'     <parameter name="Tienda" kind="String|Number|Currency|Boolean|Date|DateTime|Time"
'                range="false" prompt="12|Tienda" optional="false">
'       <default value="-SQL" description="select ..." />
'     </parameter>
'     <formula name="Titulo">texto</formula>
'     <selection>{DOCUMENTS.TIPDOC} = 'F'</selection>
'     <table name="DOCUMENTS" server="TPV" database="TPV" location="TPV.dbo.DOCUMENTS" />
'     <subreport name="Lineas"> ...the same elements... </subreport>
'   </report>
'
' and renders a report as text lines: the title and text, each parameter with its current
' values, each formula's text, the selection formula, each table with the server, database and
' location it was logged on to, and each subreport with its links. Those lines are exported as a
' minimal PDF or as text, printed through System.Drawing.Printing, or shown by the viewer.

Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class FormulaFieldDefinition
        Public Property Name As String
        Public Property Text As String
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New List(Of FormulaFieldDefinition)
    End Class

    Public Class Table
        Public Property Name As String
        Public Property Location As String
        Private _logOnInfo As New TableLogOnInfo

        Public ReadOnly Property LogOnInfo As TableLogOnInfo
            Get
                Return _logOnInfo
            End Get
        End Property

        Public Sub ApplyLogOnInfo(logOnInfo As TableLogOnInfo)
            _logOnInfo = logOnInfo.Clone()
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
    End Class

    Public Class ReportDocument
        ''' <summary>
        ''' Crystal Reports breaks pages where the report layout does. Here every exported or
        ''' printed page is just the next 60 text lines.
        ''' </summary>
        Private Const LINES_PER_PAGE As Integer = 60
        Private _title As String = ""
        Private ReadOnly _text As New List(Of String)

        Public Property RecordSelectionFormula As String = ""
        Public ReadOnly Property ParameterFields As New ParameterFields
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Subreports As New List(Of ReportDocument)
        Public ReadOnly Property PrintOptions As New PrintOptions
        Public ReadOnly Property ReportClientDocument As ReportAppServer.ReportClientDocumentWrapper
        Public ReadOnly Property Name As String = ""
        Friend ReadOnly Sections As New List(Of ReportAppServer.ReportDefModel.Section)
        Friend Section As String = ""
        Friend ReadOnly Links As New List(Of ReportAppServer.ReportDefModel.SubreportLink)

        Public Sub New()
            ReportClientDocument = New ReportAppServer.ReportClientDocumentWrapper(Me)
        End Sub

        Friend Sub New(name As String)
            Me.New()
            Me.Name = name
        End Sub

        ''' <summary>
        ''' Crystal Reports loads its own .rpt files. This Load reads only the XML format described
        ''' above, so XDocument.Load throws on an .rpt file.
        ''' </summary>
        Public Sub Load(filename As String)
            _text.Clear() : ParameterFields.Clear() : DataDefinition.FormulaFields.Clear()
            Database.Tables.Clear() : Subreports.Clear() : Sections.Clear()
            Read(XDocument.Load(filename).Root)
        End Sub

        Private Sub Read(report As XElement)
            _title = If(report.@title, "")
            RecordSelectionFormula = If(report.<selection>.FirstOrDefault()?.Value, "")
            _text.AddRange(report.<text>.Select(Function(t) t.Value))
            Sections.AddRange(report.<section>.Select(Function(s) New ReportAppServer.ReportDefModel.Section With {.Name = s.@name}))
            For Each p In report.<parameter>
                Dim definition As New ParameterDefinition With {
                    .Name = p.@name, .PromptText = If(p.@prompt, ""), .IsOptional = p.@optional = "true",
                    .Kind = CType([Enum].Parse(GetType(ParameterValueKind), If(p.@kind, "String") & "Parameter"), ParameterValueKind),
                    .RangeKind = If(p.@range = "true", DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteValue)}
                definition.DefaultValues.AddRange(p.<default>.Select(Function(d) New ParameterDiscreteValue With {.Value = d.@value, .Description = If(d.@description, "")}))
                ParameterFields.Add(New ParameterField(definition))
            Next
            DataDefinition.FormulaFields.AddRange(report.<formula>.Select(Function(f) New FormulaFieldDefinition With {.Name = f.@name, .Text = f.Value}))
            For Each t In report.<table>
                Dim table As New Table With {.Name = t.@name, .Location = If(t.@location, t.@name)}
                table.LogOnInfo.ConnectionInfo.ServerName = If(t.@server, "")
                table.LogOnInfo.ConnectionInfo.DatabaseName = If(t.@database, "")
                Database.Tables.Add(table)
            Next
            For Each s In report.<subreport>
                Dim subreport As New ReportDocument(s.@name)
                subreport.Read(s)
                Subreports.Add(subreport)
            Next
        End Sub

        ''' <summary>The report keeps no saved data, so there is nothing to discard.</summary>
        Public Sub Refresh()
        End Sub

        ''' <summary>The report holds no open file or temporary copy, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub

        Private Shared Function FormatValue(value As Object) As String
            If TypeOf value Is Date Then
                Dim d = CDate(value)
                Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy-MM-dd"), d.ToString("yyyy-MM-dd HH:mm:ss"))
            End If
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function FormatValues(values As ParameterValues) As String
            If values.Count = 0 Then Return "(sin valor)"
            Return String.Join("; ", values.Select(Function(v)
                                                       Dim range = TryCast(v, ParameterRangeValue)
                                                       If range IsNot Nothing Then Return FormatValue(range.StartValue) & " .. " & FormatValue(range.EndValue)
                                                       Return FormatValue(CType(v, ParameterDiscreteValue).Value)
                                                   End Function))
        End Function

        ''' <summary>The report as text lines, with the parameter values of the fields given.</summary>
        Friend Function Lines(parameters As ParameterFields) As List(Of String)
            Dim result As New List(Of String)
            If _title <> "" Then result.Add(_title)
            result.AddRange(_text)
            For Each p In parameters
                result.Add("Parámetro " & p.Name & If(p.PromptText <> "", " (" & p.PromptText & ")", "") & ": " & FormatValues(p.CurrentValues))
            Next
            For Each f In DataDefinition.FormulaFields
                result.AddRange(("Fórmula " & f.Name & ": " & f.Text).Split({vbCrLf, vbLf}, StringSplitOptions.None))
            Next
            If RecordSelectionFormula <> "" Then result.Add("Selección: " & RecordSelectionFormula)
            For Each t In Database.Tables
                Dim c = t.LogOnInfo.ConnectionInfo
                result.Add("Tabla " & t.Name & ": servidor=" & c.ServerName & " base=" & c.DatabaseName & " ubicación=" & t.Location &
                           If(c.IntegratedSecurity, " seguridad integrada", " usuario=" & c.UserID))
            Next
            For Each s In Subreports
                result.Add("Subinforme " & s.Name & If(s.Section <> "", " en " & s.Section, "") & ":")
                result.AddRange(s.Lines(s.ParameterFields).Select(Function(l) "    " & l))
                result.AddRange(s.Links.Select(Function(l) "    Vínculo " & l.MainReportFieldName & " -> " & l.SubreportFieldName & " (" & l.LinkedParameterName & ")"))
            Next
            Return result
        End Function

        Public Sub ExportToDisk(formatType As ExportFormatType, fileName As String)
            Select Case formatType
                Case ExportFormatType.PortableDocFormat
                    IO.File.WriteAllBytes(fileName, Pdf.Write(Pages(Lines(ParameterFields), LINES_PER_PAGE)))
                Case ExportFormatType.Text
                    IO.File.WriteAllText(fileName, String.Join(vbCrLf, Lines(ParameterFields)) & vbCrLf)
                ' Crystal Reports also exports to formats such as Excel, Word and rich text. Here
                ' every format other than PDF and text throws.
                Case Else
                    Throw New NotSupportedException("Formato de exportación no disponible: " & formatType.ToString())
            End Select
        End Sub

        Public Sub Export(options As ExportOptions)
            Dim destination = TryCast(options.ExportDestinationOptions, DiskFileDestinationOptions)
            ' Crystal Reports has destinations besides disk files. Here any other destination, or
            ' DiskFile without DiskFileDestinationOptions, throws.
            If options.ExportDestinationType <> ExportDestinationType.DiskFile OrElse destination Is Nothing Then
                Throw New NotSupportedException("Destino de exportación no disponible: " & options.ExportDestinationType.ToString())
            End If
            ExportToDisk(options.ExportFormatType, destination.DiskFileName)
        End Sub

        Private Shared Function Pages(lines As List(Of String), perPage As Integer) As List(Of List(Of String))
            Dim result As New List(Of List(Of String))
            For i = 0 To Math.Max(lines.Count - 1, 0) Step perPage
                result.Add(lines.Skip(i).Take(perPage).ToList())
            Next
            Return result
        End Function

        ''' <summary>
        ''' Prints the report's pages startPageN to endPageN (0 and 0 for all) on
        ''' PrintOptions.PrinterName, or on the default printer when it is empty.
        ''' </summary>
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            Dim all = Pages(Lines(ParameterFields), LINES_PER_PAGE)
            Dim first = If(startPageN > 0, startPageN, 1), last = If(endPageN > 0, Math.Min(endPageN, all.Count), all.Count)
            Dim toPrint = all.Skip(first - 1).Take(last - first + 1).ToList()
            If toPrint.Count = 0 Then Return
            Using doc As New Drawing.Printing.PrintDocument, font As New Drawing.Font("Courier New", 9)
                If PrintOptions.PrinterName <> "" Then doc.PrinterSettings.PrinterName = PrintOptions.PrinterName
                If Not doc.PrinterSettings.IsValid Then Throw New InvalidOperationException("Impresora no válida: " & PrintOptions.PrinterName)
                doc.PrinterSettings.Copies = CShort(Math.Max(nCopies, 1))
                doc.PrinterSettings.Collate = collated
                doc.DocumentName = If(_title <> "", _title, "Informe")
                Dim page As Integer = 0
                AddHandler doc.PrintPage, Sub(sender, e)
                                              Dim y As Single = e.MarginBounds.Top
                                              For Each line In toPrint(page)
                                                  e.Graphics.DrawString(line, font, Drawing.Brushes.Black, e.MarginBounds.Left, y)
                                                  y += font.GetHeight(e.Graphics)
                                              Next
                                              page += 1
                                              e.HasMorePages = page < toPrint.Count
                                          End Sub
                doc.Print()
            End Using
        End Sub
    End Class

    ''' <summary>A minimal PDF: one page per list of lines, Helvetica 10 points, Latin-1 text.</summary>
    Friend Module Pdf
        Function Write(pages As List(Of List(Of String))) As Byte()
            Dim latin1 = Text.Encoding.GetEncoding(1252)
            Dim objects As New List(Of String) From {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" & String.Join(" ", pages.Select(Function(p, i) (4 + 2 * i) & " 0 R")) & "] /Count " & pages.Count & " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"}
            For i = 0 To pages.Count - 1
                Dim content As New Text.StringBuilder("BT /F1 10 Tf 12 TL 40 800 Td" & vbLf)
                For Each line In pages(i)
                    content.Append("(" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '" & vbLf)
                Next
                content.Append("ET")
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * i) & " 0 R >>")
                objects.Add("<< /Length " & latin1.GetByteCount(content.ToString()) & " >>" & vbLf & "stream" & vbLf & content.ToString() & vbLf & "endstream")
            Next
            Using ms As New IO.MemoryStream
                Dim put = Sub(s As String)
                              Dim b = latin1.GetBytes(s)
                              ms.Write(b, 0, b.Length)
                          End Sub
                put("%PDF-1.4" & vbLf)
                Dim offsets As New List(Of Long)
                For i = 0 To objects.Count - 1
                    offsets.Add(ms.Position)
                    put((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
                Next
                Dim xref = ms.Position
                put("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each o In offsets
                    put(o.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                put("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
                Return ms.ToArray()
            End Using
        End Function
    End Module

End Namespace
