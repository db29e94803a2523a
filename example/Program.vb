' Does what a calling program does: Example.exe Report.rpt "selection formula" "Name = value" ...
Module Program
    Sub Main(ByVal args() As String)
        Dim oObjPRP As New PRD1LibNET.CGeralPRP
        Dim oTrataRpt As New TalriTra.CTrataRpt(oObjPRP)
        Dim sFormulas() As String = args.Skip(2).ToArray()
        oTrataRpt.Imprimir(args(0), sFormulas, sSelectionFormula:=args(1))
        ' Imprimir shows the preview modeless and returns: keep it open until the user closes it.
        Application.Run(Application.OpenForms(0))
    End Sub
End Module
