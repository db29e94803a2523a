' Prints a Crystal report: Imprimir loads the named file from the report folder, builds "Name =
' value" assignments from the caller's array, optional form labels and optional footer values,
' then writes each value into the report's formula field of that name and hands the report to a
' frmShowRelatorio window. VerificaFormulas is called on the way to collect assignment names that
' have no matching formula in the report. Errors in either method are re-raised with their
' original number.
Option Explicit On
Public Class CTrataRpt

#Region " Class level declarations "
    Dim moObjPRP As PRD1LibNET.CGeralPRP
#End Region
#Region " Propriedades "
#End Region
#Region " Construtores "

    Public Sub New(ByRef oObjPRP As PRD1LibNET.CGeralPRP)
        moObjPRP = oObjPRP
    End Sub
#End Region
    Public Function Imprimir(ByVal sNomeRPT As String, ByVal sFormulas() As String, _
    Optional ByVal bRodape As Boolean = True, Optional ByVal iOrientacao As Byte = 0, _
    Optional ByVal bImprimirLabels As Boolean = False, Optional ByVal fForm As Object = Nothing, _
    Optional ByVal sSelectionFormula As String = "", Optional ByVal oPreviewIn As Object = Nothing) As String

        Dim oRptFModel As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
        Dim oRptFModels As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
        Dim frmRelatorio As frmShowRelatorio
        Dim sFieldN As String

        Dim crReport As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Imprimir = CStr(False)

        Dim sSysFFs(-1) As String

        ' Only the array check right after this runs under this handler; an out-of-range error
        ' there goes to ErroFormulasVazias.
        On Error GoTo ErroFormulasVazias

        'Testa se está sendo passada uma fórmula de seleção...
        If UBound(sFormulas) > 0 Then

        End If

        On Error GoTo ErroRelatorio
        Dim sError As String

        ' The folder path and sNomeRPT are concatenated with nothing added between them, so
        ' sNomeRPT is used exactly as given.
        Dim sFileName As String = (New PRD1LibNET.CFunGen.CPaths).CaminhoRelatorios & sNomeRPT

        crReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        crReport.Load(sFileName)

        oRptFModels = crReport.DataDefinition.FormulaFields
        ' An empty sSelectionFormula, the default, is still assigned and replaces any selection
        ' formula stored in the report file.
        crReport.RecordSelectionFormula = sSelectionFormula

        Dim iFFs As Integer = UBound(sFormulas)

        ' Each control whose name starts with "lbl" adds an assignment named by the rest of its
        ' name and quoting its text: a label lblCliente showing ABC adds "Cliente = 'ABC'". fForm
        ' must be given when bImprimirLabels is True.
        If bImprimirLabels Then
            'Formulas no label
            Dim X As Integer
            For X = 0 To fForm.Controls.Count - 1
                If Left(fForm.Controls(X).Name, 3) = "lbl" Then
                    iFFs += 1
                    ReDim Preserve sFormulas(iFFs)
                    sFormulas(iFFs) = Trim(Mid(fForm.Controls(X).Name, 4)) & " = '" & fForm.Controls(X).Text & "'"
                End If
            Next X
        End If

        ' HoraRel is unquoted here, but the write loop below quotes every value.
        If bRodape Then
            'FormulasDefault
            ReDim Preserve sFormulas(iFFs + 2)
            sFormulas(iFFs + 1) = "Credenciado = '" & PRD1LibNET.CFunGen.InfoOperadorParaRodapes & "'"

            sFormulas(iFFs + 2) = "HoraRel = " & FormatDateTime(Now, DateFormat.ShortTime)
            iFFs += 2
        End If

        ' VerificaFormulas fills sSysFFs from index 1 with the names that lack a formula; the loop
        ' joins them and Mid drops the leading ", ", so missing A and B give "A, B".
        If Not VerificaFormulas(crReport, sSysFFs, sFormulas) Then
            sError = ""
            For iFFs = 1 To UBound(sSysFFs)
                sError = sError & ", " & sSysFFs(iFFs)
            Next
            sError = Mid(sError, 3)
        End If

        'apaga todas as fórmulas especiais do próprio sistema
        Dim sFF As String

        ' Each value is split at the first "=", loses one leading and one trailing quote, has
        ' inner apostrophes turned into "´" and is quoted again: "Cliente = 'O'Brien'" writes
        ' 'O´Brien' into the formula Cliente. Entries without "=" are skipped.
        For iFFs = 0 To UBound(sFormulas)
            sFF = sFormulas(iFFs)
            If InStr(sFF, "=") > 0 Then
                sFieldN = Trim(Left(sFF, InStr(sFF, "=") - 1))
                sFF = Trim(Mid(sFF, InStr(sFF, "=") + 1))

                If Left(sFF, 1) = "'" Then sFF = Mid(sFF, 2)
                If Right(sFF, 1) = "'" Then sFF = Left(sFF, Len(sFF) - 1)
                sFF = Replace(sFF, "'", "´")
                sFF = "'" & sFF & "'"
                ' A name the report lacks raises here and is rethrown by the handler at ErroRelatorio.
                oRptFModel = oRptFModels.Item(sFieldN)
                oRptFModel.Text = sFF
            End If
        Next

        On Error GoTo ErroRelatorio

        'Create a new window.
        frmRelatorio = New frmShowRelatorio(crReport)
        frmRelatorio.Show()

        Exit Function

