' Stand-in for the Crystal Reports viewer, a renderer that can't be had here: it draws the lines of the
' report it is given as plain text, below a free top row for the hosting form's own toolbar.

Namespace Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl

        Public Property ActiveViewIndex As Integer
        Public Property DisplayGroupTree As Boolean
        Public Property SelectionFormula As String
        Public Property ShowExportButton As Boolean
        Public Property ViewTimeSelectionFormula As String
        Public Property ReportSource As Object

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim oRel As CrystalReports.Engine.ReportDocument = TryCast(ReportSource, CrystalReports.Engine.ReportDocument)
            If oRel IsNot Nothing Then e.Graphics.DrawString(String.Join(vbCrLf, oRel.Linhas()), Font, Brushes.Black, 8, 32)
        End Sub
    End Class
End Namespace
