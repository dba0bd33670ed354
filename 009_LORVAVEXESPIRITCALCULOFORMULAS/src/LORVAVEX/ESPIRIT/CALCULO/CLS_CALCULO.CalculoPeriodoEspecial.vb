' Runs a special-period payroll calculation for a collection of workers while reporting progress
' through a label and a progress bar. For each worker it calls EmpCalc, loads the worker's
' concepts, annual concepts, overtime and balances, and loads the worker's parameters for the
' period's fiscal year into the shared gPARAMS02. It then picks a formula object from that
' parameter's form key and lets it process the special period with those collections. The concepts
' collection is saved back per worker and all collections are emptied, and after the loop the
' payroll tables are backed up once. Errors are shown to the user in message boxes rather than
' raised to the caller, and an unknown form key stops the whole run.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.CORE.DBTOOLS
Imports CORE.MINETRA_EXPRESS.CLS_PROGRAM
Imports CORE.MINETRA_EXPRESS.FORM
Imports CORE.MINETRA_EXPRESS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

    ''' <summary>
    ''' No return type is declared and no value is ever assigned, so the function always returns
    ''' Nothing. Callers cannot tell from the result whether the run finished, aborted on an unknown
    ''' form key, or failed with an exception.
    ''' </summary>
    Public Shared Function CalculoPeriodoEspecial(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES,
                                                  ByVal Periodo As CLS_PERIODO,
                                                  ByVal lProceso As Label,
                                                  ByVal pBar As ProgressBar,
                                                  ByVal CveEmpresa As String)
        ' One Try covers the whole run, so an exception for any worker stops the remaining workers
        ' and skips the backup, while workers already processed stay updated.
        Try

            lProceso.Text = "Inicia Calculo Periodo Especial ..."
            ' The loop runs on the UI thread, so DoEvents is what lets the label and bar repaint
            ' between steps.
            Application.DoEvents()

            Dim objPeriodo As CLS_PERIODO = Periodo

            With Trabajadores

                pBar.Value = 0
                ' PerformStep adds the bar's Step value and stops at Maximum, so a full bar
                ' matches exactly Count workers only when Step is 1.
                pBar.Maximum = .Count
                Application.DoEvents()

                ' With an empty collection the loop never runs, and this text stays on screen
                ' until the backup message replaces it.
                lProceso.Text = ("Ceros ...")
                Application.DoEvents()

                For Each tmpTrabajador As CLS_TRABAJADORc In Trabajadores

                    lProceso.Text = "Realizando cálculo (" & tmpTrabajador.Clave.Trim & ")"
                    pBar.PerformStep()
                    Application.DoEvents()


                    ' EmpCalc is called for every worker, including those whose CalcularNomina is
                    ' False. It receives trimmed company, payroll type, period and worker keys.
                    tmpTrabajador.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, tmpTrabajador.Clave.Trim, 1)

                    ' The four loaders receive the worker key untrimmed, while EmpCalc above and
                    ' the parameter load below receive it trimmed.
                    Dim ColConceptosT As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(tmpTrabajador.Clave)
                    Dim ColConceptosA As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(tmpTrabajador.Clave)
                    Dim colTiempoEx As CLS_TIEMPoEXTRA_COLLECTION = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(tmpTrabajador.Clave)
                    Dim ColSaldos As CLS_SALDOS_COLLECTION = CLS_SALDOS.GetTrabajadorSaldosToCalculo(tmpTrabajador.Clave)

                    ' gPARAMS02 is shared state that is overwritten for each worker. The Select
                    ' below reads ClaveFormulario from it, so this load must come first.
                    gPARAMS02.LoadParametrosByTrabajadorByEjercicio(tmpTrabajador.Clave.Trim, objPeriodo.Ejercicio)

                    ' Declared as Object so that any of the formula classes can be called
                    ' late-bound. If the chosen class lacks ProcesarCalculoPeriodoEspecial, the
                    ' call fails only at run time and ends in the outer Catch.
                    Dim objFormula As Object

                    ' The key is trimmed and upper-cased, so " gfx " selects the same class as
                    ' "GFX". Beyond that the match is exact, so "GFX" and "GFX_CV" give different
                    ' classes. A new formula object is created for each worker.
                    Select Case UCase(gPARAMS02.ClaveFormulario.Trim)
                        Case "TALVITIA" : objFormula = New CLS_TALVITIA
                        Case "GFX" : objFormula = New CLS_FLAMENCO
                        Case "GFX_CV" : objFormula = New CLS_FLAMENCO_CV
                        Case "ALLE_CV" : objFormula = New CLS_WELDETEC_CV
                        Case "VELNENEX_CV" : objFormula = New CLS_VELNENEX_CV
                        Case "CVCUN" : objFormula = New CLS_WELREVO
                        Case "PAL" : objFormula = New CLS_PALLADIUM
                        Case "QRMTY" : objFormula = New CLS_QRMTY
                        Case "LORVAVEX" : objFormula = New CLS_LORVAVEX
                        Case "NASAF" : objFormula = New CLS_NASAF
                        Case "BRISAVAN" : objFormula = New CLS_BRISAVAN
                        Case "HYATTRM" : objFormula = New CLS_HYATTrm
                        Case "ALLE" : objFormula = New CLS_WELDETEC
                        Case "ROYAL" : objFormula = New CLS_ROYAL
                        Case "DALVOBEX" : objFormula = New CLS_DALVOBEX
                        Case "VELNENEX" : objFormula = New CLS_VELNENEX
                        Case "MELVIZO" : objFormula = New CLS_MELVIZO
                        Case "LORVEZA" : objFormula = New CLS_LORVEZA
                        Case "LORVADEX" : objFormula = New CLS_LORVADEX
                        Case "GARDAZO" : objFormula = New CLS_GARDAZO
                        Case "DELPHI" : objFormula = New CLS_NORBEREX
                        Case "RALMEDOR" : objFormula = New CLS_RALMEDOR
                        Case "PELDADOR" : objFormula = New CLS_PELDADOR
                        Case "REEF" : objFormula = New CLS_REEF
                        Case "REEF28" : objFormula = New CLS_REEF28
                        Case "SOLVER" : objFormula = New CLS_SOLVER
                        Case "MELRIVAN" : objFormula = New CLS_MELRIVAN
                        Case "WELNOMEX" : objFormula = New CLS_WELNOMEX
                        Case "ZENRANOR" : objFormula = New CLS_ZENRANOR
                        Case "RSA" : objFormula = New CLS_RSA
                        Case "BAHIA" : objFormula = New CLS_BAHIA
                        Case "IXBEFEN" : objFormula = New CLS_IXBEFEN
                        Case "VALMEVEL" : objFormula = New CLS_VALMEVEL
                        Case "WELMEDEX" : objFormula = New CLS_WELMEDEX
                        Case "DRYCLEAN" : objFormula = New CLS_DRYCLEAN
                        Case "VALRERO" : objFormula = New CLS_VALRERO
                        Case "TORVAVEX" : objFormula = New CLS_TORVAVEX
                        Case "JALDETRO" : objFormula = New CLS_JALDETRO
                        Case "TELVEDEX" : objFormula = New CLS_TELVEDEX
                        Case "GARDARIO" : objFormula = New CLS_GARDARIO
                        Case "SYVILIA" : objFormula = New CLS_SYVILIA
                        Case "FENDAZO" : objFormula = New CLS_FENDAZO
                        Case "TELBEREN" : objFormula = New CLS_TELBEREN
                        Case "JALSARA" : objFormula = New CLS_JALSARA
                        Case "TALVIVEL" : objFormula = New CLS_TALVIVEL
                        Case "LORVINOR" : objFormula = New CLS_LORVINOR
                        Case "RESIDENCIAL" : objFormula = New CLS_RESIDENCIAL
                        Case "ALDEVIA" : objFormula = New CLS_ALDEVIA
                        Case "SELTERA" : objFormula = New CLS_SELTERA
                        Case "IXRALIO" : objFormula = New CLS_IXRALIO
                        Case "SOLRADOR" : objFormula = New CLS_SOLRADOR
                        Case "ALMEVEL" : objFormula = New CLS_ALMEVEL
                        Case "CRYSTAL" : objFormula = New CLS_CRYSTAL
                        Case "CRYSTAL_CIS" : objFormula = New CLS_CRYSTAL_CIS
                        Case "CRYSTAL_CUN" : objFormula = New CLS_CRYSTAL_CUN
                        Case "CRYSTAL_CUN2" : objFormula = New CLS_CRYSTAL_CUN2
                        Case "RENBERO" : objFormula = New CLS_RENBERO
                        Case "CRYSTAL_MOS" : objFormula = New CLS_CRYSTAL_MOS
                        Case "PELRELIA" : objFormula = New CLS_PELRELIA
                        Case "CRYSTAL_MELTANIA" : objFormula = New CLS_CRYSTAL_MELTANIA
                        Case "CRYSTAL_PELTENO" : objFormula = New CLS_CRYSTAL_PELTENO
                        Case "IXLEDOR" : objFormula = New CLS_IXLEDOR
                        Case "CRYSTAL_LORRITOR" : objFormula = New CLS_CRYSTAL_LORRITOR
                        Case "CRYSTAL_DRANORO" : objFormula = New CLS_CRYSTAL_DRANORO
                        Case "CRYSTAL_SFO" : objFormula = New CLS_CRYSTAL_SFO
                        Case "CRYSTAL_LANRANIA" : objFormula = New CLS_CRYSTAL_LANRANIA
                        Case "CRYSTAL_VTA" : objFormula = New CLS_CRYSTAL_VTA
                        Case "CRYSTAL_B2B" : objFormula = New CLS_CRYSTAL_B2B
                        Case "DRATEREL" : objFormula = New CLS_DRATEREL
                        Case "CRYSTAL_SHAM" : objFormula = New CLS_CRYSTAL_SHAM
                        Case "CRYSTAL_BELVOTRA" : objFormula = New CLS_CRYSTAL_BELVOTRA
                        Case "CRYSTAL_TALBEVIO" : objFormula = New CLS_CRYSTAL_TALBEVIO
                        Case "DRATAVO" : objFormula = New CLS_DRATAVO
                        Case "LORROREN" : objFormula = New CLS_LORROREN
                        Case "CRYSTAL_INS" : objFormula = New CLS_CRYSTAL_INS
                        Case "CRYSTAL_COL" : objFormula = New CLS_CRYSTAL_COL
                        Case "RENVOTIX" : objFormula = New CLS_RENVOTIX
                        Case "ELLAVO" : objFormula = New CLS_ELLAVO
                        Case "VALVOVIA" : objFormula = New CLS_VALVOVIA
                        Case "VELNOTRO" : objFormula = New CLS_VELNOTRO
                        Case "TORLERA" : objFormula = New CLS_TORLERA
                        Case "NOMINABASE" : objFormula = New CLS_NOMINA_BASE
                        Case "NOMINABASESQL" : objFormula = New CLS_NOMINA_BASE_SQL
                        Case "ZENROZO" : objFormula = New CLS_ZENROZO
                        Case "CBMAESTROS" : objFormula = New CLS_CBMAESTROS
                        Case "BRIDANIA" : objFormula = New CLS_BRIDANIA
                        Case "DISENO" : objFormula = New CLS_DISENO
                        Case "DISENOS" : objFormula = New CLS_DISENOS
                        Case "CYVEVIK" : objFormula = New CLS_CYVEVIK
                        Case "OBMEVAN" : objFormula = New CLS_OBMEVAN
                        Case "BELRETRO" : objFormula = New CLS_BELRETRO
                        Case "TORMEVIO" : objFormula = New CLS_TORMEVIO
                        Case "SOLBENO" : objFormula = New CLS_SOLBENO
                        Case "CRYSTAL_TORTANOR" : objFormula = New CLS_CRYSTAL_TORTANOR
                        Case "CRYSTAL_DRANORO_027" : objFormula = New CLS_CRYSTAL_DRANORO_027
                        Case "CRYSTAL_SFO_028" : objFormula = New CLS_CRYSTAL_SFO_028
                        Case "CRYSTAL_CUN2_029" : objFormula = New CLS_CRYSTAL_CUN2_029
                        Case "CRYSTAL_VTA_030" : objFormula = New CLS_CRYSTAL_VTA_030
                        Case "RENBERO_031" : objFormula = New CLS_RENBERO_031
                        Case "CRYSTAL_NORVALIX_032" : objFormula = New CLS_CRYSTAL_NORVALIX_032

                        Case "CRYSTAL_SFO_504" : objFormula = New CLS_CRYSTAL_SFO_504
                        Case "CRYSTAL_LORRITOR_505" : objFormula = New CLS_CRYSTAL_LORRITOR_505
                        Case "CRYSTAL_CIS_506" : objFormula = New CLS_CRYSTAL_CIS_506
                        Case "CRYSTAL_MELTANIA_507" : objFormula = New CLS_CRYSTAL_MELTANIA_507
                        Case "CRYSTAL_LANRANIA_512" : objFormula = New CLS_CRYSTAL_LANRANIA_512
                        Case "CRYSTAL_B2B_513" : objFormula = New CLS_CRYSTAL_B2B_513
                        Case "DRATAVO_518" : objFormula = New CLS_DRATAVO_518
                        Case "CRYSTAL_TORTANOR_523" : objFormula = New CLS_CRYSTAL_TORTANOR_523
                        Case "CRYSTAL_DRANORO_550" : objFormula = New CLS_CRYSTAL_DRANORO_550
                        Case "DRATEREL_514" : objFormula = New CLS_DRATEREL_514

                        Case "PELRIRIO" : objFormula = New CLS_PELRIRIO
                        Case "PM_BAQ" : objFormula = New CLS_PM_BAQ
                        Case "PM_PELRIRIO" : objFormula = New CLS_PM_PELRIRIO
                        Case "PM_NF" : objFormula = New CLS_PM_NF

                        Case "CRYSTAL_CUN_CV" : objFormula = New CLS_CRYSTAL_CUN_CV
                        Case "RENBERO_CV" : objFormula = New CLS_RENBERO_CV
                        Case "CRYSTAL_VTA_CV" : objFormula = New CLS_CRYSTAL_VTA_CV
                        Case "CRYSTAL_MELTANIA_CV" : objFormula = New CLS_CRYSTAL_MELTANIA_CV
                        Case "CRYSTAL_SYTEFEN" : objFormula = New CLS_CRYSTAL_SYTEFEN

                        Case "PELRELIA_033" : objFormula = New CLS_PELRELIA_033
                        Case "CRYSTAL_CUN_034" : objFormula = New CLS_CRYSTAL_CUN_034

                        Case "SOLTANEX" : objFormula = New CLS_SOLTANEX

                        Case "BRISATIX" : objFormula = New CLS_BRISATIX
                        Case "PELBENEX" : objFormula = New CLS_PELBENEX

                        Case Else
                            ' Exit Function ends the whole run, not just this worker. Workers
                            ' before it are already saved, but this worker's concepts are not
                            ' updated, its collections are not cleared, and the backup never runs.
                            ' The bar is left where it stopped.
                            MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Function

                    End Select

                    ' The formula is chosen before this check, so a worker with an unknown form
                    ' key aborts the run even when that worker would not be calculated.
                    If tmpTrabajador.CalcularNomina Then

                        ' The formula gets the worker, the period and all four collections. The
                        ' Update below saves whatever ColConceptosT holds after this call returns.
                        objFormula.ProcesarCalculoPeriodoEspecial(tmpTrabajador, objPeriodo,
                                   ColConceptosT, ColSaldos, colTiempoEx, ColConceptosA)

                    End If

                    ' Only the concepts collection is saved, and it is saved even when the formula
                    ' was skipped. The payroll type is passed through CStr here but through
                    ' ToString.Trim to EmpCalc. Unlike the other three collections, this one is
                    ' used without a Nothing check.
                    ColConceptosT.Update(CveEmpresa.Trim, CStr(objPeriodo.TipoNomina))
                    ' Clearing after Update empties the collection once its contents have been
                    ' written, before the next worker's collections are loaded.
                    ColConceptosT.Clear()

                    ' These three collections are checked for Nothing before Clear, so an empty
                    ' result from any loader does not end the run here.
                    If ColConceptosA IsNot Nothing Then ColConceptosA.Clear()
                    If colTiempoEx IsNot Nothing Then colTiempoEx.Clear()
                    If ColSaldos IsNot Nothing Then ColSaldos.Clear()

                Next


            End With

            lProceso.Text = "Respaldando calculo ..."
            ' This extra step after the loop is clamped at Maximum if the bar is already full.
            pBar.PerformStep()
            Application.DoEvents()

            ' The backup runs once, after every worker has been processed, and only when no abort
            ' or exception happened first.
            ExecutaRespaldoTablasNomina_(CStr(objPeriodo.TipoNomina), CveEmpresa.Trim)

            ' This text is not repainted until the DoEvents that follows the bar reset.
            lProceso.Text = ("Generando Reporte ....")

            ' Value is set to 0 before Maximum is set to 0, so Value never lies above the new
            ' Maximum, which the ProgressBar would reject.
            pBar.Value = 0
            pBar.Maximum = 0
            Application.DoEvents()

        Catch ex As Exception
            ' The message names the method and shows the exception text. The exception is not
            ' rethrown, so the caller carries on unaware of the failure.
            MessageBox.Show("CLS_CALCULO.CalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
