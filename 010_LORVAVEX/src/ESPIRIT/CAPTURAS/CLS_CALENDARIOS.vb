Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The payroll calendars of a company's payroll type (dbENC46/dbDET46, the flags of each period in
''' dbENC45): the periods of a year, one period's changes, the calendar generated from a date range,
''' and the federal entities with their payroll tax (NC500010, which reuses tipo_nomina, NAPP and
''' PeriodoActual for the entity's key, abbreviation and name).
''' </summary>
Public Class CLS_CALENDARIOS

    ''' <summary>The months by name, as the calendar screens list them (the procedures keep their number in dbENC45).</summary>
    Private Shared ReadOnly Meses() As String = {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

    Public Property tipo_nomina As String
    Public Property NAPP As String
    Public Property FechaInicial As Date
    Public Property FechaFinal As Date
    Public Property Fecha_Pago As Date
    Public Property PeriodoActual As String
    Public Property PeriodosMes As Integer
    Public Property Dias As Integer
    Public Property CERRADO As String
    Public Property MES_INICIA As String
    Public Property MES_FINAL As String
    Public Property AÑO_INICIO As String
    Public Property AÑO_FINAL As String
    Public Property BIMESTRE_INICIAL As String
    Public Property BIMESTRE_FINAL As String
    Public Property ESPECIAL_1 As String
    Public Property ESPECIAL_2 As String
    Public Property MES_ACUMULACION As String
    Public Property MES_CONTABLE As String
    Public Property Incluye_Bajas As String
    Public Property CorteInicial As Date
    Public Property CorteFinal As Date
    Public Property ejercicio As Integer
    Public Property CveEmpresa As String
    Public Property IsBisiesto As String
    Public Property Dias_Bim As Integer
    Public Property Incluye_Ingresos As String
    Public Property Cerrar_Omitir As String
    Public Property RefPeriodo As String
    Public Property RefInvert As String
    Public Property usuario As String
    Public Property Categoria As String
    ''' <summary>Weekly payrolls: each period ends on the seventh day (a week of Dias + 1 days).</summary>
    Public Property AplicaSepD As Boolean
    ''' <summary>Monthly payrolls: each period is the calendar month, with its natural days.</summary>
    Public Property AplicaMesN As Boolean
    Public Property Impuesto As String

    ''' <summary>The calendar that GenerarCalendariosNomina built, kept for InsertCalendariosNomina.</summary>
    Private dtGenerado As DataTable

    ''' <summary>The federal entities (CLAVE_ENTIDAD, ABREVIACION, NOMBRE, IMPUESTO).</summary>
    Public Function GetEntidad() As DataTable
        Return Ejecuta("sp_CLS_CALENDARIOS_GetEntidad_")
    End Function

    ''' <summary>Changes the payroll tax (Impuesto) of the entity tipo_nomina.</summary>
    Public Sub UpdateEntidad()
        Ejecuta("sp_CLS_CALENDARIOS_UpdateEntidad_", New SqlParameter("@CLAVE_ENTIDAD", tipo_nomina), New SqlParameter("@IMPUESTO", Val(Impuesto)))
    End Sub

    ''' <summary>Adds the entity tipo_nomina, its abbreviation (NAPP), name (PeriodoActual) and payroll tax.</summary>
    Public Sub InsertEntidad()
        Ejecuta("sp_CLS_CALENDARIOS_InsertEntidad_", New SqlParameter("@CLAVE_ENTIDAD", tipo_nomina), New SqlParameter("@ABREVIACION", NAPP),
                New SqlParameter("@NOMBRE", PeriodoActual), New SqlParameter("@IMPUESTO", Val(Impuesto)))
    End Sub

    ''' <summary>The years that the payroll type's calendar covers (ejercicio), the current one when it has none.</summary>
    Public Function GetAniosFrecuenciasPagoByEmpresa(ByVal Empresa As String, ByVal TipoNomina As String) As DataTable
        Return Ejecuta("sp_CLS_CALENDARIOS_GetAniosFrecuenciasPagoByEmpresa_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                       New SqlParameter("@EJERCICIO", Date.Today.Year))
    End Function

    ''' <summary>The periods of the payroll type in the year, as NC470010 lists them (vwCALENDARIOS).</summary>
    Public Function GetCalendariosNomina(ByVal TipoNomina As String, ByVal Ejercicio As String, ByVal Empresa As String) As DataTable
        Return Ejecuta("sp_CLS_CALENDARIOS_GetCalendariosNomina_", New SqlParameter("@TIPO_NOMINA", TipoNomina), New SqlParameter("@EJERCICIO", Val(Ejercicio)),
                       New SqlParameter("@CLAVE_EMPRESA", Empresa))
    End Function

    ''' <summary>Keeps the changes of the period NAPP of the payroll type: dates, sequence, flags, months and references.</summary>
    Public Sub UpdateCalendariosNomina()
        Ejecuta("sp_CLS_CALENDARIOS_UpdateCalendariosNomina_", New SqlParameter("@CLAVE_EMPRESA", CveEmpresa), New SqlParameter("@TIPO_NOMINA", tipo_nomina),
                New SqlParameter("@NAPP", NAPP), New SqlParameter("@FECHA_INICIAL", FechaInicial), New SqlParameter("@FECHA_FINAL", FechaFinal),
                New SqlParameter("@FECHA_PAGO", Fecha_Pago), New SqlParameter("@SECUENCIA", Val(PeriodoActual)), New SqlParameter("@SECUENCIAS_MES", PeriodosMes),
                New SqlParameter("@DIAS", Dias), New SqlParameter("@CERRADO", CERRADO), New SqlParameter("@MES_INICIA", MES_INICIA), New SqlParameter("@MES_FINAL", MES_FINAL),
                New SqlParameter("@ANIO_INICIO", AÑO_INICIO), New SqlParameter("@ANIO_FINAL", AÑO_FINAL), New SqlParameter("@BIMESTRE_INICIAL", BIMESTRE_INICIAL),
                New SqlParameter("@BIMESTRE_FINAL", BIMESTRE_FINAL), New SqlParameter("@ESPECIAL_1", ESPECIAL_1), New SqlParameter("@ESPECIAL_2", ESPECIAL_2),
                New SqlParameter("@MES_ACUMULACION", MES_ACUMULACION), New SqlParameter("@MES_CONTABLE", MES_CONTABLE),
                New SqlParameter("@INCLUYE_BAJAS", Incluye_Bajas), New SqlParameter("@CORTE_INICIAL", CorteInicial), New SqlParameter("@CORTE_FINAL", CorteFinal),
                New SqlParameter("@EJERCICIO", ejercicio), New SqlParameter("@INCLUYE_INGRESOS", Incluye_Ingresos), New SqlParameter("@CERRADO_OMITIR", Cerrar_Omitir),
                New SqlParameter("@REF_PERIODO", RefPeriodo), New SqlParameter("@REF_INVERT", RefInvert), New SqlParameter("@USUARIO", usuario))
    End Sub

    ''' <summary>
    ''' Builds the periods of tipo_nomina from FechaInicial to FechaFinal, keyed year and number
    ''' (202401…): a week, ten days or two weeks by Categoria, QUINCENAL the 1st to the 15th and the
    ''' 16th to the month's end, MENSUAL the calendar month, else Dias days. The days paid are Dias,
    ''' with the seventh day for a week when AplicaSepD, the month's natural days when AplicaMesN.
    ''' Each has its month, its sequence in the month and the month's count, and whether it ends the
    ''' month. The table is kept for InsertCalendariosNomina.
    ''' </summary>
    Public Function GenerarCalendariosNomina() As DataTable
        Dim dt As New DataTable
        For Each c As String In {"TIPO_NOMINA", "DESCRIPCION", "AÑO_NOMINA", "FI_PERIODOACTUAL", "FF_PERIODOACTUAL", "MES_NOM", "CVE_PERIODOACTUAL", "SECUENCIA",
                                 "TOTAL_P_MES", "FIN_PERIODO", "DIAS_PERIODO", "PROCESADO", "tipo_periodo", "ESPECIAL_1", "ESPECIAL_2"}
            dt.Columns.Add(c, If(c.StartsWith("FI_") OrElse c.StartsWith("FF_"), GetType(Date), GetType(String)))
        Next

        Dim inicio As Date = FechaInicial.Date
        Dim numero As Integer = 1
        ' A caller that names no kind of period (NC450010) generates ordinary payroll periods, NC450011's first kind.
        Dim Especial1 As String = If(ESPECIAL_1, "NO"), Especial2 As String = If(ESPECIAL_2, "NO")
        Do While inicio <= FechaFinal.Date
            Dim finMes As Date = New Date(inicio.Year, inicio.Month, 1).AddMonths(1).AddDays(-1)
            Dim fin As Date, diasPago As Integer = Dias
            Select Case Categoria
                Case "SEMANAL" : fin = inicio.AddDays(6) : diasPago = Dias + If(AplicaSepD, 1, 0)
                Case "DECENAL" : fin = inicio.AddDays(9)
                Case "CATORCENAL" : fin = inicio.AddDays(13)
                Case "QUINCENAL" : fin = If(inicio.Day < 16, New Date(inicio.Year, inicio.Month, 15), finMes)
                Case "MENSUAL" : fin = finMes : diasPago = If(AplicaMesN, finMes.Day, Dias)
                Case Else : fin = inicio.AddDays(Math.Max(Dias, 1) - 1)
            End Select
            If fin > FechaFinal.Date Then fin = FechaFinal.Date
            dt.Rows.Add(tipo_nomina, Categoria, ejercicio, inicio, fin, Meses(fin.Month - 1), ejercicio.ToString & numero.ToString("00"), 0, 0, "NO",
                        diasPago, "NO", TipoPeriodo(Especial1, Especial2), Especial1, Especial2)
            inicio = fin.AddDays(1)
            numero += 1
        Loop
        For Each r As DataRow In dt.Rows
            Dim delMes() As DataRow = dt.Select("MES_NOM = '" & CStr(r("MES_NOM")) & "'", "FI_PERIODOACTUAL")
            r("TOTAL_P_MES") = delMes.Length
            r("SECUENCIA") = Array.IndexOf(delMes, r) + 1
            r("FIN_PERIODO") = If(r("SECUENCIA") = delMes.Length, "SI", "NO")
        Next
        dtGenerado = dt
        Return dt
    End Function

    ''' <summary>
    ''' Adds the periods that GenerarCalendariosNomina built to the payroll type of CveEmpresa, each
    ''' open, its cuts its own dates, starting and ending its month, bimester and year as its place says.
    ''' </summary>
    Public Sub InsertCalendariosNomina()
        Dim ultimo As Integer = dtGenerado.Rows.Count - 1
        For i As Integer = 0 To ultimo
            Dim r As DataRow = dtGenerado.Rows(i)
            Dim fi As Date = CDate(r("FI_PERIODOACTUAL")), ff As Date = CDate(r("FF_PERIODOACTUAL"))
            Dim iniciaMes As Boolean = CInt(r("SECUENCIA")) = 1, terminaMes As Boolean = CStr(r("FIN_PERIODO")) = "SI"
            Dim siNo = Function(b As Boolean) If(b, "SI", "NO")
            Ejecuta("sp_CAP_InsertPeriodoUnico_", New SqlParameter("@TipoNomina", tipo_nomina), New SqlParameter("@NAPP", CStr(r("CVE_PERIODOACTUAL"))),
                    New SqlParameter("@FechaInicial", fi), New SqlParameter("@FechaFinal", ff), New SqlParameter("@PeriodoActual", CInt(r("SECUENCIA"))),
                    New SqlParameter("@PeriodosMes", CInt(r("TOTAL_P_MES"))), New SqlParameter("@DiasporPeriodo", CInt(r("DIAS_PERIODO"))), New SqlParameter("@Cerrado", "ABIERTO"),
                    New SqlParameter("@MesInicia", siNo(iniciaMes)), New SqlParameter("@MesFinal", siNo(terminaMes)),
                    New SqlParameter("@AñoInicia", siNo(i = 0)), New SqlParameter("@AñoFinal", siNo(i = ultimo)),
                    New SqlParameter("@BimestreInicia", siNo(iniciaMes AndAlso ff.Month Mod 2 = 1)), New SqlParameter("@BimestreFinal", siNo(terminaMes AndAlso ff.Month Mod 2 = 0)),
                    New SqlParameter("@Especial1", CStr(r("ESPECIAL_1"))), New SqlParameter("@Especial2", CStr(r("ESPECIAL_2"))), New SqlParameter("@MesAcumula", CStr(r("MES_NOM"))),
                    New SqlParameter("@FechaCorteInicial", fi), New SqlParameter("@FechaCorteFinal", ff), New SqlParameter("@EJERCICIO", ejercicio),
                    New SqlParameter("@USUARIO", usuario), New SqlParameter("@CVEEMPRESA", CveEmpresa), New SqlParameter("@MES_CONTABLE", CStr(r("MES_NOM"))),
                    New SqlParameter("@INCLUYE_BAJAS", "NO"), New SqlParameter("@INCLUYE_INGRESOS", "NO"), New SqlParameter("@CERRADO_OMITIR", "NO"),
                    New SqlParameter("@FECHA_PAGO", ff), New SqlParameter("@REFPERIODO", ""), New SqlParameter("@REFINVERT", ""))
        Next
    End Sub

    ''' <summary>CERRADOS: how many periods of the payroll type in the month of the period (its year) are closed.</summary>
    Public Shared Function PeriodosCerradosMes(ByVal Empresa As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal Ejercicio As String) As DataTable
        Return Ejecuta("sp_CLS_CALENDARIOS_PeriodosCerradosMes_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                       New SqlParameter("@PERIODO", Periodo), New SqlParameter("@EJERCICIO", Val(Ejercicio)))
    End Function

    ''' <summary>CALCULO "SI" when the period holds calculated totals of the payroll type's workers in the company, else "NO".</summary>
    Public Shared Function ValidaCalculoPeriodo(ByVal Empresa As String, ByVal TipoNomina As String, ByVal Periodo As String) As DataTable
        Return Ejecuta("sp_CLS_CALENDARIOS_ValidaCalculoPeriodo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                       New SqlParameter("@PERIODO", Periodo))
    End Function

    ''' <summary>Deletes the period's calculation for the payroll type's workers: the calculated lines, the totals, the calculated state.</summary>
    Public Shared Sub BorraCalculoPeriodo(ByVal Empresa As String, ByVal TipoNomina As String, ByVal Periodo As String)
        Ejecuta("sp_CLS_CALENDARIOS_BorraCalculoPeriodo_", New SqlParameter("@CLAVE_EMPRESA", Empresa), New SqlParameter("@TIPO_NOMINA", TipoNomina),
                New SqlParameter("@PERIODO", Periodo))
    End Sub

    ''' <summary>The kind of period that the two ESPECIAL flags stand for, as NC470010 pairs them.</summary>
    Private Shared Function TipoPeriodo(ByVal Especial1 As String, ByVal Especial2 As String) As String
        Select Case Especial1 & Especial2
            Case "NONO" : Return "NOMINA"
            Case "SISI" : Return "PTU"
            Case "SINO" : Return "AGUINALDO"
            Case "NOSI" : Return "FONDO AHORRO"
            Case "CNCN" : Return "CANCELADO"
            Case "ESES" : Return "ESPECIAL"
            Case "RMRM" : Return "REMANENTE"
            Case "ININ" : Return "INVERT"
            Case "CTCT" : Return "CONTINGENCIA"
            Case "E2E2" : Return "ESPECIAL 2"
        End Select
        Return ""
    End Function

    Private Shared Function Ejecuta(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class
End Namespace
