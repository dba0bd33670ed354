' Hands two lookups to other business classes and adds no logic of its own. GetIDGruposUUID passes
' its five arguments unchanged to a Facturak grouping object and returns that object's string.
' GetRecibosIdGuardata finds a project by Id, builds its connection settings and asks a receipt
' object for an integer. Each method wraps any failure in a new exception prefixed with its own
' name.
Imports LORVAVEX.CONSOFT.Satelites.Facturak.Entity
Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.DataLayer
Imports LORVAVEX.CONSOFT.Satelites.Facturak
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.ESPIRIT.BusinessLayer


Namespace BusinessLayer

    Public Class CLS_GruposComprobantesBAL

        Public Function GetIDGruposUUID(ByVal IdGrupo As Integer, ByVal NombreGrupo As String, ByVal DescripcionGrupo As String, ByVal cadenaFacturas As List(Of String), ByVal IdGuardataProject As Integer) As String
            Try

                Dim dal As New CONSOFT.Satelites.Facturak.Business.CLS_GruposComprobantesBAL
                Return dal.ObtenerGrupoUUIDByUUID(IdGrupo, NombreGrupo, DescripcionGrupo, cadenaFacturas, IdGuardataProject)

            Catch ex As Exception
                Throw New Exception(String.Format("GetIDGruposUUID : {0}", ex.Message), ex)
            End Try
        End Function

        Public Function GetRecibosIdGuardata(ByVal IDReciboNet As Integer) As Integer
            Try
                Dim project = New CLS_Project
                Dim lista = project.DeserializeProjects

                Dim config As CLS_Config99 = Nothing
                For Each item In lista
                    ' The loop stops at the first match, so if Ids repeat, the earliest project in
                    ' the deserialized list is used.
                    If item.Id = IDReciboNet Then
                        config = project.GetConnectionStringsObject(item)
                        Exit For
                    End If
                Next
                ' If no project matched, config is still Nothing, so reading
                ' SystemConnectionString throws and the Catch reports that error.
                Dim dal = New CLS_ReciboBAL With {.ConnectionString = config.SystemConnectionString}
                Return dal.GetRecibosIdGuardata()
            Catch ex As Exception
                Throw New Exception(String.Format("GetRecibosIdGuardata : {0}", ex.Message), ex)
            End Try
        End Function

    End Class


End Namespace
