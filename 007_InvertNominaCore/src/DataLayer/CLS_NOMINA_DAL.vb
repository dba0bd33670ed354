Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>
    ''' Queries on the imported payroll receipts (ReciboNomina_INV and its complement, perception,
    ''' deduction, other-payment and XML tables). Concept types: "01" perceptions, "02" deductions,
    ''' "03" other payments.
    ''' </summary>
    Public Class CLS_NOMINA_DAL
        ''' <summary>Every concept of every complement: IdComplementoNomina, TipoConcepto, TipoSAT, Clave, Concepto, Importe.</summary>
        Private Const Conceptos As String =
            "(SELECT IdComplementoNomina, '01' AS TipoConcepto, TipoPercepcion AS TipoSAT, Clave, Concepto, ImporteGravado + ImporteExento AS Importe FROM PercepcionesNomina_INV " &
            "UNION ALL SELECT IdComplementoNomina, '02', TipoDeduccion, Clave, Concepto, Importe FROM DeduccionesNomina_INV " &
            "UNION ALL SELECT IdComplementoNomina, '03', TipoOtroPago, Clave, Concepto, Importe FROM OtrosPagosNomina_INV)"

        Private Const Recibos As String = "ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC "

        Private Function Query(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Return Execute(Sql, Values)
        End Function

        ''' <summary>
        ''' The receipts of company Business paid in month Mes (0 for the year) of Anio; Type 0 for
        ''' every payroll, else 1 ordinary (O) and 2 extraordinary (E); cancelled ones only with
        ''' ShowCancel; Origen 1 for those with their XML kept.
        ''' </summary>
        Public Function GetRecibosFecha(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Type As Integer, ByVal Business As String, ByVal ShowCancel As Boolean, ByVal Origen As Integer) As DataTable
            Return Query("SELECT R.NUM_DOC, R.UUID, R.Serie, R.Folio, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.TipoNomina, C.FechaPago, C.FechaInicialPago, C.FechaFinalPago, " &
                         "C.TotalPercepciones, C.TotalDeducciones, C.TotalOtrosPagos, R.Total, R.Cancelado FROM " & Recibos &
                         "WHERE R.EmisorRFC = @p0 AND YEAR(C.FechaPago) = @p1 AND (@p2 = 0 OR MONTH(C.FechaPago) = @p2) " &
                         "AND (@p3 = 0 OR C.TipoNomina = CASE @p3 WHEN 1 THEN 'O' ELSE 'E' END) AND (@p4 = 1 OR R.Cancelado = 0) " &
                         "AND (@p5 = 0 OR R.UUID IN (SELECT UUID FROM NominaXml_INV)) ORDER BY C.FechaPago, C.NumEmpleado",
                         Business, Anio, Mes, Type, If(ShowCancel, 1, 0), Origen)
        End Function

        ''' <summary>The XML (XmlSat) of the receipts whose UUIDs are listed, quoted, in UUIDs.</summary>
        Public Function GetXMLRecibo(ByVal UUIDs As String, ByVal Origen As Integer) As DataTable
            Dim list As String() = UUIDs.Split(","c).Select(Function(u) u.Trim.Trim("'"c).Replace("''", "'")).ToArray
            Return Query(String.Format("SELECT UUID, XmlSat FROM NominaXml_INV WHERE UUID IN ({0})", String.Join(", ", list.Select(Function(u, i) "@p" & i))), list)
        End Function

        ''' <summary>The years with receipts of company RFC.</summary>
        Public Function GetYears(ByVal RFC As String) As DataTable
            Return GetYears(RFC, 0)
        End Function

        ''' <summary>The years with receipts of company RFC; Tipo 1 only those with receipts not cancelled.</summary>
        Public Function GetYears(ByVal RFC As String, ByVal Tipo As Integer) As DataTable
            Return Query("SELECT DISTINCT YEAR(C.FechaPago) AS Anio FROM " & Recibos & "WHERE R.EmisorRFC = @p0 AND (@p1 = 0 OR R.Cancelado = 0) ORDER BY 1", RFC, Tipo)
        End Function

        ''' <summary>The receipts of Anio that repeat a worker, payroll type and period of another one of company Business.</summary>
        Public Function Duplicadosv2(ByVal Anio As Integer, ByVal Business As String) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.TipoNomina, C.FechaInicialPago, C.FechaFinalPago, C.FechaPago, R.UUID, R.Total FROM " & Recibos &
                         "WHERE R.EmisorRFC = @p0 AND YEAR(C.FechaPago) = @p1 AND R.Cancelado = 0 AND EXISTS (SELECT 1 FROM ReciboNomina_INV R2 INNER JOIN ComplementoNomina_INV C2 ON C2.IdReciboNomina = R2.NUM_DOC " &
                         "WHERE R2.EmisorRFC = R.EmisorRFC AND R2.ReceptorRFC = R.ReceptorRFC AND C2.TipoNomina = C.TipoNomina AND C2.FechaInicialPago = C.FechaInicialPago " &
                         "AND C2.FechaFinalPago = C.FechaFinalPago AND R2.Cancelado = 0 AND R2.NUM_DOC <> R.NUM_DOC) ORDER BY R.ReceptorRFC, C.FechaPago", Business, Anio)
        End Function

        ''' <summary>The taxes withheld (deduction type 002) and the employment subsidy (other payment 002) per worker of a month.</summary>
        Public Function GetOnlyImpuestos(ByVal Business As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, SUM(CASE WHEN X.TipoConcepto = '02' THEN X.Importe ELSE 0 END) AS ISR, " &
                         "SUM(CASE WHEN X.TipoConcepto = '03' THEN X.Importe ELSE 0 END) AS Subsidio FROM " & Recibos & "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC " &
                         "WHERE R.EmisorRFC = @p0 AND YEAR(C.FechaPago) = @p1 AND MONTH(C.FechaPago) = @p2 AND R.Cancelado = 0 AND X.TipoSAT = '002' AND X.TipoConcepto IN ('02', '03') " &
                         "GROUP BY C.NumEmpleado, R.ReceptorRFC, R.Nombre ORDER BY C.NumEmpleado", Business, Anio, Mes)
        End Function

        ''' <summary>The totals per concept of the receipts of a month (Type "" for every concept type).</summary>
        Public Function GetRecibos_XML_LAYOUT(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Type As Integer, ByVal Business As String) As DataTable
            Return Query("SELECT X.TipoConcepto, X.TipoSAT, X.Clave, X.Concepto, COUNT(DISTINCT R.NUM_DOC) AS Recibos, SUM(X.Importe) AS Importe FROM " & Recibos &
                         "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC WHERE R.EmisorRFC = @p0 AND YEAR(C.FechaPago) = @p1 AND MONTH(C.FechaPago) = @p2 " &
                         "AND R.Cancelado = 0 AND (@p3 = 0 OR X.TipoConcepto = '0' + CAST(@p3 AS VARCHAR(1))) GROUP BY X.TipoConcepto, X.TipoSAT, X.Clave, X.Concepto ORDER BY X.TipoConcepto, X.Clave",
                         Business, Anio, Mes, Type)
        End Function

        ''' <summary>The receipts of a month that carry concept CveConcepto of type Type.</summary>
        Public Function GetRecibosXML_RESUMEN(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Type As String, ByVal CveConcepto As String, ByVal Business As String) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, X.TipoSAT, X.Clave, X.Concepto, X.Importe FROM " & Recibos &
                         "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC WHERE R.EmisorRFC = @p0 AND YEAR(C.FechaPago) = @p1 AND MONTH(C.FechaPago) = @p2 " &
                         "AND X.TipoConcepto = @p3 AND X.Clave = @p4 AND R.Cancelado = 0 ORDER BY C.NumEmpleado", Business, Anio, Mes, Type, CveConcepto)
        End Function

        ''' <summary>The amounts of concept CveConcepto, of SAT type CveSAT, per worker in a month.</summary>
        Public Function GetRecibosXML_RESUMENConcepto(ByVal Anio As Integer, ByVal Mes As Integer, ByVal CveSAT As String, ByVal CveConcepto As String, ByVal TipoConcepto As String) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, SUM(X.Importe) AS Importe FROM " & Recibos & "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC " &
                         "WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND X.TipoSAT = @p2 AND X.Clave = @p3 AND X.TipoConcepto = @p4 AND R.Cancelado = 0 " &
                         "GROUP BY C.NumEmpleado, R.ReceptorRFC, R.Nombre ORDER BY C.NumEmpleado", Anio, Mes, CveSAT, CveConcepto, TipoConcepto)
        End Function

        ''' <summary>The lines of concept CveConcepto of type Type in a month, of one worker where CveEmpleado is given.</summary>
        Public Function GetResumeLayout(ByVal Type As String, ByVal CveConcepto As String, ByVal Anio As Integer, ByVal Mes As Integer, ByVal CveEmpleado As String) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, X.Clave, X.Concepto, X.Importe FROM " & Recibos &
                         "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC WHERE X.TipoConcepto = @p0 AND X.Clave = @p1 AND YEAR(C.FechaPago) = @p2 " &
                         "AND MONTH(C.FechaPago) = @p3 AND (@p4 = '' OR C.NumEmpleado = @p4) AND R.Cancelado = 0 ORDER BY C.NumEmpleado, C.FechaPago", Type, CveConcepto, Anio, Mes, CveEmpleado)
        End Function

        ''' <summary>The stamped receipts and their totals per company in a month.</summary>
        Public Function GetResumeTimbrado(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Query("SELECT R.EmisorRFC, R.EmisorRazonSocial, COUNT(*) AS Recibos, SUM(C.TotalPercepciones) AS TotalPercepciones, SUM(C.TotalDeducciones) AS TotalDeducciones, " &
                         "SUM(C.TotalOtrosPagos) AS TotalOtrosPagos, SUM(R.Total) AS Total FROM " & Recibos & "WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND R.Cancelado = 0 " &
                         "GROUP BY R.EmisorRFC, R.EmisorRazonSocial ORDER BY R.EmisorRFC", Anio, Mes)
        End Function

        ''' <summary>The stamped receipts of a month, one line each.</summary>
        Public Function GetResumeDETTimbrado(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Query("SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, R.FechaTimbrado, R.Total FROM " & Recibos &
                         "WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND R.Cancelado = 0 ORDER BY R.EmisorRFC, C.NumEmpleado", Anio, Mes)
        End Function

        ''' <summary>The receipts of worker NumEmpleado in a month with concept CveConcepto of type TipoConcepto.</summary>
        Public Function GetNominaPorEmpleado(ByVal Anio As Integer, ByVal Mes As Integer, ByVal NumEmpleado As String, ByVal TipoConcepto As String, ByVal CveConcepto As String) As DataTable
            Return Query("SELECT C.NumEmpleado, R.Nombre, C.FechaPago, R.UUID, X.TipoSAT, X.Clave, X.Concepto, X.Importe FROM " & Recibos &
                         "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND C.NumEmpleado = @p2 " &
                         "AND X.TipoConcepto = @p3 AND X.Clave = @p4 ORDER BY C.FechaPago", Anio, Mes, NumEmpleado, TipoConcepto, CveConcepto)
        End Function

        ''' <summary>The XML of worker NumEmpleado's receipts of Anio, or of the receipt UUID where given.</summary>
        Public Function getXMLPorEmpleado(ByVal NumEmpleado As String, ByVal Anio As Integer, ByVal UUID As String) As DataTable
            Return Query("SELECT R.UUID, C.FechaPago, X.XmlSat FROM " & Recibos & "INNER JOIN NominaXml_INV X ON X.IdReciboNomina = R.NUM_DOC " &
                         "WHERE C.NumEmpleado = @p0 AND YEAR(C.FechaPago) = @p1 AND (@p2 = '' OR R.UUID = @p2) ORDER BY C.FechaPago", NumEmpleado, Anio, If(UUID, String.Empty))
        End Function

        ''' <summary>
        ''' The payroll of a month per concept, or its totals alone when SoloTotales is 1; travel
        ''' expenses (perception type 050) only with ConViaticos.
        ''' </summary>
        Public Function getTotNom(ByVal Mes As Integer, ByVal Anio As Integer, ByVal SoloTotales As Integer, ByVal ConViaticos As Boolean) As DataTable
            Dim filter As String = "WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND R.Cancelado = 0 AND (@p2 = 1 OR NOT (X.TipoConcepto = '01' AND X.TipoSAT = '050')) "
            If SoloTotales = 1 Then
                Return Query("SELECT X.TipoConcepto, SUM(X.Importe) AS Importe FROM " & Recibos & "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC " & filter &
                             "GROUP BY X.TipoConcepto ORDER BY X.TipoConcepto", Anio, Mes, If(ConViaticos, 1, 0))
            End If
            Return Query("SELECT X.TipoConcepto, X.TipoSAT, X.Clave, X.Concepto, SUM(X.Importe) AS Importe FROM " & Recibos & "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC " & filter &
                         "GROUP BY X.TipoConcepto, X.TipoSAT, X.Clave, X.Concepto ORDER BY X.TipoConcepto, X.Clave", Anio, Mes, If(ConViaticos, 1, 0))
        End Function

        ''' <summary>The income tax withheld (deduction type 002) per worker in a month.</summary>
        Public Function getISREmpleados(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
            Return Query("SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, SUM(X.Importe) AS ISR FROM " & Recibos & "INNER JOIN " & Conceptos & " X ON X.IdComplementoNomina = C.NUM_DOC " &
                         "WHERE YEAR(C.FechaPago) = @p0 AND MONTH(C.FechaPago) = @p1 AND R.Cancelado = 0 AND X.TipoConcepto = '02' AND X.TipoSAT = '002' " &
                         "GROUP BY C.NumEmpleado, R.ReceptorRFC, R.Nombre ORDER BY C.NumEmpleado", Anio, Mes)
        End Function
    End Class
End Namespace
