Imports CrystalDecisions.CrystalReports.Engine
Imports PRD1LibNET

' One class, so that the windows of one test never meet those of another.
Public Class RelatorioTests
    ''' <summary>
    ''' Tests report printing through CTrataRpt and the preview form frmShowRelatorio, using small
    ''' text report files written into the shared reports folder. Each test writes its own file with
    ''' GravaRelatorio. It then drives Imprimir, VerificaFormulas, the form's constructor or its
    ''' export button, and reads the loaded ReportDocument back from the form's crViewer control.
    ''' During export, the dialogs and message boxes are answered by a timer that finds them through
    ''' a message filter.
    ''' </summary>
    Private Shared ReadOnly sPasta As String = (New CFunGen.CPaths).CaminhoRelatorios

    ''' <summary>
    ''' Creates the folder first, because WriteAllLines fails on a missing directory; each argument
    ''' becomes one Key=value line of the file.
    ''' </summary>
    Private Shared Sub GravaRelatorio(ByVal sNome As String, ByVal ParamArray sLinhas() As String)
        IO.Directory.CreateDirectory(sPasta)
        IO.File.WriteAllLines(sPasta & sNome, sLinhas)
    End Sub

    Private Shared Function Relatorio(ByVal frm As Form) As ReportDocument
        ' The double cast throws if the form has no control named crViewer or its source is not a
        ' ReportDocument.
        Return CType(CType(frm.Controls("crViewer"), CrystalDecisions.Windows.Forms.CrystalReportViewer).ReportSource, ReportDocument)
    End Function

    <Fact>
    Public Sub Imprimir_PreencheAsFormulasEAbreAVisualizacao()
        GravaRelatorio("Outro.rpt", "ReportTitle=Outro", "Formula=Cliente", "Formula=Obs", "Formula=Setor", "Formula=Credenciado", "Formula=HoraRel")
        Dim fTela As New Form
        fTela.Controls.Add(New Label With {.Name = "lblSetor", .Text = "Vendas"})
        fTela.Controls.Add(New TextBox With {.Name = "txtNome", .Text = "Ana"})

        ' Only Cliente and Obs are passed, yet the assertions below expect Setor, Credenciado and
        ' HoraRel filled too, Setor from the text of the lblSetor label on fTela.
        Dim sRetorno As String = New CTrataRpt(New CGeralPRP).Imprimir("Outro.rpt", {"Cliente = 'Olá'", "Obs = it's"}, True, 0, True, fTela, "{Clientes.Ativo} = true")

        Assert.Equal("False", sRetorno)
        ' The preview is expected to stay open after Imprimir returns, as the only
        ' frmShowRelatorio.
        Using frm As frmShowRelatorio = Application.OpenForms.OfType(Of frmShowRelatorio).Single()
            Dim oRel As ReportDocument = Relatorio(frm)
            Assert.Equal("Outro", oRel.SummaryInfo.ReportTitle)
            Assert.Equal("{Clientes.Ativo} = true", oRel.RecordSelectionFormula)
            Assert.Equal("'Olá'", oRel.DataDefinition.FormulaFields("Cliente").Text)
            ' Every value is expected wrapped in single quotes, with the apostrophe of it's turned
            ' into ´.
            Assert.Equal("'it´s'", oRel.DataDefinition.FormulaFields("Obs").Text)
            Assert.Equal("'Vendas'", oRel.DataDefinition.FormulaFields("Setor").Text)
            Assert.Equal("'" & CFunGen.InfoOperadorParaRodapes() & "'", oRel.DataDefinition.FormulaFields("Credenciado").Text)
            ' The time changes from run to run, so only its leading digits:digits shape is
            ' checked.
            Assert.Matches("^'\d+:\d+.*'$", oRel.DataDefinition.FormulaFields("HoraRel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Imprimir_RepassaOErroComAOrigemEAPrimeiraTabela()
        GravaRelatorio("Curto.rpt", "ReportTitle=Curto", "Table=Clientes", "Table=Pedidos", "Formula=Cliente")
        Dim oTrata As New CTrataRpt(New CGeralPRP)

        ' Falta is not a formula of Curto.rpt; the message must name the first table, Clientes,
        ' not Pedidos.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() oTrata.Imprimir("Curto.rpt", {"Falta = 1"}, False))
        Assert.EndsWith(".Imprimir", ex.Source)
        Assert.Contains("(DLLName: Clientes)", ex.Message)

        ' A missing file keeps its FileNotFoundException type; only its Source is expected to
        ' point at Imprimir.
        ex = Assert.ThrowsAny(Of Exception)(Function() oTrata.Imprimir("NaoExiste.rpt", {"Cliente = 1"}, False))
        Assert.EndsWith(".Imprimir", ex.Source)
        Assert.IsType(Of IO.FileNotFoundException)(ex)
    End Sub

    <Fact>
    Public Sub VerificaFormulas_DaOsNomesQueFaltamAPartirDoIndice1()
        GravaRelatorio("Verifica.rpt", "Formula=Cliente", "Formula=Credenciado")
        Dim oRel As New ReportDocument
        oRel.Load(sPasta & "Verifica.rpt")
        Dim oTrata As New CTrataRpt(New CGeralPRP)
        ' Both arrays start empty, with upper bound -1.
        Dim sFaltam(-1) As String, sNenhuma(-1) As String

        Assert.False(oTrata.VerificaFormulas(oRel, sFaltam, {"Cliente = 1", "Falta = 2", "Cred = 3", "sem igual"}))
        ' Missing names are expected from index 1 on. The line without = adds nothing, and Cred
        ' counts as missing although it begins Credenciado.
        Assert.Equal({"Falta", "Cred"}, sFaltam.Skip(1))
        ' Names are expected to match ignoring case and spaces around the =.
        Assert.True(oTrata.VerificaFormulas(oRel, sNenhuma, {"CLIENTE = 1", "credenciado='x'"}))
    End Sub

    <Fact>
    Public Sub FrmShowRelatorio_AbreOArquivoDoCaminho()
        GravaRelatorio("Caminho.rpt", "ReportTitle=Por caminho")
        ' The path is given without .rpt, which the form is expected to append.
        Using frm As New frmShowRelatorio(sPasta & "Caminho")
            Assert.Equal(sPasta & "Caminho.rpt", Relatorio(frm).ReportFileName)
            Assert.Equal("Por caminho", Relatorio(frm).SummaryInfo.ReportTitle)
        End Using

        ' The load failure is expected wrapped in a plain Exception that carries the cause as
        ' InnerException.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New frmShowRelatorio(sPasta & "NaoExiste"))
        Assert.Equal("Ocorreu um erro na inicialização do relatório.", ex.Message)
        Assert.IsType(Of IO.FileNotFoundException)(ex.InnerException)
    End Sub

    <Fact>
    Public Sub BtnExport_GravaOPdfOuAvisaOErro()
        GravaRelatorio("Exporta.rpt", "ReportTitle=Exportação")
        Dim sPdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "TalriTra.pdf")
        IO.File.Delete(sPdf)
        Using frm As New frmShowRelatorio(sPasta & "Exporta")
            frm.Show()

            ' A successful export is expected to end with the Aviso box.
            Assert.Equal("Aviso", ExportaComoUsuario(frm, sPdf).Last())
            Dim sConteudo As String = Text.Encoding.GetEncoding("iso-8859-1").GetString(IO.File.ReadAllBytes(sPdf))
            Assert.StartsWith("%PDF", sConteudo)
            Assert.Contains("(Exportação) '", sConteudo)

            ' A path beneath a file cannot be written, so this export is expected to end with the
            ' Erro box.
            Assert.Equal("Erro", ExportaComoUsuario(frm, IO.Path.Combine(sPdf, "x.pdf")).Last())
        End Using
    End Sub

    ' Clicks btnExport and answers what it opens as a user would: the file name in the save dialog,
    ' then the default button of each box. Gives the captions of the windows answered.
    Private Shared Function ExportaComoUsuario(ByVal frm As Form, ByVal sArquivo As String) As List(Of String)
        Dim oJanelas As New Janelas, oRespondidas As New List(Of Form), sTitulos As New List(Of String)
        ' Ticks run on the UI thread while PerformClick waits inside the modal windows' message
        ' loops.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 ' Takes the newest visible window not yet answered, so each tick
                                 ' answers at most one.
                                 Dim f As Form = oJanelas.Vistas.LastOrDefault(Function(x) x.Visible AndAlso x IsNot frm AndAlso Not oRespondidas.Contains(x))
                                 If f Is Nothing Then Return
                                 oRespondidas.Add(f)
                                 sTitulos.Add(f.Text)
                                 If f.Text = "Exportar relatório" Then f.ActiveControl.Text = sArquivo
                                 ' BeginInvoke defers the click until this handler returns, so a
                                 ' window opened by the click gets its own tick.
                                 f.BeginInvoke(Sub() f.AcceptButton.PerformClick())
                             End Sub
        Application.AddMessageFilter(oJanelas)
        tmr.Start()
        CType(frm.Controls("ToolStrip1"), ToolStrip).Items("btnExport").PerformClick()
        ' By now PerformClick has returned, so every window it opened has been closed.
        tmr.Dispose()
        Application.RemoveMessageFilter(oJanelas)
        Return sTitulos
    End Function

    ' Mono lists no message box in Application.OpenForms: the windows are found by their messages.
    Private Class Janelas
        Implements IMessageFilter
        Public ReadOnly Vistas As New List(Of Form)

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            ' Each message maps its window handle to the top-level form; returning False lets the
            ' message go on as normal.
            Dim f As Form = TryCast(Control.FromHandle(m.HWnd)?.TopLevelControl, Form)
            If f IsNot Nothing AndAlso Not Vistas.Contains(f) Then Vistas.Add(f)
            Return False
        End Function
    End Class
End Class
