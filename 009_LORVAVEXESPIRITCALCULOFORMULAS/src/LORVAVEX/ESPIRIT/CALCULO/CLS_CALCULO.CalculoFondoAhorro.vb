' Runs the savings-fund calculation for a set of workers in one payroll period and shows progress
' on a label and progress bar while it runs. For each worker, the method runs a per-worker step,
' loads that worker's concepts and balances, and reloads the shared gPARAMS02 parameters for the
' worker and the period's year. It uses the form key from those parameters to pick a formula
' object, and that object does the calculation. The concepts are then written back and the
' per-worker collections are emptied. When every worker is done, the payroll tables are backed up.
' An unknown form key or any exception stops the whole run, so the backup step is then skipped.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Xml.XPath
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Namespace Global.LORVAVEX.ESPIRIT.CALCULO


    Partial Public Class CLS_CALCULO

        ''' <summary>
        ''' The caller supplies the label and progress bar, and this method updates both directly
        ''' from its loop. Application.DoEvents lets the window repaint while the work runs.
        ''' CveEmpresa and the period's payroll type are trimmed and passed to every write, so all
        ''' calls in one run go to the same company and payroll type. The method does not assign its
        ''' own return value.
        ''' </summary>
        Public Shared Function CalculoFondoAhorro(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String)
            ' One handler covers the whole run. An exception from any worker ends the loop at that
            ' worker, and the backup and report-status steps below are skipped. Workers processed
            ' before that point keep whatever their Update call already wrote.
            Try

                Dim xTrabajador As CLS_TRABAJADORc
                Dim xPeriodo As CLS_PERIODO = Periodo
                Dim xConceptos As CLS_COLLECTION_CONCEPTOS
                ' xTE and xConceptosCalculados are never loaded in this method. They are passed to
                ' the formula as they stand, and afterwards they are cleared only when they are
                ' not Nothing.
                Dim xTE As CLS_TIEMPoEXTRA_COLLECTION
                Dim xConceptosCalculados As CLS_COLLECTION_CONCEPTOS
                Dim xSaldos As CLS_SALDOS_COLLECTION
                Dim xTrbs As CLS_COLLECTION_TRABAJADORES = Trabajadores

                ' The bar's maximum is the number of workers, and each loop pass advances it once
                ' with PerformStep. The bar's Step property decides how far each call moves it.
                pBar.Value = 0
                pBar.Maximum = xTrbs.Count

                ' DoEvents here and inside the loop lets the label and bar repaint between
                ' workers, because the calculation runs on the UI thread.
                Application.DoEvents()

                For Each xTrabajador In xTrbs

                    ' The status text shows the trimmed key of the worker being processed. For
                    ' example, a key of " 00123 " is shown as "Realizando cálculo (00123)".
                    lProceso.Text = "Realizando cálculo (" & xTrabajador.Clave.Trim & ")"
                    pBar.PerformStep()
                    Application.DoEvents()

                    ' EmpCalc runs for every worker before its concepts and balances are read
                    ' below, whatever the worker's CalcularNomina flag says. It is keyed by
                    ' company, payroll type, period key and worker key, all trimmed.
                    CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, xTrabajador.Clave.Trim, 1)

                    ' Concepts and balances are fetched fresh for each worker with the untrimmed
                    ' key. Because xConceptos is reassigned on every pass, the later Clear on it
                    ' needs no Nothing check.
                    xConceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(xTrabajador.Clave)
                    xSaldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(xTrabajador.Clave)

                    ' gPARAMS02 is shared global state, and this call replaces its contents for
                    ' each worker and the period's year. The formula chosen below can therefore
                    ' differ from one worker to the next in the same run.
                    gPARAMS02.LoadParametrosByTrabajadorByEjercicio(xTrabajador.Clave.Trim, xPeriodo.Ejercicio)
                    Dim ObjFormula As Object
                    ' The form key is upper-cased and trimmed before matching, so case and
                    ' surrounding spaces in the stored value do not matter. For example, " gfx_cv
                    ' " becomes "GFX_CV" and selects CLS_FLAMENCO_CV. Keys are matched exactly
                    ' after that, so "REEF" and "REEF28" are separate cases. A key and its class
                    ' name don't always share a name, as "GFX" shows.
                    Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                        Case "TALVITIA"
                            ObjFormula = New FORMULAS.CLS_TALVITIA()
                        Case "GFX"
                            ObjFormula = New FORMULAS.CLS_FLAMENCO()
                        Case "GFX_CV"
                            ObjFormula = New FORMULAS.CLS_FLAMENCO_CV()
                        Case "ALLE_CV"
                            ObjFormula = New FORMULAS.CLS_WELDETEC_CV()
                        Case "VELNENEX_CV"
                            ObjFormula = New FORMULAS.CLS_VELNENEX_CV()
                        Case "CVCUN"
                            ObjFormula = New FORMULAS.CLS_WELREVO()
                        Case "PAL"
                            ObjFormula = New FORMULAS.CLS_PALLADIUM()
                        Case "QRMTY"
                            ObjFormula = New FORMULAS.CLS_QRMTY()
                        Case "LORVAVEX"
                            ObjFormula = New FORMULAS.CLS_LORVAVEX()
                        Case "NASAF"
                            ObjFormula = New FORMULAS.CLS_NASAF()
                        Case "BRISAVAN"
                            ObjFormula = New FORMULAS.CLS_BRISAVAN()
                        Case "HYATTRM"
                            ObjFormula = New FORMULAS.CLS_HYATTrm()
                        Case "ALLE"
                            ObjFormula = New FORMULAS.CLS_WELDETEC()
                        Case "ROYAL"
                            ObjFormula = New FORMULAS.CLS_ROYAL()
                        Case "DALVOBEX"
                            ObjFormula = New FORMULAS.CLS_DALVOBEX()
                        Case "VELNENEX"
                            ObjFormula = New FORMULAS.CLS_VELNENEX()
                        Case "MELVIZO"
                            ObjFormula = New FORMULAS.CLS_MELVIZO()
                        Case "LORVEZA"
                            ObjFormula = New FORMULAS.CLS_LORVEZA()
                        Case "LORVADEX"
                            ObjFormula = New FORMULAS.CLS_LORVADEX()
                        Case "GARDAZO"
                            ObjFormula = New FORMULAS.CLS_GARDAZO()
                        Case "DELPHI"
                            ObjFormula = New FORMULAS.CLS_NORBEREX()
                        Case "RALMEDOR"
                            ObjFormula = New FORMULAS.CLS_RALMEDOR()
                        Case "PELDADOR"
                            ObjFormula = New FORMULAS.CLS_PELDADOR()
                        Case "REEF"
                            ObjFormula = New FORMULAS.CLS_REEF()
                        Case "REEF28"
                            ObjFormula = New FORMULAS.CLS_REEF28()
                        Case "SOLVER"
                            ObjFormula = New FORMULAS.CLS_SOLVER()
                        Case "MELRIVAN"
                            ObjFormula = New FORMULAS.CLS_MELRIVAN()
                        Case "WELNOMEX"
                            ObjFormula = New FORMULAS.CLS_WELNOMEX()
                        Case "ZENRANOR"
                            ObjFormula = New FORMULAS.CLS_ZENRANOR()
                        Case "RSA"
                            ObjFormula = New FORMULAS.CLS_RSA()
                        Case "BAHIA"
                            ObjFormula = New FORMULAS.CLS_BAHIA()
                        Case "IXBEFEN"
                            ObjFormula = New FORMULAS.CLS_IXBEFEN()
                        Case "VALMEVEL"
                            ObjFormula = New FORMULAS.CLS_VALMEVEL()
                        Case "WELMEDEX"
                            ObjFormula = New FORMULAS.CLS_WELMEDEX()
                        Case "DRYCLEAN"
                            ObjFormula = New FORMULAS.CLS_DRYCLEAN()
                        Case "VALRERO"
                            ObjFormula = New FORMULAS.CLS_VALRERO()
                        Case "TORVAVEX"
                            ObjFormula = New FORMULAS.CLS_TORVAVEX()
                        Case "JALDETRO"
                            ObjFormula = New FORMULAS.CLS_JALDETRO()
                        Case "TELVEDEX"
                            ObjFormula = New FORMULAS.CLS_TELVEDEX()
                        Case "GARDARIO"
                            ObjFormula = New FORMULAS.CLS_GARDARIO()
                        Case "SYVILIA"
                            ObjFormula = New FORMULAS.CLS_SYVILIA()
                        Case "FENDAZO"
                            ObjFormula = New FORMULAS.CLS_FENDAZO()
                        Case "TELBEREN"
                            ObjFormula = New FORMULAS.CLS_TELBEREN()
                        Case "JALSARA"
                            ObjFormula = New FORMULAS.CLS_JALSARA()
                        Case "TALVIVEL"
                            ObjFormula = New FORMULAS.CLS_TALVIVEL()
                        Case "LORVINOR"
                            ObjFormula = New FORMULAS.CLS_LORVINOR()
                        Case "RESIDENCIAL"
                            ObjFormula = New FORMULAS.CLS_RESIDENCIAL()
                        Case "ALDEVIA"
                            ObjFormula = New FORMULAS.CLS_ALDEVIA()
                        Case "SELTERA"
                            ObjFormula = New FORMULAS.CLS_SELTERA()
                        Case "IXRALIO"
                            ObjFormula = New FORMULAS.CLS_IXRALIO()
                        Case "SOLRADOR"
                            ObjFormula = New FORMULAS.CLS_SOLRADOR()
                        Case "ALMEVEL"
                            ObjFormula = New FORMULAS.CLS_ALMEVEL()
                        Case "CRYSTAL"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL()
                        Case "CRYSTAL_CIS"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CIS()
                        Case "CRYSTAL_CUN"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CUN()
                        Case "CRYSTAL_CUN2"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CUN2()
                        Case "RENBERO"
                            ObjFormula = New FORMULAS.CLS_RENBERO()
                        Case "CRYSTAL_MOS"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_MOS()
                        Case "PELRELIA"
                            ObjFormula = New FORMULAS.CLS_PELRELIA()
                        Case "CRYSTAL_MELTANIA"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_MELTANIA()
                        Case "CRYSTAL_PELTENO"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_PELTENO
                        Case "IXLEDOR"
                            ObjFormula = New FORMULAS.CLS_IXLEDOR
                        Case "CRYSTAL_LORRITOR"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_LORRITOR
                        Case "CRYSTAL_DRANORO"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_DRANORO
                        Case "CRYSTAL_SFO"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_SFO
                        Case "CRYSTAL_LANRANIA"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_LANRANIA
                        Case "CRYSTAL_VTA"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_VTA
                        Case "CRYSTAL_B2B"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_B2B
                        Case "DRATEREL"
                            ObjFormula = New FORMULAS.CLS_DRATEREL
                        Case "CRYSTAL_SHAM"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_SHAM
                        Case "CRYSTAL_BELVOTRA"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                        Case "CRYSTAL_TALBEVIO"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_TALBEVIO
                        Case "DRATAVO"
                            ObjFormula = New FORMULAS.CLS_DRATAVO
                        Case "LORROREN"
                            ObjFormula = New FORMULAS.CLS_LORROREN
                        Case "CRYSTAL_INS"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_INS
                        Case "CRYSTAL_COL"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_COL
                        Case "RENVOTIX"
                            ObjFormula = New FORMULAS.CLS_RENVOTIX
                        Case "ELLAVO"
                            ObjFormula = New FORMULAS.CLS_ELLAVO
                        Case "VALVOVIA"
                            ObjFormula = New FORMULAS.CLS_VALVOVIA
                        Case "VELNOTRO"
                            ObjFormula = New FORMULAS.CLS_VELNOTRO
                        Case "TORLERA"
                            ObjFormula = New FORMULAS.CLS_TORLERA
                        Case "NOMINABASE"
                            ObjFormula = New FORMULAS.CLS_NOMINA_BASE
                        Case "NOMINABASESQL"
                            ObjFormula = New FORMULAS.CLS_NOMINA_BASE_SQL
                        Case "ZENROZO"
                            ObjFormula = New FORMULAS.CLS_ZENROZO
                        Case "CBMAESTROS"
                            ObjFormula = New FORMULAS.CLS_CBMAESTROS
                        Case "BRIDANIA"
                            ObjFormula = New FORMULAS.CLS_BRIDANIA
                        Case "DISENO"
                            ObjFormula = New FORMULAS.CLS_DISENO
                        Case "DISENOS"
                            ObjFormula = New FORMULAS.CLS_DISENOS
                        Case "CYVEVIK" 'Cyvevik
                            ObjFormula = New FORMULAS.CLS_CYVEVIK
                        Case "OBMEVAN"
                            ObjFormula = New FORMULAS.CLS_OBMEVAN
                        Case "BELRETRO"
                            ObjFormula = New FORMULAS.CLS_BELRETRO()
                        Case "TORMEVIO"
                            ObjFormula = New FORMULAS.CLS_TORMEVIO
                        Case "SOLBENO"
                            ObjFormula = New FORMULAS.CLS_SOLBENO
                        Case "CRYSTAL_TORTANOR"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_TORTANOR
                        Case "PELRIRIO"
                            ObjFormula = New FORMULAS.CLS_PELRIRIO
                        Case "PM_BAQ"
                            ObjFormula = New FORMULAS.CLS_PM_BAQ
                        Case "PM_PELRIRIO"
                            ObjFormula = New FORMULAS.CLS_PM_PELRIRIO
                        Case "PM_NF"
                            ObjFormula = New FORMULAS.CLS_PM_NF
                        Case "CRYSTAL_CUN_CV"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CUN_CV
                        Case "RENBERO_CV"
                            ObjFormula = New FORMULAS.CLS_RENBERO_CV
                        Case "CRYSTAL_VTA_CV"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_VTA_CV
                        Case "CRYSTAL_MELTANIA_CV"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_MELTANIA_CV
                        Case "CRYSTAL_SYTEFEN"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_SYTEFEN
                        Case "CRYSTAL_DRANORO_027"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_DRANORO_027
                        Case "CRYSTAL_SFO_028"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_SFO_028
                        Case "CRYSTAL_CUN2_029"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CUN2_029
                        Case "CRYSTAL_VTA_030"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_VTA_030
                        Case "RENBERO_031"
                            ObjFormula = New FORMULAS.CLS_RENBERO_031
                        Case "CRYSTAL_NORVALIX_032"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_NORVALIX_032
                        Case "CRYSTAL_SFO_504"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_SFO_504
                        Case "CRYSTAL_LORRITOR_505"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_LORRITOR_505
                        Case "CRYSTAL_CIS_506"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CIS_506
                        Case "CRYSTAL_MELTANIA_507"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_MELTANIA_507
                        Case "CRYSTAL_LANRANIA_512"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_LANRANIA_512
                        Case "CRYSTAL_B2B_513"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_B2B_513
                        Case "DRATAVO_518"
                            ObjFormula = New FORMULAS.CLS_DRATAVO_518
                        Case "CRYSTAL_TORTANOR_523"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_TORTANOR_523
                        Case "CRYSTAL_DRANORO_550"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_DRANORO_550
                        Case "DRATEREL_514"
                            ObjFormula = New FORMULAS.CLS_DRATEREL_514
                        Case "PELRELIA_033"
                            ObjFormula = New FORMULAS.CLS_PELRELIA_033
                        Case "CRYSTAL_CUN_034"
                            ObjFormula = New FORMULAS.CLS_CRYSTAL_CUN_034
                        Case "SOLTANEX"
                            ObjFormula = New FORMULAS.CLS_SOLTANEX
                        Case "BRISATIX"
                            ObjFormula = New FORMULAS.CLS_BRISATIX
                        Case "PELBENEX"
                            ObjFormula = New FORMULAS.CLS_PELBENEX
                        ' An unrecognised key halts the run. The message names the key that has no
                        ' form.
                        Case Else
                            MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Exit Function leaves the loop at once. Earlier workers keep their
                            ' updates, this worker's concepts are not written back, and the backup
                            ' step is never reached. Because the message is shown inside the Try,
                            ' no exception is raised.
                            Exit Function
                    End Select

                    ' Only workers flagged for calculation get the formula call. Unflagged workers
                    ' still go through the Update and clearing steps below.
                    If xTrabajador.CalcularNomina = True Then
                        ' ObjFormula is typed as Object, so this call is bound at run time. If the
                        ' chosen class lacks a method with this name and a matching argument list,
                        ' a run-time exception goes to the Catch and ends the whole run.
                        ObjFormula.ProcesarCalculoFondoAhorro(xTrabajador, xPeriodo, xConceptos, xSaldos, xTE, xConceptosCalculados)
                    End If

                    'Actualizaciones de datos al calculo.

                    xConceptos.Update(CveEmpresa.Trim, CStr(xPeriodo.TipoNomina))
                    ' Clearing comes after Update, so the data written is the data the formula
                    ' worked on. The clearing releases this worker's items before the next pass
                    ' loads new collections.
                    xConceptos.Clear()
                    ' These collections may be Nothing, so each is cleared only when it exists.
                    If Not xConceptosCalculados Is Nothing Then xConceptosCalculados.Clear()
                    If Not xTE Is Nothing Then xTE.Clear()
                    If Not xSaldos Is Nothing Then xSaldos.Clear()

                Next

                ' One more PerformStep marks the backup phase. The bar cannot go past its Maximum,
                ' which is still the worker count.
                lProceso.Text = "Respaldando calculo ..."
                pBar.PerformStep()
                Application.DoEvents()
                ' The backup runs once, after the loop, with the same payroll type string and
                ' trimmed company used by the Update calls. It is reached only when every worker
                ' finished without an unknown form key or an exception.
                ExecutaRespaldoTablasNomina_(CStr(xPeriodo.TipoNomina), CveEmpresa.Trim)

                lProceso.Text = "Generando Reporte ...."
                ' Setting both Value and Maximum to zero empties the bar once the calculation
                ' ends. The label is left saying that the report is being generated.
                pBar.Value = 0
                pBar.Maximum = 0
                Application.DoEvents()
            Catch ex As Exception
                ' The exception message is prefixed with the class and method name, so the user
                ' can see which calculation step failed. The error is not rethrown, and the caller
                ' gets no other sign that the run stopped.
                MessageBox.Show("CLS_CALCULO.CalculoFondoAhorro : " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
