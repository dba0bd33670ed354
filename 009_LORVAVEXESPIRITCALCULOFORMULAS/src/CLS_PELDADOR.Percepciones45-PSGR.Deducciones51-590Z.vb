' Computes individual payroll concepts for one worker and one period. It reads and rewrites the
' Total, Exento and Gravado of entries in the period's concept collection, keyed by code, while a
' second collection supplies AcumuladoMensual figures already accrued. Code 45 is capped against
' an exempt ceiling, and any excess is added to PSGR, which the withholding routines fold into
' their base; for that excess to count, 45 has to run before them. The withholding routines derive
' 51 or 51A from table lookups, and 51B, 51C and 51D add marginal-rate, flat-rate and
' annual-adjustment figures. A captured entry's first nonzero Cap1, Cap2 or Cap3 usually replaces
' the computed Total.
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.META
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports Microsoft.VisualBasic.Conversion
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Decides how much of concept 45 is exempt. Three amounts compete. The first is a day-based
    ''' limit: the daily rate times DVIG+DVAC+DICG days. The second is an exempt ceiling of thirty
    ''' daily units less the EX49 already accumulated, floored at zero. The third is the paid
    ''' amount: Cap1 when captured, or else the listed earnings times a worker-type factor, capped
    ''' at the day limit. Example: ceiling 3000, accumulated EX49 1000 and capture 2500 give
    ''' 45=2500, EX49 and Exento 2000, and PSGR +500.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            With mCONCEPTOS
                Dim cIngresos As CLS_COLLECTION_CONCEPTOS
                cIngresos = mCONCEPTOS

                Dim cIngresosAnual As CLS_COLLECTION_CONCEPTOS
                cIngresosAnual = mCONCEPTOSANUALES

                Dim mDAUS As Double = .Item("DAUS").Total
                Dim mDIPE As Double = .Item("DIPE").Total
                Dim mADIAS_Status_DIAST As Double = .Item("DIAST").Total
                Dim mADIAS_Incapacidad As Double = .Item("DINCAP").Total
                Dim mADIAS_Marina As Double = .Item("DIASM").Total
                Dim mADIAS_Status_Especial As Double = .Item("DIASS").Total

                Dim mADIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                Dim mDVIG As Double = .Item("DVIG").Total
                Dim mDVAC As Double = .Item("DVAC").Total
                Dim mDICG As Double = .Item("DICG").Total

                Dim mDividirEn As Double
                Dim mMontoVales As Double
                Dim mTopeVales As Double
                Dim mMontoReal As Double

                ' Both daily rates choose between UMA_Diario and SalarioMinimoDf, but from
                ' different flags. AplicaUma compared with the text SI feeds the day-based limit,
                ' while the Boolean Exento_UMA feeds the exempt ceiling, so the two rates can
                ' differ.
                Dim mMontoDiarioVales As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '<-- Bandera
                Dim mMontoMensualVales As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mTopeVales = mMontoDiarioVales * 30

                ' Dividing the thirty-day figure by 30 gives back the daily rate, so this is the
                ' rate times worked days; with rate 100 and 15 days it is 1500. mMontoVales holds
                ' this limit until the branch below replaces it with the exempt amount.
                mMontoVales = mTopeVales / 30 * (mADIAS)

                ' mTopeVales is reused for the exempt ceiling; the day-based figure survives only
                ' in mMontoVales.
                mTopeVales = mMontoMensualVales * 30  '<-- Tope Exento 

                ' Subtracting the EX49 already accumulated makes the ceiling apply across periods.
                ' Once accumulated exemption reaches it, the remainder is clamped to zero and
                ' everything paid becomes taxable.
                mTopeVales = mTopeVales - cIngresosAnual.Item("EX49").AcumuladoMensual
                mTopeVales = IIf(mTopeVales <= 0, 0, mTopeVales)
                mTopeVales = Redondea(mTopeVales)

                ' A captured Cap1 is taken as the full paid amount without the day-based cap; only
                ' its exempt part is limited by the ceiling.
                If .Item("45").Capturado Then
                    mMontoReal = .Item("45").Cap1
                    If mMontoReal > mTopeVales Then
                        mMontoVales = mTopeVales
                    Else
                        mMontoVales = mMontoReal
                    End If
                Else
                    Dim mFijoSp As Double
                    ' Only the first character of the trimmed TipoTrabajador selects the factor: S
                    ' picks ValesDespensaSp, and anything else, including an empty type, picks
                    ' ValesDespensaCp.
                    If Mid(mT.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mFijoSp = gPARAMS02.ValesDespensaSp
                    Else
                        mFijoSp = gPARAMS02.ValesDespensaCp
                    End If
                    ' The computed amount is the factor times the sum of the listed earning
                    ' concepts, rounded, then capped at the day-based limit. For example, earnings
                    ' of 10000 with factor 0.1 give 1000, which is cut to 800 if the day limit is
                    ' 800.
                    mMontoReal = (.Item("01").Total + .Item("06").Total + _
                      .Item("06C").Total + _
                      .Item("06A").Total + .Item("06B").Total + _
                      .Item("02B").Total + .Item("02C").Total + _
                      .Item("02D").Total + .Item("05").Total + _
                      .Item("14").Total + .Item("20").Total) * mFijoSp
                    mMontoReal = Redondea(mMontoReal)
                    If mMontoReal > mMontoVales Then
                        mMontoReal = mMontoVales
                    End If

                    If mMontoReal > mTopeVales Then
                        mMontoVales = mTopeVales
                    Else
                        mMontoVales = mMontoReal
                    End If
                End If

                ' Nothing is written when the paid amount is zero or negative, so existing 45,
                ' EX49 and PSGR values stay as they were. PSGR is incremented rather than
                ' assigned, so each call on the same collection adds its taxable excess again.
                If mMontoReal > 0 Then
                    .Item("45").Total = mMontoReal
                    .Item("EX49").Total = mMontoVales
                    .Item("45").Exento = mMontoVales
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If

            End With
        Catch ex As Exception
            ' Any exception ends the calculation with a message naming the worker's Clave;
            ' concepts assigned before the failure keep their new values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 46 from its first nonzero capture slot, in Cap1, Cap2, Cap3 order, or to zero if all
    ''' three are zero; when not captured, the existing Total stays. Either way the whole Total is
    ''' treated as taxable, with no exempt part.
    ''' </summary>
    Public Overridable Function p_46_Ajuste_Neto_Ant(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("46")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0

                .Gravado = .Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_Ajuste_Neto_Ant : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes Cap1 as the 50 Total only when Cap1 is nonzero and Cap3 is zero; a captured entry with
    ''' a nonzero Cap3 keeps whatever Total it already had. The entry is then marked fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado And _
                   .Item("50").Cap1 <> 0 And .Item("50").Cap3 = 0 Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0 '<-- Costo Social no entra a calculos
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento  'No se Calcula IMSS
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same capture-slot rule as concept 46 to PSGR. A captured PSGR replaces any
    ''' excess that p_45_VALES_DESPENSA_ added, so the captured figure prevails only if this runs
    ''' after that method.
    ''' </summary>
    Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("PSGR")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into the 890Z Total whenever the concept is captured, even when Cap1 is zero.
    ''' Uncaptured totals, such as one set by d_51D_AjusteAnualIspt, are left alone.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_890Z_AJUSTE_, applied to 590Z.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates entirely to CalculaISRNominaSegunTabla with the same three arguments and adds only
    ''' exception reporting.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51 or 51A from a bracket lookup on the base mPGR1. At month end (IsMesFin), the
    ''' base is the accumulated PGR1 and PSGR plus this period's, and amounts already withheld
    ''' (IMP1, CRED) are subtracted. In other periods, the same sum is projected to DiasProyecta
    ''' days and the result is scaled back by the period's day count mBrutoPer. Entries are
    ''' recomputed only when this period's PGR1 is positive; otherwise IMP1, SUBS and CRED are
    ''' zeroed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            With mCONCEPTOS
                Dim cIngresos As CLS_COLLECTION_CONCEPTOS
                cIngresos = mCONCEPTOS

                Dim cPeriodo As CLS_PERIODO
                cPeriodo = mPERIODO

                Dim cIngresosAnual As CLS_COLLECTION_CONCEPTOS
                cIngresosAnual = mANUALES

                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mISR As Double
                Dim mISRNomina As Double
                Dim mSUBS As Double
                Dim mDIAS_PAGADOS As Double = gPARAMS02.DiasProyecta
                Dim mCRED As Double
                Dim mBrutoPer As Double
                Dim mBrutoPerAcum As Double
                Dim mPGR1 As Double

                Dim mISR51 As Double

                ' mBrutoPer counts this period's days from five day concepts. It is both the
                ' divisor that projects the base and the multiplier that scales tax back, and zero
                ' days give a zero base.
                mBrutoPer = .Item("DVIG").Total + _
                   .Item("DPEND").Total + _
                   .Item("DVAC").Total + _
                   .Item("DIASC").Total + _
                   .Item("SEPD").Total

                mBrutoPerAcum = cIngresosAnual.Item("DVIG").AcumuladoMensual + _
                    cIngresosAnual.Item("DPEND").AcumuladoMensual + _
                    cIngresosAnual.Item("DVAC").AcumuladoMensual + _
                    cIngresosAnual.Item("DIASC").AcumuladoMensual + _
                    cIngresosAnual.Item("SEPD").AcumuladoMensual

                If .Item("PGR1").Total > 0 Then

                    ' With accumulated PGR1+PSGR of 8000, current 2000, mBrutoPer 15 and
                    ' DiasProyecta 30, the base outside month end is 10000/15*30 = 20000; at month
                    ' end it stays 10000, unprojected.
                    If cPeriodo.IsMesFin Then
                        mPGR1 = IIf(mBrutoPer > 0, cIngresosAnual.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + cIngresosAnual.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        mPGR1 = IIf(mBrutoPer > 0, (cIngresosAnual.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + cIngresosAnual.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / mBrutoPer * mDIAS_PAGADOS, 0)
                    End If

                    ' These overrides test the capture slots without checking Capturado, so any
                    ' nonzero slot replaces both the Total and the projected base.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mPGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mPGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mPGR1 = .Item("PGR1").Total
                    End If


                    Dim lsISRretencion As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                    Dim lsISRACredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                    Dim lsISRsubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

                    mLimiteInferior = lsISRretencion.LimiteInferior
                    mCuotaFija = lsISRretencion.CuotaFija
                    mExcedente = lsISRretencion.Excedente / 100

                    ' Tax is the excess over LimiteInferior times Excedente percent, plus
                    ' CuotaFija; for example, base 20000, lower limit 15000, 20 percent and fixed
                    ' 1500 give 2500.
                    mISR = ((mPGR1 - mLimiteInferior) * mExcedente) + mCuotaFija

                    If cPeriodo.IsMesFin Then
                        mISR = mISR - cIngresosAnual.Item("IMP1").AcumuladoMensual
                    Else
                        ' Scales the projected tax back to the period: 2500/30*15 = 1250 for a
                        ' 15-day period.
                        mISR = mISR / mDIAS_PAGADOS * mBrutoPer
                    End If

                    .Item("IMP1").Total = mISR

                    ' Unlike PGR1 and CRED, the IMP1 capture slots are honoured only when
                    ' Capturado is set.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    .Item("SUBS").Total = 0

                    ' CRED comes from the CuotaFija of the third table and follows the same
                    ' month-end subtraction or day scaling as IMP1; SUBS is forced to zero on this
                    ' path.
                    mCRED = lsISRsubsidio.CuotaFija

                    If cPeriodo.IsMesFin Then
                        mCRED = mCRED - cIngresosAnual.Item("CRED").AcumuladoMensual
                    Else
                        mCRED = mCRED / mDIAS_PAGADOS * mBrutoPer
                    End If

                    .Item("CRED").Total = mCRED

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                ' Positive differences go to 51 with 51A cleared, and negative ones go to 51A as a
                ' negative amount with 51 cleared; exactly zero leaves both as they were.
                mISR51 = (.Item("IMP1").Total) - (.Item("SUBS").Total + .Item("CRED").Total)

                If mISR51 > 0 Then
                    .Item("51").Total = mISR51
                    .Item("51A").Total = 0
                ElseIf mISR51 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR51
                End If
                ' At month end, a negative 51A is rescaled by (accumulated DVIG days plus this
                ' period's days) over DiasProyecta. For example, -300 with 15 accumulated, 15
                ' current and 30 projected days stays -300, while 10 accumulated days give -250.
                If cPeriodo.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total) / mDIAS_PAGADOS * ((cIngresosAnual.Item("DVIG").AcumuladoMensual) + mBrutoPer)
                End If

                ' sDays is the real calendar length of the month of FechaInicial.
                ' mBroProFinMensual is the month's paid days (current plus accumulated DVIG, SEPD,
                ' DPEND and DVAC) minus the DAUS and DINCAP days.
                If cPeriodo.IsMesFin And .Item("PERC").Total > 0 Then

                    Dim sDays As Integer = DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))

                    ''Aplicar Devolucion
                    Dim mBroProFinMensual As Double = 0
                    mBroProFinMensual = mBroProFinMensual + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    mBroProFinMensual = mBroProFinMensual - .Item("DAUS").Total - .Item("DINCAP").Total

                    mBroProFinMensual = mBroProFinMensual + cIngresosAnual.Item("DVIG").AcumuladoMensual + cIngresosAnual.Item("SEPD").AcumuladoMensual + cIngresosAnual.Item("DPEND").AcumuladoMensual + cIngresosAnual.Item("DVAC").AcumuladoMensual
                    mBroProFinMensual = mBroProFinMensual - cIngresosAnual.Item("DAUS").AcumuladoMensual - cIngresosAnual.Item("DINCAP").AcumuladoMensual

                    ' For workers with Aplica_Dev_ISR, a negative IMP1 is moved to 800 as a
                    ' positive amount, and 51A becomes minus CRED per calendar day times paid
                    ' days; for example, CRED 310, a 31-day month and 28 paid days give -280.
                    ' Other workers have IMP1, CRED, 51 and 51A cleared.
                    If mT.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = ((.Item("CRED").Total) / sDays * mBroProFinMensual) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not mT.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured 51 and 51A are applied last, so they override everything above. 51A is
                ' processed second, so if both are captured, 51A keeps its value and 51 ends at
                ' zero. A captured entry whose three slots are all zero keeps its computed Total
                ' but still clears the other entry.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the month's tax across the periods remaining in the month. The month base is this
    ''' period's PGR1 times the periods left, plus the accumulated PGR1. Monthly IMP1 and CRED come
    ''' from the tables, less what was accumulated, and each is divided evenly by the periods left.
    ''' A captured IMP1 or CRED Cap1 replaces the monthly figure but is still divided.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Try

            mT = mTRABAJADOR
            With mCONCEPTOS
                Dim cIngresos As CLS_COLLECTION_CONCEPTOS
                cIngresos = mCONCEPTOS

                Dim cPeriodo As CLS_PERIODO
                cPeriodo = mPERIODO

                Dim cIngresosAnual As CLS_COLLECTION_CONCEPTOS
                cIngresosAnual = mANUALES

                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mISR As Double
                Dim mISRNomina As Double
                Dim mCRED As Double
                Dim mPGR1 As Double
                Dim mCountPeriodos As Integer
                Dim mISR51 As Double

                ' The periods left include the current one: SecuenciasMes 4 and SecuenciaActual 2
                ' give 3. Zero or less is forced to 1, which also keeps the divisions below
                ' defined.
                mCountPeriodos = cPeriodo.SecuenciasMes - cPeriodo.SecuenciaActual + 1
                If mCountPeriodos <= 0 Then mCountPeriodos = 1

                ' A captured PGR1 uses Cap1 directly as the whole month base, not multiplied by
                ' the periods left.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mPGR1 = .Item("PGR1").Total
                Else
                    ' For example, PGR1 of 5000 this period, 3 periods left and 4000 accumulated
                    ' give a month base of 19000.
                    mPGR1 = .Item("PGR1").Total * mCountPeriodos + cIngresosAnual.Item("PGR1").AcumuladoMensual
                End If

                If .Item("PGR1").Total > 0 Then

                    Dim lsISRretencion As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                    Dim lsISRACredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                    Dim lsISRsubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimiteInferior = lsISRretencion.LimiteInferior
                        mCuotaFija = lsISRretencion.CuotaFija
                        mExcedente = lsISRretencion.Excedente / 100

                        mISR = ((mPGR1 - mLimiteInferior) * mExcedente) + mCuotaFija
                        .Item("IMP1").Total = mISR - cIngresosAnual.Item("IMP1").AcumuladoMensual
                    End If


                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCRED = lsISRsubsidio.CuotaFija
                        .Item("CRED").Total = mCRED - cIngresosAnual.Item("CRED").AcumuladoMensual
                    End If

                    ' For example, a monthly tax of 2400 less 600 accumulated leaves 1800, so with
                    ' 3 periods left this period withholds 600.
                    .Item("IMP1").Total = .Item("IMP1").Total / mCountPeriodos
                    .Item("CRED").Total = .Item("CRED").Total / mCountPeriodos

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                ' SUBS takes no part in this difference; it is only zeroed when PGR1 is not
                ' positive.
                mISR51 = (.Item("IMP1").Total) - (.Item("CRED").Total)

                If mISR51 > 0 Then
                    .Item("51").Total = mISR51
                    .Item("51A").Total = 0
                ElseIf mISR51 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR51
                End If

                ' Here the capture slots are applied first and the other entry is cleared
                ' afterwards; 51A still takes precedence when both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as extra tax on the lump-sum concepts 31, 30, 31A, 03A and 21 whose Reglamento
    ''' is 86. Each taxable amount is spread to a 30-day share (amount/365*30). Tax is computed on
    ''' the fixed monthly salary with and without that share, and the difference divided by the
    ''' share gives a marginal rate applied to the whole amount. Example: 36500 gives a share of
    ''' 3000, and a tax difference of 450 gives rate 0.15 and 5475.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lsISPT As New CLS_IMPUESTOS
        Dim lsISPT_UnDia As New CLS_IMPUESTOS
        Dim lsISPT_UnDiaSEP As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim cIngresos As CLS_COLLECTION_CONCEPTOS
                cIngresos = mCONCEPTOS
                Dim sDays As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The calendar-month length is replaced by a fixed 30, so the base salary and
                ' every share below use 30 days.
                sDays = 30
                Dim mSD As Double = mTRABAJADOR.SueldoDiario
                Dim mISRS As Double = 0
                Dim mGRS As Double
                Dim mISR As Double = 0

                'objetos para calculos anuales
                Dim mISRA As Double = 0
                Dim mISRSEP As Double = 0
                Dim mGR As Double = 0
                Dim mGP As Double = 0

                'Se aplica la tarifa de impuestos sobre la base del sueldo
                'fijo (salario diario del trabajador multiplicado por numero
                'de dias en el mes.

                mGR = mSD * sDays
                ' lsISPT holds the tax on the base salary alone and is the reference subtracted in
                ' every step. lsISPT_UnDia is reused for concepts 31, 30, 31A and 03A, so its ISPT
                ' is read right after each of its calls.
                lsISPT.CalculoReglamento113SinSubsEmp_(mGR)


                'Calculo ISR por separado SEPARACION
                'Se aplica la tarifa de impuestos sobre la base del sueldo
                'fijo (salario diario del trabajador multiplicado por numero
                'de dias en el mes mas la propoción anual de la separació punto

                Dim mDW As Double = 0
                Dim mDVW As Double = 0
                Dim mDV As Double = 0
                Dim mDifW As Double = 0
                Dim mDifV As Double = 0

                '(1) Separacion
                If .Item("31").Reglamento = 86 And .Item("31").Total <> 0 Then
                    ' Concept 31 subtracts its exempt EX31 before spreading; a zero share leaves
                    ' mISRS at zero instead of dividing.
                    mGP = .Item("31").Total - .Item("EX31").Total

                    'la proporcion anual de la separacion
                    mDW = mGP / (365) * sDays

                    'el sueldo fijo mas la proporcion de la seperacion elevado 365
                    mDVW = mGR + mDW

                    'Se aplica la tarifa de impuestos sobre la base obtenida anteriormente
                    lsISPT_UnDia.CalculoReglamento113SinSubsEmp_(mDVW)

                    'Dias Base
                    mDifV = lsISPT_UnDia.ISPT - lsISPT.ISPT

                    'Diferencia en un dia entre los dos calculos anteriores
                    If mDW <> 0 Then
                        mDifW = mDifV / mDW

                        'Diferencia en proporcion de los PGR
                        mISRS = mISRS + (mGP * mDifW)
                    Else
                        mISRS += 0
                    End If
                Else
                    mISRS += 0
                End If


                'CALCULO ISR POR SEPARADO PGR

                Dim mDL As Double
                Dim mDVL As Double
                Dim mGC As Double
                Dim mDifL As Double
                Dim mDifVM As Double

                '(2) Participacion de utilidades PGR
                If .Item("30").Reglamento = 86 Then
                    ' For concept 30, a captured 51B supplies the tax directly from Cap1 and skips
                    ' the marginal-rate calculation.
                    If .Item("51B").Capturado Then
                        mISRA = .Item("51B").Cap1
                    Else

                        mGP = .Item("30").Total - .Item("EX30").Total


                        'la proporcion anual de la separacion
                        mDL = mGP / (365) * sDays


                        'el sueldo fijo mas la proporcion de la seperacion elevado 365
                        mDVL = mGR + mDL

                        'Se aplica la tarifa de impuestos sobre la base obtenida anteriormente
                        lsISPT_UnDia.CalculoReglamento113SinSubsEmp_(mDVL)

                        'Dias Base
                        mDifVM = lsISPT_UnDia.ISPT - lsISPT.ISPT

                        'Diferencia en un dia entre los dos calculos anteriores
                        If mDL <> 0 Then
                            mDifL = mDifVM / mDL

                            'Diferencia en proporcion de los PGR
                            mISRA = mGP * mDifL
                        Else
                            mISRA = 0
                        End If

                        'Se elimina reglamento por suspencion para los conceptos 890Z /590Z
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ' The concept 30 tax is dropped whenever 890Z or 590Z is captured with
                            ' a nonzero Cap1. The test reads the capture fields, so totals set by
                            ' d_51D_AjusteAnualIspt without capture do not trigger it.
                            mISRA = 0
                        End If


                    End If
                Else
                    mISRA = 0
                End If

                ' Compensación
                Dim mDCOMP As Double = 0
                Dim mDCOM As Double = 0
                Dim mDW31C As Double = 0

                ' Concept 31A uses its whole Total, with no exempt part; a captured 51B, or
                ' failing that a captured 51D, supplies the figure instead.
                If .Item("31A").Reglamento = 86 And .Item("31A").Total <> 0 Then
                    If .Item("51B").Capturado Then
                        mISRSEP = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        mISRSEP = .Item("51D").Cap1
                    Else
                        mGC = .Item("31A").Total
                        mDCOMP = mGC / (365) * sDays
                        mDCOM = mGR + mDCOMP
                        lsISPT_UnDia.CalculoReglamento113SinSubsEmp_(mDCOM)
                        mDifV = lsISPT_UnDia.ISPT - lsISPT.ISPT

                        If mDCOMP <> 0 Then
                            mDifW = mDifV / mDCOMP
                            mISRSEP = mGC * mDifW
                        Else
                            mISRSEP = 0
                        End If
                    End If
                Else
                    mISRSEP = 0
                End If


                Dim mDJF As Double = 0
                Dim mDJ As Double = 0
                Dim mDJP As Double = 0
                Dim mDifJF As Double = 0
                Dim mDifJ As Double = 0
                Dim mDJavuda As Double = 0


                'PASO   (5) Separacion
                If .Item("03A").Reglamento = 86 And .Item("03A").Total <> 0 Then
                    ' Concept 03A follows the same rules as 31A: the whole Total is used, and a
                    ' 51B or 51D capture takes precedence.
                    If .Item("51B").Capturado Then
                        mDJavuda = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        mDJavuda = .Item("51D").Cap1
                    Else
                        mDJF = .Item("03A").Total
                        mDJ = mDJF / (365) * sDays
                        mDJP = mGR + mDJ
                        lsISPT_UnDia.CalculoReglamento113SinSubsEmp_(mDJP)
                        mDifV = lsISPT_UnDia.ISPT - lsISPT.ISPT

                        If mDJ <> 0 Then
                            mDifJF = mDifV / mDJ
                            mDJavuda = mDJF * mDifJF
                        Else
                            mDJavuda = 0
                        End If
                    End If
                Else
                    mDJavuda = 0
                End If

                'CALCULO REGLAMENTO 86 ANUALES

                Dim mB10A As Double = 0
                Dim mBPT As Double = 0
                Dim mB10M As Double = 0


                'PASO   (6) Anuales 21 Monto = sueldo base
                'sobre prima riesgos de trabajo

                If .Item("21").Reglamento = 86 And .Item("21").Total <> 0 Then
                    ' Concept 21 subtracts EX21 and uses its own table object. It has no capture
                    ' shortcut, and when Reglamento is not 86 or Total is zero, mB10A keeps its
                    ' initial zero.
                    mGP = .Item("21").Total - .Item("EX21").Total
                    mDW = mGP / (365) * sDays
                    mDVW = mGR + mDW
                    lsISPT_UnDiaSEP.CalculoReglamento113SinSubsEmp_(mDVW)
                    mDifV = lsISPT_UnDiaSEP.ISPT - lsISPT.ISPT

                    If mDW <> 0 Then
                        mDifW = mDifV / mDW
                        mB10A = mGP * mDifW
                    Else
                        mB10A = 0
                    End If
                End If
                'PASO   (7)

                If .Item("51B").Capturado Then
                    ' A captured 51B takes its first nonzero slot, and with all slots zero its
                    ' Total is left unchanged rather than summed; otherwise the five partial taxes
                    ' are added.
                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    ElseIf .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    ElseIf .Item("51B").Cap3 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap3
                    End If
                Else
                    .Item("51B").Total = mISRA + mB10A + mISRS + mISRSEP + mDJavuda
                End If

                'Calculo de reglamento para CALCULO ZONA CONTABLE: SUSPENDE DIFERENCIAS
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    ' Special periods with IsEspecial2 false clear 51, 51A, IMP1 and CRED,
                    ' overwriting what the ISR methods stored; these zeros last only if no ISR
                    ' method runs after this one.
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C by applying the fixed salary's effective tax rate to PGR3. The salary uses the
    ''' real number of days in the month of FechaInicial. For example, a daily 500 over 31 days is
    ''' 15500, and tax of 1550 gives rate 0.10, so a PGR3 of 8000 yields 800.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTASA_FIJO As Double = 0
        Dim lsISPT_TotalSueldoFijo As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim sDays As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSD As Double = mTRABAJADOR.SueldoDiario * sDays

                'Se aplica la tarifa de impuestos sobre la base del sueldo fijo
                'del trabajador multiplicado por el numero de dias del mes
                lsISPT_TotalSueldoFijo.CalculoReglamento113_(mSD)


                'Tasa del sueldo fijo
                mTASA_FIJO = lsISPT_TotalSueldoFijo.ISPT / mSD

                'Se aplica la tasa sobre el total gravado
                Dim mDJC As Double
                mDJC = (.Item("PGR3").Total * mTASA_FIJO)

                .Item("51C").Total = mDJC
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts a captured 51D annual adjustment into a period concept: a negative Cap1 becomes a
    ''' positive 890Z Total, a positive Cap1 becomes the 590Z Total, and zero changes neither. The
    ''' 51D entry is then fully cleared and uncaptured, so a second call on the same collection has
    ''' no effect.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

End Class
