' Runs the special-period-2 payroll calculation for every worker in a collection, showing progress
' on a WinForms label and progress bar. For each worker it first calls CLS_TRABAJADORc.EmpCalc,
' then loads that worker's concepts, annual concepts, overtime and balances. It loads the worker's
' parameters into the shared gPARAMS02 object and picks a formula class from
' gPARAMS02.ClaveFormulario. That formula object receives the loaded collections through
' ProcesarCalculoEspecial2, after which the concepts are written back with Update and the
' collections are cleared. Once every worker is done, the payroll tables are backed up with
' ExecutaRespaldoTablasNomina_; Option Strict Off is what lets the formula object be held as
' Object and its method bound at run time.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms


Namespace Global.LORVAVEX.ESPIRIT.CALCULO


    Partial Public Class CLS_CALCULO

        ''' <summary>
        ''' Works through the whole worker collection synchronously on the calling thread, with
        ''' Application.DoEvents calls keeping the label and bar repainting in between. No return
        ''' value is assigned, so the routine produces its results only through side effects. Any
        ''' exception, whether from one worker or from the backup, ends the run in the Catch below.
        ''' Workers already processed keep their updated concepts, while the remaining workers and
        ''' the backup are skipped.
        ''' </summary>
        Public Shared Function CalculoEspecial2(ByVal Trabajadores As CLS_COLLECTION_TRABAJADORES, ByVal Periodo As CLS_PERIODO, ByVal lProceso As Windows.Forms.Label, ByVal pBar As Windows.Forms.ProgressBar, ByVal CveEmpresa As String)
            ' Prefix for the error message shown by the Catch, so the user can tell which routine
            ' failed.
            Const HeadName As String = "CLS_CALCULO.CalculoEspecial2 : "
            Try
                lProceso.Text = "Inicia Calculo Periodo Especial 2 ..."
                ' DoEvents pumps pending window messages so the new label text is painted before
                ' the long loop starts; it also lets other UI events run in the meantime.
                Windows.Forms.Application.DoEvents()
                With Periodo
                    With Trabajadores
                        pBar.Value = 0
                        ' Inside the nested With blocks, .Count refers to Trabajadores, so the bar
                        ' gets one unit per worker. For example, 40 workers give Maximum 40, and
                        ' with a Step of 1 the bar is full once the last worker starts.
                        pBar.Maximum = .Count
                        Windows.Forms.Application.DoEvents()
                        ' This text is visible only briefly, between the DoEvents below and the
                        ' first worker's message, or until the backup message when the collection
                        ' is empty.
                        lProceso.Text = "Ceros ..."
                        Windows.Forms.Application.DoEvents()

                        Dim x As CLS_TRABAJADORc
                        For Each x In Trabajadores
                            ' The bar steps when a worker starts, not when it finishes, so the
                            ' displayed progress runs one worker ahead of the completed work.
                            lProceso.Text = "Realizando cálculo (" & x.Clave.Trim & ")"
                            pBar.PerformStep()
                            Windows.Forms.Application.DoEvents()
                            ' Runs first for each worker, with trimmed company, payroll type,
                            ' period and worker keys plus the flag 1, before any of the worker's
                            ' data is loaded below.
                            CLS_TRABAJADORc.EmpCalc(CveEmpresa.Trim, Periodo.TipoNomina.ToString.Trim, Periodo.Clave.Trim, x.Clave.Trim, 1)
                            ' The four per-worker collections are loaded with the untrimmed
                            ' x.Clave, unlike EmpCalc and the parameter load, which trim it. They
                            ' are handed to the formula object and then written back and cleared
                            ' at the end of the pass.
                            Dim _conceptos_to_calculo As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorConceptosToCalculo(x.Clave)
                            Dim _conceptos_anuales As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(x.Clave)
                            Dim _tiempo_extra_to_calculo As CLS_TIEMPoEXTRA_COLLECTION = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(x.Clave)
                            Dim _saldos_to_calculo As CLS_SALDOS_COLLECTION = CLS_SALDOS.GetTrabajadorSaldosToCalculo(x.Clave)


                            ' gPARAMS02 is shared state: each call overwrites the previous
                            ' worker's parameters. As a result, the ClaveFormulario read next
                            ' belongs to the current worker and to the period's Ejercicio.
                            gPARAMS02.LoadParametrosByTrabajadorByEjercicio(x.Clave.Trim, Periodo.Ejercicio)

                            ' Declared as Object so any of the formula classes can be stored in
                            ' it. With Option Strict Off, the call to ProcesarCalculoEspecial2 is
                            ' resolved at run time, and a class without that method raises an
                            ' exception that lands in the Catch.
                            Dim claMicrosip As Object
                            ' The formula key is compared upper-cased and trimmed, so " gfx_cv "
                            ' selects CLS_FLAMENCO_CV just as "GFX_CV" does. A new formula object
                            ' is created on every worker's pass, even for workers that will not be
                            ' calculated.
                            Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim

                                ' Each key selects exactly one formula class, but key and class
                                ' name do not always match: GFX maps to CLS_FLAMENCO, ALLE to
                                ' CLS_WELDETEC, CVCUN to CLS_WELREVO and DELPHI to CLS_NORBEREX.
                                ' Suffixed keys such as CRYSTAL_SFO_028 select their own class,
                                ' separate from CRYSTAL_SFO. A new formula needs a Case here with
                                ' its key in upper case, or it will be rejected by Case Else.
                                Case "TALVITIA"
                                    claMicrosip = New FORMULAS.CLS_TALVITIA
                                Case "GFX"
                                    claMicrosip = New FORMULAS.CLS_FLAMENCO
                                Case "GFX_CV"
                                    claMicrosip = New FORMULAS.CLS_FLAMENCO_CV
                                Case "ALLE_CV"
                                    claMicrosip = New FORMULAS.CLS_WELDETEC_CV
                                Case "VELNENEX_CV"
                                    claMicrosip = New FORMULAS.CLS_VELNENEX_CV
                                Case "CVCUN"
                                    claMicrosip = New FORMULAS.CLS_WELREVO
                                Case "PAL"
                                    claMicrosip = New FORMULAS.CLS_PALLADIUM
                                Case "QRMTY"
                                    claMicrosip = New FORMULAS.CLS_QRMTY
                                Case "LORVAVEX"
                                    claMicrosip = New FORMULAS.CLS_LORVAVEX
                                Case "NASAF"
                                    claMicrosip = New FORMULAS.CLS_NASAF
                                Case "BRISAVAN"
                                    claMicrosip = New FORMULAS.CLS_BRISAVAN
                                Case "HYATTRM"
                                    claMicrosip = New FORMULAS.CLS_HYATTrm
                                Case "ALLE"
                                    claMicrosip = New FORMULAS.CLS_WELDETEC
                                Case "ROYAL"
                                    claMicrosip = New FORMULAS.CLS_ROYAL
                                Case "DALVOBEX"
                                    claMicrosip = New FORMULAS.CLS_DALVOBEX
                                Case "VELNENEX"
                                    claMicrosip = New FORMULAS.CLS_VELNENEX
                                Case "MELVIZO"
                                    claMicrosip = New FORMULAS.CLS_MELVIZO
                                Case "LORVEZA"
                                    claMicrosip = New FORMULAS.CLS_LORVEZA
                                Case "LORVADEX"
                                    claMicrosip = New FORMULAS.CLS_LORVADEX
                                Case "GARDAZO"
                                    claMicrosip = New FORMULAS.CLS_GARDAZO
                                Case "DELPHI"
                                    claMicrosip = New FORMULAS.CLS_NORBEREX
                                Case "RALMEDOR"
                                    claMicrosip = New FORMULAS.CLS_RALMEDOR
                                Case "PELDADOR"
                                    claMicrosip = New FORMULAS.CLS_PELDADOR
                                Case "REEF"
                                    claMicrosip = New FORMULAS.CLS_REEF
                                Case "REEF28"
                                    claMicrosip = New FORMULAS.CLS_REEF28
                                Case "SOLVER"
                                    claMicrosip = New FORMULAS.CLS_SOLVER
                                Case "MELRIVAN"
                                    claMicrosip = New FORMULAS.CLS_MELRIVAN
                                Case "WELNOMEX"
                                    claMicrosip = New FORMULAS.CLS_WELNOMEX
                                Case "ZENRANOR"
                                    claMicrosip = New FORMULAS.CLS_ZENRANOR
                                Case "RSA"
                                    claMicrosip = New FORMULAS.CLS_RSA
                                Case "BAHIA"
                                    claMicrosip = New FORMULAS.CLS_BAHIA
                                Case "IXBEFEN"
                                    claMicrosip = New FORMULAS.CLS_IXBEFEN
                                Case "VALMEVEL"
                                    claMicrosip = New FORMULAS.CLS_VALMEVEL
                                Case "WELMEDEX"
                                    claMicrosip = New FORMULAS.CLS_WELMEDEX
                                Case "DRYCLEAN"
                                    claMicrosip = New FORMULAS.CLS_DRYCLEAN
                                Case "VALRERO"
                                    claMicrosip = New FORMULAS.CLS_VALRERO
                                Case "TORVAVEX"
                                    claMicrosip = New FORMULAS.CLS_TORVAVEX
                                Case "JALDETRO"
                                    claMicrosip = New FORMULAS.CLS_JALDETRO
                                Case "TELVEDEX"
                                    claMicrosip = New FORMULAS.CLS_TELVEDEX
                                Case "GARDARIO"
                                    claMicrosip = New FORMULAS.CLS_GARDARIO
                                Case "SYVILIA"
                                    claMicrosip = New FORMULAS.CLS_SYVILIA
                                Case "FENDAZO"
                                    claMicrosip = New FORMULAS.CLS_FENDAZO
                                Case "TELBEREN"
                                    claMicrosip = New FORMULAS.CLS_TELBEREN
                                Case "JALSARA"
                                    claMicrosip = New FORMULAS.CLS_JALSARA
                                Case "TALVIVEL"
                                    claMicrosip = New FORMULAS.CLS_TALVIVEL
                                Case "LORVINOR"
                                    claMicrosip = New FORMULAS.CLS_LORVINOR
                                Case "RESIDENCIAL"
                                    claMicrosip = New FORMULAS.CLS_RESIDENCIAL
                                Case "ALDEVIA"
                                    claMicrosip = New FORMULAS.CLS_ALDEVIA
                                Case "SELTERA"
                                    claMicrosip = New FORMULAS.CLS_SELTERA
                                Case "IXRALIO"
                                    claMicrosip = New FORMULAS.CLS_IXRALIO
                                Case "SOLRADOR"
                                    claMicrosip = New FORMULAS.CLS_SOLRADOR
                                Case "ALMEVEL"
                                    claMicrosip = New FORMULAS.CLS_ALMEVEL
                                Case "CRYSTAL"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL
                                Case "CRYSTAL_CIS"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CIS
                                Case "CRYSTAL_CUN"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CUN
                                Case "CRYSTAL_CUN2"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CUN2
                                Case "RENBERO"
                                    claMicrosip = New FORMULAS.CLS_RENBERO
                                Case "CRYSTAL_MOS"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_MOS
                                Case "PELRELIA"
                                    claMicrosip = New FORMULAS.CLS_PELRELIA
                                Case "CRYSTAL_MELTANIA"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_MELTANIA
                                Case "CRYSTAL_PELTENO"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_PELTENO
                                Case "IXLEDOR"
                                    claMicrosip = New FORMULAS.CLS_IXLEDOR
                                Case "CRYSTAL_LORRITOR"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_LORRITOR
                                Case "CRYSTAL_DRANORO"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_DRANORO
                                Case "CRYSTAL_SFO"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_SFO
                                Case "CRYSTAL_LANRANIA"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_LANRANIA
                                Case "CRYSTAL_VTA"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_VTA
                                Case "CRYSTAL_B2B"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_B2B
                                Case "DRATEREL"
                                    claMicrosip = New FORMULAS.CLS_DRATEREL
                                Case "CRYSTAL_SHAM"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_SHAM
                                Case "CRYSTAL_BELVOTRA"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_BELVOTRA
                                Case "CRYSTAL_TALBEVIO"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_TALBEVIO
                                Case "DRATAVO"
                                    claMicrosip = New FORMULAS.CLS_DRATAVO
                                Case "LORROREN"
                                    claMicrosip = New FORMULAS.CLS_LORROREN
                                Case "CRYSTAL_INS"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_INS
                                Case "CRYSTAL_COL"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_COL
                                Case "RENVOTIX"
                                    claMicrosip = New FORMULAS.CLS_RENVOTIX
                                Case "ELLAVO"
                                    claMicrosip = New FORMULAS.CLS_ELLAVO
                                Case "VALVOVIA"
                                    claMicrosip = New FORMULAS.CLS_VALVOVIA
                                Case "VELNOTRO"
                                    claMicrosip = New FORMULAS.CLS_VELNOTRO
                                Case "TORLERA"
                                    claMicrosip = New FORMULAS.CLS_TORLERA
                                Case "NOMINABASE"
                                    claMicrosip = New FORMULAS.CLS_NOMINA_BASE
                                Case "NOMINABASESQL"
                                    claMicrosip = New FORMULAS.CLS_NOMINA_BASE_SQL
                                Case "ZENROZO"
                                    claMicrosip = New FORMULAS.CLS_ZENROZO
                                Case "CBMAESTROS"
                                    claMicrosip = New FORMULAS.CLS_CBMAESTROS
                                Case "BRIDANIA"
                                    claMicrosip = New FORMULAS.CLS_BRIDANIA
                                Case "DISENO"
                                    claMicrosip = New FORMULAS.CLS_DISENO
                                Case "DISENOS"
                                    claMicrosip = New FORMULAS.CLS_DISENOS
                                Case "CYVEVIK"
                                    claMicrosip = New FORMULAS.CLS_CYVEVIK
                                Case "OBMEVAN"
                                    claMicrosip = New FORMULAS.CLS_OBMEVAN
                                Case "BELRETRO"
                                    claMicrosip = New FORMULAS.CLS_BELRETRO
                                Case "TORMEVIO"
                                    claMicrosip = New FORMULAS.CLS_TORMEVIO
                                Case "SOLBENO"
                                    claMicrosip = New FORMULAS.CLS_SOLBENO
                                Case "CRYSTAL_TORTANOR"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_TORTANOR
                                Case "PELRIRIO"
                                    claMicrosip = New FORMULAS.CLS_PELRIRIO
                                Case "PM_BAQ"
                                    claMicrosip = New FORMULAS.CLS_PM_BAQ
                                Case "PM_PELRIRIO"
                                    claMicrosip = New FORMULAS.CLS_PM_PELRIRIO
                                Case "PM_NF"
                                    claMicrosip = New FORMULAS.CLS_PM_NF
                                Case "CRYSTAL_CUN_CV"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CUN_CV
                                Case "RENBERO_CV"
                                    claMicrosip = New FORMULAS.CLS_RENBERO_CV
                                Case "CRYSTAL_VTA_CV"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_VTA_CV
                                Case "CRYSTAL_MELTANIA_CV"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_MELTANIA_CV
                                Case "CRYSTAL_SYTEFEN"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_SYTEFEN
                                Case "CRYSTAL_DRANORO_027"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_DRANORO_027
                                Case "CRYSTAL_SFO_028"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_SFO_028
                                Case "CRYSTAL_CUN2_029"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CUN2_029
                                Case "CRYSTAL_VTA_030"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_VTA_030
                                Case "RENBERO_031"
                                    claMicrosip = New FORMULAS.CLS_RENBERO_031
                                Case "CRYSTAL_NORVALIX_032"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_NORVALIX_032
                                Case "CRYSTAL_SFO_504"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_SFO_504
                                Case "CRYSTAL_LORRITOR_505"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_LORRITOR_505
                                Case "CRYSTAL_CIS_506"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CIS_506
                                Case "CRYSTAL_MELTANIA_507"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_MELTANIA_507
                                Case "CRYSTAL_LANRANIA_512"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_LANRANIA_512
                                Case "CRYSTAL_B2B_513"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_B2B_513
                                Case "DRATAVO_518"
                                    claMicrosip = New FORMULAS.CLS_DRATAVO_518
                                Case "CRYSTAL_TORTANOR_523"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_TORTANOR_523
                                Case "CRYSTAL_DRANORO_550"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_DRANORO_550
                                Case "DRATEREL_514"
                                    claMicrosip = New FORMULAS.CLS_DRATEREL_514
                                Case "PELRELIA_033"
                                    claMicrosip = New FORMULAS.CLS_PELRELIA_033
                                Case "CRYSTAL_CUN_034"
                                    claMicrosip = New FORMULAS.CLS_CRYSTAL_CUN_034
                                Case "SOLTANEX"
                                    claMicrosip = New FORMULAS.CLS_SOLTANEX
                                Case "BRISATIX"
                                    claMicrosip = New FORMULAS.CLS_BRISATIX
                                Case "PELBENEX"
                                    claMicrosip = New FORMULAS.CLS_PELBENEX


                                Case Else
                                    ' An unknown key stops the whole run, not just this worker.
                                    ' Because this check happens before CalcularNomina is tested,
                                    ' even a worker excluded from calculation aborts the run if
                                    ' its key is unknown.
                                    MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Nomina Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    ' Jumps out of the loop and both With blocks straight to
                                    ' Normal_Exit. Workers already handled keep their updated
                                    ' concepts, the current worker's collections are neither
                                    ' updated nor cleared, and the backup step is skipped.
                                    GoTo Normal_Exit
                            End Select

                            ' Only workers flagged CalcularNomina are computed; the others still
                            ' go through the update and clearing below.
                            If x.CalcularNomina Then
                                ' The formula object works on the loaded collections. The argument
                                ' order is concepts, saldos, overtime, then annual concepts, which
                                ' differs from the order in which they were loaded.
                                claMicrosip.ProcesarCalculoEspecial2(x, Periodo, _conceptos_to_calculo, _saldos_to_calculo, _tiempo_extra_to_calculo, _conceptos_anuales)
                            End If

                            ' Writes the worker's concepts back for the company and payroll type
                            ' on every pass, whether or not the formula ran.
                            _conceptos_to_calculo.Update(CveEmpresa.Trim, Periodo.TipoNomina)
                            ' Clearing releases the per-worker data before the next worker. The
                            ' concepts collection is cleared unconditionally, while the other
                            ' three collections are checked for Nothing first.
                            _conceptos_to_calculo.Clear()
                            If _conceptos_anuales IsNot Nothing Then _conceptos_anuales.Clear()
                            If _tiempo_extra_to_calculo IsNot Nothing Then _tiempo_extra_to_calculo.Clear()
                            If _saldos_to_calculo IsNot Nothing Then _saldos_to_calculo.Clear()
                        Next
                    End With
                    ' Runs once, after every worker in the collection has been processed.
                    lProceso.Text = "Respaldando calculo ..."
                    ' The bar is already at Maximum after the loop, and PerformStep does not go
                    ' past Maximum, so this step leaves it full.
                    pBar.PerformStep()
                    Windows.Forms.Application.DoEvents()
                    ' Backs up the payroll tables for this payroll type and company. It is reached
                    ' only when the loop finished without an unknown formula key or an exception.
                    ExecutaRespaldoTablasNomina_(Periodo.TipoNomina, CveEmpresa.Trim)
                    lProceso.Text = "Generando Reporte ...."
                    ' The bar is emptied here; this routine itself produces no report, only the
                    ' status text announcing one.
                    pBar.Value = 0
                    pBar.Maximum = 0
                    Windows.Forms.Application.DoEvents()
                End With
' Target of the GoTo for an unknown formula key. Placed just before Catch, it ends the Try
' normally with no further label or bar update.
Normal_Exit:
            Catch ex As Exception
                ' Shows the error with the routine prefix and swallows it, so the caller gets no
                ' sign that the calculation failed. The label and bar stay as they were at the
                ' moment of failure.
                MessageBox.Show(HeadName & ex.Message)
            End Try
        End Function



    End Class

End Namespace
