Imports System.Data.SqlClient

''' <summary>
''' The payroll manifest (NR730011): the chosen concepts of the period, a column each, for the workers
''' of the companies and branches chosen, with their net and a totals row; its summary and heading.
''' </summary>
Public Class CLS_ManifiestoBAL

    ''' <summary>
    ''' Tipo D gives the detail (CLAVE, NOMBRE DEL TRABAJADOR, DEPTO_CLAVE, DEPTO_DESCRIPCION, BANCO, NOMBREBANCO,
    ''' CUENTA, TARJETA, RFC, CURP, a column a concept named as in Columnas (P2), NETO), R the summary (DESCRIPCION,
    ''' IMPORTE), E the heading (TITULO, two rows). Claves (P7) are the concepts' keys in the order of Columnas;
    ''' Percepciones (P5) names the perception columns. A Filtro that names NETO leaves out the nets in zero.
    ''' </summary>
    Public Function CalculaManifiesto(ByVal Grupo As String, ByVal Empresas As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal Tipo As String,
                                      ByVal P1 As String, ByVal Columnas As String, ByVal P3 As String, ByVal P4 As String, ByVal Percepciones As String, ByVal P6 As String,
                                      ByVal Claves As String, ByVal Filtro As String, ByVal Sucursales As String) As DataTable
        Dim nombres() As String = Columnas.Replace("[", "").Replace("]", "").Split(","c)
        Dim conceptos() As String = Claves.Split(","c)
        Dim cmd As New SqlCommand With {.CommandTimeout = 30000}
        cmd.Parameters.AddWithValue("@PERIODO", Periodo)
        cmd.Parameters.AddWithValue("@TIPONOMINA", TipoNomina)
        cmd.CommandText = "SELECT T.cve107 AS CLAVE, T.txt93 + ' ' + T.txt91 + ' ' + T.txt92 AS NOMBRE, T.cve109 AS DEPTO_CLAVE, D.txt2 AS DEPTO_DESCRIPCION, M.BANCO, M.txt123 AS RFC, " &
            "N.CLAVE_CONCEPTO, SUM(N.TOTAL) AS TOTAL FROM dbTRABNOMI_ACT N INNER JOIN dbENC77 T ON T.cve107 = N.CLAVE_TRABAJADOR INNER JOIN dbENC73 M ON M.NUM_DOC = T.NUM_DOC " &
            "LEFT JOIN dbENC2 D ON D.cve3 = T.cve109 AND D.CLAVE_EMPRESA = T.cve340 WHERE N.CLAVE_PERIODO = @PERIODO AND M.cve116 = @TIPONOMINA" &
            Lista(cmd, "T.cve340", "@E", Empresas.Split(","c)) & Lista(cmd, "T.cve111", "@S", Sucursales.Split(","c)) & Lista(cmd, "N.CLAVE_CONCEPTO", "@C", conceptos) &
            " GROUP BY T.cve107, T.txt93, T.txt91, T.txt92, T.cve109, D.txt2, M.BANCO, M.txt123, N.CLAVE_CONCEPTO ORDER BY T.cve107"
        Dim datos As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cmd.Connection = cn
            Using da As New SqlDataAdapter(cmd)
                da.Fill(datos)
            End Using
        End Using

        Dim dt As New DataTable
        For Each c As String In {"CLAVE", "NOMBRE DEL TRABAJADOR", "DEPTO_CLAVE", "DEPTO_DESCRIPCION", "BANCO", "NOMBREBANCO", "CUENTA", "TARJETA", "RFC", "CURP"}
            dt.Columns.Add(c)
        Next
        For Each c As String In nombres
            dt.Columns.Add(c, GetType(Decimal)).DefaultValue = 0D
        Next
        dt.Columns.Add("NETO", GetType(Decimal)).DefaultValue = 0D
        Dim esPercepcion = Function(c As String) Percepciones.Contains("[" & c & "]")
        For Each r As DataRow In datos.Rows
            Dim fila() As DataRow = dt.Select("CLAVE = '" & r("CLAVE").ToString.Replace("'", "''") & "'")
            Dim f As DataRow = If(fila.Length > 0, fila(0), dt.Rows.Add(r("CLAVE"), r("NOMBRE"), r("DEPTO_CLAVE"), r("DEPTO_DESCRIPCION"), r("BANCO"), "", "", "", r("RFC"), ""))
            Dim columna As String = nombres(Array.IndexOf(conceptos, r("CLAVE_CONCEPTO").ToString.Trim))
            f(columna) = CDec(r("TOTAL"))
            f("NETO") = CDec(f("NETO")) + If(esPercepcion(columna), 1D, -1D) * CDec(r("TOTAL"))
        Next
        If Filtro.Contains("NETO") Then
            For Each f As DataRow In dt.Select("NETO = 0")
                dt.Rows.Remove(f)
            Next
        End If

        Select Case Tipo
            Case "R"
                Dim resumen As New DataTable
                resumen.Columns.Add("DESCRIPCION")
                resumen.Columns.Add("IMPORTE", GetType(Decimal))
                For Each c As String In nombres.Concat({"NETO"})
                    resumen.Rows.Add(c, dt.Rows.Cast(Of DataRow).Sum(Function(f) CDec(f(c))))
                Next
                Return resumen
            Case "E"
                Dim encabezado As New DataTable
                encabezado.Columns.Add("TITULO")
                encabezado.Rows.Add("MANIFIESTO DE NOMINA GRUPO " & Grupo & " EMPRESAS " & Empresas)
                encabezado.Rows.Add("TIPO DE NOMINA " & TipoNomina & " PERIODO " & Periodo)
                Return encabezado
        End Select
        If dt.Rows.Count = 0 Then Return dt
        Dim total As DataRow = dt.Rows.Add("", "TOTAL")
        For Each c As String In nombres.Concat({"NETO"})
            total(c) = dt.Rows.Cast(Of DataRow).Where(Function(f) f IsNot total).Sum(Function(f) CDec(f(c)))
        Next
        Return dt
    End Function

    ''' <summary>" AND Campo IN (@X0, @X1…)" with a parameter a value.</summary>
    Private Shared Function Lista(ByVal cmd As SqlCommand, ByVal Campo As String, ByVal Prefijo As String, ByVal Valores() As String) As String
        Dim nombres As New List(Of String)
        For i As Integer = 0 To Valores.Length - 1
            nombres.Add(Prefijo & i)
            cmd.Parameters.AddWithValue(Prefijo & i, Valores(i).Trim)
        Next
        Return " AND " & Campo & " IN (" & String.Join(", ", nombres) & ")"
    End Function
End Class
