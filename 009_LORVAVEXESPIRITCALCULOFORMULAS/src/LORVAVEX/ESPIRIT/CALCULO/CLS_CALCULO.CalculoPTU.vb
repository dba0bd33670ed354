' Runs a PTU calculation over a collection of workers for one period and company, one worker at a
' time on the UI thread. For each worker it runs EmpCalc, loads the worker's concept,
' annual-concept, overtime and balance collections, and loads per-worker, per-year parameters into
' the shared gPARAMS02. The formula key read from those parameters selects a calculator object,
' which either processes PTU or marks the worker as not calculated. The resulting concepts are
' written back with Update before the next worker. A backup routine runs once after all workers
' are done. An unknown formula key or any exception ends the run early, and the backup is then
' skipped.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb


Namespace Global.LORVAVEX.ESPIRIT.CALCULO

    Partial Public Class CLS_CALCULO

#Region "Calculo PTU"

        ''' <summary>
        ''' No return type is declared and no value is ever assigned, so the function returns Object
        ''' and callers always get Nothing. lProceso and pBar are updated directly throughout, so
        ''' the method must be called on the thread that owns those controls.
        ''' </summary>
        Public Shared Function CalculoPTU(Trabajadores As CLS_COLLECTION_TRABAJADORES, Periodo As CLS_PERIODO, lProceso As Label, pBar As ProgressBar, CveEmpresa As String)
            ' A failure at any point stops the remaining workers. Workers already processed keep
            ' their persisted concepts, and the backup after the loop is not reached.
            Try

                lProceso.Text = "Inicia Calculo PTU ..."
                ' Each DoEvents call processes pending window messages, so label and progress bar
                ' changes repaint while the loop holds the UI thread.
                Application.DoEvents()


                Dim Periodoo As CLS_PERIODO = Periodo

                Dim trabajador As CLS_TRABAJADORc

                pBar.Value = 0
                ' The bar is sized to the worker count. Each worker then advances it by the bar's
                ' Step value via PerformStep.
                pBar.Maximum = Trabajadores.Count
                Application.DoEvents()

                ' This label is shown only briefly, because the first loop iteration replaces it
                ' before any work is done.
                lProceso.Text = "Ceros ..."
                Application.DoEvents()

                For Each trabajador In Trabajadores
                    ' Clave is trimmed here and in the per-worker calls below. A worker whose
                    ' Clave is Nothing raises an exception that ends the whole run through the
                    ' Catch block.
                    lProceso.Text = "Realizando cálculo (" & trabajador.Clave.Trim & ")"
                    pBar.PerformStep()
                    Application.DoEvents()

                    ' Declared as Object, so the calls to ProcesarCalculoPTU and
                    ' c_NO_CALCULADO_INCAPACITADO are late-bound. A selected class lacking either
                    ' method fails only at run time with a missing-member exception, which the
                    ' Catch block reports.
                    Dim nomina As Object

                    ' Runs for every worker before its collections and parameters are loaded. It
                    ' receives the trimmed company, payroll type, period and worker keys.
                    CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, trabajador.Clave.Trim, 1)

                    ' The collections below are loaded with the untrimmed worker key, unlike
                    ' EmpCalc and the parameter load, which use trimmed values. They are filled by
                    ' the calculator and then cleared at the end of the iteration.
                    Dim conceptos As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(trabajador.Clave)
                    Dim conceptosSinIT As Boolean = ((Periodo.Tipo_Periodo.Trim <> "AGUINALDO") And (Periodo.Tipo_Periodo.Trim <> "FONDO DE AHORRO"))

                    Dim conceptos_anuales As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(trabajador.Clave)

                    Dim tiempoExtra As CLS_TIEMPoEXTRA_COLLECTION = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(trabajador.Clave)

                    Dim saldos As CLS_SALDOS_COLLECTION = CLS_SALDOS.GetTrabajadorSaldosToCalculo(trabajador.Clave)


                    ' gPARAMS02 is shared state that each iteration overwrites with the current
                    ' worker's parameters for the period's year. It must be loaded before the
                    ' Select Case below, which reads its ClaveFormulario for this worker.
                    gPARAMS02.LoadParametrosByTrabajadorByEjercicio(trabajador.Clave.Trim, Periodoo.Ejercicio)


                    ' The selector is uppercased and trimmed, so matching ignores case and
                    ' surrounding spaces. For example, a stored key of "  talvitia " becomes
                    ' "TALVITIA" and matches the first case. A new calculator is created for every
                    ' worker, even when consecutive workers share a key.
                    Select Case gPARAMS02.ClaveFormulario.ToUpper().Trim

                        ' Every case label is already an uppercase literal without spaces, so its
                        ' ToUpper().Trim leaves it unchanged. Add new labels in the same uppercase
                        ' form so they can match.
                        Case "TALVITIA".ToUpper().Trim
                            nomina = New CLS_TALVITIA

                        ' Formula keys and the class names they create do not always match. When
                        ' changing a mapping, search by the key string itself, not the class name.
                        Case "GFX".ToUpper().Trim
                            nomina = New CLS_FLAMENCO

                        Case "GFX_CV".ToUpper().Trim
                            nomina = New CLS_FLAMENCO_CV

                        Case "ALLE_CV".ToUpper().Trim
                            nomina = New CLS_WELDETEC_CV

                        Case "VELNENEX_CV".ToUpper().Trim
                            nomina = New CLS_VELNENEX_CV

                        Case "CVCUN".ToUpper().Trim
                            nomina = New CLS_WELREVO

                        Case "PAL".ToUpper().Trim
                            nomina = New CLS_PALLADIUM

                        Case "QRMTY".ToUpper().Trim
                            nomina = New CLS_QRMTY

                        Case "LORVAVEX".ToUpper().Trim
                            nomina = New CLS_LORVAVEX

                        Case "NASAF".ToUpper().Trim
                            nomina = New CLS_NASAF

                        Case "BRISAVAN".ToUpper().Trim
                            nomina = New CLS_BRISAVAN
                        Case "HYATTRM".ToUpper().Trim
                            nomina = New CLS_HYATTrm
                        Case "ALLE".ToUpper().Trim
                            nomina = New CLS_WELDETEC
                        Case "ROYAL".ToUpper().Trim
                            nomina = New CLS_ROYAL
                        Case "DALVOBEX".ToUpper().Trim
                            nomina = New CLS_DALVOBEX
                        Case "VELNENEX".ToUpper().Trim
                            nomina = New CLS_VELNENEX
                        Case "MELVIZO".ToUpper().Trim
                            nomina = New CLS_MELVIZO
                        Case "LORVEZA".ToUpper().Trim
                            nomina = New CLS_LORVEZA

                        Case "LORVADEX".ToUpper().Trim
                            nomina = New CLS_LORVADEX
                        Case "GARDAZO".ToUpper().Trim
                            nomina = New CLS_GARDAZO
                        Case "DELPHI".ToUpper().Trim
                            nomina = New CLS_NORBEREX
                        Case "RALMEDOR".ToUpper().Trim
                            nomina = New CLS_RALMEDOR
                        Case "PELDADOR".ToUpper().Trim
                            nomina = New CLS_PELDADOR
                        Case "REEF".ToUpper().Trim
                            nomina = New CLS_REEF
                        Case "REEF28".ToUpper().Trim
                            nomina = New CLS_REEF28
                        Case "SOLVER".ToUpper().Trim
                            nomina = New CLS_SOLVER
                        Case "MELRIVAN".ToUpper().Trim
                            nomina = New CLS_MELRIVAN
                        Case "WELNOMEX".ToUpper().Trim
                            nomina = New CLS_WELNOMEX
                        Case "ZENRANOR".ToUpper().Trim
                            nomina = New CLS_ZENRANOR
                        Case "RSA".ToUpper().Trim
                            nomina = New CLS_RSA
                        Case "BAHIA".ToUpper().Trim
                            nomina = New CLS_BAHIA
                        Case "IXBEFEN".ToUpper().Trim
                            nomina = New CLS_IXBEFEN
                        Case "VALMEVEL".ToUpper().Trim
                            nomina = New CLS_VALMEVEL
                        Case "WELMEDEX".ToUpper().Trim
                            nomina = New CLS_WELMEDEX
                        Case "DRYCLEAN".ToUpper().Trim
                            nomina = New CLS_DRYCLEAN
                        Case "VALRERO".ToUpper().Trim
                            nomina = New CLS_VALRERO
                        Case "TORVAVEX".ToUpper().Trim
                            nomina = New CLS_TORVAVEX
                        Case "JALDETRO".ToUpper().Trim
                            nomina = New CLS_JALDETRO
                        Case "TELVEDEX".ToUpper().Trim
                            nomina = New CLS_TELVEDEX
                        Case "GARDARIO".ToUpper().Trim
                            nomina = New CLS_GARDARIO
                        Case "SYVILIA".ToUpper().Trim
                            nomina = New CLS_SYVILIA
                        Case "FENDAZO".ToUpper().Trim
                            nomina = New CLS_FENDAZO
                        Case "TELBEREN".ToUpper().Trim
                            nomina = New CLS_TELBEREN
                        Case "JALSARA".ToUpper().Trim
                            nomina = New CLS_JALSARA
                        Case "TALVIVEL".ToUpper().Trim
                            nomina = New CLS_TALVIVEL
                        Case "LORVINOR".ToUpper().Trim
                            nomina = New CLS_LORVINOR
                        Case "RESIDENCIAL".ToUpper().Trim
                            nomina = New CLS_RESIDENCIAL
                        Case "ALDEVIA".ToUpper().Trim
                            nomina = New CLS_ALDEVIA
                        Case "SELTERA".ToUpper().Trim
                            nomina = New CLS_SELTERA
                        Case "IXRALIO".ToUpper().Trim
                            nomina = New CLS_IXRALIO
                        Case "SOLRADOR".ToUpper().Trim
                            nomina = New CLS_SOLRADOR
                        Case "ALMEVEL".ToUpper().Trim
                            nomina = New CLS_ALMEVEL
                        Case "CRYSTAL".ToUpper().Trim
                            nomina = New CLS_CRYSTAL
                        Case "CRYSTAL_CIS".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CIS
                        Case "CRYSTAL_CUN".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CUN
                        Case "CRYSTAL_CUN2".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CUN2
                        Case "RENBERO".ToUpper().Trim
                            nomina = New CLS_RENBERO
                        Case "CRYSTAL_MOS".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_MOS
                        Case "PELRELIA".ToUpper().Trim
                            nomina = New CLS_PELRELIA
                        Case "CRYSTAL_MELTANIA".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_MELTANIA
                        Case "CRYSTAL_PELTENO".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_PELTENO
                        Case "IXLEDOR".ToUpper().Trim
                            nomina = New CLS_IXLEDOR
                        Case "CRYSTAL_LORRITOR".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_LORRITOR
                        Case "CRYSTAL_DRANORO".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_DRANORO
                        Case "CRYSTAL_SFO".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_SFO
                        Case "CRYSTAL_LANRANIA".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_LANRANIA
                        Case "CRYSTAL_VTA".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_VTA
                        Case "CRYSTAL_B2B".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_B2B
                        Case "DRATEREL".ToUpper().Trim
                            nomina = New CLS_DRATEREL
                        Case "CRYSTAL_SHAM".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_SHAM
                        Case "CRYSTAL_BELVOTRA".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_BELVOTRA
                        Case "CRYSTAL_TALBEVIO".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_TALBEVIO
                        Case "DRATAVO".ToUpper().Trim
                            nomina = New CLS_DRATAVO
                        Case "LORROREN".ToUpper().Trim
                            nomina = New CLS_LORROREN
                        Case "CRYSTAL_INS".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_INS
                        Case "CRYSTAL_COL".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_COL
                        Case "RENVOTIX".ToUpper().Trim
                            nomina = New CLS_RENVOTIX
                        Case "ELLAVO".ToUpper().Trim
                            nomina = New CLS_ELLAVO
                        Case "VALVOVIA".ToUpper().Trim
                            nomina = New CLS_VALVOVIA
                        Case "VELNOTRO".ToUpper().Trim
                            nomina = New CLS_VELNOTRO
                        Case "TORLERA".ToUpper().Trim
                            nomina = New CLS_TORLERA
                        Case "NOMINABASE".ToUpper().Trim
                            nomina = New CLS_NOMINA_BASE
                        Case "NOMINABASESQL".ToUpper().Trim
                            nomina = New CLS_NOMINA_BASE_SQL
                        Case "ZENROZO".ToUpper().Trim
                            nomina = New CLS_ZENROZO
                        Case "CBMAESTROS".ToUpper().Trim
                            nomina = New CLS_CBMAESTROS
                        Case "BRIDANIA".ToUpper().Trim
                            nomina = New CLS_BRIDANIA
                        Case "DISENO".ToUpper().Trim
                            nomina = New CLS_DISENO
                        Case "DISENOS".ToUpper().Trim
                            nomina = New CLS_DISENOS
                        Case "CYVEVIK".ToUpper().Trim
                            nomina = New CLS_CYVEVIK

                        Case "OBMEVAN".ToUpper().Trim
                            nomina = New CLS_OBMEVAN

                        Case "BELRETRO".ToUpper().Trim
                            nomina = New CLS_BELRETRO


                        Case "TORMEVIO".ToUpper().Trim
                            nomina = New CLS_TORMEVIO
                        Case "SOLBENO".ToUpper().Trim
                            nomina = New CLS_SOLBENO

                        Case "CRYSTAL_TORTANOR".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_TORTANOR

                        Case "PELRIRIO".ToUpper().Trim
                            nomina = New CLS_PELRIRIO


                        Case "PM_BAQ".ToUpper().Trim
                            nomina = New CLS_PM_BAQ

                        Case "PM_PELRIRIO".ToUpper().Trim
                            nomina = New CLS_PM_PELRIRIO


                        Case "PM_NF".ToUpper().Trim
                            nomina = New CLS_PM_NF



                        Case "CRYSTAL_CUN_CV".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CUN_CV


                        Case "RENBERO_CV".ToUpper().Trim
                            nomina = New CLS_RENBERO_CV

                        Case "CRYSTAL_VTA_CV".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_VTA_CV

                        Case "CRYSTAL_MELTANIA_CV".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_MELTANIA_CV


                        Case "CRYSTAL_SYTEFEN".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_SYTEFEN


                        Case "CRYSTAL_DRANORO_027".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_DRANORO_027


                        Case "CRYSTAL_SFO_028".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_SFO_028


                        Case "CRYSTAL_CUN2_029".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CUN2_029


                        Case "CRYSTAL_VTA_030".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_VTA_030


                        Case "RENBERO_031".ToUpper().Trim
                            nomina = New CLS_RENBERO_031

                        Case "CRYSTAL_NORVALIX_032".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_NORVALIX_032

                        Case "CRYSTAL_SFO_504".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_SFO_504


                        Case "CRYSTAL_LORRITOR_505".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_LORRITOR_505


                        Case "CRYSTAL_CIS_506".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CIS_506


                        Case "CRYSTAL_MELTANIA_507".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_MELTANIA_507

                        Case "CRYSTAL_LANRANIA_512".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_LANRANIA_512

                        Case "CRYSTAL_B2B_513".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_B2B_513

                        Case "DRATAVO_518".ToUpper().Trim
                            nomina = New CLS_DRATAVO_518

                        Case "CRYSTAL_TORTANOR_523".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_TORTANOR_523

                        Case "CRYSTAL_DRANORO_550".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_DRANORO_550

                        Case "DRATEREL_514".ToUpper().Trim
                            nomina = New CLS_DRATEREL_514

                        Case "PELRELIA_033".ToUpper().Trim
                            nomina = New CLS_PELRELIA_033

                        Case "CRYSTAL_CUN_034".ToUpper().Trim
                            nomina = New CLS_CRYSTAL_CUN_034

                        Case "SOLTANEX".ToUpper().Trim
                            nomina = New CLS_SOLTANEX

                        Case "BRISATIX".ToUpper().Trim
                            nomina = New CLS_BRISATIX

                        Case "PELBENEX".ToUpper().Trim
                            nomina = New CLS_PELBENEX


                        ' Any key with no matching case lands here. Workers processed earlier in
                        ' this run keep their persisted concepts, but no later worker is
                        ' calculated.
                        Case Else
                            MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Leaves the function entirely rather than skipping just this worker.
                            ' The backup after the loop and the progress bar reset are therefore
                            ' not executed, and no exception reaches the Catch block.
                            Exit Function

                    End Select

                    ' VB's Or evaluates both operands. When the period is flagged as PTU, every
                    ' worker goes to the PTU branch whatever its CalcularNomina flag. For example,
                    ' CalcularNomina False with IsPtu True still calls ProcesarCalculoPTU. The
                    ' else branch runs only when both flags are False.
                    If trabajador.CalcularNomina Or Periodoo.IsPtu Then
                        ' Receives the collections loaded above. Any changes it makes to conceptos
                        ' are what the Update call below persists.
                        nomina.ProcesarCalculoPTU(trabajador, Periodoo, conceptos, saldos, tiempoExtra, conceptos_anuales)
                    Else
                        ' Only the concepts collection is passed here. The saldos, tiempoExtra and
                        ' annual-concept collections are loaded but unused for this worker, and
                        ' are cleared afterwards anyway.
                        nomina.c_NO_CALCULADO_INCAPACITADO(trabajador, Periodoo, conceptos)
                    End If

                    'GENERACION DE NOMINA 

                    conceptos.Update(CveEmpresa.Trim, Periodoo.TipoNomina)
                    ' Clearing after Update releases this worker's concepts before the next
                    ' iteration loads fresh ones. Unlike the three collections below, conceptos is
                    ' not checked for Nothing before Update and Clear.
                    conceptos.Clear()


                    ' These loaders can evidently yield Nothing, so each Clear is guarded. A
                    ' Nothing collection is simply skipped.
                    If Not conceptos_anuales Is Nothing Then conceptos_anuales.Clear()
                    If Not tiempoExtra Is Nothing Then tiempoExtra.Clear()
                    If Not saldos Is Nothing Then saldos.Clear()
                Next


                ' Reached only after every worker has been processed without an abort or
                ' exception.
                lProceso.Text = "Respaldando calculo ..."
                ' Advances the bar one further step after the per-worker steps.
                pBar.PerformStep()
                Application.DoEvents()

                ' Runs once for the whole batch, after all workers' concepts have been persisted.
                ' It receives the payroll type and trimmed company key.
                ExecutaRespaldoTablasNomina_(Periodoo.TipoNomina, CveEmpresa.Trim)

                ' This label stays visible after the method returns, since nothing later in this
                ' method replaces it.
                lProceso.Text = "Generando Reporte ...."

                ' Setting both Value and Maximum to 0 empties the bar. Value is set first so it
                ' never exceeds the new Maximum.
                pBar.Value = 0
                pBar.Maximum = 0

                Application.DoEvents()

            Catch ex As Exception
                ' The message is prefixed with the class and method name. Execution then falls
                ' through to the end of the function, so callers cannot tell a failed run from a
                ' successful one by its return value.
                MessageBox.Show("CLS_CALCULO.CalculoPTU : " & ex.Message)
            End Try
        End Function
#End Region

    End Class
End Namespace
