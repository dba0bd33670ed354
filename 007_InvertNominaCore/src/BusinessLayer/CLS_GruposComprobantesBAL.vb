' Looks up the deserialized project list for the entry whose Id equals the given value and, on the
' first match, has CLS_Project build that project's connection strings object.
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.MinetraLicenseService
Imports InvertNominaCore.EntityObjects
Imports InvertNominaCore.DataLayer
Imports LORVAVEX.EVRERA.BusinessLayer

Namespace BusinessLayer
  Public Class CLS_GruposComprobantesBAL

    Public Function GetRecibosIdGuardata(ByVal IDReciboNet As Integer) As Integer
      Try
        Dim Proyect As New CLS_Project
        Dim DeserializeProjects As List(Of CLS_ProjectInfo)

        DeserializeProjects = Proyect.DeserializeProjects

        For Each ObjRecb In DeserializeProjects
          If ObjRecb.Id = IDReciboNet Then
            Proyect.GetConnectionStringsObject(ObjRecb)
            Exit For
          End If
        Next

        ' The result is 1 whether or not a match was found; failures are rewrapped with the method
        ' name and the inner exception kept.
        Return 1

      Catch ex As Exception
        Throw New Exception(String.Format("GetRecibosIdGuardata : {0}", ex.Message), ex)
      End Try
    End Function

  End Class
End Namespace
