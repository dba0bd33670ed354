' Runs the year-end bonus calculation for a set of workers and shows progress on a label and a
' progress bar that the caller passes in. Workers are taken in collection order. For each one the
' code prepares the worker with EmpCalc, loads the worker's regular and annual concept lists, and
' reloads the shared gPARAMS02 settings for that worker and the period's Ejercicio. The
' ClaveFormulario key from those settings selects one formula class, which runs either the full
' bonus calculation or the c_NO_CALCULADO_INCAPACITADO path on the regular concept list. That list
' is then saved through Update and cleared before the next worker starts. One payroll-table backup
' follows the loop, and an unknown key or any exception ends the whole run with a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports MinetraCore.FECHAS.CORE
Imports System.Windows.Forms
Imports MinetraCore.data.mysql_db.clases


Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO


#Region "AGUINALDO"

    ''' <summary>
    ''' Runs the year-end bonus calculation for every worker in Trabajadores, one at a time on the
    ''' UI thread, then backs up the payroll tables once for the company and payroll type.
    ''' Trabajadores, Periodo, the label, the bar and CveEmpresa must all be set. A Nothing in any
    ''' of them raises an exception that the Catch below turns into a message box, ending the run.
    ''' An empty worker collection skips the loop, so the backup still runs with nothing newly
    ''' calculated.
    ''' </summary>
    Public Shared Function CalculoAguinaldo(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String)
        ' The Try covers everything from the progress setup to the final repaint, and there is no
        ' Finally. On an exception the label and bar keep whatever they showed at that moment. The
        ' function declares no return type and never assigns a result. Callers therefore receive
        ' Nothing on every path: the normal end, the Case Else exit and the Catch.
        Try


            ' _Periodo refers to the same object as Periodo. The EmpCalc call reads Periodo
            ' directly and every other step reads _Periodo. Neither name is reassigned, so both
            ' give the same values.
            Dim _Periodo As CLS_PERIODO = Periodo
            ' _Trabajadores is the same collection the caller passed. Its Count is read once,
            ' before the loop, to size the bar. A Nothing collection therefore fails before any
            ' worker is touched, and the Catch reports it.
            Dim _Trabajadores As CLS_COLLECTION_TRABAJADORES = Trabajadores
            ' This is declared outside the loop and used as the For Each control variable, so it
            ' keeps pointing at the last worker after the loop ends. Nothing after the loop reads
            ' it.
            Dim _Trabajador As CLS_TRABAJADORc
            ' This is declared without a value, so it starts as Nothing, and no statement in this
            ' method assigns it. It is passed as the balances argument of every
            ' ProcesarCalculoAguinaldo call. The Nothing check before its Clear at the end of each
            ' iteration covers the case where it stays Nothing.
            Dim _Saldos As CLS_SALDOS_COLLECTION
            ' Like _Saldos, this is never assigned in this method. It is passed as the overtime
            ' argument of every full bonus calculation and is cleared at the end of an iteration
            ' only when it is not Nothing.
            Dim _TiemposExtra As CLS_TIEMPoEXTRA_COLLECTION
            ' This is replaced on every iteration by GetTrabajadorConceptosToCalculo. The Clear at
            ' the end of an iteration therefore empties the list of the worker just saved, and no
            ' list is carried into the next worker.
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            ' This is replaced on every iteration, like _Conceptos. It is never passed to Update
            ' in this method. It only feeds the full bonus calculation and is then cleared.
            Dim _Conceptos_Anuales As CLS_COLLECTION_CONCEPTOS

            ' Value is reset before Maximum is set so the bar starts empty for this run. Maximum
            ' equals the worker count, so with a Step of 1 each worker moves the bar by one: 120
            ' workers give a Maximum of 120.
            pBar.Value = 0
            ' Step is not set in this method, so each PerformStep moves the bar by whatever Step
            ' the control already has. A WinForms ProgressBar keeps a default Step of 10. With
            ' that default and Maximum 100, the bar would be full after the tenth worker, because
            ' PerformStep stops at Maximum. With no workers, Maximum becomes 0 and the bar stays
            ' empty.
            pBar.Maximum = _Trabajadores.Count
            ' Repaints the reset bar before the first worker starts.
            Application.DoEvents()

            ' Workers are handled strictly in collection order, and each one is calculated, saved
            ' and cleared before the next one begins.
            For Each _Trabajador In _Trabajadores
                ' Shows the trimmed worker key so the user can see which worker is being processed
                ' if the run stops.
                lProceso.Text = "Realizando cálculo (" & _Trabajador.Clave.Trim & ")"
                ' The step is taken before this worker is calculated. The bar therefore counts
                ' workers started, not workers finished, and it is full while the last worker is
                ' still being processed.
                pBar.PerformStep()
                ' DoEvents lets the label and bar repaint during the long loop on the UI thread.
                ' It also lets other window messages, including clicks on the form, be handled in
                ' the middle of the run.
                Application.DoEvents()

                ' Runs for each worker before that worker's concept lists are loaded. It receives
                ' the company, payroll type, period key and worker key, all trimmed.
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, _Trabajador.Clave.Trim, 1)

                ' Loaded fresh for each worker. This is the list that is filled by the formula
                ' class, then saved and cleared at the end of the iteration.
                _Conceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(_Trabajador.Clave)
                ' Annual concepts for the same worker. They are passed only to the full bonus
                ' calculation, never to c_NO_CALCULADO_INCAPACITADO.
                _Conceptos_Anuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(_Trabajador.Clave)


                ' gPARAMS02 is shared state and is reloaded for every worker before the Select
                ' reads ClaveFormulario. Each worker is therefore routed by their own settings for
                ' the period's Ejercicio, not by the previous worker's. This load must stay ahead
                ' of the Select.
                gPARAMS02.LoadParametrosByTrabajadorByEjercicio(_Trabajador.Clave.Trim, _Periodo.Ejercicio)


                ' The key is upper-cased and trimmed before matching. Stored keys therefore match
                ' regardless of case or surrounding spaces, and every Case label must be written
                ' in upper case or it can never match. Each Case compares the whole string, so
                ' "CRYSTAL_LORRITOR" does not catch "IXLEDOR" and the order of the Cases does
                ' not change which one runs. If the same label were listed twice, only the first
                ' would ever run. A new formula set needs its own Case with the same two-branch
                ' shape, and its class must provide both ProcesarCalculoAguinaldo and
                ' c_NO_CALCULADO_INCAPACITADO.
                Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                    ' The key is upper-cased with the current culture. Under a Turkish culture, a
                    ' stored talvitia becomes TALVİTİA with dotted capital I's, so it does not
                    ' equal this label and falls to Case Else. If ClaveFormulario is Nothing, the
                    ' ToUpper call in the Select throws, and the Catch ends the run before this
                    ' worker is updated.
                    Case "TALVITIA"
                        ' The formula object is created inside the loop, so each worker gets a
                        ' fresh instance and no field values carry over from the previous worker.
                        ' Each Case is its own block, which is why every branch can declare a
                        ' variable named calculo.
                        Dim calculo As New FORMULAS.CLS_TALVITIA()


                        ' CalcularNomina picks between the full bonus calculation, which also gets
                        ' the balances, overtime and annual concepts, and
                        ' c_NO_CALCULADO_INCAPACITADO, which gets only the worker, the period and
                        ' the regular concepts. Both branches leave their results in _Conceptos
                        ' for the Update after the Select.
                        If _Trabajador.CalcularNomina Then
                            ' The arguments go in this order: worker, period, regular concepts,
                            ' balances, overtime and annual concepts. Balances and overtime are
                            ' the two variables this method never assigns, so the formula class
                            ' receives whatever they hold at this point. For the first worker that
                            ' is Nothing.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            ' This path is taken when CalcularNomina is False. The worker has
                            ' still gone through EmpCalc and both concept loads, and the Update
                            ' after the Select still runs. Its regular concepts are therefore
                            ' saved from this path's result rather than skipped.
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' Case labels are string constants compared under the file's Option Compare
                    ' setting. The key has already been upper-cased, so upper-case labels such as
                    ' GFX match under both Binary and Text comparison.
                    Case "GFX"
                        ' The Case key and the class name do not always match, as with "GFX" here.
                        ' To find the code for a configured key, search by the key, not by the
                        ' class name.
                        Dim calculo As New FORMULAS.CLS_FLAMENCO()


                        ' CalcularNomina is read here, after EmpCalc and both concept loads have
                        ' run for this worker. It is the only value that decides which of the two
                        ' formula methods is called.
                        If _Trabajador.CalcularNomina Then
                            ' GFX runs the full calculation on a CLS_FLAMENCO instance. The GFX_CV
                            ' key in the next Case uses CLS_FLAMENCO_CV, so the two keys never
                            ' share an instance or a class.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The Select expression is evaluated once per worker and then compared with
                    ' the labels. A stored gfx_cv reaches this Case and a stored gfx reaches the
                    ' previous one; the shared GFX prefix has no effect on matching.
                    Case "GFX_CV"
                        Dim calculo As New FORMULAS.CLS_FLAMENCO_CV()


                        ' This If has the same shape as in every other Case. Changing the
                        ' arguments of either formula method therefore means editing each Case of
                        ' this Select, since no shared helper makes these calls.
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' ALLE_CV runs CLS_WELDETEC_CV, and the plain ALLE Case further down runs
                    ' CLS_WELDETEC. Neither class name contains the key, so searching for ALLE
                    ' finds only these two labels.
                    Case "ALLE_CV"
                        Dim calculo As New FORMULAS.CLS_WELDETEC_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' VELNENEX_CV is matched here, well above the plain VELNENEX Case. Each key
                    ' runs its own class, and a VELNENEX_CV worker never reaches the VELNENEX
                    ' block.
                    Case "VELNENEX_CV"
                        Dim calculo As New FORMULAS.CLS_VELNENEX_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "CVCUN"
                        ' "CVCUN" runs CLS_WELREVO, another key whose name differs from its
                        ' class.
                        Dim calculo As New FORMULAS.CLS_WELREVO()


                        If _Trabajador.CalcularNomina Then
                            ' The full calculation for a CVCUN worker receives the same six
                            ' arguments as every other class. The concepts it fills are written by
                            ' Update with the trimmed company key and the period's payroll type,
                            ' the same pair the backup receives at the end.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "PAL"
                        ' "PAL" runs CLS_PALLADIUM, so a search for the class name will not find
                        ' this key.
                        Dim calculo As New FORMULAS.CLS_PALLADIUM()


                        ' If this call throws for the 7th worker of 20, workers 1 to 6 have
                        ' already been saved by Update and workers 7 to 20 are not processed. The
                        ' Catch then shows a single message for the whole run.
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "QRMTY"
                        ' New runs the class's parameterless constructor once for every worker
                        ' routed to this key. If 50 workers are keyed QRMTY, one run creates 50
                        ' CLS_QRMTY instances, one after another.
                        Dim calculo As New FORMULAS.CLS_QRMTY()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The key is the same word as the root namespace, but it is only a string
                    ' label. The match does not depend on the namespace or on the company passed
                    ' in CveEmpresa, which the Select never reads.
                    Case "LORVAVEX"
                        Dim calculo As New FORMULAS.CLS_LORVAVEX()


                        If _Trabajador.CalcularNomina Then
                            ' Call ignores any value ProcesarCalculoAguinaldo might return. What
                            ' Update later saves depends only on what the method leaves in the
                            ' objects passed to it.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The formula key is loaded per worker, so one run can mix classes. Three
                    ' workers keyed NASAF, GFX and NASAF create two CLS_NASAF instances and one
                    ' CLS_FLAMENCO, each used for a single worker.
                    Case "NASAF"
                        Dim calculo As New FORMULAS.CLS_NASAF()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' BRISAVAN and BRISATIX, near the end of the Select, share a prefix but are
                    ' separate labels with separate classes. A worker keyed BRISAVAN never runs
                    ' CLS_BRISATIX.
                    Case "BRISAVAN"
                        Dim calculo As New FORMULAS.CLS_BRISAVAN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "HYATTRM"
                        ' VB identifiers ignore case, so CLS_HYATTrm refers to the same class
                        ' however it is capitalised. The key itself still has to be upper case.
                        Dim calculo As New FORMULAS.CLS_HYATTrm()


                        If _Trabajador.CalcularNomina Then
                            ' The class name is written in mixed case while the label is upper
                            ' case. Only the label has to match the upper-cased key; the
                            ' identifier's capitalisation has no effect in VB.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' A stored key with spaces around it, such as "  ALLE ", is trimmed to ALLE
                    ' and lands here. "ALLE CV", with an inner space, matches neither this Case
                    ' nor ALLE_CV, because Trim removes only leading and trailing whitespace. It
                    ' goes to Case Else.
                    Case "ALLE"
                        Dim calculo As New FORMULAS.CLS_WELDETEC()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' ROYAL follows the common layout, in which the class name is the key with
                    ' CLS_ in front. Keys that break this pattern are noted at their own Case.
                    Case "ROYAL"
                        Dim calculo As New FORMULAS.CLS_ROYAL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' DALVOBEX is matched as a whole string. A stored DALVOBEX2 or DALVOBEX_CV has
                    ' no Case of its own here and would end the run in Case Else rather than fall
                    ' back to this class.
                    Case "DALVOBEX"
                        Dim calculo As New FORMULAS.CLS_DALVOBEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "VELNENEX"
                        ' The plain VELNENEX key creates CLS_VELNENEX. The _CV variant near the
                        ' top of the Select uses CLS_VELNENEX_CV, so the two configurations can
                        ' change independently.
                        Dim calculo As New FORMULAS.CLS_VELNENEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "MELVIZO"
                        Dim calculo As New FORMULAS.CLS_MELVIZO()
                        ' This branch follows the same two-way pattern as every other Case. Only
                        ' the class differs.
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "LORVEZA"
                        Dim calculo As New FORMULAS.CLS_LORVEZA()


                        If _Trabajador.CalcularNomina Then
                            ' The full calculation here is followed by a blank line inside the If.
                            ' This has no effect; control goes straight to End If and then to the
                            ' Update after the Select.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)

                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' LORVADEX and LORVEZA differ by only a few letters and run unrelated classes.
                    ' A misspelt stored key is not matched to a near label; it goes to Case Else
                    ' and ends the run.
                    Case "LORVADEX"
                        Dim calculo As New FORMULAS.CLS_LORVADEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' GARDAZO and GARDARIO, further down, are separate labels. Both are compared
                    ' in full, so the shared GARDA start does not route one to the other's class.
                    Case "GARDAZO"
                        Dim calculo As New FORMULAS.CLS_GARDAZO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "DELPHI"
                        ' "DELPHI" runs CLS_NORBEREX. The key is shorter than the class name.
                        Dim calculo As New FORMULAS.CLS_NORBEREX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The incapacitated path for RALMEDOR is followed by a blank line before End
                    ' If, as for LORVEZA. The layout does not change which calls run.
                    Case "RALMEDOR"
                        Dim calculo As New FORMULAS.CLS_RALMEDOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)

                        End If

                    Case "PELDADOR"
                        Dim calculo As New FORMULAS.CLS_PELDADOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' REEF matches only the bare key. REEF28 in the next Case is a separate label,
                    ' and a stored "REEF 28" or "REEF_28" matches neither and ends the run in Case
                    ' Else.
                    Case "REEF"
                        Dim calculo As New FORMULAS.CLS_REEF()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' REEF28 contains digits but is compared as plain text, exactly like the
                    ' all-letter labels. The class name repeats the digits after the CLS_ prefix.
                    Case "REEF28"
                        Dim calculo As New FORMULAS.CLS_REEF28()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' SOLVER, SOLRADOR, SOLBENO and SOLTANEX all start with SOL. Each needs an
                    ' exact, whole-key match, and each creates its own class.
                    Case "SOLVER"
                        Dim calculo As New FORMULAS.CLS_SOLVER()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "MELRIVAN"
                        Dim calculo As New FORMULAS.CLS_MELRIVAN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' WELNOMEX and WELMEDEX, further down, are separate labels. Neither shares a
                    ' class with CVCUN, whose class is also named with WEL.
                    Case "WELNOMEX"
                        Dim calculo As New FORMULAS.CLS_WELNOMEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' ZENRANOR and ZENROZO, further down, are distinct labels with distinct
                    ' classes. A worker keyed ZENROZO never runs CLS_ZENRANOR.
                    Case "ZENRANOR"
                        Dim calculo As New FORMULAS.CLS_ZENRANOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' RSA is one of the shortest labels. A stored key of rsa or " RSA " still
                    ' matches after upper-casing and trimming, while RSA_ with any suffix does
                    ' not.
                    Case "RSA"
                        Dim calculo As New FORMULAS.CLS_RSA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The full calculation for a BAHIA worker gets the annual concept list loaded
                    ' for that worker alone. The list is replaced on the next iteration and
                    ' cleared at the end of this one.
                    Case "BAHIA"
                        Dim calculo As New FORMULAS.CLS_BAHIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' IXBEFEN, IXRALIO and IXLEDOR are three separate labels starting with IX.
                    ' None of them matches the others' keys.
                    Case "IXBEFEN"
                        Dim calculo As New FORMULAS.CLS_IXBEFEN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "VALMEVEL"
                        Dim calculo As New FORMULAS.CLS_VALMEVEL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "WELMEDEX"
                        Dim calculo As New FORMULAS.CLS_WELMEDEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' DRYCLEAN is compared exactly. A stored "DRY CLEAN" with an inner space keeps
                    ' that space after Trim and goes to Case Else.
                    Case "DRYCLEAN"
                        Dim calculo As New FORMULAS.CLS_DRYCLEAN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' VALRERO, VALMEVEL and VALVOVIA are separate labels that share the VAL start.
                    ' Each runs its own class.
                    Case "VALRERO"
                        Dim calculo As New FORMULAS.CLS_VALRERO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' TORVAVEX, TORLERA and TORMEVIO are independent labels. Their positions far
                    ' apart in the Select do not affect which one a worker reaches.
                    Case "TORVAVEX"
                        Dim calculo As New FORMULAS.CLS_TORVAVEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "JALDETRO"
                        Dim calculo As New FORMULAS.CLS_JALDETRO()


                        If _Trabajador.CalcularNomina Then
                            ' As in every Case, a worker keyed JALDETRO first had EmpCalc run with
                            ' the trimmed company, payroll type, period and worker keys. Only then
                            ' is the formula chosen, so EmpCalc has already run by the time this
                            ' call starts.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' TELVEDEX and TELBEREN, further down, are distinct labels. Matching one never
                    ' runs the other's class.
                    Case "TELVEDEX"
                        Dim calculo As New FORMULAS.CLS_TELVEDEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "GARDARIO"
                        Dim calculo As New FORMULAS.CLS_GARDARIO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' SYVILIA follows the usual pattern of key equals class name minus the CLS_
                    ' prefix. Its If block has the same two calls as the other Cases.
                    Case "SYVILIA"
                        Dim calculo As New FORMULAS.CLS_SYVILIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' FENDAZO and GARDAZO end alike but share nothing in matching, because each
                    ' label is compared against the whole key.
                    Case "FENDAZO"
                        Dim calculo As New FORMULAS.CLS_FENDAZO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "TELBEREN"
                        Dim calculo As New FORMULAS.CLS_TELBEREN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' JALSARA and JALDETRO are separate labels. A worker keyed JALSARA gets a
                    ' fresh CLS_JALSARA for this iteration only.
                    Case "JALSARA"
                        Dim calculo As New FORMULAS.CLS_JALSARA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' TALVIVEL is not TALVITIA. Both keys are upper-cased and compared in full, so
                    ' the two can never reach each other's class.
                    Case "TALVIVEL"
                        Dim calculo As New FORMULAS.CLS_TALVIVEL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' LORVINOR is one of several labels starting with LOR: LORVAVEX, LORVEZA,
                    ' LORVADEX and LORROREN. Each label needs an exact match.
                    Case "LORVINOR"
                        Dim calculo As New FORMULAS.CLS_LORVINOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' RESIDENCIAL is an ordinary word used as a key and is matched like any other
                    ' label. It has its own class and the same two-way choice on CalcularNomina.
                    Case "RESIDENCIAL"
                        Dim calculo As New FORMULAS.CLS_RESIDENCIAL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' ALDEVIA is matched only when the trimmed, upper-cased key equals it. A
                    ' stored aldevia in lower case matches here too, as long as the current
                    ' culture upper-cases the letters as usual.
                    Case "ALDEVIA"
                        Dim calculo As New FORMULAS.CLS_ALDEVIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' SELTERA's full calculation gets the same arguments as the other Cases. The
                    ' regular concept list it fills is saved right after the Select, whichever
                    ' path ran.
                    Case "SELTERA"
                        Dim calculo As New FORMULAS.CLS_SELTERA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' IXRALIO runs CLS_IXRALIO, a class distinct from those for the other IX
                    ' labels.
                    Case "IXRALIO"
                        Dim calculo As New FORMULAS.CLS_IXRALIO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' SOLRADOR is a separate label from SOLVER, SOLBENO and SOLTANEX. Each is
                    ' matched in full.
                    Case "SOLRADOR"
                        Dim calculo As New FORMULAS.CLS_SOLRADOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "ALMEVEL"
                        ' The key is compared as a string, so a leading digit is fine here even
                        ' though it could not start a VB identifier. The class name carries the
                        ' CLS_ prefix instead.
                        Dim calculo As New FORMULAS.CLS_ALMEVEL()


                        ' ALMEVEL's two branches follow the same rule as everywhere else. The full
                        ' calculation runs only when CalcularNomina is True, and
                        ' c_NO_CALCULADO_INCAPACITADO runs otherwise.
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL matches only the bare word. Every CRYSTAL_ key has its own Case, and
                    ' a stored CRYSTAL_ key that is not listed here does not fall back to this
                    ' class; it ends the run in Case Else.
                    Case "CRYSTAL"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_CIS_506 is handled in a separate Case near the end of the Select. A
                    ' worker keyed CRYSTAL_CIS never runs CLS_CRYSTAL_CIS_506.
                    Case "CRYSTAL_CIS"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CIS()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' Four other labels start with CRYSTAL_CUN: CRYSTAL_CUN2, CRYSTAL_CUN_CV,
                    ' CRYSTAL_CUN2_029 and CRYSTAL_CUN_034. Each needs an exact match, so this
                    ' Case runs only for CRYSTAL_CUN itself.
                    Case "CRYSTAL_CUN"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CUN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_CUN2 has no separator before the 2, unlike the numbered keys that
                    ' use an underscore. A stored CRYSTAL_CUN_2 matches neither this label nor
                    ' CRYSTAL_CUN.
                    Case "CRYSTAL_CUN2"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CUN2()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' RENBERO_CV and RENBERO_031 are handled in separate Cases further down. This
                    ' Case runs only for the bare RENBERO key.
                    Case "RENBERO"
                        Dim calculo As New FORMULAS.CLS_RENBERO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_MOS is a single label with no numbered or _CV variant in this
                    ' Select. A stored CRYSTAL_MOS_ key with any suffix ends the run.
                    Case "CRYSTAL_MOS"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_MOS()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' PELRELIA_033 near the end is a separate label. PELRELIA workers always get
                    ' CLS_PELRELIA.
                    Case "PELRELIA"
                        Dim calculo As New FORMULAS.CLS_PELRELIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' This key has two variants elsewhere in the Select, CRYSTAL_MELTANIA_CV and
                    ' CRYSTAL_MELTANIA_507. Each creates its own class.
                    Case "CRYSTAL_MELTANIA"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_MELTANIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_PELTENO has a single label. Its If block has the same two calls with
                    ' the same arguments as every other Case.
                    Case "CRYSTAL_PELTENO"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_PELTENO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' IXLEDOR is compared in full and runs CLS_IXLEDOR. Unrelated CRYSTAL_ labels
                    ' have no effect on whether it matches.
                    Case "IXLEDOR"
                        Dim calculo As New FORMULAS.CLS_IXLEDOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "CRYSTAL_LORRITOR"
                        ' This exact match is separate from "IXLEDOR" and
                        ' "CRYSTAL_LORRITOR_505". Each key runs its own class.
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_LORRITOR()


                        If _Trabajador.CalcularNomina Then
                            ' For CRYSTAL_LORRITOR the full calculation gets this worker's
                            ' concepts, which were loaded after EmpCalc ran for the same worker.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_DRANORO_027 and CRYSTAL_DRANORO_550 are separate labels further
                    ' down. This Case runs only when the key is exactly CRYSTAL_DRANORO.
                    Case "CRYSTAL_DRANORO"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_DRANORO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' CRYSTAL_SFO has numbered variants _028 and _504, each with its own Case and
                    ' class. Only the bare key reaches this Case.
                    Case "CRYSTAL_SFO"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_SFO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' CRYSTAL_LANRANIA_512 is a separate label near the end. This Case covers only
                    ' the unnumbered key.
                    Case "CRYSTAL_LANRANIA"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_LANRANIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_VTA has two variants, CRYSTAL_VTA_CV and CRYSTAL_VTA_030, each
                    ' matched separately with its own class.
                    Case "CRYSTAL_VTA"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_VTA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' The digit in B2B is just part of the text being compared. CRYSTAL_B2B_513
                    ' further down is a different label.
                    Case "CRYSTAL_B2B"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_B2B()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' DRATEREL_514 is handled near the end of the Select, after several CRYSTAL_
                    ' numbered keys. That position does not matter because each label is compared
                    ' exactly.
                    Case "DRATEREL"
                        Dim calculo As New FORMULAS.CLS_DRATEREL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_SHAM has a single label and class. The worker's concepts are saved
                    ' after either of its two branches runs.
                    Case "CRYSTAL_SHAM"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_SHAM()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "CRYSTAL_BELVOTRA"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_BELVOTRA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' In this Case and the one before it, End If is followed directly by the next
                    ' Case with no blank line. The layout does not affect matching, and control
                    ' still leaves the Select after the If.
                    Case "CRYSTAL_TALBEVIO"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_TALBEVIO()

                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' DRATAVO_518 is a separate label further down. The bare DRATAVO key always
                    ' creates CLS_DRATAVO.
                    Case "DRATAVO"
                        Dim calculo As New FORMULAS.CLS_DRATAVO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' LORROREN is matched in full. None of the other LOR labels can reach it.
                    Case "LORROREN"
                        Dim calculo As New FORMULAS.CLS_LORROREN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_INS and CRYSTAL_COL are single labels, each with one class. A worker
                    ' keyed either one follows the same two-way choice on CalcularNomina.
                    Case "CRYSTAL_INS"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_INS()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "CRYSTAL_COL"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_COL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' RENVOTIX and RENBERO share only the REN start and are unrelated labels.
                    Case "RENVOTIX"
                        Dim calculo As New FORMULAS.CLS_RENVOTIX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' ELLAVO's Case begins right after the previous End If. Each Case still ends
                    ' where the next Case or Case Else begins.
                    Case "ELLAVO"
                        Dim calculo As New FORMULAS.CLS_ELLAVO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' VALVOVIA is a separate label from VALRERO and VALMEVEL, with its own class.
                    Case "VALVOVIA"
                        Dim calculo As New FORMULAS.CLS_VALVOVIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' VELNOTRO is not a variant of VELNENEX. It is matched on its own and creates
                    ' CLS_VELNOTRO.
                    Case "VELNOTRO"
                        Dim calculo As New FORMULAS.CLS_VELNOTRO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' TORLERA creates CLS_TORLERA for each worker keyed with it. The instance is
                    ' referenced only by calculo and becomes unreachable once this Case ends.
                    Case "TORLERA"
                        Dim calculo As New FORMULAS.CLS_TORLERA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "NOMINABASE"
                        ' "NOMINABASE" runs CLS_NOMINA_BASE, and the underscore appears only in
                        ' the class name.
                        Dim calculo As New FORMULAS.CLS_NOMINA_BASE()


                        If _Trabajador.CalcularNomina Then
                            ' The NOMINABASE full calculation is called like all the others. Its
                            ' results in _Conceptos are saved by the single Update after the
                            ' Select, not inside this Case.
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    Case "NOMINABASESQL"
                        ' "NOMINABASESQL" is a separate key with its own class, not a variant
                        ' picked inside CLS_NOMINA_BASE.
                        Dim calculo As New FORMULAS.CLS_NOMINA_BASE_SQL()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' ZENROZO and ZENRANOR are independent labels with different classes.
                    Case "ZENROZO"
                        Dim calculo As New FORMULAS.CLS_ZENROZO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' CBMAESTROS is matched as a plain string. It has no _CV or numbered variant
                    ' in this Select.
                    Case "CBMAESTROS"
                        Dim calculo As New FORMULAS.CLS_CBMAESTROS()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' BRIDANIA and BRISAVAN both start with BRI but are compared as whole keys, so
                    ' neither reaches the other's class.
                    Case "BRIDANIA"
                        Dim calculo As New FORMULAS.CLS_BRIDANIA()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' A key stored with Ñ, such as diseño, upper-cases to DISEÑO and does not
                    ' equal this plain-N label. It goes to Case Else.
                    Case "DISENO"
                        Dim calculo As New FORMULAS.CLS_DISENO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If



                    Case "DISENOS"
                        ' "DISENOS" is matched separately from "DISENO" and runs a different
                        ' class, because the match is on the whole string.
                        Dim calculo As New FORMULAS.CLS_DISENOS()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' CYVEVIK creates CLS_CYVEVIK for each worker routed here. Both branches use
                    ' that one instance.
                    Case "CYVEVIK"
                        Dim calculo As New FORMULAS.CLS_CYVEVIK()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' OBMEVAN is matched in full after upper-casing and trimming, like every label
                    ' in this Select.
                    Case "OBMEVAN"
                        Dim calculo As New FORMULAS.CLS_OBMEVAN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If


                    ' BELRETRO and CRYSTAL_BELVOTRA are unrelated labels despite the shared BEL
                    ' letters.
                    Case "BELRETRO"
                        Dim calculo As New FORMULAS.CLS_BELRETRO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' TORMEVIO is a separate label from TORVAVEX and TORLERA and has its own
                    ' class.
                    Case "TORMEVIO"
                        Dim calculo As New FORMULAS.CLS_TORMEVIO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "SOLBENO"
                        ' Omitting the parentheses on New makes no difference in VB. This still
                        ' calls the parameterless constructor, as the other branches do.
                        Dim calculo As New FORMULAS.CLS_SOLBENO
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_TORTANOR_523 is a separate label near the end. This Case runs only
                    ' for the unnumbered key.
                    Case "CRYSTAL_TORTANOR"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_TORTANOR()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' PM_PELRIRIO, two Cases down, is a separate label. A PELRIRIO worker never
                    ' runs CLS_PM_PELRIRIO, and a PM_PELRIRIO worker never runs CLS_PELRIRIO.
                    Case "PELRIRIO"
                        Dim calculo As New FORMULAS.CLS_PELRIRIO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' PM_BAQ, PM_PELRIRIO and PM_NF share the PM_ prefix only in text. Each is
                    ' compared in full and creates its own class.
                    Case "PM_BAQ"
                        Dim calculo As New FORMULAS.CLS_PM_BAQ()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "PM_PELRIRIO"
                        Dim calculo As New FORMULAS.CLS_PM_PELRIRIO()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' PM_NF is the shortest PM_ label. A stored PM_NF with trailing spaces still
                    ' matches after Trim.
                    Case "PM_NF"
                        Dim calculo As New FORMULAS.CLS_PM_NF()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "CRYSTAL_CUN_CV"
                        ' The "_CV" keys are separate Cases with their own classes, not a flag on
                        ' the base key.
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CUN_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' RENBERO_CV is the only _CV variant of RENBERO. RENBERO_031 and the bare
                    ' RENBERO run other classes.
                    Case "RENBERO_CV"
                        Dim calculo As New FORMULAS.CLS_RENBERO_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_VTA_CV matches only this exact key. CRYSTAL_VTA and CRYSTAL_VTA_030
                    ' each have their own Case.
                    Case "CRYSTAL_VTA_CV"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_VTA_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_MELTANIA_CV runs CLS_CRYSTAL_MELTANIA_CV. The bare key and the _507
                    ' key are handled in other Cases.
                    Case "CRYSTAL_MELTANIA_CV"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_MELTANIA_CV()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_SYTEFEN has a single label and follows the usual two-way choice on
                    ' CalcularNomina.
                    Case "CRYSTAL_SYTEFEN"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_SYTEFEN()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "CRYSTAL_DRANORO_027"
                        ' Keys with a numeric suffix are distinct from the plain key, so
                        ' "CRYSTAL_DRANORO_027" and "CRYSTAL_DRANORO" run different classes.
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_DRANORO_027()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_SFO_028 and CRYSTAL_SFO_504 are both numbered variants of
                    ' CRYSTAL_SFO. Each is matched exactly and runs a different class.
                    Case "CRYSTAL_SFO_028"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_SFO_028()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_CUN2_029 extends CRYSTAL_CUN2 with a numeric suffix and is a
                    ' separate label from it.
                    Case "CRYSTAL_CUN2_029"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CUN2_029()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_VTA_030 is the numbered variant of CRYSTAL_VTA. Together with
                    ' CRYSTAL_VTA_CV, three labels start with CRYSTAL_VTA.
                    Case "CRYSTAL_VTA_030"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_VTA_030()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' RENBERO_031 runs its own class. Only an exact RENBERO_031 key reaches it.
                    Case "RENBERO_031"
                        Dim calculo As New FORMULAS.CLS_RENBERO_031()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' CRYSTAL_NORVALIX_032 is the only NORVALIX label. There is no unnumbered
                    ' CRYSTAL_NORVALIX Case, so that key would end the run in Case Else.
                    Case "CRYSTAL_NORVALIX_032"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_NORVALIX_032()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    Case "CRYSTAL_SFO_504"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_SFO_504()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_LORRITOR_505 is separate from the unnumbered CRYSTAL_LORRITOR and
                    ' creates CLS_CRYSTAL_LORRITOR_505.
                    Case "CRYSTAL_LORRITOR_505"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_LORRITOR_505()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    Case "CRYSTAL_CIS_506"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CIS_506()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_MELTANIA_507 is the third MELTANIA label, after the bare and _CV
                    ' keys. Each has its own class.
                    Case "CRYSTAL_MELTANIA_507"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_MELTANIA_507()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    Case "CRYSTAL_LANRANIA_512"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_LANRANIA_512()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_B2B_513 is matched only in full. The bare CRYSTAL_B2B key runs
                    ' CLS_CRYSTAL_B2B instead.
                    Case "CRYSTAL_B2B_513"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_B2B_513()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' DRATAVO_518 is the numbered variant of DRATAVO and creates CLS_DRATAVO_518.
                    Case "DRATAVO_518"
                        Dim calculo As New FORMULAS.CLS_DRATAVO_518()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    Case "CRYSTAL_TORTANOR_523"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_TORTANOR_523()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_DRANORO_550 is the third DRANORO label, alongside the bare key and
                    ' _027.
                    Case "CRYSTAL_DRANORO_550"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_DRANORO_550()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' DRATEREL_514 comes after CRYSTAL_DRANORO_550 and before PELRELIA_033, so the
                    ' numbered labels are not kept in numeric order. Every match is exact, so
                    ' reordering them would not change which class runs.
                    Case "DRATEREL_514"
                        Dim calculo As New FORMULAS.CLS_DRATEREL_514()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    Case "PELRELIA_033"
                        Dim calculo As New FORMULAS.CLS_PELRELIA_033()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' CRYSTAL_CUN_034 differs from CRYSTAL_CUN2_029 by the underscore before the
                    ' digits. A stored CRYSTAL_CUN034 matches neither.
                    Case "CRYSTAL_CUN_034"
                        Dim calculo As New FORMULAS.CLS_CRYSTAL_CUN_034()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If

                    ' SOLTANEX has its own class, distinct from the other SOL labels.
                    Case "SOLTANEX"
                        Dim calculo As New FORMULAS.CLS_SOLTANEX()


                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' BRISATIX's Case has no blank lines between its parts. Its behaviour is the
                    ' same as the spaced-out Cases.
                    Case "BRISATIX"
                        Dim calculo As New FORMULAS.CLS_BRISATIX()
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' PELBENEX is the last label before Case Else. By the time any key reaches
                    ' Case Else, EmpCalc and both concept loads have already run for that worker,
                    ' although its concepts are never passed to Update.
                    Case "PELBENEX"
                        Dim calculo As New FORMULAS.CLS_PELBENEX()
                        If _Trabajador.CalcularNomina Then
                            Call calculo.ProcesarCalculoAguinaldo(_Trabajador, _Periodo, _Conceptos, _Saldos, _TiemposExtra, _Conceptos_Anuales)
                        Else
                            Call calculo.c_NO_CALCULADO_INCAPACITADO(_Trabajador, _Periodo, _Conceptos)
                        End If
                    ' A formula key with no matching Case stops the whole run here, not just this
                    ' worker. Workers handled earlier in the loop have already had their concepts
                    ' passed to Update. This worker's concepts are never saved. The backup and the
                    ' final label and bar reset below are skipped, so the label keeps showing this
                    ' worker's key.
                    Case Else
                        ' Shows the key trimmed but in its configured case, so the user sees it as
                        ' it is stored, while the match above ignored case.
                        MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Exit Function leaves normally, so the Catch below does not run and no
                        ' second message appears.
                        Exit Function
                End Select
                ' Runs after either branch of the Select, so the concepts are saved whether the
                ' full bonus calculation ran or the c_NO_CALCULADO_INCAPACITADO path did.
                ' _Conceptos has no Nothing check. GetTrabajadorConceptosToCalculo must return a
                ' list, or the resulting exception ends the run through the Catch.
                _Conceptos.Update(CveEmpresa.Trim, _Periodo.TipoNomina)

                ' Clearing has to come after Update. Moving it above would hand Update an empty
                ' list and nothing for this worker would be saved.
                _Conceptos.Clear()
                ' The annual list is only used by ProcesarCalculoAguinaldo, so it is guarded
                ' against Nothing before clearing.
                If Not _Conceptos_Anuales Is Nothing Then _Conceptos_Anuales.Clear()

                ' Guarded against Nothing, unlike _Conceptos, so clearing never throws for these
                ' optional lists.
                If Not _TiemposExtra Is Nothing Then _TiemposExtra.Clear()
                ' Cleared last, after the worker's concepts have been saved, so nothing from this
                ' worker remains in the lists.
                If Not _Saldos Is Nothing Then _Saldos.Clear()

            Next

            ' Reached only after every worker is saved, so this label means the calculation loop
            ' completed.
            lProceso.Text = "Respaldando calculo ..."
            ' PerformStep never pushes Value past Maximum, so this extra step after the loop
            ' leaves a full bar full instead of failing.
            pBar.PerformStep()
            ' Repaints the label before the backup call, which may take a while and blocks the UI
            ' thread.
            Application.DoEvents()


            ' Runs once, only after every worker's concepts have passed through Update, so the
            ' backup covers the whole run. It is reached only when the loop finishes without an
            ' unknown formula key or an exception.
            ExecutaRespaldoTablasNomina_(_Periodo.TipoNomina, CveEmpresa.Trim)


            ' Only the label and bar are updated here. This method does not produce the report
            ' itself.
            lProceso.Text = "Generando Reporte ...."
            ' Value is set to zero before Maximum is lowered to zero. The bar ends empty and Value
            ' stays within the new range.
            pBar.Value = 0
            ' With Minimum and Maximum both at 0, the bar has no range left. The next run sets
            ' Maximum again from the worker count before stepping.
            pBar.Maximum = 0
            ' Final repaint so the reset bar and the new label are visible when control returns to
            ' the caller.
            Application.DoEvents()


        Catch ex As Exception
            ' Any exception from any worker ends the whole run. Workers already updated keep their
            ' saved concepts, and the backup does not run. The message is prefixed with the method
            ' name so the source of the failure shows in the dialog.
            MessageBox.Show("CLS_CALCULO.CalculoAguinaldo : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