' Error 9 is subscript out of range; on it sFormulas becomes a one-element array and Resume
' retries the failing statement. Any other error falls through into ErroRelatorio.
ErroFormulasVazias:
        If Err.Number = 9 Then
            ReDim sFormulas(0)
            Resume
        End If

ErroRelatorio:
        Dim ergN, erg_s, erg_src As Object

        ergN = Err.Number
        erg_s = Err.Description
        erg_src = Err.Source & ".Imprimir"

        ' The error is rethrown with the same number, with ".Imprimir" added to the source. The
        ' first table name is appended when the report has tables, and the report is closed.
        If Not crReport Is Nothing Then
            If crReport.Database.Tables.Count > 0 Then
                erg_s = erg_s & "(DLLName: " & crReport.Database.Tables.Item(1).Name & ")"
            End If
            crReport.Close()
        End If
        Err.Raise(ergN, erg_src, erg_s)
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True only when every "Name = ..." entry names a formula in the report; missing names
    ''' go into sInex from index 1, growing it with ReDim Preserve.
    ''' </summary>
    Public Function VerificaFormulas(ByVal objRPT As Object, ByRef sInex() As String, ByVal sFormulas() As String) As Boolean
        Dim bRecarrega As Boolean
        Dim oFields As Object
        Dim objFF As Object
        Dim crReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim iCurrentField As Integer
        Dim iIndexFF As Integer
        Dim sFieldN As String
        Dim sFF As String
        Dim sAllFFs As String
        Dim bAchouFF As Boolean


        bAchouFF = False

        ' Reading ReportFileName late-bound picks the path: if the read succeeds the object is
        ' used as the report, if it raises the report is loaded again from objRPT.FilePath.
        On Error Resume Next

        'Testa se é um objeto ReportDocument
        bRecarrega = Not (Trim(objRPT.ReportFileName) = "")

        If Err.Number = 0 Then
            bRecarrega = False
        Else
            bRecarrega = True
        End If

        On Error GoTo ErroVerificaFormulas

        If bRecarrega Then
            crReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
            crReport.Load(objRPT.FilePath)
        Else
            crReport = objRPT
        End If

        oFields = crReport.DataDefinition.FormulaFields
        sAllFFs = ""
        ' Names are joined and lowercased into one string, so the lookups below are
        ' case-insensitive substring searches for "{@name}".
        For iCurrentField = 0 To oFields.Count - 1
            objFF = oFields.Item(iCurrentField)
            sAllFFs = sAllFFs & Trim(objFF.Name)
            If Not bAchouFF Then
                If objFF.Name = "{@PageCount}" Then
                    bAchouFF = True
                End If
            End If
        Next
        sAllFFs = LCase(sAllFFs)

        iIndexFF = 0
        If bRecarrega Then


            'Testa se algum campo novo foi inserido ou deletado...
            For iCurrentField = 0 To UBound(sFormulas)
                If Trim(sFormulas(iCurrentField)) <> "" Then
                    sFieldN = Trim(sFormulas(iCurrentField))

                    If InStr(sFieldN, "=") > 0 Then
                        sFieldN = Trim(Mid(sFieldN, 1, InStr(sFieldN, "=") - 1))
                        sFF = "{@" & LCase(sFieldN) & "}"

                        If InStr(sAllFFs, sFF) = 0 Then
                            iIndexFF += 1
                            ReDim Preserve sInex(iIndexFF)
                            sInex(iIndexFF) = sFieldN
                        End If
                    End If
                End If
            Next

        Else
            'Testa azia para testar todas as fórmulas gerais da tela que serão adicionadas
            For iCurrentField = 0 To UBound(sFormulas)
                sFF = Trim(sFormulas(iCurrentField))
                If InStr(sFF, "=") > 0 Then
                    sFieldN = Trim(Mid(sFF, 1, InStr(sFF, "=") - 1))
                    sFF = "{@" & LCase(sFieldN) & "}"

                    If InStr(sAllFFs, sFF) = 0 Then
                        iIndexFF += 1
                        ReDim Preserve sInex(iIndexFF)
                        sInex(iIndexFF) = sFieldN
                    End If
                End If
            Next
        End If

        VerificaFormulas = iIndexFF = 0

        ' Only the copy loaded here is closed; the caller's report stays open.
        If bRecarrega Then crReport.Close()
        crReport = Nothing
        oFields = Nothing
        objFF = Nothing

        Exit Function
ErroVerificaFormulas:
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function

End Class
