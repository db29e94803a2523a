''' <summary>
''' Windows form that shows a Crystal report in crViewer. One constructor loads a report file from a
''' path, the other takes a report already loaded and filled, as Imprimir passes it; both end in
''' AtualizaTela, which binds the report to the viewer, and both wrap any failure in an exception
''' carrying the original as its inner exception. The export button writes the shown report to a PDF
''' file the user picks.
''' </summary>
Public Class frmShowRelatorio

#Region " Class level declarations "
    Dim FunGen As PRD1LibNET.CFunGen
    Dim moRel As CrystalDecisions.CrystalReports.Engine.ReportDocument
#End Region

    Public Sub New(ByVal sReportPath As String)
        MyBase.New()
        FunGen = New PRD1LibNET.CFunGen
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Try
            moRel = New CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' The caller passes the path without extension; ".rpt" is appended here.
            moRel.Load(sReportPath & ".rpt")
            AtualizaTela()
        Catch ex As Exception
            Throw New Exception("Ocorreu um erro na inicialização do relatório.", ex)
        End Try
    End Sub

    Public Sub New(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        MyBase.New()
        FunGen = New PRD1LibNET.CFunGen
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            moRel = report
            AtualizaTela()
        Catch ex As Exception
            Throw New Exception("Ocorreu um erro na inicialização do relatório.", ex)
        End Try
    End Sub

    Private Sub AtualizaTela()
        Try
            ToolStrip1.Location = New System.Drawing.Point(315, 2)
            crViewer.ReportSource = moRel
            crViewer.Refresh()
            Exit Sub
        Catch ex As Exception
            Throw New Exception("Ocorreu um erro na atualização da tela", ex)
        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

        Try
            Dim dlgSave As New System.Windows.Forms.SaveFileDialog
            Dim sFileObjAux As String = ""


            dlgSave.Title = "Exportar relatório"
            dlgSave.FileName = "*.pdf"
            dlgSave.Filter = "*.pdf|*.pdf"
            dlgSave.CheckFileExists = False
            dlgSave.CheckPathExists = False
            dlgSave.CreatePrompt = True
            dlgSave.FilterIndex = 1
            dlgSave.OverwritePrompt = True
            dlgSave.ValidateNames = False
            dlgSave.AddExtension = True

            Select Case dlgSave.ShowDialog

                Case Windows.Forms.DialogResult.OK
                    sFileObjAux = dlgSave.FileName
                    If sFileObjAux <> "" Then
                        ' An existing file at the chosen path is deleted before ExportToDisk
                        ' writes the PDF, after OverwritePrompt has let the user confirm. Errors
                        ' in this handler are reported through FunGen.TrataErro, not thrown.
                        If My.Computer.FileSystem.FileExists(sFileObjAux) Then Kill(sFileObjAux)
                        moRel.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, sFileObjAux)
                        FunGen.Aviso("Relatório exportado com sucesso.", Nothing)
                    End If
            End Select
        Catch ex As Exception
            FunGen.TrataErro("Ocorreu um erro na inicialização do relatório.", ex)
        End Try
    End Sub
End Class
