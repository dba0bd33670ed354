' Computes deduction concepts 51B through 55 for one worker and period by reading and writing the
' totals of a shared concept collection keyed by string codes. Most methods either take a captured
' amount (Capturado flag with Cap1, Cap2, Cap3) or derive Total from other concepts' totals, the
' worker's salaries, tax results from CLS_IMPUESTOS, balance rows or the dbPORCIMSS rate table.
' Because they read each other's outputs (890Z/590Z, 45, 42, 51, 51A, 52, 51C), the caller must
' run them after the concepts they read are filled. Every method catches its own exceptions and
' shows a message box, so a failure leaves the collection holding whatever was written before it.
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES

Partial Public Class CLS_WELDETEC : Implements FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Builds 51B from two independent parts, one for concept 30 and one for concept 21, each
    ''' counted only when that concept's Reglamento is 86. Each part takes the taxable extra (Total
    ''' minus its EX counterpart) and spreads it over the year as a 30-day share. It taxes the month
    ''' plus that share, and applies the resulting marginal rate to the whole extra. Example: extra
    ''' 3650 gives a share of 3650/365*30 = 300; if the tax rises by 45, the factor is 0.15 and the
    ''' part is 3650*0.15 = 547.5.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCLS_IMPUESTO_1 As New CLS_IMPUESTOS
            Dim mCLS_IMPUESTO_2 As New CLS_IMPUESTOS
            Dim mCLS_IMPUESTO_3 As New CLS_IMPUESTOS


            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS


            Dim DIASmes As Integer
            Dim INGRESO_MES As Double
            Dim INGRESO_PROCEDENTE As Double
            Dim INGRESO_PROCEDENTE_GRAVADO As Double
            Dim INGRESO_PROCEDENTE_EXENTO As Double
            Dim INGRESO_MES_ADICIONAL As Double

            Dim ISPT_A_RECUPERAR As Double
            Dim DIFERENCIA_ISPT As Double
            Dim FACTOR_INGRESO_MES As Double

            Dim L51_1 As Double
            Dim L51_2 As Double

            ' Fixed 30-day month here, unlike d_51xx_REGLAMENTO_79_, which uses the calendar
            ' length of the period's month.
            DIASmes = 30
            INGRESO_MES = mTRABAJADOR.SueldoDiario * DIASmes
            ' Baseline tax on the plain month, subtracted in both the 30 and the 21 branches.
            mCLS_IMPUESTO_1.CalculoReglamento113SinSubsEmp_(INGRESO_MES)

            If mCOLLECTION_CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B replaces only the concept 30 part; the concept 21 part is still
                ' computed and added at the end.
                If mCOLLECTION_CONCEPTOS("51B").Capturado Then
                    L51_1 = mCOLLECTION_CONCEPTOS("51B").Cap1
                Else
                    INGRESO_MES_ADICIONAL = mCOLLECTION_CONCEPTOS("30").Total - mCOLLECTION_CONCEPTOS("EX30").Total
                    INGRESO_PROCEDENTE = INGRESO_MES_ADICIONAL / 365 * DIASmes
                    INGRESO_PROCEDENTE_GRAVADO = INGRESO_MES + INGRESO_PROCEDENTE
                    mCLS_IMPUESTO_2.CalculoReglamento113SinSubsEmp_(INGRESO_PROCEDENTE_GRAVADO)
                    ISPT_A_RECUPERAR = mCLS_IMPUESTO_2.ISPT - mCLS_IMPUESTO_1.ISPT
                    ' A zero share happens when Total equals the exempt total; this guard avoids
                    ' dividing by zero and makes the part 0.
                    If INGRESO_PROCEDENTE <> 0 Then
                        FACTOR_INGRESO_MES = ISPT_A_RECUPERAR / INGRESO_PROCEDENTE
                        L51_1 = INGRESO_MES_ADICIONAL * FACTOR_INGRESO_MES
                    Else
                        L51_1 = 0
                    End If

                    ' Drops the concept 30 part when 890Z or 590Z is captured and either has a
                    ' nonzero Cap1; the flag and the nonzero value may come from different
                    ' concepts.
                    If (mCOLLECTION_CONCEPTOS("890Z").Capturado Or mCOLLECTION_CONCEPTOS("590Z").Capturado) And (mCOLLECTION_CONCEPTOS("890Z").Cap1 <> 0 Or mCOLLECTION_CONCEPTOS("590Z").Cap1 <> 0) Then
                        L51_1 = 0
                    End If
                End If
            Else
                L51_1 = 0
            End If


            ' This branch has neither a capture override nor the 890Z/590Z check that the concept
            ' 30 branch has.
            If mCOLLECTION_CONCEPTOS("21").Reglamento = 86 Then
                INGRESO_MES_ADICIONAL = mCOLLECTION_CONCEPTOS("21").Total - mCOLLECTION_CONCEPTOS("EX21").Total
                INGRESO_PROCEDENTE = INGRESO_MES_ADICIONAL / 365 * DIASmes
                INGRESO_PROCEDENTE_GRAVADO = INGRESO_MES + INGRESO_PROCEDENTE
                mCLS_IMPUESTO_3.CalculoReglamento113SinSubsEmp_(INGRESO_PROCEDENTE_GRAVADO)
                ISPT_A_RECUPERAR = mCLS_IMPUESTO_3.ISPT - mCLS_IMPUESTO_1.ISPT
                If INGRESO_PROCEDENTE <> 0 Then
                    FACTOR_INGRESO_MES = ISPT_A_RECUPERAR / INGRESO_PROCEDENTE
                    L51_2 = INGRESO_MES_ADICIONAL * FACTOR_INGRESO_MES
                Else
                    L51_2 = 0
                End If
            Else
                L51_2 = 0
            End If


            ' Always overwrites 51B Total, so a captured Cap1 ends up as Cap1 plus the concept 21
            ' part.
            mCOLLECTION_CONCEPTOS("51B").Total = L51_1 + L51_2


            ' In periods that are special but not special2, 51A, 51, IMP1 and CRED are forced to 0
            ' after 51B is written; d_55 later reads 51 and 51A.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOLLECTION_CONCEPTOS("51A").Total = 0
                mCOLLECTION_CONCEPTOS("51").Total = 0
                mCOLLECTION_CONCEPTOS("IMP1").Total = 0
                mCOLLECTION_CONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            ' An exception here leaves any totals already written in place.
            MessageBox.Show("CLS_WELDETEC.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes into 51C the PGR3 total times the worker's effective rate, which is the tax on a full
    ''' calendar month divided by that month's income. Example: daily salary 500 in a 31-day month
    ''' gives 15500; if the tax is 1550, the rate is 0.1, and a PGR3 total of 2000 yields 51C = 200.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCLS_IMPUESTO_1 As New CLS_IMPUESTOS

            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DIASmes As Integer
            Dim INGRESO_MES As Double
            Dim PTU_TOTAL As Double = 0
            Dim PORCENTAJE_INPT As Double
            Dim PTU_MES_INGRESO As Double


            ' The month length comes from the period's start date, so a February period gives 28
            ' or 29 days.
            DIASmes = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
            INGRESO_MES = mTRABAJADOR.SueldoDiario * DIASmes
            ' Uses CalculoReglamento113_, not the SinSubsEmp variant used by d_51x_REGLAMENTO_86_.
            mCLS_IMPUESTO_1.CalculoReglamento113_(INGRESO_MES)
            PTU_TOTAL = mCLS_IMPUESTO_1.ISPT / INGRESO_MES
            PTU_MES_INGRESO = mCOLLECTION_CONCEPTOS("PGR3").Total * PTU_TOTAL
            ' Overwrites 51C; d_51C_AJUSTE_CREDITO_ also writes 51C, and its uncaptured path adds
            ' to the existing Total, so call order changes the result.
            mCOLLECTION_CONCEPTOS("51C").Total = PTU_MES_INGRESO

        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1
                    End If
                End If
                ' The reset runs for every captured 51D, even when Cap1 is 0. A second call
                ' therefore finds nothing captured and leaves 890Z/590Z as posted.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B Total to the first nonzero of Cap1, Cap2, Cap3 (Cap1 0 and Cap2 75 gives 75)
    ''' without checking Capturado. When all three are 0, Total is left as it was.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLLECTION_CONCEPTOS("51B").Cap1 <> 0 Then
                mCOLLECTION_CONCEPTOS("51B").Total = mCOLLECTION_CONCEPTOS("51B").Cap1
            ElseIf mCOLLECTION_CONCEPTOS("51B").Cap2 <> 0 Then
                mCOLLECTION_CONCEPTOS("51B").Total = mCOLLECTION_CONCEPTOS("51B").Cap2
            ElseIf mCOLLECTION_CONCEPTOS("51B").Cap3 <> 0 Then
                mCOLLECTION_CONCEPTOS("51B").Total = mCOLLECTION_CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 51C is captured, Total is Cap1 or 0. Otherwise each balance row keyed 51C adds one
    ''' installment and updates the remaining balance, and a Nothing balance collection changes
    ''' nothing.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim mSALDO As CLS_SALDOS
                    Dim Saldo As Double
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Remaining balance after this installment; its sign chooses between
                            ' the full installment and the leftover balance.
                            Saldo = mSALDO.Saldo - mSALDO.Descuento
                            ' Adds to the existing Total. Saldo 300 with Descuento 100 adds 100
                            ' and leaves 200; Saldo 80 with Descuento 100 adds 80 and leaves 0;
                            ' equal values add the Saldo and leave 0. With several matching rows,
                            ' Total sums them all but Saldo keeps only the last row's value.
                            mCONCEPTOS("51C").Total += IIf(Saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 52 from the first nonzero captured value (Cap1, then Cap2, then Cap3) without checking
    ''' Capturado. Otherwise it computes 52 from the worker's SueldoIntegrado, the day counters and
    ''' the latest dbPORCIMSS rates, but only when concept 01 has a positive total.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            mTRAB = mTRABAJADOR

            ' When AplicaUma is "SI", the UMA daily value becomes the base for every limit below;
            ' otherwise SalarioMinimoDf is used.
            Dim SALARIO_MINIMO As Double = IIf(mCOLLECTION_CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VALOR_UMA As Double = IIf(mCOLLECTION_CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCOLLECTION_CONCEPTOS("52").Cap1 <> 0 Then
                mCOLLECTION_CONCEPTOS("52").Total = mCOLLECTION_CONCEPTOS("52").Cap1
            Else
                If mCOLLECTION_CONCEPTOS("52").Cap2 <> 0 Then
                    mCOLLECTION_CONCEPTOS("52").Total = mCOLLECTION_CONCEPTOS("52").Cap2
                Else
                    If mCOLLECTION_CONCEPTOS("52").Cap3 <> 0 Then
                        mCOLLECTION_CONCEPTOS("52").Total = mCOLLECTION_CONCEPTOS("52").Cap3
                    Else
                        ' When 01 is 0 or negative nothing is written, so 52 and 52A keep their
                        ' previous totals.
                        If mCOLLECTION_CONCEPTOS("01").Total > 0 Then

                            ' This threshold always uses SalarioMinimoDf, even when AplicaUma
                            ' selects the UMA value. Below it, both 52 and 52A are zeroed.
                            If mTRAB.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                                mCOLLECTION_CONCEPTOS("52").Total = 0
                                mCOLLECTION_CONCEPTOS("52A").Total = 0
                            Else

                                Dim DIV_VACACIONES As Double
                                Dim DIV_SBC As Double

                                DIV_VACACIONES = (mCOLLECTION_CONCEPTOS("DVAC").Total * mCOLLECTION_CONCEPTOS("21").Total + mCOLLECTION_CONCEPTOS("30").Total) / 365
                                DIV_SBC = (mCOLLECTION_CONCEPTOS("10").Total + mCOLLECTION_CONCEPTOS("19").Total + mCOLLECTION_CONCEPTOS("18").Total + mCOLLECTION_CONCEPTOS("17").Total + mCOLLECTION_CONCEPTOS("45").Total) / mTRAB.DiasTrabajados

                                Dim SUELDO_BASE As Double = mTRAB.SueldoIntegrado


                                ' FECHA DESC puts the most recent row dated no later than the
                                ' period's end first. If there is no such row, every rate stays 0
                                ' and 52 comes out 0.
                                Dim mPORCENTAJES As DataRow() = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                                Dim mROW As DataRow

                                Dim P_CUOTA_FIJA As Double
                                Dim P_EXCEDENTE_DOBLE_SBC As Double
                                Dim P_PRESTACION_DINERO As Double
                                Dim P_IGMM As Double
                                Dim P_GUARDERIASYPRESTACIONES As Double

                                ' Declared Integer, so these two multipliers from the table are
                                ' held as whole numbers.
                                Dim SBC_FIJO_SALARIO_MINIMO_D_F_DIARIO As Integer
                                Dim SBC_PRESTACIONES_EN_ESPECIE As Integer

                                ' With no matching row, every percentage and multiplier stays 0.
                                If mPORCENTAJES.Length > 0 Then
                                    mROW = mPORCENTAJES(0)
                                    P_CUOTA_FIJA = IIf(Not IsDBNull(mROW("cpt")), mROW("cpt"), 0)
                                    P_EXCEDENTE_DOBLE_SBC = IIf(Not IsDBNull(mROW("pdt")), mROW("pdt"), 0)
                                    P_PRESTACION_DINERO = IIf(Not IsDBNull(mROW("crpt")), mROW("crpt"), 0)
                                    P_IGMM = IIf(Not IsDBNull(mROW("ivt")), mROW("ivt"), 0)
                                    P_GUARDERIASYPRESTACIONES = IIf(Not IsDBNull(mROW("cvt")), mROW("cvt"), 0)
                                    SBC_FIJO_SALARIO_MINIMO_D_F_DIARIO = IIf(Not IsDBNull(mROW("cvst")), mROW("cvst"), 0)
                                    SBC_PRESTACIONES_EN_ESPECIE = IIf(Not IsDBNull(mROW("ivst")), mROW("ivst"), 0)
                                End If

                                ' Day counters are summed and then converted with CInt, so a
                                ' fractional sum is rounded to a whole number of days.
                                Dim DIAS_BONIFICADOS As Integer = CInt(mCOLLECTION_CONCEPTOS("DVIG").Total + mCOLLECTION_CONCEPTOS("DPEND").Total + mCOLLECTION_CONCEPTOS("DVAC").Total + mCOLLECTION_CONCEPTOS("DPXP").Total)
                                Dim DIAS_DESCONTADOS As Integer = 0
                                Dim DiasIncapacidad As Integer = CInt(mCOLLECTION_CONCEPTOS("DINCAP").Total)

                                Dim CUOTA_FIJA As Double
                                Dim EXCEDENTE_BASE As Double
                                Dim PRESTACIONES_DINERO As Double

                                ' Charges only the part of SueldoIntegrado above three times the
                                ' base. Example: salary 400, base 100, rate 1.1 and 15 days give
                                ' (400-300)*0.011*15 = 16.5. DIAS_DESCONTADOS is always 0 here, so
                                ' the day factor equals DIAS_BONIFICADOS.
                                CUOTA_FIJA = (SUELDO_BASE - SALARIO_MINIMO * 3) * (P_CUOTA_FIJA / 100) * (DIAS_BONIFICADOS - DIAS_DESCONTADOS)

                                ' A salary under three times the base makes the excess negative,
                                ' and this line clamps it to 0.
                                If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0

                                ' Unlike CUOTA_FIJA, these two charges apply their percentage to
                                ' the whole SueldoIntegrado.
                                EXCEDENTE_BASE = SUELDO_BASE * (P_EXCEDENTE_DOBLE_SBC / 100) * (DIAS_BONIFICADOS - DIAS_DESCONTADOS)
                                PRESTACIONES_DINERO = SUELDO_BASE * (P_PRESTACION_DINERO / 100) * (DIAS_BONIFICADOS - DIAS_DESCONTADOS)

                                Dim mSBC_FIJO_SALARIO_MINIMO_D_F_DIARIO As Double
                                Dim mSBC_PRESTACIONES_EN_ESPECIE As Double

                                ' The daily amount is capped at multiplier times base. With a
                                ' multiplier of 25 and a base of 100 the cap is 2500, so a salary
                                ' of 3000 is charged as 2500. With no rate row the multiplier is
                                ' 0, the cap is 0 and the charge is 0.
                                If mTRAB.SueldoIntegrado >= SBC_PRESTACIONES_EN_ESPECIE * SALARIO_MINIMO Then
                                    mSBC_PRESTACIONES_EN_ESPECIE = SALARIO_MINIMO * SBC_PRESTACIONES_EN_ESPECIE * (P_IGMM / 100) * DIAS_BONIFICADOS
                                Else
                                    mSBC_PRESTACIONES_EN_ESPECIE = mTRAB.SueldoIntegrado * (P_IGMM / 100) * DIAS_BONIFICADOS
                                End If

                                ' Same cap rule, using the other multiplier and
                                ' P_GUARDERIASYPRESTACIONES.
                                If mTRAB.SueldoIntegrado >= SBC_FIJO_SALARIO_MINIMO_D_F_DIARIO * SALARIO_MINIMO Then
                                    mSBC_FIJO_SALARIO_MINIMO_D_F_DIARIO = SALARIO_MINIMO * SBC_FIJO_SALARIO_MINIMO_D_F_DIARIO * (P_GUARDERIASYPRESTACIONES / 100) * DIAS_BONIFICADOS
                                Else
                                    mSBC_FIJO_SALARIO_MINIMO_D_F_DIARIO = mTRAB.SueldoIntegrado * (P_GUARDERIASYPRESTACIONES / 100) * DIAS_BONIFICADOS
                                End If

                                If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0

                                ' 52 is the sum of the five charges, and 52A is reset to 0 in this
                                ' path.
                                mCOLLECTION_CONCEPTOS("52").Total = CUOTA_FIJA + EXCEDENTE_BASE + PRESTACIONES_DINERO + mSBC_PRESTACIONES_EN_ESPECIE + mSBC_FIJO_SALARIO_MINIMO_D_F_DIARIO
                                mCOLLECTION_CONCEPTOS("52A").Total = 0
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 52B is captured, taking the first nonzero of Cap1, Cap2, Cap3, or 0 if all
    ''' are zero; an uncaptured 52B keeps its Total.
    ''' </summary>
    Public Function d_52B_IMSS_PANT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLLECTION_CONCEPTOS("52B").Capturado Then
                If mCOLLECTION_CONCEPTOS("52B").Cap1 <> 0 Then
                    mCOLLECTION_CONCEPTOS("52B").Total = mCOLLECTION_CONCEPTOS("52B").Cap1
                ElseIf mCOLLECTION_CONCEPTOS("52B").Cap2 <> 0 Then
                    mCOLLECTION_CONCEPTOS("52B").Total = mCOLLECTION_CONCEPTOS("52B").Cap2
                ElseIf mCOLLECTION_CONCEPTOS("52B").Cap3 <> 0 Then
                    mCOLLECTION_CONCEPTOS("52B").Total = mCOLLECTION_CONCEPTOS("52B").Cap3
                Else
                    mCOLLECTION_CONCEPTOS("52B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52B_IMSS_PANT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 sets both 53 and 45, and a captured zero changes neither. When 53 is
    ''' not captured, 53 becomes 45 minus 1.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIAS_INCAPACIDAD As Double = mCOLLECTION_CONCEPTOS("DVIG").Total
            Dim DIAS_VACACIONES As Double = mCOLLECTION_CONCEPTOS("DVAC").Total
            Dim DIAS_PENDIENTES As Double = mCOLLECTION_CONCEPTOS("DPEND").Total
            If mCOLLECTION_CONCEPTOS("53").Capturado Then
                If mCOLLECTION_CONCEPTOS("53").Cap1 <> 0 Then
                    mCOLLECTION_CONCEPTOS("53").Total = mCOLLECTION_CONCEPTOS("53").Cap1
                    ' Writing 45 here changes what d_53A_VALES_DESPENSA_ and any later reader of
                    ' 45 see, so order against those methods matters.
                    mCOLLECTION_CONCEPTOS("45").Total = mCOLLECTION_CONCEPTOS("53").Cap1
                End If
            Else
                ' Pairs with d_53A, which sets 53A to 1 under the same condition. When neither is
                ' captured, 53 plus 53A equals 45: for example, 45 = 800 gives 53 = 799 and 53A =
                ' 1. When 45 is 0 or less, 53 is left unchanged.
                If mCOLLECTION_CONCEPTOS("45").Total > 0 Then mCOLLECTION_CONCEPTOS("53").Total = mCOLLECTION_CONCEPTOS("45").Total - 1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53A takes Cap1 even when it is 0. When 53A is not captured, it becomes 1 only if
    ''' 45 is positive.
    ''' </summary>
    Public Function d_53A_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIAS_INCAPACIDAD As Double = mCOLLECTION_CONCEPTOS("DVIG").Total
            Dim DIAS_VACACIONES As Double = mCOLLECTION_CONCEPTOS("DVAC").Total
            Dim DIAS_PENDIENTES As Double = mCOLLECTION_CONCEPTOS("DPEND").Total

            If mCOLLECTION_CONCEPTOS("53A").Capturado Then
                mCOLLECTION_CONCEPTOS("53A").Total = mCOLLECTION_CONCEPTOS("53A").Cap1
            Else
                If mCOLLECTION_CONCEPTOS("45").Total > 0 Then mCOLLECTION_CONCEPTOS("53A").Total = 1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 54 is not captured, both 54 and 54A mirror concept 42's total. A captured nonzero Cap1
    ''' sets both to Cap1, and a captured zero leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mCOLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLLECTION_CONCEPTOS("54").Capturado Then
                If mCOLLECTION_CONCEPTOS("54").Cap1 <> 0 Then
                    mCOLLECTION_CONCEPTOS("54").Total = mCOLLECTION_CONCEPTOS("54").Cap1
                    mCOLLECTION_CONCEPTOS("54A").Total = mCOLLECTION_CONCEPTOS("54").Cap1
                End If
            Else
                mCOLLECTION_CONCEPTOS("54").Total = mCOLLECTION_CONCEPTOS("42").Total
                mCOLLECTION_CONCEPTOS("54A").Total = mCOLLECTION_CONCEPTOS("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured 54B takes Cap1 or 0, and an uncaptured one keeps its Total. The method is
    ''' Overridable, so a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    'Implementacion de formula 54C
    'Caso 20130729
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54C").Capturado Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 55 takes Cap1, even when it is 0. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with the PERC, 51, 51A, 52 and NOGR totals, so
    ''' those must be computed first. In special, non-special2 periods d_51x_REGLAMENTO_86_ has
    ''' already zeroed 51 and 51A by then.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCOLLECTION_CONCEPTOS("55").Capturado Then
                mCOLLECTION_CONCEPTOS("55").Total = mCOLLECTION_CONCEPTOS("55").Cap1
            Else
                ' The worker's kardex is loaded before the shared calculation runs.
                mTRAB.LoadKardexBasico()
                ' The six zero arguments fill parameters of the shared routine that this path does
                ' not use.
                mCOLLECTION_CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania, mTRAB.Clave, mPER.TipoNomina, mPER.Clave, mCOLLECTION_CONCEPTOS("PERC").Total, mCOLLECTION_CONCEPTOS("51").Total, mCOLLECTION_CONCEPTOS("51A").Total, mCOLLECTION_CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCOLLECTION_CONCEPTOS("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
