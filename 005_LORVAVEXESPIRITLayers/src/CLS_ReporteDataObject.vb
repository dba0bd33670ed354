' Reads report data from SQL tables into DataTables through the inherited ExecuteDatatable, which
' takes the command text, an array of parameter names and an array of values matched by position.
' Each query takes its single filter from the Filtro property of the CLS_ReporteInfo passed in, so
' the caller must set Filtro to the kind of value that query expects.
Imports System.Data.SqlClient
Imports System.Data
Imports Procnasa
Imports Procnasa.Tools


Public Class CLS_ReporteDataObject
    Inherits CLS_BaseDataLayer


    Public Sub New()
    End Sub

    Public Function Demo() As DataTable

        Return ExecuteDatatable("", Nothing, Nothing)
    End Function

    Public Function GetAcumuladosMensuales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable

        ' Filtro is bound as the year here; the monthly, bimonthly and annual methods differ only
        ' in the table they read, so all three expect the same kind of Filtro value.
        Dim cmdTextAcumuladosM As String = "select * from dbTRABACUM_M where (anio=@anio)"
        Dim Parametros() As String = {"@anio"}
        Dim value() As Object = {ReporteInfo.Filtro}
        Return ExecuteDatatable(cmdTextAcumuladosM, Parametros, value)

    End Function
    Public Function GetAcumuladosBimestrales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable

        Dim cmdTextAcumuladosB As String = "select * from dbTRABACUM_B where (anio=@anio)"
        Dim Parametros() As String = {"@anio"}
        Dim value() As Object = {ReporteInfo.Filtro}
        Return ExecuteDatatable(cmdTextAcumuladosB, Parametros, value)

    End Function
    Public Function GetAcumuladosAnuales(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable

        Dim cmdTextAcumuladosA As String = "select * from dbTRABACUM_A where (anio=@anio)"
        Dim Parametros() As String = {"@anio"}
        Dim value() As Object = {ReporteInfo.Filtro}
        Return ExecuteDatatable(cmdTextAcumuladosA, Parametros, value)

    End Function
    Public Function GetNominaActual(ByVal ReporteInfo As CLS_ReporteInfo) As DataTable

        ' The inner join keeps only payroll rows whose CLAVE_TRABAJADOR matches a cve107 in
        ' dbENC77, so rows for unknown workers are dropped; here Filtro is bound as the period
        ' key, not a year.
        Dim cmdTextNom As String = "select nom.ID as ID,kdx.cve107 as CLAVE_TRABAJADOR,kdx.txt91 as paterno,kdx.txt92 as materno,kdx.txt93 as nombre,nom.CLAVE_CONCEPTO,nom.CLAVE_PERIODO,nom.cap1,nom.cap2,nom.cap3,nom.total,nom.exento,nom.saldo from dbTRABNOMI_ACT nom inner join dbENC77 kdx on nom.CLAVE_TRABAJADOR=kdx.cve107 where (CLAVE_PERIODO=@CLAVE_PERIODO)"
        Dim Parametros() As String = {"@CLAVE_PERIODO"}
        Dim value() As Object = {ReporteInfo.Filtro}
        Return ExecuteDatatable(cmdTextNom, Parametros, value)

    End Function
End Class
