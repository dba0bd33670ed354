' Fills in payroll concept amounts for one worker and one period, writing Cap1 and Total values
' into the concept collection under codes such as "78A", "REDO", "DIASF" or "DINCAP". Most methods
' copy the captured amount from Cap1 into Total when the concept is flagged Capturado. Others
' derive the value: hours not worked from the daily salary, an overdraft value from
' CLS_CONCEPTO.GetSobreGiro, cash rounding that moves cents between TOTA and DEDU, and absence or
' disability day counts taken from the shared global tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES according to settings in gPARAMS02. Each Function has no return type and no
' Return, so its result is Nothing and its real output is what it writes into mCONCEPTOS.
' d_REDO_REDONDEO_ reads TOTA and DEDU, so it gives a correct result only after both have been
' calculated.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_DB
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Captured-copy rule: when "78A" is Capturado, Total becomes Cap1. When it is not, nothing is
    ''' written, so Total keeps whatever value it already had in the collection. mTRABAJADOR and
    ''' mPERIODO are accepted for a uniform signature but are not read.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The flag is checked before the copy, so an uncaptured concept is never reset to
                ' zero here.
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and then swallowed. Payroll calculation
            ' carries on with this concept's Total as it stood before the failure.
            System.Windows.Forms.MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-copy rule, keyed on "79".
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-copy rule, keyed on "81". The amount is stored as entered, with no limit or
    ''' sign check.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keys are strings, so "84A" and "84" are separate concepts with separate totals.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule, keyed on "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the plain copy methods, Total is first forced to 0, so an uncaptured concept, or one
    ''' with Cap1 and Cap2 both 0, ends at 0 rather than keeping a stale value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With, .SueldoDiario refers to the worker, which is why the
                ' concept is always addressed explicitly through mCONCEPTOS.
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is treated as a number of hours priced at SueldoDiario / 8. For
                        ' example, SueldoDiario 400 and Cap1 3 give 50 * 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        End If
                        ' A nonzero Cap2 is a direct amount checked after Cap1, so it overrides
                        ' the hourly result. In the example above, Cap2 = 200 makes Total 200
                        ' instead of 150.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule, keyed on "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-copy rule, keyed on "90". "91" below uses a separate key and its own total.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method does not check Capturado: Cap1 is always overwritten by the looked-up overdraft
    ''' and Total mirrors it. Any captured value for "99" is therefore replaced on every run.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' With mPERIODO is the innermost With block, so .SecuenciaActual and
                        ' .Clave are the period's members, while the worker key is named
                        ' explicitly and trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose trimmed, upper-cased TipoPago is "EFECTIVO". For those workers
    ''' it rounds TOTA to whole units and moves the leftover into REDO and DEDU. Other workers get
    ''' no write, so REDO keeps its prior value.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mRedondeo As Double
                    Dim mRedo_ As Double
                    ' Math.Round with no mode uses banker's rounding (to even) at the midpoint.
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    mRedondeo = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is taken from the still-unrounded TOTA, so this line must
                    ' come before TOTA is overwritten below. For example, 1234.40 gives 0.40,
                    ' while 1234.56 rounds up to 1235 and gives -0.44.
                    mRedo_ = .Item("TOTA").Total - mRedondeo
                    ' The difference is rounded to two decimals to strip the floating-point
                    ' residue the Double subtraction can leave.
                    mRedo_ = System.Math.Round(mRedo_, 2)
                    .Item("REDO").Total = mRedo_
                    .Item("TOTA").Total = mRedondeo
                    ' DEDU grows by exactly the amount TOTA lost. With TOTA 1234.56, TOTA becomes
                    ' 1235 and DEDU drops by 0.44. The +0.44 on TOTA and -0.44 on DEDU offset each
                    ' other, so the sum of the two is unchanged up to the two-decimal rounding.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day-count concept for DAGU with the captured-copy rule. The value is only filled in here
    ''' when it was entered by hand.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    'c_DPTU_DIAS_PTU
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES, also passing the annual concept collection mANUALES. There is no
    ''' local Try here, unlike the methods above.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    ''' <summary>
    ''' Same thin delegation to MOD_FUNCIONES, passing mANUALES, for the PINFP concept.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    ''' <summary>
    ''' Same thin delegation to MOD_FUNCIONES, passing mANUALES, for the SAR concept.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function
    'c_DIASF_DiasFaltaInjustificada
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Faltas Injustificadas
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The innermost With is mPERIODO, so the unqualified .FechaCorteInicial,
                    ' .FechaInicial and similar members below are the period's dates. The worker
                    ' and the concepts are always named explicitly.
                    With mPERIODO
                        Dim lCont As Integer
                        lCont = 0
                        ' A captured value takes precedence: Cap1 is copied and no counting is
                        ' done.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Counting happens only when PagoVigencia is exactly "NO". Otherwise
                            ' an uncaptured DIASF is left untouched, neither zeroed nor counted.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSQL As String
                                Dim mFechaInicio As Date
                                Dim mFechaFin As Date
                                ' TipoCorteAusentismo "A" selects the period's cut-off window, and
                                ' any other value selects its normal start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                ' If the worker's last movement date falls inside the window (both
                                ' ends inclusive), counting starts from that date. For example,
                                ' with a window from the 1st to the 15th and a last movement on
                                ' the 10th, only the 10th to the 15th are counted.
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And _
                                    mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Builds a DataTable.Select filter on worker key cve146, the date
                                ' column fha194 within the window, and tipo 'F'. The dates are
                                ' embedded as dd/MM/yyyy text.
                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & _
                                    "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='F')"
                                ' The result is the number of matching rows, not a sum of days, so
                                ' two rows on the same date count as 2.
                                lCont = gdtFALTAS.Select(mSQL).Length
                                ' Payroll type "1" caps the count at 6. For example, 8 rows give
                                ' 6, while other payroll types keep the raw count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCont > 6 Then
                                    lCont = 6
                                End If
                                ' The counted value is written to both Cap1 and Total, so Cap1
                                ' ends up holding the computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = lCont
                                mCONCEPTOS.Item("DIASF").Total = lCont
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as the unjustified-absence count, with two differences: it uses
    ''' gdtAUSENTISMOSc with tipo 'PP', and it has neither the PagoVigencia check nor a cap, so an
    ''' uncaptured DPXP is always recounted.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Ausentismo Goce de Sue/Permiso pagado
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lCont As Integer
                        lCont = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mSQL As String
                            Dim mFechaInicio As Date
                            Dim mFechaFin As Date
                            ' Paid permission uses the absence cut-off setting
                            ' TipoCorteAusentismo, the same setting DIASF uses, not the disability
                            ' one.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = .FechaCorteInicial
                                mFechaFin = .FechaCorteFinal
                            Else
                                mFechaInicio = .FechaInicial
                                mFechaFin = .FechaFinal
                            End If
                            ' Starts the window at the last movement date when that date lies
                            ' inside it, as in DIASF.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And _
                                mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & _
                                "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='PP')"
                            ' Counts rows whose tipo is 'PP' for this worker in the window. Any
                            ' count is accepted as is.
                            lCont = gdtAUSENTISMOSc.Select(mSQL).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = lCont
                            mCONCEPTOS.Item("DPXP").Total = lCont
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts illness disability rows (tipo 'I', clasificacion 'E') in gdtINCAPACIDADES. Counting
    ''' only runs when the concept is not captured and PagoVigencia is "NO". The count is capped by
    ''' period category.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Incapacidades por Enfermedad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lCont As Integer
                        lCont = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSQL As String
                                Dim mFechaInicio As Date
                                Dim mFechaFin As Date
                                ' Disabilities have their own cut-off setting,
                                ' TipoCorteIncapacidades, which is independent of the absence
                                ' setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And _
                                mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table uses the columns CLAVE_TRABAJADOR and FECHA rather
                                ' than cve146 and fha194.
                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                        " and (FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & _
                                        "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "')" & _
                                        " and (tipo ='I') and (clasificacion = 'E')"
                                lCont = gdtINCAPACIDADES.Select(mSQL).Length
                                ' Mid(..., 1, 1) takes the first character of the period category.
                                ' A category starting with "S" caps the count at 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lCont > 6 Then
                                    lCont = 6
                                End If
                                ' A category starting with "Q" caps the count at 15 only when the
                                ' worker's CategoriaFactor is "C" and PagoConfianza is set. For
                                ' example, 17 rows become 15 in that case, but stay 17 for a
                                ' worker whose CategoriaFactor is not "C".
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And _
                                    gPARAMS02.PagoConfianza And lCont > 15 Then
                                    lCont = 15
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = lCont
                                mCONCEPTOS.Item("DINCAP").Total = lCont
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    'c_DIASM_DiasIncapacidadMaternidad
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Incapacidades Maternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lCont As Integer
                        lCont = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSQL As String
                                Dim mFechaInicio As Date
                                Dim mFechaFin As Date
                                ' Shares the disability cut-off setting with DINCAP, so both
                                ' counts always use the same window.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And _
                                    mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                        " and (FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & _
                                        "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "')" & _
                                        " and (tipo ='I') and (clasificacion = 'M')"
                                lCont = gdtINCAPACIDADES.Select(mSQL).Length
                                ' The same 6-day cap for "S" categories and 15-day cap for "Q"
                                ' categories apply here as in the illness count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lCont > 6 Then
                                    lCont = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And _
                                    gPARAMS02.PagoConfianza And lCont > 15 Then
                                    lCont = 15
                                End If

                                ' Cap1 and Total both receive the capped count.
                                mCONCEPTOS.Item("DIASM").Cap1 = lCont
                                mCONCEPTOS.Item("DIASM").Total = lCont
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
End Class
