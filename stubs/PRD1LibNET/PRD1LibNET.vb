' Stand-in for the maker's library PRD1LibNET, which can't be had here: only the members that TalriTra
' calls, written from its callers.

Public Class CGeralPRP
End Class

Public Class CFunGen

    Public Class CPaths
        ' The reports folder beside the running program, ending in a directory separator.
        Public ReadOnly Property CaminhoRelatorios As String
            Get
                Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Relatorios") & IO.Path.DirectorySeparatorChar
            End Get
        End Property
    End Class

    ' Who is operating, for the reports' footers: the user of the running session.
    Public Shared Function InfoOperadorParaRodapes() As String
        Return Environment.UserName
    End Function

    Public Sub Aviso(ByVal sMsg As String, ByVal oForm As Object)
        MessageBox.Show(sMsg, "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub TrataErro(ByVal sMsg As String, ByVal ex As Exception)
        MessageBox.Show(sMsg & vbCrLf & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Class
