' Runs a payroll calculation for one period, either for the workers listed in a DataTable
' (CalculoIndividual) or for every worker matching company, branch and payroll filters
' (CalculoGeneral). Both paths follow the same order. They load temporaries with EmpCalc, apply
' Sunday premiums on "NOMINA" periods, prepare the calculation tables, initialize totals, and
' build a CLS_COLLECTION_TRABAJADORES. They then send that collection to the routine that matches
' Periodo.Tipo_Periodo and finish by rebuilding the period summary. Any exception is shown in a
' MessageBox, and the function then returns the Integer default of 0.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.IO.File
Imports LORVAVEX.ESPIRIT
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO
    ''' <summary>
    ''' A private constructor keeps the class from being instantiated outside itself, so its members
    ''' are reached through Shared calls.
    ''' </summary>
    Private Sub New()
    End Sub
    ' Generales


    Public Shared Function CalculoIndividual(ByVal dtTrabajadores As DataTable, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal Usuario As String, ByVal CveEmpresa As String) As Integer
        ' Computes only the workers in dtTrabajadores, each identified by its CLAVE_TRABAJADOR
        ' column. The result is whatever the selected period routine returns.
        Try

            Dim Result As Integer
            ' TotalResult stays 0 when Tipo_Periodo matches none of the eight types tested below.
            Dim TotalResult As Integer
            Dim Trabajador As CLS_TRABAJADORc
            Dim TempCollection As CLS_COLLECTION_TRABAJADORES

            'Cargando Temporales y DAtos Principales de E/S
            CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, "", 0)

            ' Declarandolas variables a utilizar
            Dim CveTrabajador As String
            ' On "NOMINA" periods this pass applies Sunday premiums to every listed worker before
            ' the calculation tables are set up, whatever the worker's parameters say.
            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                For Each Row As DataRow In dtTrabajadores.Rows
                    CveTrabajador = Row.Item("CLAVE_TRABAJADOR")
                    CalculoPrimasDominicalesIndividual_(CveTrabajador)
                Next
            End If

            ' Empty filters and "NO" for SoloCambios are passed here, unlike CalculoGeneral, which
            ' forwards its caller's filters.
            SetTablasCalculoGeneral("", "", "", lProceso, Usuario.Trim, CveEmpresa.Trim, "NO", Periodo)

            TempCollection = New CLS_COLLECTION_TRABAJADORES
            pBar.Value = 0
            ' Each row calls PerformStep once, so the bar fills as rows are processed; DoEvents
            ' lets the form repaint during the loop.
            pBar.Maximum = dtTrabajadores.Rows.Count
            Application.DoEvents()

            For Each Row As DataRow In dtTrabajadores.Rows
                CveTrabajador = Row.Item("CLAVE_TRABAJADOR")
                ' Loads this worker's parameters into the shared gPARAMS02 object, which must
                ' happen before PrimaDominicalAutomatica is read below.
                gPARAMS02.LoadParametrosByTrabajador(CveTrabajador, CveEmpresa.Trim)
                Call InicializaTotalesNominaIndividual(CveTrabajador.Trim, CveEmpresa.Trim)

                If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                    ' A second Sunday premium pass runs only when the worker's loaded parameters
                    ' enable the automatic premium.
                    If gPARAMS02.PrimaDominicalAutomatica Then
                        CalculoPrimasDominicalesIndividual_(CveTrabajador)
                    End If
                End If

                Trabajador = CLS_TRABAJADORc.GetTrabajadorToCalculo(CveTrabajador, CveEmpresa.Trim, Periodo)
                ' Workers for whom GetTrabajadorToCalculo returns Nothing are left out, so the
                ' collection can hold fewer entries than dtTrabajadores has rows.
                If Not Trabajador Is Nothing Then TempCollection.Add(Trabajador)
                pBar.PerformStep()
                Application.DoEvents()
            Next

            ' The comparisons are exact, case-sensitive matches against the trimmed text.
            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                TotalResult = CalculoNomina(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "AGUINALDO" Then
                TotalResult = CalculoAguinaldo(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                TotalResult = CalculoFondoAhorro(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "PTU" Then
                TotalResult = CalculoPTU(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL" Then
                TotalResult = CalculoPeriodoEspecial(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "REMANENTE" Then
                TotalResult = CalculoRemanente(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "CONTINGENCIA" Then
                TotalResult = CalculoContingencia(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL 2" Then
                TotalResult = CalculoEspecial2(TempCollection, Periodo, lProceso, pBar, CveEmpresa.Trim)
            End If

            '3
            CreaResumenGeneralByPeriodo(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim)

            ' The summary is rebuilt after every run, including when no period type matched.
            Return TotalResult

        Catch ex As Exception
            ' Control falls out of the Try, so the caller receives 0 after the message.
            MessageBox.Show("CLS_CALCULO.CalculoIndividual : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes every worker chosen by the filters. SoloCambios is trimmed and passed on to table
    ''' setup and total initialization.
    ''' </summary>
    Public Shared Function CalculoGeneral(ByVal Periodo As CLS_PERIODO, ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String, ByVal lblEstatus As Label, ByVal pbarCal As ProgressBar, ByVal Usuario As String, ByVal CveEmpresa As String, ByVal SoloCambios As String) As Integer

        Try

            Dim Result As Integer
            Dim TotalResult As Integer

            'Cargando Temporales y DAtos Principales de E/S
            CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, "", 0)
            ' Sunday premiums are applied as one batch for the payroll type, not worker by worker.
            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                '2
                Call CalculoPrimasDominicales3_(Periodo.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim)
            End If
            SetTablasCalculoGeneral(FiltroEmpresa, FiltroSucursal, FiltroNomina, lblEstatus, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim, Periodo)
            ' Totals are initialized for the whole filtered group at once, so no per-worker
            ' parameter load occurs here.
            Call InicializaTotalesNominaGeneral(FiltroEmpresa, FiltroSucursal, FiltroNomina, Periodo.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim)

            Dim TempCollection As CLS_COLLECTION_TRABAJADORES
            ' GetTrabajadoresToCalculo receives the label and progress bar, which reuses them to
            ' report progress while the collection is built.
            TempCollection = CLS_TRABAJADORc.GetTrabajadoresToCalculo(lblEstatus, pbarCal, CveEmpresa.Trim, Periodo)

            ' The same eight-way dispatch as CalculoIndividual; an unmatched type leaves
            ' TotalResult at 0.
            If Periodo.Tipo_Periodo.Trim = "NOMINA" Then
                TotalResult = CalculoNomina(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "AGUINALDO" Then
                TotalResult = CalculoAguinaldo(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                TotalResult = CalculoFondoAhorro(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "PTU" Then
                TotalResult = CalculoPTU(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL" Then
                TotalResult = CalculoPeriodoEspecial(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "REMANENTE" Then
                TotalResult = CalculoRemanente(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "CONTINGENCIA" Then
                TotalResult = CalculoContingencia(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            ElseIf Periodo.Tipo_Periodo.Trim = "ESPECIAL 2" Then
                TotalResult = CalculoEspecial2(TempCollection, Periodo, lblEstatus, pbarCal, CveEmpresa.Trim)
            End If

            '3
            CreaResumenGeneralByPeriodo(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim)

            Return TotalResult

        Catch ex As Exception
            ' After the message the function returns 0.
            MessageBox.Show("CLS_CALCULO.CalculoGeneral : " & ex.Message)
        End Try

    End Function


End Class
End Namespace
