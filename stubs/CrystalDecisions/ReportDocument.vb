' Stand-in for the Crystal Reports engine, a renderer that can't be had here. A report file is plain
' text, one Key=value a line: ReportTitle=..., Table=... (one line a table), Formula=Name (one line a
' formula field). It is shown as text lines and exported to a one-page PDF; there is no layout engine.

Namespace [Shared]
    Public Enum ExportFormatType
        PortableDocFormat
    End Enum
End Namespace

Namespace CrystalReports.Engine

    Public Class ReportDocument
        Public ReadOnly Property ReportFileName As String = ""
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property Database As New Database
        Public Property RecordSelectionFormula As String = ""

        Public Sub Load(ByVal filename As String)
            For Each sLinha As String In IO.File.ReadAllLines(filename)
                Dim iIgual As Integer = sLinha.IndexOf("="c)
                If iIgual < 0 Then Continue For
                Dim sValor As String = sLinha.Substring(iIgual + 1).Trim()
                Select Case sLinha.Substring(0, iIgual).Trim()
                    Case "ReportTitle" : SummaryInfo.ReportTitle = sValor
                    Case "Table" : Database.Tables.Lista.Add(New Table With {.Name = sValor})
                    Case "Formula" : DataDefinition.FormulaFields.Lista.Add(New FormulaFieldDefinition(sValor))
                End Select
            Next
            _ReportFileName = filename
        End Sub

        ' Lets go of what Load read.
        Public Sub Close()
            DataDefinition.FormulaFields.Lista.Clear()
            Database.Tables.Lista.Clear()
            _ReportFileName = ""
        End Sub

        ' What the report shows: its title, its selection formula and each formula field with its text.
        Friend Function Linhas() As List(Of String)
            Linhas = New List(Of String) From {SummaryInfo.ReportTitle, "Seleção: " & RecordSelectionFormula}
            For Each oFF As FormulaFieldDefinition In DataDefinition.FormulaFields.Lista
                Linhas.Add(oFF.Name & " = " & oFF.Text)
            Next
        End Function

        ' Writes the lines above to a one-page PDF in the base Helvetica font with WinAnsiEncoding.
        Public Sub ExportToDisk(ByVal formatType As [Shared].ExportFormatType, ByVal fileName As String)
            Dim sTexto As New Text.StringBuilder("BT /F1 11 Tf 14 TL 50 800 Td")
            For Each sLinha As String In Linhas()
                sTexto.Append(" (" & sLinha.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            sTexto.Append(" ET")
            Dim sObjetos() As String = {"<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Length " & sTexto.Length & " >>" & vbLf & "stream" & vbLf & sTexto.ToString() & vbLf & "endstream"}
            Dim sPdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
            Dim sXref As New Text.StringBuilder("xref" & vbLf & "0 6" & vbLf & "0000000000 65535 f " & vbLf)
            For i As Integer = 0 To sObjetos.Length - 1
                sXref.Append(sPdf.Length.ToString("D10") & " 00000 n " & vbLf)
                sPdf.Append(i + 1 & " 0 obj" & vbLf & sObjetos(i) & vbLf & "endobj" & vbLf)
            Next
            sPdf.Append(sXref.ToString() & "trailer << /Size 6 /Root 1 0 R >>" & vbLf & "startxref" & vbLf & sPdf.Length & vbLf & "%%EOF" & vbLf)
            ' One byte a character: Latin-1 agrees with WinAnsiEncoding on the accented letters and on ´.
            IO.File.WriteAllBytes(fileName, Text.Encoding.GetEncoding("iso-8859-1").GetBytes(sPdf.ToString()))
        End Sub
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class FormulaFieldDefinition
        Private ReadOnly msNome As String

        Friend Sub New(ByVal sNome As String)
            msNome = sNome
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return "{@" & msNome & "}"
            End Get
        End Property

        Public Property Text As String = ""
    End Class

    Public Class FormulaFieldDefinitions
        Friend ReadOnly Lista As New List(Of FormulaFieldDefinition)

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As FormulaFieldDefinition
            Get
                Return Lista(index)
            End Get
        End Property

        ' By name, ignoring case; a name the report lacks raises.
        Default Public ReadOnly Property Item(ByVal fieldName As String) As FormulaFieldDefinition
            Get
                Item = Lista.Find(Function(oFF) String.Equals(oFF.Name, "{@" & fieldName & "}", StringComparison.OrdinalIgnoreCase))
                If Item Is Nothing Then Throw New ArgumentException("O relatório não tem a fórmula " & fieldName & ".")
            End Get
        End Property
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class Tables
        Friend ReadOnly Lista As New List(Of Table)

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        ' Numbered from 1: Item(1) is the first table.
        Public ReadOnly Property Item(ByVal index As Integer) As Table
            Get
                Return Lista(index - 1)
            End Get
        End Property
    End Class

    Public Class Table
        Public Property Name As String
    End Class
End Namespace
