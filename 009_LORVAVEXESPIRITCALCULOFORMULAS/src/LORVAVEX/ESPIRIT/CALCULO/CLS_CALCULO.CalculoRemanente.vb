' Runs a payroll calculation over a collection of workers for one period and reports progress on a
' WinForms label and progress bar. For each worker it registers the calculation with EmpCalc,
' loads kardex and per-year parameters, and picks a formula class from the parameters' form key.
' It then loads concepts, annual concepts, overtime and balances, passes them to that formula's
' ProcesarCalculoNomina, and writes the concepts back. After the last worker it updates the
' calculated state, backs up the payroll tables and resets the progress bar. Failures are shown in
' message boxes instead of being raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

#Region "MANEJO DE FORMULAS"
    '#########################################################################################################
    'M¿T0D0 //43// PARA EL MANEJO DE CACULO DE REMANENTES
#Region "//43//CALCULO REMANENTE()"
    ''' <summary>
    ''' Declared without a return type, so it returns Object, and since no value is ever assigned
    ''' the caller always gets Nothing. lProceso and pBar are updated directly, so this must run on
    ''' the thread that owns those controls. Application.DoEvents lets them repaint during the long
    ''' loop.
    ''' </summary>
    Public Shared Function CalculoRemanente(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String)
        Try
            ' Inside this block, .Ejercicio and .TipoNomina are read from Periodo, while
            ' Periodo.Clave and Periodo.TipoNomina are also named in full further down.
            With Periodo
                Dim Trabajador As CLS_TRABAJADORc

                Dim Conceptos As CLS_COLLECTION_CONCEPTOS
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS

                ' Used only after the loop, to call ActualizaEstadoCalculado once for the whole
                ' run.
                Dim cleanDb As CLS_CONCEPTO
                Dim TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
                Dim Saldo As CLS_SALDOS_COLLECTION

                ' When set, the whole worker loop and the post-loop state update and backup are
                ' skipped.
                Dim repError As Boolean
                ' Typed as Object so that any of the formula classes below can be assigned. The
                ' later call to ProcesarCalculoNomina is then resolved at run time. If a selected
                ' class has no matching method, the call throws and the outer Catch reports it.
                Dim Form As Object

                ' Value is reset before Maximum so the bar starts empty for this run. If
                ' Trabajadores is Nothing, reading Count throws and lands in the Catch below. An
                ' empty collection does not throw: the loop runs zero times, but the state update
                ' and backup after it still run.
                Try
                    repError = False
                    pBar.Value = 0
                    pBar.Maximum = Trabajadores.Count
                    Application.DoEvents()
                Catch ex As Exception
                    repError = True
                    MessageBox.Show("No existen trabajadores a calcular")

                End Try
                If Not repError Then

                    ' Each worker is processed in full and written to the database before the next
                    ' one starts. An abort part way through therefore leaves earlier workers
                    ' already updated.
                    For Each Trabajador In Trabajadores

                        lProceso.Text = ("Realizando cálculo (" + Trabajador.Clave.Trim + ")")
                        ' PerformStep advances by the bar's Step property, which is not set here,
                        ' and never goes past Maximum. If Step is 1 and there are 5 workers, the
                        ' bar reaches 5 after the last worker, and the extra step after the loop
                        ' leaves it at 5.
                        pBar.PerformStep()
                        Application.DoEvents()

                        ' Called before any data is loaded for the worker, with trimmed company,
                        ' payroll type, period and worker keys plus the constant 1.
                        CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, Trabajador.Clave.Trim, 1)
                        ' Loads data onto the Trabajador object itself, which is later handed to
                        ' the formula.
                        Trabajador.LoadKardexBasicoRema()

                        ' Fills the shared global gPARAMS02 for this worker and fiscal year. The
                        ' Select below reads ClaveFormulario from it, so each worker can get a
                        ' different formula class. Anything else that reads gPARAMS02 sees the
                        ' values of the worker currently in the loop.
                        gPARAMS02.LoadParametrosByTrabajadorByEjercicio(Trabajador.Clave.Trim, .Ejercicio)
                        ' The key is upper-cased and trimmed, so matching ignores case and
                        ' surrounding spaces: " gfx " becomes "GFX" and selects CLS_FLAMENCO. Keys
                        ' and class names do not always match, as with ALLE to CLS_WELDETEC, CVCUN
                        ' to CLS_WELREVO and DELPHI to CLS_NORBEREX. If ClaveFormulario is
                        ' Nothing, ToUpper throws and the outer Catch handles it.
                        Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
                            Case "TALVITIA"
                                Form = New CLS_TALVITIA
                            Case "GFX"
                                Form = New CLS_FLAMENCO
                            Case "GFX_CV"
                                Form = New CLS_FLAMENCO_CV
                            Case "ALLE_CV"
                                Form = New CLS_WELDETEC_CV
                            Case "VELNENEX_CV"
                                Form = New CLS_VELNENEX_CV
                            Case "CVCUN"
                                Form = New CLS_WELREVO
                            Case "PAL"
                                Form = New CLS_PALLADIUM
                            Case "QRMTY"
                                Form = New CLS_QRMTY
                            Case "LORVAVEX"
                                Form = New CLS_LORVAVEX
                            Case "NASAF"
                                Form = New CLS_NASAF
                            Case "BRISAVAN"
                                Form = New CLS_BRISAVAN
                            Case "HYATTRM"
                                Form = New CLS_HYATTrm
                            Case "ALLE"
                                Form = New CLS_WELDETEC
                            Case "ROYAL"
                                Form = New CLS_ROYAL
                            Case "DALVOBEX"
                                Form = New CLS_DALVOBEX
                            Case "VELNENEX"
                                Form = New CLS_VELNENEX
                            Case "MELVIZO"
                                Form = New CLS_MELVIZO
                            Case ("LORVEZA")
                                Form = New CLS_LORVEZA
                            Case "LORVADEX"
                                Form = New CLS_LORVADEX
                            Case "GARDAZO"
                                Form = New CLS_GARDAZO
                            Case "DELPHI"
                                Form = New CLS_NORBEREX
                            Case "RALMEDOR"
                                Form = New CLS_RALMEDOR
                            Case "PELDADOR"
                                Form = New CLS_PELDADOR
                            Case "REEF"
                                Form = New CLS_REEF
                            Case "REEF28"
                                Form = New CLS_REEF28
                            Case "SOLVER"
                                Form = New CLS_SOLVER
                            Case "MELRIVAN"
                                Form = New CLS_MELRIVAN
                            Case "WELNOMEX"
                                Form = New CLS_WELNOMEX
                            Case "ZENRANOR"
                                Form = New CLS_ZENRANOR
                            Case "RSA"
                                Form = New CLS_RSA
                            Case "BAHIA"
                                Form = New CLS_BAHIA
                            Case "IXBEFEN"
                                Form = New CLS_IXBEFEN
                            Case "VALMEVEL"
                                Form = New CLS_VALMEVEL
                            Case "WELMEDEX"
                                Form = New CLS_WELMEDEX
                            Case "DRYCLEAN"
                                Form = New CLS_DRYCLEAN
                            Case "VALRERO"
                                Form = New CLS_VALRERO
                            Case "TORVAVEX"
                                Form = New CLS_TORVAVEX
                            Case "JALDETRO"
                                Form = New CLS_JALDETRO
                            Case "TELVEDEX"
                                Form = New CLS_TELVEDEX
                            Case "GARDARIO"
                                Form = New CLS_GARDARIO
                            Case "SYVILIA"
                                Form = New CLS_SYVILIA
                            Case "FENDAZO"
                                Form = New CLS_FENDAZO
                            Case "TELBEREN"
                                Form = New CLS_TELBEREN
                            Case "JALSARA"
                                Form = New CLS_JALSARA
                            Case "TALVIVEL"
                                Form = New CLS_TALVIVEL
                            Case "LORVINOR"
                                Form = New CLS_LORVINOR
                            Case "RESIDENCIAL"
                                Form = New CLS_RESIDENCIAL
                            Case "ALDEVIA"
                                Form = New CLS_ALDEVIA
                            Case "SELTERA"
                                Form = New CLS_SELTERA
                            Case "IXRALIO"
                                Form = New CLS_IXRALIO
                            Case "SOLRADOR"
                                Form = New CLS_SOLRADOR
                            Case "ALMEVEL"
                                Form = New CLS_ALMEVEL
                            Case "CRYSTAL"
                                Form = New CLS_CRYSTAL
                            Case "CRYSTAL_CIS"
                                Form = New CLS_CRYSTAL_CIS
                            Case "CRYSTAL_CUN"
                                Form = New CLS_CRYSTAL_CUN
                            Case "CRYSTAL_CUN2"
                                Form = New CLS_CRYSTAL_CUN2
                            Case "RENBERO"
                                Form = New CLS_RENBERO
                            Case "CRYSTAL_MOS"
                                Form = New CLS_CRYSTAL_MOS
                            Case "PELRELIA"
                                Form = New CLS_PELRELIA
                            Case "CRYSTAL_MELTANIA"
                                Form = New CLS_CRYSTAL_MELTANIA
                            Case "CRYSTAL_PELTENO"
                                Form = New CLS_CRYSTAL_PELTENO
                            Case "IXLEDOR"
                                Form = New CLS_IXLEDOR
                            Case "CRYSTAL_LORRITOR"
                                Form = New CLS_CRYSTAL_LORRITOR
                            Case "CRYSTAL_DRANORO"
                                Form = New CLS_CRYSTAL_DRANORO
                            Case "CRYSTAL_SFO"
                                Form = New CLS_CRYSTAL_SFO
                            Case "CRYSTAL_LANRANIA"
                                Form = New CLS_CRYSTAL_LANRANIA
                            Case "CRYSTAL_VTA"
                                Form = New CLS_CRYSTAL_VTA
                            Case "CRYSTAL_B2B"
                                Form = New CLS_CRYSTAL_B2B
                            Case "DRATEREL"
                                Form = New CLS_DRATEREL
                            Case "CRYSTAL_SHAM"
                                Form = New CLS_CRYSTAL_SHAM
                            Case "CRYSTAL_BELVOTRA"
                                Form = New CLS_CRYSTAL_BELVOTRA
                            Case "CRYSTAL_TALBEVIO"
                                Form = New CLS_CRYSTAL_TALBEVIO
                            Case "DRATAVO"
                                Form = New CLS_DRATAVO
                            Case "LORROREN"
                                Form = New CLS_LORROREN
                            Case "CRYSTAL_INS"
                                Form = New CLS_CRYSTAL_INS
                            Case "CRYSTAL_COL"
                                Form = New CLS_CRYSTAL_COL
                            Case "RENVOTIX"
                                Form = New CLS_RENVOTIX
                            Case "ELLAVO"
                                Form = New CLS_ELLAVO
                            Case "VALVOVIA"
                                Form = New CLS_VALVOVIA
                            Case "VELNOTRO"
                                Form = New CLS_VELNOTRO
                            Case "TORLERA"
                                Form = New CLS_TORLERA
                            Case "NOMINABASE"
                                Form = New CLS_NOMINA_BASE
                            Case "NOMINABASESQL"
                                Form = New CLS_NOMINA_BASE_SQL
                            Case "ZENROZO"
                                Form = New CLS_ZENROZO
                            Case "CBMAESTROS"
                                Form = New CLS_CBMAESTROS
                                'FORMULA CON TABLAS DE CB
                            Case "BRIDANIA"
                                Form = New CLS_BRIDANIA
                            Case "DISENO"
                                Form = New CLS_DISENO
                                'FORMULA CON TABLAS DE CB
                            Case "DISENOS"
                                Form = New CLS_DISENOS
                                'FORMULA CON TABLAS DE CB
                            Case "CYVEVIK"
                                Form = New CLS_CYVEVIK
                            Case "OBMEVAN"
                                Form = New CLS_OBMEVAN
                            Case "BELRETRO"
                                Form = New CLS_BELRETRO
                            Case "TORMEVIO"
                                Form = New CLS_TORMEVIO
                            Case "SOLBENO"
                                Form = New CLS_SOLBENO
                            Case "CRYSTAL_TORTANOR"
                                Form = New CLS_CRYSTAL_TORTANOR
                            Case "PELRIRIO"
                                Form = New CLS_PELRIRIO
                            Case "PM_BAQ"
                                Form = New CLS_PM_BAQ
                                'FORMULA CON SELECTOR
                            Case "PM_PELRIRIO"
                                Form = New CLS_PM_PELRIRIO
                                'FORMULA CON SELECTOR
                            Case "PM_NF"
                                Form = New CLS_PM_NF
                                'FORMULA CON SELECTOR
                            Case "CRYSTAL_CUN_CV"
                                Form = New CLS_CRYSTAL_CUN_CV
                            Case "RENBERO_CV"
                                Form = New CLS_RENBERO_CV
                            Case "CRYSTAL_VTA_CV"
                                Form = New CLS_CRYSTAL_VTA_CV
                            Case "CRYSTAL_MELTANIA_CV"
                                Form = New CLS_CRYSTAL_MELTANIA_CV
                            Case "CRYSTAL_SYTEFEN"
                                Form = New CLS_CRYSTAL_SYTEFEN
                            Case "CRYSTAL_DRANORO_027"
                                Form = New CLS_CRYSTAL_DRANORO_027
                            Case "CRYSTAL_SFO_028"
                                Form = New CLS_CRYSTAL_SFO_028
                            Case "CRYSTAL_CUN2_029"
                                Form = New CLS_CRYSTAL_CUN2_029
                            Case "CRYSTAL_VTA_030"
                                Form = New CLS_CRYSTAL_VTA_030
                            Case "RENBERO_031"
                                Form = New CLS_RENBERO_031
                            Case "CRYSTAL_NORVALIX_032"
                                Form = New CLS_CRYSTAL_NORVALIX_032
                            Case "CRYSTAL_SFO_504"
                                Form = New CLS_CRYSTAL_SFO_504
                            Case "CRYSTAL_LORRITOR_505"
                                Form = New CLS_CRYSTAL_LORRITOR_505
                            Case "CRYSTAL_CIS_506"
                                Form = New CLS_CRYSTAL_CIS_506
                            Case "CRYSTAL_MELTANIA_507"
                                Form = New CLS_CRYSTAL_MELTANIA_507
                            Case "CRYSTAL_LANRANIA_512"
                                Form = New CLS_CRYSTAL_LANRANIA_512
                            Case "CRYSTAL_B2B_513"
                                Form = New CLS_CRYSTAL_B2B_513
                            Case "DRATAVO_518"
                                Form = New CLS_DRATAVO_518
                            Case "CRYSTAL_TORTANOR_523"
                                Form = New CLS_CRYSTAL_TORTANOR_523
                            Case "CRYSTAL_DRANORO_550"
                                Form = New CLS_CRYSTAL_DRANORO_550
                            Case "DRATEREL_514"
                                Form = New CLS_DRATEREL_514
                            Case "PELRELIA_033"
                                Form = New CLS_PELRELIA_033
                            Case "CRYSTAL_CUN_034"
                                Form = New CLS_CRYSTAL_CUN_034
                            Case "SOLTANEX"
                                Form = New CLS_SOLTANEX
                            Case "BRISATIX"
                                Form = New CLS_BRISATIX
                            Case "PELBENEX"
                                Form = New CLS_PELBENEX
                            ' An unrecognised key stops the whole run, not just this worker.
                            ' Workers before this one are already saved, but the workers after it
                            ' are skipped, and so are the state update, backup and progress-bar
                            ' reset after the loop.
                            Case Else
                                ' Trim is applied only for the message text, so the message shows
                                ' the key in its stored case.
                                MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                                Exit Function
                        End Select
                        '--//
                        '#########################################################################################################
                        'GET //18// APLICA REGLA PARA CONFIGURAR VARIABLES DE ENTORNO DE CALCULO DE NOMINA 
                        SetVariablesDeEntorno(Periodo)
                        '--//
                        '#########################################################################################################
                        'GET //22// Recuperar coleccion de conceptos con caracteristicas dadas por empleado 
                        Conceptos = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(Trabajador.Clave)
                        ' Environment variables for Periodo were set just above, and the worker's
                        ' concepts were fetched, before this annual set is read. The formula
                        ' receives the arguments in the order concepts, balances, overtime, annual
                        ' concepts. Only the first collection is then written back with Update,
                        ' using the company and payroll type, so only changes the formula makes to
                        ' that collection are saved.
                        ConceptosAnuales = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)
                        '--//
                        '#########################################################################################################
                        'GET //18// Recuperar el historico de tiempo extra
                        TiempoExtra = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)
                        '--//
                        '#########################################################################################################
                        'GET //16// Recuperar el historico de movimientos
                        Saldo = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)
                        '--//
                        '#########################################################################################################
                        'SET //50// Calcula la formula de nomina encargada del procesamiento de la nomina
                        Form.ProcesarCalculoNomina(Trabajador, Periodo, Conceptos, Saldo, TiempoExtra, ConceptosAnuales)
                        '--//
                        '#########################################################################################################
                        'SET //140// ACTUALIZA CACULO EN EN BASE DE DATOS 
                        Conceptos.Update(CveEmpresa.Trim, .TipoNomina)
                        '--//

                        '#########################################################################################################
                        'NET //??// Libera recuso de memoria asignados a la coleccionde conceptos 
                        Conceptos.Clear()
                        ' Clearing happens after Update, so the saved data is complete before the
                        ' collections are emptied. The annual concepts, overtime and balances are
                        ' checked for Nothing before Clear, because their loaders may return no
                        ' collection. All four variables are reassigned on the next iteration
                        ' anyway.
                        If ConceptosAnuales IsNot Nothing Then ConceptosAnuales.Clear()
                        If TiempoExtra IsNot Nothing Then TiempoExtra.Clear()
                        If Saldo IsNot Nothing Then Saldo.Clear()
                        '--//
                    Next Trabajador


                    ' A fresh CLS_CONCEPTO is created only to call ActualizaEstadoCalculado, and
                    ' it is reached only when every worker finished without an abort or exception.
                    cleanDb = New CLS_CONCEPTO
                    ' The call passes an empty first argument, the global g_PERIODO_ACTUAL (not
                    ' the Periodo parameter), the literal "G" and the trimmed company key.
                    cleanDb.ActualizaEstadoCalculado("", g_PERIODO_ACTUAL.Trim, "G", CveEmpresa.Trim)
                    lProceso.Text = "Respaldando calculo ..."
                    ' This extra step after the loop cannot push the bar past Maximum, because
                    ' PerformStep stops there.
                    pBar.PerformStep()
                    Application.DoEvents()
                    ' The backup runs only after the state update above, and only for this payroll
                    ' type and company.
                    ExecutaRespaldoTablasNomina_(.TipoNomina, CveEmpresa.Trim)

                    lProceso.Text = "Generando Reporte ...."
                    ' Value is zeroed before Maximum so the bar is empty when the range collapses
                    ' to zero.
                    pBar.Value = 0
                    pBar.Maximum = 0

                    ' Lets the label text and the reset bar repaint before control returns to the
                    ' caller.
                    Application.DoEvents()
                End If
            End With

        Catch ex As Exception
            ' Handles any exception from the data loads, the formula call, Update, the state
            ' update or the backup. It shows the method name with the message and returns Nothing.
            ' Workers saved before the failure stay saved, and the label and bar are left wherever
            ' they were when the exception occurred.
            MessageBox.Show("CLS_CALCULO.CalculoRemanente : " & ex.Message)
        End Try
    End Function
#End Region
    '--//
#End Region 'MANEJO DE FORMULAS

End Class
End Namespace
