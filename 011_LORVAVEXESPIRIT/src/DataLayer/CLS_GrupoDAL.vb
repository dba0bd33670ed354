' Reads the group catalogue from dbCAT_GRUPOS as a DataTable that holds only the Clave and Nombre
' columns.
Imports System

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' CLS_GrupoDAL Data Access Layer
    ''' </summary>
    Public Class CLS_GrupoDAL

        Dim Tablename = "dbCAT_GRUPOS"

        ''' <summary>
        ''' Gets All Grupo Items from the DB
        ''' </summary>
        Public Function GetGrupo() As DataTable
            Try

                ' Rows with an id of zero or less are left out. The table is returned as it comes,
                ' and any failure is thrown again with the prefix "CLS_GrupoDAL.GetGrupo: ".
                Return SqlHelper.ExecuteDatatable(String.Format("Select {0}, {1} FROM {2} WHERE id > 0", "Clave", "Nombre", Tablename), CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GrupoDAL.GetGrupo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
