' Runs the contingency payroll calculation for every worker in a collection, one worker at a time,
' reporting progress through a label and a progress bar. For each worker it calls EmpCalc, loads
' the worker's concepts, annual concepts, overtime and balances, then loads the worker's
' parameters for the period's fiscal year into the shared gPARAMS02 object. The formulary key in
' those parameters picks which FORMULAS class does the math. That class receives all the loaded
' collections, and the concepts are then written back with Update. After the loop, the payroll
' tables are backed up and the progress display is reset.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "IMPORTACIONES"
Imports Procnasa, MinetraLogic, DbConcepto

#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO

    Partial Public Class CLS_CALCULO

#Region "CALCULO CONTINGENCIA"
        ''' <summary>
        ''' Takes the workers to process, the period, a label and a progress bar that it updates for
        ''' the user, and the company key, which it trims before each use. Declared without an As
        ''' clause and with no Return, so every path, including the early exit and the Catch,
        ''' returns Nothing. It runs on the calling thread, so it is meant to be called from the UI
        ''' thread that owns lProceso and pBar.
        ''' </summary>
        Public Shared Function CalculoContingencia(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, _
                             ByVal Periodo As CLS_PERIODO, _
                             ByVal lProceso As Label, _
                             ByVal pBar As ProgressBar, _
                             ByVal CveEmpresa As String)

            Dim NewTrabajador As CLS_TRABAJADORc
            ' Declared as Object so that any formulary class can be held and
            ' ProcesarCalculoContingencia is bound at run time. This needs Option Strict Off. If a
            ' chosen class has no matching method, a MissingMemberException is raised and handled
            ' by the Catch below.
            Dim oCalculo As Object
            Dim oPeriodo As CLS_PERIODO
            ' This variable and the three below hold the data fetched for the current worker only;
            ' they are replaced on every pass through the loop.
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oAnuales As CLS_COLLECTION_CONCEPTOS
            Dim oTiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
            Dim oSaldos As CLS_SALDOS_COLLECTION

            ' Any exception inside the loop stops the whole run. The backup and report steps after
            ' the loop are then skipped, but workers already handled have had their concepts
            ' saved.
            Try

                lProceso.Text = "Inicia Calculo Periodo Contingencia ..."
                ' DoEvents lets the label and progress bar repaint during this long synchronous
                ' run. It also lets other pending UI events run in the middle of the calculation.
                Application.DoEvents()

                With Periodo
                    ' Copies only the reference, so oPeriodo and Periodo are the same object and
                    ' can be used interchangeably below.
                    oPeriodo = Periodo
                End With

                With Trabajadores
                    ' One step per worker: with 3 workers, Maximum is 3 and the bar moves to 1, 2,
                    ' 3. The extra step after the loop is held at Maximum by the ProgressBar. With
                    ' an empty collection, Maximum is 0, the loop body never runs, and the backup
                    ' still executes.
                    pBar.Value = 0
                    pBar.Maximum = .Count
                    Application.DoEvents()
                    lProceso.Text = "Ceros ..."
                    Application.DoEvents()

                    ' Workers are processed strictly in collection order. Each worker's results
                    ' are saved before the next worker starts, so an abort partway leaves earlier
                    ' workers saved and later ones untouched.
                    For Each NewTrabajador In Trabajadores

                        lProceso.Text = "Realizando cálculo (" & NewTrabajador.Clave.Trim & ")"
                        ' The step is taken before the worker is calculated, so the bar shows a
                        ' worker as done while its calculation is still running.
                        pBar.PerformStep()
                        Application.DoEvents()

                        ' Runs before any of the worker's data is fetched. It receives the trimmed
                        ' company, payroll type, period key and worker key, plus the constant 1.
                        Call CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, NewTrabajador.Clave.Trim, 1)

                        ' Each call returns a fresh collection for this worker's key. These four
                        ' collections are the inputs the formulary class works on in place.
                        oConceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(NewTrabajador.Clave)
                        oAnuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(NewTrabajador.Clave)
                        oTiempoExtra = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(NewTrabajador.Clave)
                        oSaldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(NewTrabajador.Clave)


                        ' Must run before the Select below, because the Select reads
                        ' ClaveFormulario from the global gPARAMS02 and relies on it holding this
                        ' worker's parameters for oPeriodo.Ejercicio. Different workers in the
                        ' same run can therefore use different formulary classes.
                        gPARAMS02.LoadParametrosByTrabajadorByEjercicio(NewTrabajador.Clave.Trim, oPeriodo.Ejercicio)

                        ' The key is uppercased and trimmed before matching, so " gfx_cv " becomes
                        ' "GFX_CV" and selects CLS_FLAMENCO_CV. A new instance is created for
                        ' every worker, so no state carries over between workers through oCalculo.
                        Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                            Case "TALVITIA"
                                oCalculo = New FORMULAS.CLS_TALVITIA()
                            ' Several keys map to classes whose names differ from the key, as
                            ' here. When adding or tracing a formulary, search by the key string,
                            ' not by the class name.
                            Case "GFX"
                                oCalculo = New FORMULAS.CLS_FLAMENCO()
                            Case "GFX_CV"
                                oCalculo = New FORMULAS.CLS_FLAMENCO_CV()
                            Case "ALLE_CV"
                                oCalculo = New FORMULAS.CLS_WELDETEC_CV()
                            Case "VELNENEX_CV"
                                oCalculo = New FORMULAS.CLS_VELNENEX_CV()
                            Case "CVCUN"
                                oCalculo = New FORMULAS.CLS_WELREVO()
                            Case "PAL"
                                oCalculo = New FORMULAS.CLS_PALLADIUM()
                            Case "QRMTY"
                                oCalculo = New FORMULAS.CLS_QRMTY
                            Case "LORVAVEX"
                                oCalculo = New FORMULAS.CLS_LORVAVEX
                            Case "NASAF"
                                oCalculo = New FORMULAS.CLS_NASAF
                            Case "BRISAVAN"
                                oCalculo = New FORMULAS.CLS_BRISAVAN
                            Case "HYATTRM"
                                oCalculo = New FORMULAS.CLS_HYATTrm
                            Case "ALLE"
                                oCalculo = New FORMULAS.CLS_WELDETEC
                            Case "ROYAL"
                                oCalculo = New FORMULAS.CLS_ROYAL
                            Case "DALVOBEX"
                                oCalculo = New FORMULAS.CLS_DALVOBEX
                            Case "VELNENEX"
                                oCalculo = New FORMULAS.CLS_VELNENEX
                            Case "MELVIZO"
                                oCalculo = New FORMULAS.CLS_MELVIZO
                            Case "LORVEZA"
                                oCalculo = New FORMULAS.CLS_LORVEZA
                            Case "LORVADEX"
                                oCalculo = New FORMULAS.CLS_LORVADEX
                            Case "GARDAZO"
                                oCalculo = New FORMULAS.CLS_GARDAZO
                            Case "DELPHI"
                                oCalculo = New FORMULAS.CLS_NORBEREX
                            Case "RALMEDOR"
                                oCalculo = New FORMULAS.CLS_RALMEDOR
                            Case "PELDADOR"
                                oCalculo = New FORMULAS.CLS_PELDADOR
                            Case "REEF"
                                oCalculo = New FORMULAS.CLS_REEF
                            Case "REEF28"
                                oCalculo = New FORMULAS.CLS_REEF28
                            Case "SOLVER"
                                oCalculo = New FORMULAS.CLS_SOLVER
                            Case "MELRIVAN"
                                oCalculo = New FORMULAS.CLS_MELRIVAN
                            Case "WELNOMEX"
                                oCalculo = New FORMULAS.CLS_WELNOMEX
                            Case "ZENRANOR"
                                oCalculo = New FORMULAS.CLS_ZENRANOR
                            Case "RSA"
                                oCalculo = New FORMULAS.CLS_RSA
                            Case "BAHIA"
                                oCalculo = New FORMULAS.CLS_BAHIA
                            Case "IXBEFEN"
                                oCalculo = New FORMULAS.CLS_IXBEFEN
                            Case "VALMEVEL"
                                oCalculo = New FORMULAS.CLS_VALMEVEL
                            Case "WELMEDEX"
                                oCalculo = New FORMULAS.CLS_WELMEDEX
                            Case "DRYCLEAN"
                                oCalculo = New FORMULAS.CLS_DRYCLEAN()
                            Case "VALRERO"
                                oCalculo = New FORMULAS.CLS_VALRERO
                            Case "TORVAVEX"
                                oCalculo = New FORMULAS.CLS_TORVAVEX()
                            Case "JALDETRO"
                                oCalculo = New FORMULAS.CLS_JALDETRO()
                            Case "TELVEDEX"
                                oCalculo = New FORMULAS.CLS_TELVEDEX()
                            Case "GARDARIO"
                                oCalculo = New FORMULAS.CLS_GARDARIO()
                            Case "SYVILIA"
                                oCalculo = New FORMULAS.CLS_SYVILIA()
                            Case "FENDAZO"
                                oCalculo = New FORMULAS.CLS_FENDAZO()
                            Case "TELBEREN"
                                oCalculo = New FORMULAS.CLS_TELBEREN()
                            Case "JALSARA"
                                oCalculo = New FORMULAS.CLS_JALSARA()
                            Case "TALVIVEL"
                                oCalculo = New FORMULAS.CLS_TALVIVEL()
                            Case "LORVINOR"
                                oCalculo = New FORMULAS.CLS_LORVINOR()
                            Case "RESIDENCIAL"
                                oCalculo = New FORMULAS.CLS_RESIDENCIAL()
                            Case "ALDEVIA"
                                oCalculo = New FORMULAS.CLS_ALDEVIA()
                            Case "SELTERA"
                                oCalculo = New FORMULAS.CLS_SELTERA()
                            Case "IXRALIO"
                                oCalculo = New FORMULAS.CLS_IXRALIO
                            Case "SOLRADOR"
                                oCalculo = New FORMULAS.CLS_SOLRADOR()
                            Case "ALMEVEL"
                                oCalculo = New FORMULAS.CLS_ALMEVEL()
                            Case "CRYSTAL"
                                oCalculo = New FORMULAS.CLS_CRYSTAL()
                            Case "CRYSTAL_CIS"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CIS()
                            Case "CRYSTAL_CUN"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CUN()
                            Case "CRYSTAL_CUN2"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CUN2()
                            Case "RENBERO"
                                oCalculo = New FORMULAS.CLS_RENBERO()
                            Case "CRYSTAL_MOS"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_MOS()
                            Case "PELRELIA"
                                oCalculo = New FORMULAS.CLS_PELRELIA()
                            Case "CRYSTAL_MELTANIA"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_MELTANIA()
                            Case "CRYSTAL_PELTENO"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_PELTENO()
                            Case "IXLEDOR"
                                oCalculo = New FORMULAS.CLS_IXLEDOR()
                            Case "CRYSTAL_LORRITOR"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_LORRITOR()
                            Case "CRYSTAL_DRANORO"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_DRANORO()
                            Case "CRYSTAL_SFO"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_SFO()
                            Case "CRYSTAL_LANRANIA"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_LANRANIA()
                            Case "CRYSTAL_VTA"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_VTA()
                            Case "CRYSTAL_B2B"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_B2B()
                            Case "DRATEREL"
                                oCalculo = New FORMULAS.CLS_DRATEREL()
                            Case "CRYSTAL_SHAM"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_SHAM()
                            Case "CRYSTAL_BELVOTRA"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_BELVOTRA()
                            Case "CRYSTAL_TALBEVIO"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_TALBEVIO()
                            Case "DRATAVO"
                                oCalculo = New FORMULAS.CLS_DRATAVO()
                            Case "LORROREN"
                                oCalculo = New FORMULAS.CLS_LORROREN()
                            Case "CRYSTAL_INS"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_INS()
                            Case "CRYSTAL_COL"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_COL()
                            Case "RENVOTIX"
                                oCalculo = New FORMULAS.CLS_RENVOTIX()
                            Case "ELLAVO"
                                oCalculo = New FORMULAS.CLS_ELLAVO()
                            Case "VALVOVIA"
                                oCalculo = New FORMULAS.CLS_VALVOVIA()
                            Case "VELNOTRO"
                                oCalculo = New FORMULAS.CLS_VELNOTRO()
                            Case "TORLERA"
                                oCalculo = New FORMULAS.CLS_TORLERA()
                            ' The two base keys differ only by the SQL suffix and map to separate
                            ' classes. Keep each key paired with its own class when editing this
                            ' list.
                            Case "NOMINABASE"
                                oCalculo = New FORMULAS.CLS_NOMINA_BASE()
                            Case "NOMINABASESQL"
                                oCalculo = New FORMULAS.CLS_NOMINA_BASE_SQL()
                            Case "ZENROZO"
                                oCalculo = New FORMULAS.CLS_ZENROZO()
                            Case "CBMAESTROS"
                                oCalculo = New FORMULAS.CLS_CBMAESTROS()
                            Case "BRIDANIA"
                                oCalculo = New FORMULAS.CLS_BRIDANIA()
                            Case "DISENO"
                                oCalculo = New FORMULAS.CLS_DISENO()
                            Case "DISENOS"
                                oCalculo = New FORMULAS.CLS_DISENOS()
                            Case "CYVEVIK"
                                oCalculo = New FORMULAS.CLS_CYVEVIK()
                            Case "OBMEVAN"
                                oCalculo = New FORMULAS.CLS_OBMEVAN()
                            Case "BELRETRO"
                                oCalculo = New FORMULAS.CLS_BELRETRO()
                            Case "TORMEVIO"
                                oCalculo = New FORMULAS.CLS_TORMEVIO()
                            Case "SOLBENO"
                                oCalculo = New FORMULAS.CLS_SOLBENO()
                            Case "CRYSTAL_TORTANOR"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_TORTANOR()
                            Case "PELRIRIO"
                                oCalculo = New FORMULAS.CLS_PELRIRIO()
                            Case "PM_BAQ"
                                oCalculo = New FORMULAS.CLS_PM_BAQ()
                            Case "PM_PELRIRIO"
                                oCalculo = New FORMULAS.CLS_PM_PELRIRIO()
                            Case "PM_NF"
                                oCalculo = New FORMULAS.CLS_PM_NF()
                            Case "CRYSTAL_CUN_CV"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CUN_CV()
                            Case "RENBERO_CV"
                                oCalculo = New FORMULAS.CLS_RENBERO_CV()
                            Case "CRYSTAL_VTA_CV"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_VTA_CV()
                            Case "CRYSTAL_MELTANIA_CV"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_MELTANIA_CV()
                            Case "CRYSTAL_SYTEFEN"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_SYTEFEN()
                            Case "CRYSTAL_DRANORO_027"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_DRANORO_027()
                            Case "CRYSTAL_SFO_028"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_SFO_028()
                            Case "CRYSTAL_CUN2_029"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CUN2_029()
                            Case "CRYSTAL_VTA_030"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_VTA_030()
                            Case "RENBERO_031"
                                oCalculo = New FORMULAS.CLS_RENBERO_031()
                            Case "CRYSTAL_NORVALIX_032"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_NORVALIX_032()
                            Case "CRYSTAL_SFO_504"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_SFO_504()
                            Case "CRYSTAL_LORRITOR_505"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_LORRITOR_505()
                            Case "CRYSTAL_CIS_506"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CIS_506()
                            Case "CRYSTAL_MELTANIA_507"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_MELTANIA_507()
                            Case "CRYSTAL_LANRANIA_512"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_LANRANIA_512()
                            Case "CRYSTAL_B2B_513"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_B2B_513()
                            Case "DRATAVO_518"
                                oCalculo = New FORMULAS.CLS_DRATAVO_518()
                            Case "CRYSTAL_TORTANOR_523"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_TORTANOR_523()
                            Case "CRYSTAL_DRANORO_550"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_DRANORO_550()
                            Case "DRATEREL_514"
                                oCalculo = New FORMULAS.CLS_DRATEREL_514()
                            Case "PELRELIA_033"
                                oCalculo = New FORMULAS.CLS_PELRELIA_033()
                            Case "CRYSTAL_CUN_034"
                                oCalculo = New FORMULAS.CLS_CRYSTAL_CUN_034()
                            Case "SOLTANEX"
                                oCalculo = New FORMULAS.CLS_SOLTANEX()
                            Case "BRISATIX"
                                oCalculo = New FORMULAS.CLS_BRISATIX()
                            Case "PELBENEX"
                                oCalculo = New FORMULAS.CLS_PELBENEX()
                            ' An unrecognised key ends the whole run, not just this worker. No
                            ' later worker is calculated, this worker's concepts are not updated,
                            ' and the backup after the loop does not run.
                            Case Else
                                ' The message shows the key trimmed but in its original casing,
                                ' not the uppercased form used for matching.
                                MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Function
                        End Select

                        ' Workers whose CalcularNomina flag is False skip the formulary call.
                        ' Their concepts still go through the Update and Clear below unchanged.
                        If NewTrabajador.CalcularNomina Then
                            ' The formulary class receives the worker, the period and the four
                            ' collections. Any results it records in oConceptos are what the
                            ' Update on the next line persists.
                            oCalculo.ProcesarCalculoContingencia(NewTrabajador, oPeriodo, oConceptos, oSaldos, oTiempoExtra, oAnuales)
                        End If

                        ' Persists this worker's concepts under the trimmed company key and the
                        ' period's payroll type. oConceptos is used without a Nothing check, so a
                        ' Nothing result from the fetch would raise here and end the run through
                        ' the Catch.
                        oConceptos.Update(CveEmpresa.Trim, oPeriodo.TipoNomina)
                        ' Clearing after the save empties the collections before their variables
                        ' are reassigned for the next worker. The other three are checked for
                        ' Nothing first because they are not saved here.
                        oConceptos.Clear()
                        If oAnuales IsNot Nothing Then oAnuales.Clear()
                        If oTiempoExtra IsNot Nothing Then oTiempoExtra.Clear()
                        If oSaldos IsNot Nothing Then oSaldos.Clear()

                    Next
                End With

                ' This step and the backup run only when the loop finished for every worker
                ' without an exception or an early exit.
                lProceso.Text = "Respaldando calculo ..."
                pBar.PerformStep()
                Application.DoEvents()
                ' Called once for the whole run, with the payroll type and company key, after all
                ' workers' concepts have been updated.
                ExecutaRespaldoTablasNomina_(oPeriodo.TipoNomina, CveEmpresa.Trim)

                lProceso.Text = "Generando Reporte ...."
                ' Resets the bar to 0 of 0 once the backup has finished. The label announces the
                ' report step, but no report is produced within this method.
                pBar.Value = 0
                pBar.Maximum = 0
                Application.DoEvents()

            Catch ex As Exception
                ' The message is prefixed with the class and method name so the source of the
                ' error is visible. The exception is not rethrown, so the caller gets Nothing as
                ' on success and cannot tell the two apart from the return value.
                MessageBox.Show("CLS_CALCULO.CalculoContingencia : " & ex.Message)
            End Try

        End Function
#End Region

    End Class

End Namespace
