' Runs the payroll calculation for a set of workers one at a time on the UI thread. For each
' worker it prepares the calculation tables, loads the worker's basic record and the yearly
' parameters into the shared global gPARAMS02, and picks a formula class from the formula key
' found there. It then loads the worker's period concepts, annual concepts, overtime and loan
' balances, hands them to the formula object and writes the period concepts back. After every
' worker is done it updates the period's calculated state and backs up the payroll tables.
' Progress goes to a Label and a ProgressBar supplied by the caller, and errors are shown in
' message boxes rather than thrown. Option Strict Off is what allows ProcesarCalculoNomina to be
' called on a variable typed Object.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Math
Imports System.Enum
Imports System.Array
Imports LORVAVEX.ESPIRIT.EXCEL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

    ''' <summary>
    ''' The function has no Return statement, so callers get Nothing. Results reach the database
    ''' through each worker's concept collection and the backup step. Trabajadores drives both the
    ''' loop and the progress range. Periodo supplies the payroll type, period key and fiscal year,
    ''' and CveEmpresa is trimmed before each use.
    ''' </summary>
    Public Shared Function CalculoNomina(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As System.Windows.Forms.Label, ByVal pBar As System.Windows.Forms.ProgressBar, ByVal CveEmpresa As String)
        Dim Trabajador As CLS_TRABAJADORc
        ' These four collections are reloaded for every worker at the ProcesarCalculo label and
        ' cleared once the formula has run, so no items carry over from one worker to the next.
        Dim ConceptosPeriodo As CLS_COLLECTION_CONCEPTOS
        Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
        Dim SaldosDePrestamosDeTrabajador As CLS_SALDOS_COLLECTION
        Dim TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
        ' Typed Object so that any formula class chosen in the Select Case can be stored here. The
        ' ProcesarCalculoNomina call on it is bound at run time, so a class without a matching
        ' method fails only then, with a MissingMemberException caught by the outer handler.
        Dim F As Object

        ' Any exception raised while processing a worker ends the whole run here. Workers already
        ' updated keep their written concepts, later workers are not calculated, and the status
        ' update and backup after the loop are skipped.
        Try
            ' Only the progress-bar setup is guarded here, and a Nothing collection failing on
            ' Count is reported as having no workers. An empty collection does not throw: Maximum
            ' becomes 0, the loop runs zero times, and the run goes straight to the status update
            ' and backup.
            Try
                ' Value is zeroed before Maximum is set, so the bar restarts from empty even if an
                ' earlier run left it full.
                pBar.Value = 0
                pBar.Maximum = Trabajadores.Count
                Application.DoEvents()

            Catch ex As Exception
                MessageBox.Show("No existen trabajadores a calcular")
                ' Leaves before EmpCalc or any loader has run for any worker.
                Exit Function
            End Try

            ' Workers are processed in collection order, and each one finishes completely before
            ' the next starts. This matters because the formula parameters live in the shared
            ' gPARAMS02, which is reloaded for every worker.
            For Each Trabajador In Trabajadores
                lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"

                ' PerformStep advances by the bar's Step and stops at Maximum. With 3 workers and
                ' the default step of 1, the bar reads 3 of 3 as the third worker starts, and the
                ' extra step after the loop cannot push it past the end.
                pBar.PerformStep()
                ' DoEvents lets the label and bar repaint during this long loop on the UI thread,
                ' and it also lets the form process other queued messages while the calculation
                ' runs.
                Application.DoEvents()

                'Inicializar Tablas de Trabajo del Motor de Nomina
                CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trabajador.Clave.Trim, 1)

                'cargar Kardex Trabajador
                Trabajador.LoadKardexBasico()

                ' Loads the worker's parameters for the period's fiscal year into the global
                ' gPARAMS02. ClaveFormulario is read from there below, so this call has to run
                ' before the label text and the Select Case use it.
                LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trabajador.Clave.Trim, Periodo.Ejercicio)

                ' The formula key is shown before it is matched, so if the run aborts on an
                ' unknown key, the label still names both the worker and the key.
                lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ") cargando formulario " & LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim
                Application.DoEvents()

                ' The key is upper-cased and trimmed before matching so that case or surrounding
                ' spaces in the stored value do not matter, which is why every Case label is
                ' written in capitals. For example, a stored key of " gfx_cv " becomes "GFX_CV"
                ' and creates CLS_FLAMENCO_CV. Several keys do not match their class name (GFX,
                ' ALLE, ALLE_CV, CVCUN, DELPHI, NOMINABASE), so check the class here rather than
                ' guess it from the key.
                Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim

                    ' Each Case only creates the formula object and jumps to the shared
                    ' ProcesarCalculo label, so the per-worker loading and saving code exists
                    ' once. To add a formula, insert a Case with its upper-case key before Case
                    ' Else, assign F, and end with GoTo ProcesarCalculo. Without the GoTo, the
                    ' Case would leave the Select and the loop would move to the next worker with
                    ' nothing loaded or saved for this one.
                    Case "TALVITIA"
                        F = New FORMULAS.CLS_TALVITIA
                        GoTo ProcesarCalculo
                    Case "GFX"
                        F = New FORMULAS.CLS_FLAMENCO
                        GoTo ProcesarCalculo
                    Case "GFX_CV"
                        F = New FORMULAS.CLS_FLAMENCO_CV
                        GoTo ProcesarCalculo
                    Case "ALLE_CV"
                        F = New FORMULAS.CLS_WELDETEC_CV
                        GoTo ProcesarCalculo
                    Case "VELNENEX_CV"
                        F = New FORMULAS.CLS_VELNENEX_CV
                        GoTo ProcesarCalculo
                    Case "CVCUN"
                        F = New FORMULAS.CLS_WELREVO
                        GoTo ProcesarCalculo
                    Case "PAL"
                        F = New FORMULAS.CLS_PALLADIUM
                        GoTo ProcesarCalculo
                    Case "QRMTY"
                        F = New FORMULAS.CLS_QRMTY
                        GoTo ProcesarCalculo
                    Case "LORVAVEX"
                        F = New FORMULAS.CLS_LORVAVEX
                        GoTo ProcesarCalculo
                    Case "NASAF"
                        F = New FORMULAS.CLS_NASAF
                        GoTo ProcesarCalculo
                    Case "BRISAVAN"
                        F = New FORMULAS.CLS_BRISAVAN
                        GoTo ProcesarCalculo
                    Case "HYATTRM"
                        F = New FORMULAS.CLS_HYATTrm
                        GoTo ProcesarCalculo
                    Case "ALLE"
                        F = New FORMULAS.CLS_WELDETEC
                        GoTo ProcesarCalculo
                    Case "ROYAL"
                        F = New FORMULAS.CLS_ROYAL
                        GoTo ProcesarCalculo
                    Case "DALVOBEX"
                        F = New FORMULAS.CLS_DALVOBEX
                        GoTo ProcesarCalculo
                    Case "VELNENEX"
                        F = New FORMULAS.CLS_VELNENEX
                        GoTo ProcesarCalculo
                    Case "MELVIZO"
                        F = New FORMULAS.CLS_MELVIZO
                        GoTo ProcesarCalculo
                    Case "LORVEZA"
                        F = New FORMULAS.CLS_LORVEZA
                        GoTo ProcesarCalculo
                    Case "LORVADEX"
                        F = New FORMULAS.CLS_LORVADEX
                        GoTo ProcesarCalculo
                    Case "GARDAZO"
                        F = New FORMULAS.CLS_GARDAZO
                        GoTo ProcesarCalculo
                    Case "DELPHI"
                        F = New FORMULAS.CLS_NORBEREX
                        GoTo ProcesarCalculo
                    Case "RALMEDOR"
                        F = New FORMULAS.CLS_RALMEDOR
                        GoTo ProcesarCalculo
                    Case "PELDADOR"
                        F = New FORMULAS.CLS_PELDADOR
                        GoTo ProcesarCalculo
                    Case "SYTETIX"
                        F = New FORMULAS.CLS_SYTETIX
                        GoTo ProcesarCalculo
                    Case "REEF"
                        F = New FORMULAS.CLS_REEF
                        GoTo ProcesarCalculo
                    Case "REEF28"
                        F = New FORMULAS.CLS_REEF28
                        GoTo ProcesarCalculo
                    Case "SOLVER"
                        F = New FORMULAS.CLS_SOLVER
                        GoTo ProcesarCalculo
                    Case "MELRIVAN"
                        F = New FORMULAS.CLS_MELRIVAN
                        GoTo ProcesarCalculo
                    Case "WELNOMEX"
                        F = New FORMULAS.CLS_WELNOMEX
                        GoTo ProcesarCalculo
                    Case "ZENRANOR"
                        F = New FORMULAS.CLS_ZENRANOR
                        GoTo ProcesarCalculo
                    Case "RSA"
                        F = New FORMULAS.CLS_RSA
                        GoTo ProcesarCalculo
                    Case "BAHIA"
                        F = New FORMULAS.CLS_BAHIA
                        GoTo ProcesarCalculo
                    Case "IXBEFEN"
                        F = New FORMULAS.CLS_IXBEFEN
                        GoTo ProcesarCalculo
                    Case "VALMEVEL"
                        F = New FORMULAS.CLS_VALMEVEL
                        GoTo ProcesarCalculo
                    Case "WELMEDEX"
                        F = New FORMULAS.CLS_WELMEDEX
                        GoTo ProcesarCalculo
                    Case "DRYCLEAN"
                        F = New FORMULAS.CLS_DRYCLEAN
                        GoTo ProcesarCalculo
                    Case "VALRERO"
                        F = New FORMULAS.CLS_VALRERO
                        GoTo ProcesarCalculo
                    Case "TORVAVEX"
                        F = New FORMULAS.CLS_TORVAVEX
                        GoTo ProcesarCalculo
                    Case "JALDETRO"
                        F = New FORMULAS.CLS_JALDETRO
                        GoTo ProcesarCalculo
                    Case "TELVEDEX"
                        F = New FORMULAS.CLS_TELVEDEX
                        GoTo ProcesarCalculo
                    Case "GARDARIO"
                        F = New FORMULAS.CLS_GARDARIO
                        GoTo ProcesarCalculo
                    Case "SYVILIA"
                        F = New FORMULAS.CLS_SYVILIA
                        GoTo ProcesarCalculo
                    Case "FENDAZO"
                        F = New FORMULAS.CLS_FENDAZO
                        GoTo ProcesarCalculo
                    Case "TELBEREN"
                        F = New FORMULAS.CLS_TELBEREN
                        GoTo ProcesarCalculo
                    Case "JALSARA"
                        F = New FORMULAS.CLS_JALSARA
                        GoTo ProcesarCalculo
                    Case "TALVIVEL"
                        F = New FORMULAS.CLS_TALVIVEL
                        GoTo ProcesarCalculo
                    Case "LORVINOR"
                        F = New FORMULAS.CLS_LORVINOR
                        GoTo ProcesarCalculo
                    Case "RESIDENCIAL"
                        F = New FORMULAS.CLS_RESIDENCIAL
                        GoTo ProcesarCalculo
                    Case "ALDEVIA"
                        F = New FORMULAS.CLS_ALDEVIA
                        GoTo ProcesarCalculo
                    Case "SELTERA"
                        F = New FORMULAS.CLS_SELTERA
                        GoTo ProcesarCalculo
                    Case "IXRALIO"
                        F = New FORMULAS.CLS_IXRALIO
                        GoTo ProcesarCalculo
                    Case "SOLRADOR"
                        F = New FORMULAS.CLS_SOLRADOR
                        GoTo ProcesarCalculo
                    Case "ALMEVEL"
                        F = New FORMULAS.CLS_ALMEVEL
                        GoTo ProcesarCalculo
                    Case "CRYSTAL"
                        F = New FORMULAS.CLS_CRYSTAL
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CIS"
                        F = New FORMULAS.CLS_CRYSTAL_CIS
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CUN"
                        F = New FORMULAS.CLS_CRYSTAL_CUN
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CUN2"
                        F = New FORMULAS.CLS_CRYSTAL_CUN2
                        GoTo ProcesarCalculo
                    Case "RENBERO"
                        F = New FORMULAS.CLS_RENBERO
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_MOS"
                        F = New FORMULAS.CLS_CRYSTAL_MOS
                        GoTo ProcesarCalculo
                    Case "PELRELIA"
                        F = New FORMULAS.CLS_PELRELIA
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_MELTANIA"
                        F = New FORMULAS.CLS_CRYSTAL_MELTANIA
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_PELTENO"
                        F = New FORMULAS.CLS_CRYSTAL_PELTENO
                        GoTo ProcesarCalculo
                    Case "IXLEDOR"
                        F = New FORMULAS.CLS_IXLEDOR
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_LORRITOR"
                        F = New FORMULAS.CLS_CRYSTAL_LORRITOR
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_DRANORO"
                        F = New FORMULAS.CLS_CRYSTAL_DRANORO
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_SFO"
                        F = New FORMULAS.CLS_CRYSTAL_SFO
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_LANRANIA"
                        F = New FORMULAS.CLS_CRYSTAL_LANRANIA
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_VTA"
                        F = New FORMULAS.CLS_CRYSTAL_VTA
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_B2B"
                        F = New FORMULAS.CLS_CRYSTAL_B2B
                        GoTo ProcesarCalculo
                    Case "DRATEREL"
                        F = New FORMULAS.CLS_DRATEREL
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_SHAM"
                        F = New FORMULAS.CLS_CRYSTAL_SHAM
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_BELVOTRA"
                        F = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_TALBEVIO"
                        F = New FORMULAS.CLS_CRYSTAL_TALBEVIO
                        GoTo ProcesarCalculo
                    Case "DRATAVO"
                        F = New FORMULAS.CLS_DRATAVO
                        GoTo ProcesarCalculo
                    Case "LORROREN"
                        F = New FORMULAS.CLS_LORROREN
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_INS"
                        F = New FORMULAS.CLS_CRYSTAL_INS
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_COL"
                        F = New FORMULAS.CLS_CRYSTAL_COL
                        GoTo ProcesarCalculo
                    Case "RENVOTIX"
                        F = New FORMULAS.CLS_RENVOTIX
                        GoTo ProcesarCalculo
                    Case "ELLAVO"
                        F = New FORMULAS.CLS_ELLAVO
                        GoTo ProcesarCalculo
                    Case "VALVOVIA"
                        F = New FORMULAS.CLS_VALVOVIA
                        GoTo ProcesarCalculo
                    Case "VELNOTRO"
                        F = New FORMULAS.CLS_VELNOTRO
                        GoTo ProcesarCalculo
                    Case "TORLERA"
                        F = New FORMULAS.CLS_TORLERA
                        GoTo ProcesarCalculo
                    Case "NOMINABASE"
                        F = New FORMULAS.CLS_NOMINA_BASE
                        GoTo ProcesarCalculo
                    Case "NOMINABASESQL"
                        F = New FORMULAS.CLS_NOMINA_BASE_SQL
                        GoTo ProcesarCalculo
                    Case "ZENROZO"
                        F = New FORMULAS.CLS_ZENROZO
                        GoTo ProcesarCalculo
                    Case "CBMAESTROS"
                        F = New FORMULAS.CLS_CBMAESTROS
                        GoTo ProcesarCalculo
                    Case "BRIDANIA"
                        F = New FORMULAS.CLS_BRIDANIA
                        GoTo ProcesarCalculo
                    Case "DISENO"
                        F = New FORMULAS.CLS_DISENO
                        GoTo ProcesarCalculo
                    Case "DISENOS"
                        F = New FORMULAS.CLS_DISENOS
                        GoTo ProcesarCalculo
                    Case "CYVEVIK"
                        F = New FORMULAS.CLS_CYVEVIK
                        GoTo ProcesarCalculo
                    Case "OBMEVAN"
                        F = New FORMULAS.CLS_OBMEVAN
                        GoTo ProcesarCalculo
                    Case "BELRETRO"
                        F = New FORMULAS.CLS_BELRETRO
                        GoTo ProcesarCalculo
                    Case "TORMEVIO"
                        F = New FORMULAS.CLS_TORMEVIO
                        GoTo ProcesarCalculo
                    Case "SOLBENO"
                        F = New FORMULAS.CLS_SOLBENO
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_TORTANOR"
                        F = New FORMULAS.CLS_CRYSTAL_TORTANOR
                        GoTo ProcesarCalculo
                    Case "PELRIRIO"
                        F = New FORMULAS.CLS_PELRIRIO
                        GoTo ProcesarCalculo
                    Case "PM_BAQ"
                        F = New FORMULAS.CLS_PM_BAQ
                        GoTo ProcesarCalculo
                    Case "PM_PELRIRIO"
                        F = New FORMULAS.CLS_PM_PELRIRIO
                        GoTo ProcesarCalculo
                    Case "PM_NF"
                        F = New FORMULAS.CLS_PM_NF
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CUN_CV"
                        F = New FORMULAS.CLS_CRYSTAL_CUN_CV
                        GoTo ProcesarCalculo
                    Case "RENBERO_CV"
                        F = New FORMULAS.CLS_RENBERO_CV
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_VTA_CV"
                        F = New FORMULAS.CLS_CRYSTAL_VTA_CV
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_MELTANIA_CV"
                        F = New FORMULAS.CLS_CRYSTAL_MELTANIA_CV
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_DRANORO_027"
                        F = New FORMULAS.CLS_CRYSTAL_DRANORO_027
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_SFO_028"
                        F = New FORMULAS.CLS_CRYSTAL_SFO_028
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CUN2_029"
                        F = New FORMULAS.CLS_CRYSTAL_CUN2_029
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_VTA_030"
                        F = New FORMULAS.CLS_CRYSTAL_VTA_030
                        GoTo ProcesarCalculo
                    Case "RENBERO_031"
                        F = New FORMULAS.CLS_RENBERO_031
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_NORVALIX_032"
                        F = New FORMULAS.CLS_CRYSTAL_NORVALIX_032
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_SFO_504"
                        F = New FORMULAS.CLS_CRYSTAL_SFO_504
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_LORRITOR_505"
                        F = New FORMULAS.CLS_CRYSTAL_LORRITOR_505
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CIS_506"
                        F = New FORMULAS.CLS_CRYSTAL_CIS_506
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_MELTANIA_507"
                        F = New FORMULAS.CLS_CRYSTAL_MELTANIA_507
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_LANRANIA_512"
                        F = New FORMULAS.CLS_CRYSTAL_LANRANIA_512
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_B2B_513"
                        F = New FORMULAS.CLS_CRYSTAL_B2B_513
                        GoTo ProcesarCalculo
                    Case "DRATAVO_518"
                        F = New FORMULAS.CLS_DRATAVO_518
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_TORTANOR_523"
                        F = New FORMULAS.CLS_CRYSTAL_TORTANOR_523
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_DRANORO_550"
                        F = New FORMULAS.CLS_CRYSTAL_DRANORO_550
                        GoTo ProcesarCalculo
                    Case "DRATEREL_514"
                        F = New FORMULAS.CLS_DRATEREL_514
                        GoTo ProcesarCalculo
                    Case "PELRELIA_033"
                        F = New FORMULAS.CLS_PELRELIA_033
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_CUN_034"
                        F = New FORMULAS.CLS_CRYSTAL_CUN_034
                        GoTo ProcesarCalculo
                    Case "CRYSTAL_SYTEFEN"
                        F = New FORMULAS.CLS_CRYSTAL_SYTEFEN
                        GoTo ProcesarCalculo
                    Case "SOLTANEX"
                        F = New FORMULAS.CLS_SOLTANEX
                        GoTo ProcesarCalculo
                    Case "BRISATIX"
                        F = New FORMULAS.CLS_BRISATIX
                        GoTo ProcesarCalculo
                    Case "PELBENEX"
                        F = New FORMULAS.CLS_PELBENEX
                        GoTo ProcesarCalculo
                    ' An unknown key stops the entire run, not just this worker. Exit Function
                    ' leaves the loop, so the remaining workers, the calculated-state update and
                    ' the backup are all skipped, while workers already processed stay saved.
                    Case Else
                        MessageBox.Show("No Existe Fomulario del empleado : " & LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Function
' The label sits inside Case Else after Exit Function, so it is reached only by GoTo from a
' matched Case, never by falling into Case Else.
ProcesarCalculo:

                        ' Restores the label to just the worker key, dropping the formula key
                        ' shown before the match.
                        lProceso.Text = "Realizando cálculo (" & Trabajador.Clave.Trim & ")"
                        Application.DoEvents()

                        ' Called for every worker, after the formula object exists and before the
                        ' worker's data is loaded; it receives only the period.
                        SetVariablesDeEntorno(Periodo)

                        ' ConceptosPeriodo is the only one of the four collections written back
                        ' after the formula runs. The annual concepts, overtime and loan balances
                        ' are loaded only to be passed in alongside it.
                        ConceptosPeriodo = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trabajador.Clave)
                        ConceptosAnuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)

                        ' Overtime and loan balances are loaded per worker as well, and the guards
                        ' below allow for either loader returning Nothing.
                        TiempoExtra = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)

                        SaldosDePrestamosDeTrabajador = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)

                        ' The argument order is worker, period, period concepts, loan balances,
                        ' overtime, annual concepts, which differs from the order the data is
                        ' loaded above. Every formula class must accept exactly this order, since
                        ' nothing checks it at compile time.
                        F.ProcesarCalculoNomina(Trabajador, Periodo, ConceptosPeriodo, SaldosDePrestamosDeTrabajador, TiempoExtra, ConceptosAnuales)

                        ' Update saves the collection's current contents for this company and
                        ' payroll type, so it has to run while the items are still in the
                        ' collection, before Clear.
                        ConceptosPeriodo.Update(CveEmpresa.Trim, Periodo.TipoNomina)
                        ConceptosPeriodo.Clear()

                        ' The other three collections are cleared only when a loader actually
                        ' returned one.
                        If Not ConceptosAnuales Is Nothing Then
                            ConceptosAnuales.Clear()
                        End If
                        If Not TiempoExtra Is Nothing Then
                            TiempoExtra.Clear()
                        End If
                        If Not SaldosDePrestamosDeTrabajador Is Nothing Then
                            SaldosDePrestamosDeTrabajador.Clear()
                        End If

                End Select

            Next

            ' Reached only when every worker was processed without an exception or an unknown
            ' formula key. The period passed is the global g_PERIODO_ACTUAL rather than the
            ' Periodo argument, so both are expected to name the same period for the state to land
            ' on the one just calculated.
            Dim G As New CLS_CONCEPTO

            G.ActualizaEstadoCalculado("", g_PERIODO_ACTUAL.Trim, "G", CveEmpresa.Trim)

            lProceso.Text = "Respaldando calculo ..."
            ' Because the bar is already at Maximum after the loop, this step leaves it full while
            ' the backup runs.
            pBar.PerformStep()
            Application.DoEvents()

            '###################REPORTE DEL CALCULO######################################
            ExecutaRespaldoTablasNomina_(Periodo.TipoNomina, CveEmpresa.Trim)
            '############################################################################

            lProceso.Text = "Generando Reporte ...."
            ' Value is reset before Maximum is lowered to 0 so that Value never sits above
            ' Maximum, and the bar ends empty once the backup finishes.
            pBar.Value = 0
            pBar.Maximum = 0
            Application.DoEvents()

        Catch ex As Exception
            ' Errors are shown with the method name in front instead of being rethrown, so the
            ' caller cannot tell a failed run from a successful one by how the function returns.
            MessageBox.Show("CLS_CALCULO.CalculoNomina : " & ex.Message)
        End Try

    End Function

End Class
End Namespace
