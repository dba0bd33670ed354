' Computes the payroll deduction concepts 52 through 56C for one worker and one period. Each
' function reads and writes entries of the shared concept collection by key, so results reach
' callers through that collection and not through the return value, which is never set. Most
' functions follow one pattern: when the concept is flagged Capturado, a captured amount (Cap1, or
' the first non-zero of Cap1 to Cap3) becomes the Total; otherwise a formula runs. Several read
' totals that others write, so call order matters: d_52_Imss writes 52A, which d_52A may then
' overwrite; 53D reads 53; 55 reads 51, 51A, 51B, 51C and 52; 53 and 54 copy from 45 and 42. Rates
' come from gPARAMS02 and the MOD_TABLAS tables, and any exception is shown in a message box and
' swallowed, leaving the collection partly updated.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

    '==============================================================
    '   D_52_IMSS_A_CARGO_TRABAJADOR
    '==============================================================
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object
        ' Sums five contribution parts into concept 52. Each part is a percentage from the newest
        ' dbPORCIMSS row times a base salary times a day count, and the last two parts are also
        ' stored on their own in 52A. A captured amount, or a daily wage at or below
        ' SalarioMinimoDf, bypasses the formula, and in those cases 52A is not touched.
        Try

            Dim mItem As CLS_CONCEPTO
            Dim mCO As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc
            Dim mCAN As CLS_COLLECTION_CONCEPTOS
            Dim dr As DataRow, drC() As DataRow

            Dim ImpCuotaFija As Double, ProCuotaFija As Double, ProIMSS As Double, ProRTIMSS As Double, ProInvVida As Double, ProCesantiaVejez As Double
            Dim DiasCot As Integer, Contador As Integer
            Dim ImpExc As Double, ImpPre As Double, ImpRT As Double, UMA As Double, ImpIV As Double
            Dim Dias As Integer, DiasIncapacidad As Integer, DiasFaltas As Integer
            Dim DiasI As Integer, DiasM As Integer, DiasT As Integer, DiasB As Integer, DiasB2 As Integer, DiasB3 As Integer, DiasPeriodo As Integer, DiasBase As Integer
            Dim DiasBDotracion As Integer, DiasDH As Integer, DiasAguinaldo As Integer
            mCO = mCONCEPTOS
            mT = mTRABAJADOR
            mCAN = mANUALES

            ' The UMA daily value is the base when concept 52 has AplicaUma set to "SI"; any other
            ' value uses SalarioMinimoDf. It feeds the three-UMA threshold and the capped bases
            ' below.
            UMA = IIf(mCO("52").AplicaUma = "SI", DirectCast(gPARAMS02.UMA_Diario, Object), gPARAMS02.SalarioMinimoDf)

            UMA = IIf(mCO("52").AplicaUma = "SI", DirectCast(gPARAMS02.UMA_Diario, Object), gPARAMS02.SalarioMinimoDf)

            ' Calendar days of the month holding the period start, e.g. 31 for a period starting
            ' in January; below it is only compared with 31.
            DiasPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            DiasBDotracion = mCAN("DAUS").AcumuladoMensual
            DiasBDotracion = DiasBDotracion - (mCAN("DINCAP").AcumuladoMensual + mCAN("DIASM").AcumuladoMensual + mCAN("DIAST").AcumuladoMensual)
            If DiasAguinaldo >= 7 Then
                DiasBDotracion = DiasBDotracion - 7
            Else
                DiasBDotracion = 0
            End If

            DiasBase = mCO("DAUS").Total
            DiasBase = DiasBase - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            DiasB = DiasBDotracion + DiasBase
            DiasB = IIf(DiasB < 0, 0, DiasB)

            ' DiasB2 is the starting day count for every part: the DVIG plus DPEND totals, plus
            ' the optional extra day in DiasDH.
            DiasB2 = mCO("DVIG").Total + mCO("DPEND").Total
            DiasDH = 0
            Dim esMesCompleto As Boolean
            ' True only for a 31-day month, a period category starting with Q or M, and a period
            ' flagged as month end.
            esMesCompleto = (DiasPeriodo = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin)
            ' The 31st day is added only for category C workers, with PagoConfianza on and
            ' operacion "N"; e.g. DVIG 15 and DPEND 0 then give DiasB2 16.
            If esMesCompleto And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                DiasDH = 1
            End If
            mItem = mCONCEPTOS("52")
            DiasB2 = DiasB2 + DiasDH

            ' Each count subtracts the DINCAP, DIASM and DIAST days, and DiasB and DiasB3 also
            ' subtract DiasBase; e.g. DiasB2 16 with 2 such days gives DiasI 14.
            DiasI = DiasB2 - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            DiasM = DiasB2 - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            DiasT = DiasB2 - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            DiasB = DiasB2 - DiasBase - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            DiasB3 = DiasB2 - DiasBase - (mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total)
            ' Negative counts are clamped to 0, so absences beyond the counted days cannot make a
            ' part negative.
            DiasI = IIf(DiasI < 0, 0, DiasI)
            DiasM = IIf(DiasM < 0, 0, DiasM)
            DiasT = IIf(DiasT < 0, 0, DiasT)
            DiasB = IIf(DiasB < 0, 0, DiasB)
            DiasB3 = IIf(DiasB3 < 0, 0, DiasB3)


            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all
            ' three are zero.
            If mItem.Capturado Then
                If mItem.Cap1 <> 0 Then
                    mItem.Total = mItem.Cap1
                ElseIf mItem.Cap2 <> 0 Then
                    mItem.Total = mItem.Cap2
                ElseIf mItem.Cap3 <> 0 Then
                    mItem.Total = mItem.Cap3
                Else
                    mItem.Total = 0
                End If
            Else
                ' Workers at or below the minimum daily wage get no deduction; the early exit
                ' skips 52A, which keeps whatever value it already had.
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                End If
                '---------------------------------------------------------------------------
                '   Lee tablas y variables
                '---------------------------------------------------------------------------

                ImpExc = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                ImpPre = (mCO("10").Total + mCO("19").Total + mCO("18").Total + mCO("17").Total + mCO("45").Total) / DiasB2
                ImpRT = mT.SueldoIntegrado

                ' Takes the newest rate row dated on or before the period's FechaFinal.
                ' With no row every rate and cap stays 0, so all five parts come
                ' out 0.
                drC = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If drC.Length > 0 Then
                    dr = DirectCast(drC(0), DataRow)

                    ProCuotaFija = CDbl(IIf(Not IsDBNull(dr.Item("cpt")), dr.Item("cpt"), 0))
                    ProIMSS = CDbl(IIf(Not IsDBNull(dr.Item("pdt")), dr.Item("pdt"), 0))
                    ProRTIMSS = CDbl(IIf(Not IsDBNull(dr.Item("crpt")), dr.Item("crpt"), 0))
                    ProInvVida = CDbl(IIf(Not IsDBNull(dr.Item("ivt")), dr.Item("ivt"), 0))
                    ProCesantiaVejez = CDbl(IIf(Not IsDBNull(dr.Item("cvt")), dr.Item("cvt"), 0))
                    Contador = CInt(IIf(Not IsDBNull(dr.Item("cvst")), dr.Item("cvst"), 0))
                    DiasCot = CInt(IIf(Not IsDBNull(dr.Item("ivst")), dr.Item("ivst"), 0))
                End If

                ' Excess part: only the integrated salary above three UMA is charged, e.g. (500 -
                ' 3 * 100) * 0.4% * 14 days = 11.2; below the threshold the difference is negative
                ' and is floored to 0.
                ImpExc = (ImpRT - (UMA * 3)) * (ProCuotaFija / 100) * DiasI
                If ImpExc < 0 Then ImpExc = 0
                ' These two parts use the whole integrated salary with DiasM and DiasT. ImpRT is
                ' overwritten with its own contribution, so later lines read the salary from
                ' mT.SueldoIntegrado.
                ImpPre = ImpRT * (ProIMSS / 100) * DiasM
                ImpRT = ImpRT * (ProRTIMSS / 100) * DiasT
                ' The invalidity-and-life base is capped at DiasCot times UMA: with DiasCot 25 and
                ' UMA 100, a salary of 3000 is charged on 2500, while 2000 is charged as is.
                If mT.SueldoIntegrado >= DiasCot * UMA Then
                    ImpIV = UMA * DiasCot * (ProInvVida / 100) * DiasB
                Else
                    ImpIV = mT.SueldoIntegrado * (ProInvVida / 100) * DiasB
                End If

                ' Same cap rule for the retirement-age part, with Contador UMAs as the ceiling and
                ' DiasB3 as the day count.
                If mT.SueldoIntegrado >= Contador * UMA Then
                    ImpCuotaFija = UMA * Contador * (ProCesantiaVejez / 100) * DiasB3
                Else
                    ImpCuotaFija = mT.SueldoIntegrado * (ProCesantiaVejez / 100) * DiasB3
                End If
                If ImpExc < 0 Then ImpExc = 0

                ' 52 holds all five parts; 52A repeats the last two so they can be reported
                ' separately.
                mCONCEPTOS("52").Total = ImpExc + ImpPre + ImpRT + ImpIV + ImpCuotaFija
                mCONCEPTOS("52A").Total = ImpIV + ImpCuotaFija
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                               ) As Object
        ' A captured Cap1, even zero, replaces the amount d_52_Imss stored in 52A. In both
        ' branches the concept is marked neither exempt nor taxable.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS
            If mCO("52A").Capturado Then
                mCO("52A").Total = mCO("52A").Cap1
            End If

            mCO("52A").Exento = 0
            mCO("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Only a captured Cap1 sets the refund, even when it is zero. Exempt and taxable parts are
        ' reset to 0 in both branches.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS
            If mCO("52D").Capturado Then
                mCO("52D").Total = mCO("52D").Cap1
            End If

            mCO("52D").Exento = 0
            mCO("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Keeps 53 and 45 equal: a captured Cap1 is written to both, otherwise 53 copies the total
        ' already in 45.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("53").Capturado Then
                mCO("53").Total = mCO("53").Cap1
                mCO("45").Total = mCO("53").Cap1
            Else
                mCO("53").Total = mCO("45").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Captured-only concept: without capture the existing Total stays. Exempt and taxable
        ' parts are zeroed either way.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS
            If mCO("53A").Capturado Then
                mCO("53A").Total = mCO("53A").Cap1

            End If

            mCO("53A").Exento = 0
            mCO("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Captured-only; unlike 53A, it leaves Exento and Gravado as they were.
        Try

            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS
            If mCO("53B").Capturado Then
                mCO("53B").Total = mCO("53B").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Captured-only; without capture the existing Total is kept.
        Try

            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("53C").Capturado Then
                mCO("53C").Total = mCO("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Without capture this is one thousandth of the 53 total, e.g. 1500 gives 1.5, so d_53
        ' must run first.
        Try

            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("53D").Capturado Then
                mCO("53D").Total = mCO("53D").Cap1
            Else
                mCO("53D").Total = mCO("53").Total * 0.001

            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                    ) As Object
        ' Whenever 54 is set here, 54A receives the same amount, taken from Cap1 or from the total
        ' of concept 42.
        Try

            Dim mCO As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO

            mCO = mCONCEPTOS
            mP = mPERIODO

            ' A captured concept whose Cap1 is 0 changes neither total.
            If mCO("54").Capturado Then
                If mCO("54").Cap1 <> 0 Then
                    mCO("54").Total = mCO("54").Cap1
                    mCO("54A").Total = mCO("54").Cap1
                End If
            Else
                mCO("54").Total = mCO("42").Total
                mCO("54A").Total = mCO("42").Total

                ' Payroll type 6 gets no deduction even when 42 has a total.
                If mP.TipoNomina = 6 Then
                    mCO("54").Total = 0
                    mCO("54A").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Captured-only advance; without capture the existing Total is kept.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("54D").Capturado Then
                mCO("54D").Total = mCO("54D").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Without capture, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It is fed
        ' perceptions (PERC), the combined 51, 51B and 51C totals, 51A, the IMSS amount in 52 and
        ' NOGR, so those concepts must already be computed.
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mCO As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO

            Dim ISR As Double

            mT = mTRABAJADOR
            mCO = mCONCEPTOS
            mP = mPERIODO

            If mCO("55").Capturado Then
                mCO("55").Total = mCO("55").Cap1
            Else
                ISR = mCO("51").Total + mCO("51B").Total + mCO("51C").Total
                mT.LoadKardexBasico()
                mCO("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT.ClaveCompania, mT.Clave, mP.TipoNomina, mP.Clave, mCO("PERC").Total, ISR, mCO("51A").Total, mCO("52").Total, 0, 0, 0, 0, 0, 0, mCO("NOGR").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mItem As CLS_CONCEPTO
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc
        Dim DiasPeriodoCot As Double, ValorMultiplicar As Double
        Dim Valor As Double
        Dim FactorSubcidioEmpleo As Double
        Dim UMA As Double, SDUMA As Double
        Dim ValorRow As Double
        Dim ValorDescuento As Double

        Dim drE() As DataRow
        Try

            mP = mPERIODO
            mT = mTRABAJADOR

            ' Daily divisor for fixed-amount credits: 30 for category C workers, otherwise the
            ' calendar days of the period's starting month.
            DiasPeriodoCot = IIf(mT.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month))

            Dim dc As Integer
            Dim SQL As String
            Dim Faltas, FaltasP() As DataRow

            Dim mAplicoAguinaldo As Integer
            mAplicoAguinaldo = 0
            ' Same 31st-day rule as the IMSS calculation but without the operacion check. It adds
            ' one day only on the non-proportional path.
            If DateTime.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                mAplicoAguinaldo = 1
            End If

            mItem = mCONCEPTOS("56")

            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all
            ' are zero.
            If mItem.Capturado Then
                If mItem.Cap1 <> 0 Then
                    mItem.Total = mItem.Cap1
                ElseIf mItem.Cap2 <> 0 Then
                    mItem.Total = mItem.Cap2
                ElseIf mItem.Cap3 <> 0 Then
                    mItem.Total = mItem.Cap3
                Else
                    mItem.Total = 0
                End If
            Else
                ' Movement type 1 zeroes the discount and leaves. Credit types other than 1 to 4
                ' leave the Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    '-----------------------------------------------------------------------
                    'todas las lineas de infonavit es para el credito INFONAVIT
                    '-----------------------------------------------------------------------
                    If mTRABAJADOR.TipoCredito = 1 Or
                        mTRABAJADOR.TipoCredito = 2 Or
                        mTRABAJADOR.TipoCredito = 3 Or
                        mTRABAJADOR.TipoCredito = 4 Then

                        '----------------------------------------------------------
                        'todas las faltas y incapacidades a partir de la fecha de aplicacion se les descuenta el credito infonavit
                        'ya no se toma en cuenta si la fecha es menor a la fecha de aplicacion
                        '----------------------------------------------------------
                        'para que calcule las faltas proporcionales
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day per absence row (F, O, P, R, S) and per incapacity row (I, M, T)
                            ' dated from FechaIniciaCredito through the period end. E.g. 30 days,
                            ' 2 absences and 1 incapacity give 27, floored at 0.
                            ValorMultiplicar = mTRABAJADOR.DiasCalculoInfonavit

                            ' Single quotes in the worker key are doubled so the filter string
                            ' stays valid; dates are written as dd/MM/yyyy.
                            SQL = "(cve146='" & mT.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            FaltasP = MOD_TABLAS.gdtFALTAS.Select(SQL)
                            dc = FaltasP.Length

                            SQL = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            FaltasP = MOD_TABLAS.gdtINCAPACIDADES.Select(SQL)
                            dc = dc + FaltasP.Length

                            ValorMultiplicar = ValorMultiplicar - dc
                            If ValorMultiplicar <= 0 Then
                                ValorMultiplicar = 0
                            End If
                        Else
                            ' Otherwise the days are the sum of the paid-day concepts plus the
                            ' optional 31st day.
                            ValorMultiplicar = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ValorMultiplicar += mAplicoAguinaldo
                        End If

                        'Puede ser un credito de vivienda 1 = 1/4 vsmgdf; 4 = VSMGDF 
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'Puede ser porcentaje
                            If System.DateTime.Compare(mT.FechaOtorgamiento, New Date(1998, 1, 30)) <= 0 Then
                                ' For credits granted on or before the cutoff above, the rate
                                ' comes from the table row whose range contains the salary in UMA
                                ' or minimum-wage units; the lower bound is excluded and the upper
                                ' bound included. ValorCredito 20, 25 or 30 selects the matching
                                ' column, and any other value is used as the rate itself. No
                                ' matching row leaves the rate at 0.
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                SDUMA = mT.SueldoIntegrado / UMA

                                drE = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDUMA & " AND Rango_superior >= " & SDUMA)

                                If drE.Length > 0 Then
                                    If mT.ValorCredito = 20 Then
                                        ValorRow = CDbl(drE(0).Item("20%"))
                                    ElseIf mT.ValorCredito = 25 Then
                                        ValorRow = CDbl(drE(0).Item("25%"))
                                    ElseIf mT.ValorCredito = 30 Then
                                        ValorRow = CDbl(drE(0).Item("30%"))
                                    Else
                                        ValorRow = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                ' Later grants use ValorCredito directly as a percentage. The
                                ' discount is that percentage of the integrated salary times the
                                ' days, e.g. 20% of 400 over 15 days is 1200.
                                ValorRow = mTRABAJADOR.ValorCredito
                            End If

                            '06.04.2019 DESCUENTOS POR CREDITO 
                            mItem.Total = (ValorRow * (mTRABAJADOR.SueldoIntegrado * ValorMultiplicar) / 100)
                            ValorDescuento = mTRABAJADOR.SueldoIntegrado * (ValorRow / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount spread per day: 3000 over a 30-day divisor
                            ' for 15 days gives 1500.
                            mItem.Total = (mTRABAJADOR.ValorCredito / DiasPeriodoCot) * ValorMultiplicar
                            Valor = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            'Puede ser cuotas DE SMGDF
                            'FACTOR SUB DE CREDITO INFONAVIT
                            If gPARAMS02.FactorSubcidio > 0 Then
                                ' Type 3 counts ValorCredito in daily-factor units: twice the
                                ' amount spread over the bimester's days, times the days paid.
                                ' E.g. factor 100, 15 units, Dias_Bim 61 and 15 days give 100 * 15
                                ' * 2 / 61 * 15 ≈ 737.70.
                                FactorSubcidioEmpleo = gPARAMS02.FactorSubcidio
                                mItem.Total = ((FactorSubcidioEmpleo * mTRABAJADOR.ValorCredito * 2) / mP.Dias_Bim) * ValorMultiplicar
                                Valor = (FactorSubcidioEmpleo * mTRABAJADOR.ValorCredito) / 30
                            Else
                                ' Without a positive FactorSubcidio, the UMA or the minimum wage
                                ' takes its place in the same formula.
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mItem.Total = ((UMA * mTRABAJADOR.ValorCredito * 2) / mP.Dias_Bim) * ValorMultiplicar
                                Valor = (UMA * mTRABAJADOR.ValorCredito) / 30
                            End If

                        End If
                    End If
                Else        '    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    mItem.Total = 0
                    Exit Function
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Captured-only refund; without capture the existing Total is kept.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("56B").Capturado Then
                mCO("56B").Total = mCO("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' No Capturado check here: the first non-zero of Cap1 to Cap3 becomes the Total, and when
        ' all are zero the Total is left as it was.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS
            If mCO("56A").Cap1 <> 0 Then
                mCO("56A").Total = mCO("56A").Cap1
            ElseIf mCO("56A").Cap2 <> 0 Then
                mCO("56A").Total = mCO("56A").Cap2
            ElseIf mCO("56A").Cap3 <> 0 Then
                mCO("56A").Total = mCO("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Same rule as 56A: the first non-zero captured amount wins, and all zeros leave the Total
        ' untouched.
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS

            mCO = mCONCEPTOS

            If mCO("56C").Cap1 <> 0 Then
                mCO("56C").Total = mCO("56C").Cap1
            ElseIf mCO("56C").Cap2 <> 0 Then
                mCO("56C").Total = mCO("56C").Cap2
            ElseIf mCO("56C").Cap3 <> 0 Then
                mCO("56C").Total = mCO("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


End Class
