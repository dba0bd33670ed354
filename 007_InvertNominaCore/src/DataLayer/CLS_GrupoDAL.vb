' Reads the Clave and Nombre columns of every dbCAT_GRUPOS row whose id is above zero, using the
' system connection string from the global configuration, and returns them as a DataTable.
Imports LORVAVEX.CONSOFT.Core
Imports LORVAVEX.CONSOFT
Imports LORVAVEX.CONSOFT.eFacturaBO.FELSAT
Imports LORVAVEX.eFacturaMV4.CFDLib
Imports LORVAVEX.CONSOFT.Cabinet
Imports LORVAVEX.SYSNASA
Imports LORVAVEX.CONSOFT.ClassLibrary
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.eFacturaBO.FELSAT.FiscalModule.BUSLayer
Imports LORVAVEX.CONSOFT.eFacturaBO
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BLL
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_GrupoDAL

    Private Tablename = "dbCAT_GRUPOS"

    Public Sub New()

    End Sub

    Public Overloads Function GetGrupo() As DataTable
        Try

            Dim _Command = String.Format("Select {0}, {1} FROM {2} WHERE id > 0", "Clave", "Nombre", Tablename)
            Return SqlHelper.ExecuteDatatable(_Command, [GLOBAL].CONFIG.SystemConnectionString)


        Catch ex As Exception
            ' On failure the message is prefixed with class and method, written to the console,
            ' and rethrown as a new exception that carries only that text, with no inner
            ' exception.
            Dim msg = String.Format("CLS_GrupoDAL.GetGrupo: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class

End Namespace
