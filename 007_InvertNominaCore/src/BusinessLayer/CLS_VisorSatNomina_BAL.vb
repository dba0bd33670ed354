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

        ''' <summary>
        ''' Calcular Visor SAT (AAK): the company's (RFC) results of the year under the viewer's rules
        ''' (GetConceptos); the totals of the rules they name (4 the perceptions, 7 the exempt ones, 8 the
        ''' deductions), a row a rule with its months and year, take the place of the year's payroll side
        ''' of the viewer (DetalleVisorNomina), which the general report (AAL, GetData) sets beside the SAT's.
        ''' </summary>
        Public Function CalculaVisor(ByVal RFC As String, ByVal Periodo As Integer) As DataSet
            Dim dal As New DataLayer.CLS_VisorSatNomina_DAL
            Dim totales As DataSet = CType(dal.GetConceptos(RFC, Periodo), DataSet)
            Dim reglas As DataTable = dal.GetConceptosCat(Periodo)
            Dim book As New CLS_StructureBook_BAL(DataLayer.CLS_VisorSatNomina_DAL.BooKNameNomina, 1)
            For Each regla In {Tuple.Create(0, 4, {"ImporteExento", "ImporteGravado"}), Tuple.Create(3, 7, {"ImporteExento"}), Tuple.Create(4, 8, {"Importe"})}
                Dim tabla As DataTable = totales.Tables(regla.Item1)
                Dim row As DataRow = book.Data.NewRow()
                row("RFC") = RFC
                row("Periodo") = Periodo
                row("Clave") = regla.Item2
                row("Concepto") = reglas.Select("Clave = " & regla.Item2).Select(Function(r) r("Concepto")).FirstOrDefault()
                For mes As Integer = 1 To 12
                    row(CultureInfo.GetCultureInfo("es-MX").DateTimeFormat.GetMonthName(mes)) = regla.Item3.Sum(Function(c) Suma(tabla, c, "FechaPago = " & mes))
                Next
                row("Total") = regla.Item3.Sum(Function(c) Suma(tabla, c, ""))
                book.AddRow(row)
            Next
            DataLayer.CLS_Consulta.Execute("DELETE FROM DetalleVisorNomina WHERE RFC = @p0 AND Periodo = @p1", RFC, Periodo)
            book.InsertBook(New List(Of CLS_StructureBook_BAL) From {book})
            Return totales
        End Function

        Private Shared Function Suma(ByVal Tabla As DataTable, ByVal Columna As String, ByVal Filtro As String) As Decimal
            Dim valor As Object = Tabla.Compute($"SUM({Columna})", Filtro)
            Return If(IsDBNull(valor), 0D, Convert.ToDecimal(valor))
        End Function
    End Class
End Namespace
