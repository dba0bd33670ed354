' Loads worker records from dbENC77, joined to dbENC76 and, for the active list, also to dbENC73,
' through the inherited ExecuteDatatable. GetTrabajador maps the first matching row into a
' CLS_TrabajadorInfo, while GetTrabajadoresActivosTable returns a flat DataTable of active workers
' with trimmed text, rounded numbers and a built full name. The two methods judge whether a worker
' is active differently: one looks only at the first letter of cve343, the other needs the whole
' value to be S or SI in any case.
Imports System.Data.SqlClient
Imports System.Data
Imports Procnasa
Imports Procnasa.Tools


Public Class CLS_TrabajadorDataObject
    Inherits CLS_BaseDataLayer


    Public Sub New()
    End Sub

    Public Function GetTrabajador(ByVal ClaveTrabajador As Integer) As CLS_TrabajadorInfo

        Try
            Dim Result As CLS_TrabajadorInfo

            ' The Integer key is formatted straight into the text and compared with cve107
            ' converted to text, so 15 matches a row whose cve107 renders as "15"; the left join
            ' keeps workers with no dbENC76 row, leaving fha146 null for them.
            Dim cmdText As String = _
                String.Format("select kdx.*, rh.fha146 from dbENC77 kdx left join dbENC76 rh on (kdx.num76 = rh.num_doc) where (convert(nvarchar(10), kdx.cve107)={0});", _
                          ClaveTrabajador)

            Dim t As DataTable = ExecuteDatatable(cmdText, Nothing, Nothing)

            If (Not (t) Is Nothing AndAlso t.Rows.Count > 0) Then
                Result = New CLS_TrabajadorInfo()
                ' CStr and CType throw InvalidCastException on DBNull, so cve107 and fha90
                ' must be non-null in the row; null name parts txt91–txt93 become empty
                ' strings. That exception reaches the Catch below.
                Result.Clave = CStr(t.Rows(0)("cve107"))
                Result.Paterno = Convert.ToString(t.Rows(0)("txt91"))
                Result.Materno = Convert.ToString(t.Rows(0)("txt92"))
                Result.Nombre = Convert.ToString(t.Rows(0)("txt93"))
                Result.FechaIngreso = CType(t.Rows(0)("fha90"), Date)
                ' IIf evaluates both branches before choosing; a null fha146 yields Nothing
                ' instead of a DBNull value.
                Result.FechaNacimiento = IIf(Not IsDBNull(t.Rows(0)("fha146")), t.Rows(0)("fha146"), Nothing)
                Result.ClaveTurno = " "

                ' FOTO may be null; without this check DirectCast would fail on DBNull, so Imagen
                ' is simply left unset then.
                If (Not (t.Rows(0)("FOTO") Is DBNull.Value)) Then
                    Result.Imagen = DirectCast(t.Rows(0)("FOTO"), Byte())
                End If

                ' CType throws on a null cve343, like the fields above. Only the first character
                ' decides activity: "Si", "s" and "SX" all give Activo True, while an empty value
                ' gives False because Mid returns an empty string.
                Dim vigente As String = CType(t.Rows(0)("cve343"), String)

                'POR AHORA.
                If (Mid(vigente, 1, 1) = "s" Or Mid(vigente, 1, 1) = "S") Then
                    Result.Activo = True
                Else
                    Result.Activo = False
                End If

            End If

            ' When no row matches, Result is never assigned and Nothing is returned, so callers
            ' must check for it.
            Return Result

        Catch ex As Exception
            ' Rethrows the caught exception, including the cast failures on null columns described
            ' above.
            Throw ex

        End Try

    End Function

    Public Function GetTrabajadoresActivosTable() As DataTable

        Try
            ' The inner joins drop workers lacking a dbENC76 or dbENC73 row, and NUM_DOC>0
            ' excludes zero or negative NUM_DOC rows. nombre_completo turns each null name part
            ' into an empty string but keeps both separating spaces, so paterno null, materno
            ' 'Lopez' and nombre 'Ana' yield ' Lopez Ana'.
            Dim cmdTextCatalogo As String = "select " & _
                                         "convert(nvarchar(10), kdx.cve107) as CLAVE_TRABAJADOR, " & _
                                         "rtrim(kdx.txt93) as nombre, " & _
                                         "rtrim(kdx.txt91) as paterno, " & _
                                         "rtrim(kdx.txt92) as materno, " & _
                                         "kdx.fha569 as fecha_alta, " & _
                                         "kdx.fha90 as fecha_ingreso, " & _
                                         "rtrim(kdx.cve340) as CLAVE_COMPANIA, " & _
                                         "rtrim(kdx.cve111) as CLAVE_SUCURSAL, " & _
                                         "rtrim(kdx.cve109) as CLAVE_DEPTO, " & _
                                         "rtrim(kdx.cve110) as CLAVE_PUESTO, " & _
                                         "rtrim(kdx.cve329) as TIPO_FACTOR, " & _
                                         "convert(numeric(18,4), kdx.num316) as factor_integracion, " & _
                                         "convert(numeric(18,2), kdx.num65) as sueldo_diario, " & _
                                         "convert(numeric(18,2), kdx.num66) as sueldo_variable, " & _
                                         "convert(numeric(18,2), kdx.num67) as sueldo_integrado, " & _
                                         "convert(numeric(18,2), kdx.num273) as sueldo_infonavit, " & _
                                         "rtrim(kdx.cve343) as vigente, " & _
                                         "(case when kdx.txt91 IS NOT NULL then RTRIM(kdx.txt91) else '' end) + ' ' + (case when kdx.txt92 IS NOT NULL then RTRIM(kdx.txt92) else '' end) + ' ' + (case when kdx.txt93 IS NOT NULL then RTRIM(kdx.txt93) else '' end) as nombre_completo, " & _
                                         "rtrim(rh.txt143) as sexo, " & _
                                         "rtrim(nom.txt123) as rfc, " & _
                                         "rtrim(nom.cve116) as tipo_nomina " & _
                                "from dbENC77 kdx " & _
                                         "INNER JOIN " & _
                                         "dbENC76 rh on kdx.num76=rh.NUM_DOC " & _
                                         "INNER JOIN " & _
                                         "dbENC73 nom on kdx.num75=nom.NUM_DOC " & _
                                "where ((UPPER(kdx.cve343)='SI') or (UPPER(kdx.cve343)='S')) and (kdx.NUM_DOC>0)"

            Dim Result As DataTable = ExecuteDatatable(cmdTextCatalogo, Nothing, Nothing)


            Return Result

        Catch ex As Exception
            ' The new exception carries only the failure message, prefixed with the method name,
            ' e.g. "GetTrabajadoresActivosTable: " followed by the original text.
            Throw New Exception(String.Format("GetTrabajadoresActivosTable: {0}", ex.Message))
        End Try

    End Function

End Class
