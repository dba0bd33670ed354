' Passes group rows straight through from the data layer's GetGrupo, adding no logic.
Imports InvertNominaCore.DataLayer
Namespace BusinessLayer
  Public Class CLS_GrupoBAL


    Private m_CLS_ManifiestoDAL As New CLS_GrupoDAL
    Public Function GetGrupo() As DataTable
      Return m_CLS_ManifiestoDAL.GetGrupo()
    End Function

  End Class

End Namespace
