''' <summary>
''' Loads the current payroll movements into a DataTable, each joined to its concept's description
''' and type, through the base class's ExecuteDatatable with no parameters. The inner join drops any
''' movement whose concept key has no match in dbENC49. The where clause drops rows whose period key
''' is empty or null. The key columns are right-trimmed so callers can compare them without padding.
''' Any failure is rethrown as a new exception prefixed with the method name.
''' </summary>
Public Class CLS_NominaDataObject
    Inherits CLS_BaseDataLayer

    Public Function GetNominaActualTable() As DataTable
        Try
            Dim Instruction As String = "select" & vbTab & _
                                        "nom.ID, " & _
                                        "rtrim(nom.CLAVE_PERIODO) as CLAVE_PERIODO, " & _
                                        "rtrim(nom.CLAVE_TRABAJADOR) as CLAVE_TRABAJADOR, " & _
                                        "rtrim(nom.CLAVE_CONCEPTO) as CLAVE_CONCEPTO, " & _
                                        "con.txt79 as descripcion, " & _
                                        "nom.cap1, " & _
                                        "nom.cap2, " & _
                                        "nom.cap3, " & _
                                        "nom.total, " & _
                                        "nom.exento, " & _
                                        "nom.saldo, " & _
                                        "con.cve94 as tipo_pdc " & _
                                        "from dbTRABNOMI_ACT nom " & _
                                        "inner join dbENC49 con on nom.CLAVE_CONCEPTO=con.cve93 " & _
                                        "where (nom.CLAVE_PERIODO<>'')"

            Dim Table As DataTable = Me.ExecuteDatatable(Instruction, Nothing, Nothing)

            Return Table
        Catch ex As Exception
            Throw New Exception("GetNominaActualTable: " & ex.Message)
        End Try
    End Function

End Class
