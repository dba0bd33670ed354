Imports System.Globalization

Namespace BusinessLayer
    ''' <summary>
    ''' The SAT payroll viewer's queries, run on a screen's worker thread: they report INIT, then
    ''' LOADDATA with the result in Obj, then FINISHED; ERROR with the message when a query fails.
    ''' </summary>
    Public Class CLS_VisorSatNomina_BAL
        ''' <summary>
        ''' The company's (RFC) payroll of the year by month: the amount paid (TotalNomina), its
        ''' exempt part (TotalExento) and the ISR withheld (SAT deduction 002, TotalISR), with the
        ''' month's SAT concepts (DetalleMes) as its detail rows (relation Detalle on IdMes).
        ''' </summary>
        Public Sub GetTotalNominaMesual(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal Ejercicio As Integer)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT"})
                Dim detalle As DataTable = New DataLayer.CLS_VisorSatNomina_DAL().DetalleMes(RFC, Ejercicio)
                detalle.Columns("ClaveSat").ColumnName = "TipoPercepcion"
                Dim meses As New DataTable("Meses")
                meses.Columns.Add("Mes", GetType(String))
                meses.Columns.Add("TotalNomina", GetType(Decimal))
                meses.Columns.Add("TotalExento", GetType(Decimal))
                meses.Columns.Add("TotalISR", GetType(Decimal))
                meses.Columns.Add("IdMes", GetType(Integer))
                For mes As Integer = 1 To 12
                    If detalle.Select("IdMes = " & mes).Length = 0 Then Continue For
                    meses.Rows.Add(CultureInfo.GetCultureInfo("es-MX").DateTimeFormat.GetMonthName(mes),
                                   Suma(detalle, "IMPORTE", "IdMes = " & mes & " AND Tipo = 'P'"),
                                   Suma(detalle, "ImporteExento", "IdMes = " & mes & " AND Tipo = 'P'"),
                                   Suma(detalle, "IMPORTE", "IdMes = " & mes & " AND Tipo = 'D' AND TipoPercepcion = '002'"),
                                   mes)
                Next
                Dim ds As New DataSet
                ds.Tables.Add(meses)
                ds.Tables.Add(detalle)
                ds.Relations.Add("Detalle", meses.Columns("IdMes"), detalle.Columns("IdMes"), False)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .Obj = meses})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = $"GetTotalNominaMesual: {ex.Message}"})
            End Try
        End Sub

        Private Shared Function Suma(ByVal Tabla As DataTable, ByVal Columna As String, ByVal Filtro As String) As Decimal
            Dim valor As Object = Tabla.Compute($"SUM({Columna})", Filtro)
            Return If(IsDBNull(valor), 0D, Convert.ToDecimal(valor))
        End Function
    End Class
End Namespace
