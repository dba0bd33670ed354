' Payroll concept routines that each read one worker's period and month-to-date counters from the
' concept collections and write results into concept entries (Total, Exento, Gravado), returning
' nothing. Entries are looked up by code, and the same collection object is shared by every
' routine for the worker. The perception routines add into the PGR1 and PSGR accumulators, which
' the ISR routines later read, so perceptions must run first in a period for their amounts to
' count toward tax. Captured values (Capturado, Cap1–Cap3) override the formulas throughout.
' Errors are caught per routine and shown in a message box, and any values written before the
' failure are kept.
Option Strict Off
Imports System.Data.OleDb
Imports Procnasa.CLS_TABLAS_IMPUESTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

#Region "Alta de Conceptos"

    ''' <summary>
    ''' Computes food-voucher concept 45 and splits it into exempt and taxable parts, writing into
    ''' 45, 49, EX49 and PSGR. A captured amount replaces the formulas. Otherwise the amount depends
    ''' on the worker's category, company key and type factor. Global limits from gPARAMS02 set both
    ''' a cap on the computed amount and the monthly exempt room.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUAL_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mMonto As Double
            Dim mPorcentaje As Double
            Dim mDiasNomina As Double
            Dim mDiasNominaMes As Double
            Dim mDiasMes As Integer
            Dim mFactor As Double
            Dim mLimiteExento As Double
            Dim mLimiteVales As Double
            Dim mMontoExento As Double
            Dim mTopeGravable As Double

            '** ASIGNA EL TOTAL DE DIAS LABORADOS DURANTE LA FECHA INDICADA.
            mDiasNomina = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + _
                          mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            ' Subtracting (DAUS − DIASO) removes absence days and adds back DIASO days: 15 current
            ' days, 2 absences and 1 DIASO give 14.
            mDiasNomina -= mCONCEPTOS_("DAUS").Total - mCONCEPTOS_("DIASO").Total

            '** SI EL TRABAJADOR INGRESO DURANTE EL PERIODO HACE EL CALCULO DE DIAS,
            '** PARA EL PAGO DE LAS PRIMAS YA QUE ES IMPORTANTE YA QUE EL NO SE VE
            '** EL CALCULO DE SU PRIMA DOMINICAL.
            If mTRABAJADOR_.FechaIngreso >= mPERIODO_.FechaInicial And mTRABAJADOR_.FechaIngreso <= mPERIODO_.FechaFinal Then
                ' A hire date inside the period replaces the counted days with the inclusive span
                ' to period end. Hired on the 10th of a period ending the 15th gives 6 days.
                mDiasNomina = DateDiff(DateInterval.Day, mTRABAJADOR_.FechaIngreso, mPERIODO_.FechaFinal) + 1
            End If

            '** ASIGNA EL TOTAL DE DIAS LABORADOS DURANTE EL MES.
            mDiasNominaMes = mANUAL_("DVIG").AcumuladoMensual + mANUAL_("DVAC").AcumuladoMensual + _
                             mANUAL_("SEPD").AcumuladoMensual + mANUAL_("DPEND").AcumuladoMensual
            ' Same sign handling as the period count, applied to this month's accumulated days
            ' from earlier payrolls.
            mDiasNominaMes -= mANUAL_("DAUS").AcumuladoMensual - mANUAL_("DIASO").AcumuladoMensual

            '** SETEA EL VALOR TOTAL DE DIAS LABORADOS DURANTE EL MES.
            mDiasNominaMes = mDiasNomina + mDiasNominaMes

            '** OBTIENE EL NUMERO DE DIAS DEL MES EN CURSO.
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            '** CALCULO DEL LIMITE EXENTO ACUMULABLE EN VALES SEGUN UMA Y VALES.
            mLimiteExento = IIf(mCONCEPTOS_("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '** VALIDACIONES.
            mLimiteVales = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '** TOPE GRAVABLE.
            mTopeGravable = mLimiteExento * (15 + mCONCEPTOS_("DPEND").Total)

            '** LIMITE EXENTO POR MES.
            mFactor = 30         '** factor mes de 30 dias.
            ' Monthly exempt room is 30 × the daily value minus what EX49 has accumulated this
            ' month, then clamped to zero. With 100: 3,000 − 1,000 already exempt leaves 2,000.
            mLimiteExento = mLimiteVales * mFactor
            mLimiteExento = mLimiteExento - mANUAL_("EX49").AcumuladoMensual

            '** LOS CALCULOS DEL MONTO EXENTO YA REBASARON EL LIMITE EXENTO ANUAL DE NO. DE DIAS.
            mLimiteExento = IIf(mLimiteExento <= 0, 0, mLimiteExento)

            ' Starts at zero, so a worker matching no rule ends with nothing and the final block
            ' writes nothing.
            mMonto = 0
            mMontoExento = 0

            If mCONCEPTOS_("45").Capturado Then
                ' With Option Strict Off, the numeric Cap1 is tested as a Boolean, so any nonzero
                ' capture is used and zero yields no voucher.
                If mCONCEPTOS_("45").Cap1 Then
                    mMonto = mCONCEPTOS_("45").Cap1
                Else
                    mMonto = 0
                End If

                '** VALIDACION DEL MONTO EXENTO.
                If mMonto > mLimiteExento Then
                    ' Exempt is the lesser of the amount and the remaining monthly room: 2,500
                    ' against 2,000 of room gives 2,000 exempt.
                    mMontoExento = mLimiteExento
                Else
                    mMontoExento = mMonto
                End If
            Else
                '** TIPO DE FACTOR: TRABAJADOR DEL SINDICATO.
                If mTRABAJADOR_.CategoriaFactor.Trim() = "S" Then '** SINDICATO.
                    ' Union workers of any company outside the five listed keys get a parameter
                    ' percentage of daily salary per day, e.g. 400 × 15 × 0.10 = 600. The five
                    ' listed keys fall to the Else branch, where each key has its own rule.
                    If mTRABAJADOR_.ClaveCompania.Trim() <> "009" And mTRABAJADOR_.ClaveCompania.Trim() <> "012" And mTRABAJADOR_.ClaveCompania.Trim() <> "002" And mTRABAJADOR_.ClaveCompania.Trim() <> "003" And mTRABAJADOR_.ClaveCompania.Trim() <> "006" Then '** COMPANIAS.
                        mPorcentaje = gPARAMS02.ValesDespensaSp
                        mMonto = mTRABAJADOR_.SueldoDiario * mDiasNomina * mPorcentaje
                    Else
                        '** COMPANIA 009.
                        If mTRABAJADOR_.ClaveCompania.Trim() = "009" And mTRABAJADOR_.TipoFactor.Trim() = "SPB" Then
                            ' 135 prorated by calendar days: 135 / 30 × 15 = 67.5. A 009 worker
                            ' whose TipoFactor is neither SPB nor SNB matches neither rule and
                            ' keeps zero.
                            mMonto = (135 / mDiasMes) * mDiasNomina
                        End If
                        '** COMPANIA 009.
                        If mTRABAJADOR_.ClaveCompania.Trim() = "009" And mTRABAJADOR_.TipoFactor.Trim() = "SNB" Then
                            mMonto = (350 / mDiasMes) * mDiasNomina
                        End If

                        '** COMPANIA 012.
                        If mTRABAJADOR_.ClaveCompania.Trim() = "012" Then
                            ' Prorates the ValesDespensaSc parameter by period length and adds the
                            ' DIASO total to the days: 600 / 15 × (14 + 1) = 600.
                            mMonto = (gPARAMS02.ValesDespensaSc / mPERIODO_.Dias) * (mDiasNomina + mCONCEPTOS_("DIASO").Total)
                        End If
                        '*** BONO DE DESPENSA MENSUAL PARA CURSOS ******
                        If mTRABAJADOR_.ClaveCompania.Trim() = "006" And mPERIODO_.IsMesFin Then
                            ' Paid only in the month-end period: whatever is left of 250 after
                            ' this month's earlier vouchers, prorated by days worked in the month.
                            ' With 100 already paid, 150 / 30 × 20 = 100 for 20 days, DIASO days
                            ' included.
                            mMonto = ((250 - mANUAL_("45").AcumuladoMensual) / mDiasMes) * (mDiasNominaMes + mCONCEPTOS_("DIASO").Total + mANUAL_("DIASO").AcumuladoMensual)
                        End If
                        '*** BONO DE PRODUCTIVIDAD BASICO, AL FIN DE MES, PERIODO ANTERIOR ***
                        If mTRABAJADOR_.ClaveCompania.Trim() = "002" And mPERIODO_.IsMesFin And mTRABAJADOR_.TipoFactor.Trim() = "SPA" And mDiasNominaMes >= 21 Then
                            ' Company 002 is paid only at month end. SPA needs at least 21 month
                            ' days and SNA more than 21, so exactly 21 days pays SPA but not SNA.
                            ' Outside month end, 006, 002 and 003 keep zero.
                            mMonto = (440)
                        End If
                        '** BONO DE PRODUCTIVIDAD BASICO, AL FIN DE MES, PERIODO ACTUAL ***
                        If mTRABAJADOR_.ClaveCompania.Trim() = "002" And mPERIODO_.IsMesFin And mTRABAJADOR_.TipoFactor.Trim() = "SNA" And mDiasNominaMes > 21 Then
                            mMonto = (470)
                        End If

                        '*** COMPLEMENTO DE DESPENSA MENSUAL AL FINAL DEL MES ******
                        If mTRABAJADOR_.ClaveCompania.Trim() = "003" And mPERIODO_.IsMesFin Then
                            ' Prorates 530 over the whole month's worked days, not this period's:
                            ' 530 / 30 × 15 = 265.
                            mMonto = ((530) / mDiasMes) * mDiasNominaMes
                        End If
                    End If
                ElseIf mTRABAJADOR_.ClaveCompania.Trim() <> "009" Then '** COMPANIAS.
                    ' Non-union workers (category other than "S") outside 009 get the
                    ' ValesDespensaCp percentage of daily salary over the days plus the DIASO
                    ' total.
                    mPorcentaje = gPARAMS02.ValesDespensaCp
                    mMonto = mTRABAJADOR_.SueldoDiario * (mDiasNomina + mCONCEPTOS_("DIASO").Total) * mPorcentaje

                ElseIf mTRABAJADOR_.ClaveCompania.Trim() = "009" Then '** COMPANIA 009.
                    ' Non-union 009 workers get 8% of daily salary per counted day, e.g. 400 ×
                    ' 0.08 × 15 = 480.
                    mMonto = mTRABAJADOR_.SueldoDiario * 0.08 * mDiasNomina
                End If

                ' Only the computed amount is held to the cap from above; the exempt split that
                ' follows uses the capped value.
                If mMonto > mTopeGravable Then
                    mMonto = mTopeGravable
                End If

                '** VALIDACION DEL MONTO EXENTO.
                If mMonto > mLimiteExento Then
                    mMontoExento = mLimiteExento
                Else
                    mMontoExento = mMonto
                End If
            End If

            '** ASIGNACION DE MONTOS POR CONCEPTO.
            If mMonto > 0 Then
                ' Written only when the amount is positive; a zero result leaves the entries as
                ' they were. Concepts 49 and EX49 mirror the exempt part, and EX49's monthly
                ' accumulation is what reduces the exempt room in later periods. PSGR grows by the
                ' taxable part, which the ISR routines read.
                mCONCEPTOS_("45").Total = mMonto
                mCONCEPTOS_("45").Exento = mMontoExento
                mCONCEPTOS_("49").Total = mMontoExento
                mCONCEPTOS_("EX49").Total = mMontoExento
                mCONCEPTOS_("PSGR").Total += mCONCEPTOS_("45").Total - mCONCEPTOS_("45").Exento
            End If
        Catch ex As Exception
            ' The message includes the worker key; entries written before the exception stay as
            ' they are.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets voucher complement 45A from its capture. The total is reset first, so an uncaptured
    ''' worker ends with zero. The whole amount is taxable, with no exempt part.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUAL_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mMonto As Double
            Dim mPorcentaje As Double
            Dim mDiasNomina As Double
            Dim mDiasNominaMes As Double
            Dim mDiasMes As Double
            Dim mFactor As Double
            Dim mLimiteExento As Double

            ' Clears any value left from an earlier run before the capture is checked.
            mCONCEPTOS_("45A").Total = 0

            mTRABAJADOR_.LoadKardexBasico()
            '** OBTIENE EL NUMERO DE DIAS DEL MES EN CURSO.
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            '** CALCULO DE DIAS NOMINA.
            mDiasNomina = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            mDiasNomina = mDiasNomina - mCONCEPTOS_("DAUS").Total
            mDiasNomina = mDiasNomina + mCONCEPTOS_("DIASO").Total

            '** CALCULO DE DIAS NOMINA MENSUAL.
            mDiasNominaMes = mANUAL_("DVIG").AcumuladoMensual + mANUAL_("DVAC").AcumuladoMensual + mANUAL_("SEPD").AcumuladoMensual + mANUAL_("DPEND").AcumuladoMensual
            mDiasNominaMes = mDiasNominaMes - mANUAL_("DAUS").AcumuladoMensual
            mDiasNominaMes = mDiasNominaMes + mANUAL_("DIASO").AcumuladoMensual

            '** CALCULO DEL LIMITE EXENTO ACUMULABLE EN VALES SEGUN UMA Y VALES.
            mLimiteExento = IIf(mCONCEPTOS_("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '** SI EL FACTOR ESTA CAPTURADO LE ASIGNA ESE VALOR COMO TOTAL DE PERCEPCION.
            If mCONCEPTOS_("45A").Capturado Then
                mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1
            End If
            mCONCEPTOS_("45A").Exento = 0
            ' Exempt is forced to zero, so Gravado equals the captured total.
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity subsidy concept 46, computed only when the global parameter is nonzero. The first
    ''' nonzero capture decides the formula, and the parameter's value 1 or 2 decides the fiscal
    ''' treatment.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            ' The parameter is tested as a Boolean here and compared with 1 and 2 below. Any other
            ' nonzero value computes a total but leaves Exento and Gravado unchanged.
            If gPARAMS02.Subsidio_Incap Then '** PARAMETRO PARA EL CALCULO DEL SUBSIDIO POR INCAPACIDAD.

                '** FORMA DE CALCULAR EL TOTAL DEL SUBSIDIO.
                If mCONCEPTOS_("46").Cap1 Then '** SI LA CAPTURA INICIAL TIENE DIAS POR CALCULAR; MULTIPLICO EL SUELDO * 40% * DIAS CAPTURADOS.
                    ' Cap1 counts days at 40% of daily salary: 500 × 0.4 × 3 = 600. Cap2
                    ' multiplies salary directly, and Cap3 is a fixed amount. With all three zero,
                    ' Total is left untouched.
                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * mCONCEPTOS_("46").Cap1
                ElseIf mCONCEPTOS_("46").Cap2 Then '** EN CASO CONTRARIO; MULTIPLICA EL SUELDO * LA SEGUNDA CAPTURA.
                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("46").Cap2
                ElseIf mCONCEPTOS_("46").Cap3 Then '** IMPORTE CAPTURADO.
                    mCONCEPTOS_("46").Total = mCONCEPTOS_("46").Cap3
                End If

                '** FORMA DE PAGO DEL SUBSIDIO (FISCAL).
                If (gPARAMS02.Subsidio_Incap = 1) Then '** GRAVADO.
                    mCONCEPTOS_("46").Exento = 0
                    mCONCEPTOS_("46").Gravado = mCONCEPTOS_("46").Total
                End If
                If (gPARAMS02.Subsidio_Incap = 2) Then '** EXENTO.
                    mCONCEPTOS_("46").Exento = mCONCEPTOS_("46").Total
                    mCONCEPTOS_("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net-salary adjustment 50: the first nonzero capture among Cap1–Cap3 becomes the total. That
    ''' total is added to PGR1 so ISR includes it. With no nonzero capture, the existing total is
    ''' kept and still added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*** Descripcion: CONCEPTOS DE PERCEPCION
        '*** Tipo: PERCEPCION
        '*** Objeto: CALCULO INDIVIDUAL
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("50").Cap1 Then '** CANTIDAD.
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap1
            ElseIf mCONCEPTOS_("50").Cap2 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap2
            ElseIf mCONCEPTOS_("50").Cap3 Then
                mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap3
            End If

            ' Adding here, before the ISR routines run, is what makes the adjustment taxable in
            ' this period.
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("50").Total '** SUMA PERCEPCION GRAVADA 1

            mCONCEPTOS_("50").Exento = 0
            mCONCEPTOS_("50").Gravado = mCONCEPTOS_("50").Total - mCONCEPTOS_("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement 56B follows the same pattern as concept 50: the first nonzero capture becomes
    ''' the total, which is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("56B").Cap1 Then
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap1
            ElseIf mCONCEPTOS_("56B").Cap2 Then
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap2
            ElseIf mCONCEPTOS_("56B").Cap3 Then
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap3
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("56B").Total '** SUMA PERCEPCION GRAVADA 1
            mCONCEPTOS_("56B").Exento = 0
            mCONCEPTOS_("56B").Gravado = mCONCEPTOS_("56B").Total - mCONCEPTOS_("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perception adjustment 890Z copies Cap1 when captured and otherwise leaves the total
    ''' untouched.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("890Z").Capturado Then
                mCONCEPTOS_("890Z").Total = mCONCEPTOS_("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction adjustment 590Z copies Cap1 when captured and otherwise leaves the total
    ''' untouched.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("590Z").Capturado = True Then
                mCONCEPTOS_("590Z").Total = mCONCEPTOS_("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 51B, the tax on concepts 08A, 31 and 31A that are marked with Reglamento
    ''' 86. Each amount is spread to a monthly slice and taxed at the marginal rate that slice adds
    ''' over the worker's ordinary monthly salary. The results are summed and floored at zero, and a
    ''' captured value replaces the computation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTablaISPT01 As New CLS_IMPUESTOS
        Dim mTablaISPT02 As New CLS_IMPUESTOS
        Dim mTablaISPT03 As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mDiasMes As Integer
            '*** IMPUESTOS *****************************************
            Dim mTablaIsrQuincenal, mTablaSubsidio
            Dim mMontoGravable_ As Double
            '*******************************************************
            Dim mSueldoBaseISPT As Double
            Dim mBaseGravable01 As Double
            Dim mBaseGravable02 As Double
            Dim mImpuestoISPT01 As Double
            Dim mImpuestoISPT02 As Double
            Dim mFactor As Double
            '*******************************************************
            Dim mPERC As Double
            Dim mDED As Double
            Dim mImpuestoNormal As Double
            Dim mImpuesto86 As Double

            Dim mBaseGravable01ISPT As Double
            Dim mBaseGravable02ISPT As Double
            Dim mBaseBase01ISPT As Double
            Dim mBaseBase02ISPT As Double
            Dim mISPT01 As Double
            Dim mISPTBase01 As Double
            Dim mISPC01 As Double
            Dim mISPC02 As Double

            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            ' Reference monthly income is 30 × daily salary. Its tax is computed once here and
            ' serves as the baseline for every concept below.
            mBaseGravable01 = mTRABAJADOR_.SueldoDiario * 30
            mImpuesto86 = 0
            mImpuestoNormal = 0
            ' After this call, mTablaISPT01.ISPT holds the baseline tax that each difference below
            ' subtracts.
            mTablaISPT01.CalculoReglamento113SinSubsEmp_(mBaseGravable01)

            ' A captured 51B skips the whole computation.
            If mCONCEPTOS_("51B").Capturado Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            Else
                If mCONCEPTOS_("08A").Reglamento = 86 Then
                    mBaseGravable02 = mCONCEPTOS_("08A").Total
                    ' Spreads the amount to a monthly slice with /365 × 30.4: 36,500 gives 3,040.
                    mBaseGravable02ISPT = (mBaseGravable02 / 365) * 30.4

                    mSueldoBaseISPT = mBaseGravable01 + mBaseGravable02ISPT

                    ' mTablaISPT02 is reused for each concept. Each call recomputes its tax on the
                    ' baseline salary plus that concept's slice only.
                    mTablaISPT02.CalculoReglamento113SinSubsEmp_(mSueldoBaseISPT)
                    ' The extra tax caused by adding the slice on top of the baseline salary.
                    mImpuestoISPT01 = mTablaISPT02.ISPT - mTablaISPT01.ISPT

                    If mBaseGravable02ISPT <> 0 Then
                        ' The effective rate of the slice is applied to the full amount: 304 /
                        ' 3,040 = 0.1, and 36,500 × 0.1 = 3,650. The zero test avoids dividing by
                        ' zero when the amount is zero.
                        mFactor = mImpuestoISPT01 / mBaseGravable02ISPT
                        mImpuestoNormal = mBaseGravable02 * mFactor
                    Else
                        mImpuestoNormal = 0
                    End If
                Else
                    mImpuestoNormal = 0
                End If

                If mCONCEPTOS_("31").Reglamento = 86 Then
                    ' Concept 31 is taxed on its amount net of its exempt counterpart EX31.
                    mBaseGravable02 = (mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total)
                    mBaseGravable02ISPT = (mBaseGravable02 / 365) * 30.4

                    mSueldoBaseISPT = mBaseGravable01 + mBaseGravable02ISPT
                    mTablaISPT02.CalculoReglamento113SinSubsEmp_(mSueldoBaseISPT)
                    mImpuestoISPT01 = mTablaISPT02.ISPT - mTablaISPT01.ISPT

                    If mBaseGravable02ISPT <> 0 Then
                        mFactor = mImpuestoISPT01 / mBaseGravable02ISPT
                        ' Concepts 31 and 31A add into mImpuesto86, while 08A goes into
                        ' mImpuestoNormal. Both are summed into 51B.
                        mImpuesto86 += mBaseGravable02 * mFactor
                    Else
                        mImpuesto86 += 0
                    End If
                Else
                    mImpuesto86 += 0
                End If

                If mCONCEPTOS_("31A").Reglamento = 86 Then
                    mBaseGravable02 = mCONCEPTOS_("31A").Total
                    mBaseGravable02ISPT = (mBaseGravable02 / 365) * 30.4
                    mSueldoBaseISPT = mBaseGravable01 + mBaseGravable02ISPT
                    mTablaISPT02.CalculoReglamento113SinSubsEmp_(mSueldoBaseISPT)
                    mImpuestoISPT01 = mTablaISPT02.ISPT - mTablaISPT01.ISPT

                    If mBaseGravable02ISPT <> 0 Then
                        mFactor = mImpuestoISPT01 / mBaseGravable02ISPT
                        mImpuesto86 += mBaseGravable02 * mFactor
                    Else
                        mImpuesto86 += 0
                    End If
                Else
                    mImpuesto86 += 0
                End If

                mCONCEPTOS_("51B").Total = mImpuesto86 + mImpuestoNormal

                ' A negative sum, possible when a net amount is negative, is floored to zero.
                If mCONCEPTOS_("51B").Total < 0 Then
                    mCONCEPTOS_("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the ISR calculation to CalculaISRNominaSegunTabla. Being Overridable, a derived
    ''' formula class can replace it.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly ISR with subsidy credit for a worker. At month end it taxes the actual month income
    ''' and subtracts what was already withheld. In other periods it projects income to DiasProyecta
    ''' days and prorates the tax to this payroll's days. The net result goes to 51 when positive or
    ''' 51A when negative, with refund handling at month end and captured overrides applied last.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSMES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTablaIsrQuincenal, mTablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim mLimInf, mCouFija, mSubSidio, mExce, mImpuesto, mAntecicio, mSaldoFavor, Subs_ As Double
            Dim mDias, PerTot_, mNetoSDM, mDiasNomina, mTOTPERC As Double
            Dim mImpNeto_ As Double
            Dim mDiasMOnt As Integer
            Dim mTOTPERMES, mDiasNominaMes As Double
            Dim mDiasMes As Integer

            ' DiasProyecta is the month length used both to project income and to prorate tax and
            ' subsidy.
            mDias = gPARAMS02.DiasProyecta

            ' These day counts include DIASC and not DIASO, unlike the voucher routines.
            mDiasNomina = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total
            mDiasNomina -= mCONCEPTOS_("DAUS").Total

            mDiasNominaMes = mCONCEPTOSMES_("DVIG").AcumuladoMensual + mCONCEPTOSMES_("SEPD").AcumuladoMensual + mCONCEPTOSMES_("DPEND").AcumuladoMensual + mCONCEPTOSMES_("DVAC").AcumuladoMensual + mCONCEPTOSMES_("DIASC").AcumuladoMensual
            mDiasNominaMes -= mCONCEPTOSMES_("DAUS").AcumuladoMensual
            '** Calculo del percepcion total.
            If (mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("PSGR").Total) > 0 Then
                If mPERIODO_.IsMesFin Then
                    ' At month end there is no projection: income is the month-to-date PGR1 and
                    ' PSGR plus this payroll's. Zero days gives zero income.
                    mTOTPERC = IIf(mDiasNomina > 0, mCONCEPTOSMES_("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total + mCONCEPTOSMES_("PSGR").AcumuladoMensual + mCONCEPTOS_("PSGR").Total, 0)
                Else
                    ' Outside month end, income is projected to a full month: (accumulated +
                    ' current) / the month's days × DiasProyecta. Earning 6,000 over 15 days with
                    ' DiasProyecta 30 gives 12,000. Zero days gives 0 and avoids dividing by zero.
                    mTOTPERC = IIf(mDiasNomina > 0, (mCONCEPTOSMES_("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total + mCONCEPTOSMES_("PSGR").AcumuladoMensual + mCONCEPTOS_("PSGR").Total) / (mDiasNomina + mDiasNominaMes) * mDias, 0)
                End If
                ' The first nonzero PGR1 capture replaces both the accumulator and the income used
                ' for the table lookup, so the captured value is taken as the month income.
                If mCONCEPTOS_("PGR1").Cap1 Then
                    mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                    mTOTPERC = mCONCEPTOS_("PGR1").Total
                ElseIf mCONCEPTOS_("PGR1").Cap2 Then
                    mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                    mTOTPERC = mCONCEPTOS_("PGR1").Total
                ElseIf mCONCEPTOS_("PGR1").Cap3 Then
                    mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                    mTOTPERC = mCONCEPTOS_("PGR1").Total
                End If
                ' The ISR bracket and the subsidy row are both chosen by the same income.
                mTablaIsrQuincenal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTOTPERC)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTOTPERC)
                mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTOTPERC)

                mLimInf = mTablaIsrQuincenal.LimiteInferior
                mCouFija = mTablaIsrQuincenal.CuotaFija
                mExce = mTablaIsrQuincenal.Excedente / 100
                ' Bracket formula: income 10,000, lower limit 8,000, rate 20%, fixed fee 500 gives
                ' 2,000 × 0.2 + 500 = 900.
                mImpuesto = ((mTOTPERC - mLimInf) * mExce) + mCouFija
                If mPERIODO_.IsMesFin Then
                    ' At month end, ISR already withheld this month is deducted: 900 − 450 = 450.
                    mImpuesto = mImpuesto - mCONCEPTOSMES_("IMP1").AcumuladoMensual
                Else
                    ' Otherwise the monthly tax is prorated to this payroll: 900 / 30 × 15 = 450.
                    mImpuesto = mImpuesto / mDias * mDiasNomina
                End If
                mCONCEPTOS_("IMP1").Total = mImpuesto
                If mCONCEPTOS_("IMP1").Capturado Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                End If

                ' SUBS is cleared; the subsidy is carried in CRED instead.
                mCONCEPTOS_("SUBS").Total = 0
                Subs_ = mTablaSubsidio.CuotaFija
                If mPERIODO_.IsMesFin Then
                    ' At month end, the remaining subsidy after this month's CRED is prorated by
                    ' days over the period's days: (300 − 150) / 15 × 15 = 150.
                    Subs_ = Subs_ - mCONCEPTOSMES_("CRED").AcumuladoMensual
                    Subs_ = Subs_ / mPERIODO_.Dias * mDiasNomina
                Else
                    Subs_ = Subs_ / mDias * mDiasNomina
                End If
                mCONCEPTOS_("CRED").Total = Subs_
                ' A captured CRED replaces the computed credit.
                If mCONCEPTOS_("CRED").Capturado Then
                    mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                End If
            Else
                mCONCEPTOS_("IMP1").Total = 0
                mCONCEPTOS_("SUBS").Total = 0
                mCONCEPTOS_("CRED").Total = 0
            End If
            ' Net tax is IMP1 minus the credit. A positive net goes to 51 and a negative net to
            ' 51A as a negative amount. Exactly zero leaves both untouched.
            mImpNeto_ = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

            If mImpNeto_ > 0 Then
                mCONCEPTOS_("51").Total = mImpNeto_
                mCONCEPTOS_("51A").Total = 0
            ElseIf mImpNeto_ < 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = mImpNeto_
            End If

            '*** SI es al fin de mes, y su total de Percepcion gravable es cero, se queda  la devolucion ISR del periodo anterior cuando es distinto al que acaba de reclutar.
            If mPERIODO_.IsMesFin And mCONCEPTOS_("PERC").Total > 0 Then
                ' Month days are recounted with incapacity days subtracted as an absolute value,
                ' so negative DINCAP entries reduce the days just as positive ones do.
                mDiasMOnt = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
                '*** Suma y resta los dias vacaciones de AJuste y de NOmina, con el fin de obtener  los dias EN MES ********
                mDiasNominaMes = 0
                mDiasNominaMes = mDiasNominaMes + mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total
                mDiasNominaMes = mDiasNominaMes - (mCONCEPTOS_("DAUS").Total + IIf(mCONCEPTOS_("DINCAP").Total < 0, mCONCEPTOS_("DINCAP").Total * -1, mCONCEPTOS_("DINCAP").Total))
                mDiasNominaMes = mDiasNominaMes + mCONCEPTOSMES_("DVIG").AcumuladoMensual + mCONCEPTOSMES_("SEPD").AcumuladoMensual + mCONCEPTOSMES_("DPEND").AcumuladoMensual + mCONCEPTOSMES_("DVAC").AcumuladoMensual
                mDiasNominaMes = mDiasNominaMes - (mCONCEPTOSMES_("DAUS").AcumuladoMensual + IIf(mCONCEPTOSMES_("DINCAP").AcumuladoMensual < 0, mCONCEPTOSMES_("DINCAP").AcumuladoMensual * -1, mCONCEPTOSMES_("DINCAP").AcumuladoMensual))

                If mTRABAJADOR_.Aplica_Dev_ISR And mCONCEPTOS_("IMP1").Total < 0 Then
                    ' For workers with the refund flag and negative IMP1, concept 800 gets the
                    ' positive refund. 51A becomes the negative of CRED prorated by month days:
                    ' 300 / 30 × 20 × −1 = −200.
                    mCONCEPTOS_("800").Total = mCONCEPTOS_("IMP1").Total * -1
                    mCONCEPTOS_("51").Total = 0
                    mCONCEPTOS_("51A").Total = (mCONCEPTOS_("CRED").Total / mDiasMOnt) * mDiasNominaMes * -1
                    '** Validacions Finales...
                    If mCONCEPTOS_("PERC").Total <= 0 Then
                        mCONCEPTOS_("IMP1").Total = 0
                        mCONCEPTOS_("CRED").Total = 0
                        mCONCEPTOS_("800").Total = 0
                    End If

                ElseIf Not mTRABAJADOR_.Aplica_Dev_ISR And mCONCEPTOS_("IMP1").Total < 0 Then
                    ' Without the refund flag, a negative IMP1 zeroes tax, credit and both result
                    ' concepts.
                    mCONCEPTOS_("IMP1").Total = 0
                    mCONCEPTOS_("CRED").Total = 0
                    mCONCEPTOS_("51").Total = 0
                    mCONCEPTOS_("51A").Total = 0
                End If
            End If

            ' Captured 51 and 51A override last. 51A is checked second, so when both are captured,
            ' 51A wins and 51 ends at zero.
            If mCONCEPTOS_("51").Capturado Then
                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                mCONCEPTOS_("51A").Total = 0
            End If
            If mCONCEPTOS_("51A").Capturado Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR projected over the month's remaining payroll sequences. This period's PGR1 is repeated
    ''' for every remaining sequence and added to the month-to-date total. The resulting monthly tax
    ''' and credit, less what was already applied, are spread evenly over those remaining sequences.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSMES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTablaIsrQuincenal, mTablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim mLimInf, mCouFija, mSubSidio, mExce, mImpuesto, mAntecicio, mSaldoFavor, Subs_ As Double
            Dim mDias, PerTot_, mNetoSDM, mEmpOficial, mTOTPERC As Double
            Dim mImpNeto_ As Double
            Dim mSecuenciasAjuste, mSecuenciasMes As Integer

            '** OBTIENE EL NUMERO DE SECUENCIAS POR CALCULAR A PARTIR DE LA ACTUAL.
            mSecuenciasMes = (mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual) + 1
            If mSecuenciasMes <= 0 Then
                mSecuenciasMes = 1
            End If

            ' A captured Cap1 is taken as the full month income, not multiplied by the remaining
            ' sequences.
            If mCONCEPTOS_("PGR1").Capturado Then '** EN CASO DE QUE EXISTA CAPTURADO UN VALOR EN EL CONCEPTO DE PERCEPCION GRAVADA 1.
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1 '** ASIGNA EL CAPTURADO AL CONCEPTO.
                mTOTPERC = mCONCEPTOS_("PGR1").Total '** ASIGNA AL TOTAL DE PERCEPCION GRAVADA.
            Else
                '** OBTIENE EL CONCEPTO MULTIPLICANDO EL TOTAL * SECUENCIAS QUE FALTAN + LO PAGADO ANTES EN EL MES.
                mTOTPERC = (mCONCEPTOS_("PGR1").Total * mSecuenciasMes) + mANUALES("PGR1").AcumuladoMensual
            End If

            '** REALIZA EL CALCULO DE IMPUESTOS.
            If mCONCEPTOS_("PGR1").Total > 0 Then
                mTablaIsrQuincenal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTOTPERC)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTOTPERC)
                mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTOTPERC)

                If mCONCEPTOS_("IMP1").Capturado Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                Else
                    mLimInf = mTablaIsrQuincenal.LimiteInferior
                    mCouFija = mTablaIsrQuincenal.CuotaFija
                    mExce = mTablaIsrQuincenal.Excedente / 100
                    mImpuesto = ((mTOTPERC - mLimInf) * mExce) + mCouFija
                    ' Monthly tax minus ISR already withheld in earlier sequences of the month.
                    mCONCEPTOS_("IMP1").Total = mImpuesto - mCONCEPTOSMES_("IMP1").AcumuladoMensual
                End If
                If mCONCEPTOS_("CRED").Capturado Then
                    mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                Else
                    Subs_ = mTablaSubsidio.CuotaFija
                    mCONCEPTOS_("CRED").Total = Subs_ - mCONCEPTOSMES_("CRED").AcumuladoMensual
                End If
                ' The remainder is divided over the remaining sequences, captured values included:
                ' (1,500 − 300) / 3 = 400.
                mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Total / mSecuenciasMes
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Total / mSecuenciasMes
            Else
                mCONCEPTOS_("IMP1").Total = 0
                mCONCEPTOS_("CRED").Total = 0
                mCONCEPTOS_("SUBS").Total = 0
            End If
            mImpNeto_ = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

            ' Same split as the month-end routine: positive net to 51, negative to 51A, and
            ' exactly zero leaves both untouched.
            If mImpNeto_ > 0 Then
                mCONCEPTOS_("51").Total = mImpNeto_
                mCONCEPTOS_("51A").Total = 0
            ElseIf mImpNeto_ < 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = mImpNeto_
            End If


            ' The first nonzero capture wins. 51A is checked after 51, so when both are captured,
            ' 51A's value stands and 51 is zero.
            If mCONCEPTOS_("51").Capturado Then
                If mCONCEPTOS_("51").Cap1 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                ElseIf mCONCEPTOS_("51").Cap2 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                ElseIf mCONCEPTOS_("51").Cap3 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                End If
                mCONCEPTOS_("51A").Total = 0
            End If
            If mCONCEPTOS_("51A").Capturado Then
                If mCONCEPTOS_("51A").Cap1 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                ElseIf mCONCEPTOS_("51A").Cap2 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
                ElseIf mCONCEPTOS_("51A").Cap3 Then
                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
                End If
                mCONCEPTOS_("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged; errors are
    ''' shown with this routine's name.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region

End Class
