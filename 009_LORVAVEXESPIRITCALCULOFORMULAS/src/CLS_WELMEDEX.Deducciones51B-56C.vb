' Computes one worker's payroll deduction concepts 51B through 56C: ISPT adjustments, annual ISPT
' and credit adjustments, the employment subsidy complement, IMSS worker contributions, food
' vouchers, savings fund, alimony and the INFONAVIT credit. Every method receives the worker, the
' period and the shared concept collection. Each reads other concepts' Total, Cap1–Cap3 and
' Capturado values and writes its result into Total (sometimes Saldo or Cap3) rather than
' returning it. A captured amount generally wins: the first nonzero of Cap1, Cap2, Cap3 replaces
' the computed value. Several methods read totals that others write (51B, 51, 52, 42, 45), so what
' they see depends on the order they run in.
Imports Procesos.ConsoftLogic
Imports Procesos.DAL
Imports LORVAVEX.Procesos.DAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports Consoft.Formulario

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds 51B as the sum of two parts, one for concept 30 and one for concept 21, each nonzero
    ''' only when that concept's Reglamento is 86. mCALC is the same collection object as
    ''' mCONCEPTOS, so writes through it change the caller's concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Dim mSALARIO As Double
        Dim dias As Integer
        Dim mISPT_86 As Double

        Dim mISPTEX As Double
        Dim mISPTEX86 As Double
        Dim FACTOR_ISPT As Double
        Dim ISPTEX As Double

        Dim mFACTOR_DIASBIMESTREEX As Double

        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPTEX30 As New CLS_IMPUESTOS
        Dim mISPTEX21 As New CLS_IMPUESTOS

        Try

            mCALC = mCONCEPTOS

            ' A fixed 30-day month is used here, unlike d_51xx_REGLAMENTO_79_, which takes the
            ' real length of the month.
            dias = 30
            mSALARIO = mTRABAJADOR.SueldoDiario * dias

            ' The base tax on the ordinary monthly salary alone; both branches below subtract it
            ' to isolate the tax caused by the extra income.
            mISPT.CalculoReglamento113_(mSALARIO)

            Select Case mCALC("30").Reglamento

                Case 86
                    ' A captured 51B amount, or a captured 51D flagged with Cap3 = 1, replaces the
                    ' computed part for concept 30.
                    If mCALC("51B").Capturado Then
                        mISPT_86 = mCALC("51B").Cap1
                    ElseIf mCALC("51D").Capturado Then
                        If mCALC("51D").Cap3 = 1 Then
                            mISPT_86 = mCALC("51D").Cap1
                        End If
                    Else

                        ' The taxable part of 30 (its total minus the exempt EX30) is spread over
                        ' a year and scaled to 30 days. Example: 7300 taxable gives 7300/365*30 =
                        ' 600, so tax is recomputed on salary plus 600.
                        mISPTEX = mCALC("30").Total - mCALC("EX30").Total
                        mFACTOR_DIASBIMESTREEX = (mISPTEX / 365) * dias
                        mISPTEX30.CalculoReglamento113_(mSALARIO + mFACTOR_DIASBIMESTREEX)

                        ISPTEX = mISPTEX30.ISPT - mISPT.ISPT
                        If mFACTOR_DIASBIMESTREEX <> 0 Then
                            ' Marginal rate = extra tax / extra monthly income, then applied to
                            ' the whole taxable amount. Example: if the extra 600 raises ISPT by
                            ' 60, the rate is 0.1 and the part is 7300*0.1 = 730. The zero check
                            ' avoids dividing by zero when there is no taxable amount.
                            FACTOR_ISPT = ISPTEX / mFACTOR_DIASBIMESTREEX
                            mISPT_86 = mISPTEX * FACTOR_ISPT
                        Else
                            mISPT_86 = 0
                        End If
                    End If

                Case Else
                    mISPT_86 = 0
            End Select

            Select Case mCALC("21").Reglamento

                Case 86
                    ' Same marginal-rate method for concept 21, using EX21 as its exempt part.
                    mISPTEX = mCALC("21").Total - mCALC("EX21").Total
                    mFACTOR_DIASBIMESTREEX = (mISPTEX / 365) * dias

                    mISPTEX21.CalculoReglamento113_(mSALARIO + mFACTOR_DIASBIMESTREEX)
                    ISPTEX = mISPTEX21.ISPT - mISPT.ISPT

                    If mFACTOR_DIASBIMESTREEX <> 0 Then
                        FACTOR_ISPT = ISPTEX / mFACTOR_DIASBIMESTREEX
                        mISPTEX86 = mISPTEX * FACTOR_ISPT
                    Else
                        mISPTEX86 = 0
                    End If

                Case Else
                    mISPTEX86 = 0
            End Select

            mCALC("51B").Total = mISPT_86 + mISPTEX86

            ' In periods marked IsEspecial but not IsEspecial2, the regular tax concepts 51, 51A,
            ' IMP1 and CRED are cleared after 51B is set.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCALC("51A").Total = 0
                mCALC("51").Total = 0
                mCALC("IMP1").Total = 0
                mCALC("CRED").Total = 0
            End If

        Catch ex As Exception
            ' Errors are only shown in a message box; any concept totals written before the
            ' failure are kept.
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C either from the first nonzero captured value or as PGR3's total times the worker's
    ''' effective ISPT rate on a monthly salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim mVAR51C As CLS_CONCEPTO
        Dim dias As Integer
        Dim mSALARIO As Double
        Dim mFACTOR_ISPT As Double = 0
        Dim mVALOR As Double
        Dim mISPT As New CLS_IMPUESTOS
        Try

            mVAR51C = mCONCEPTOS("51C")
            If mVAR51C.Capturado Then
                If mVAR51C.Cap1 <> 0 Then
                    mVAR51C.Total = mVAR51C.Cap1
                ElseIf mVAR51C.Cap2 <> 0 Then
                    mVAR51C.Total = mVAR51C.Cap2
                ElseIf mVAR51C.Cap3 <> 0 Then
                    mVAR51C.Total = mVAR51C.Cap3
                Else
                    mVAR51C.Total = 0
                End If
            Else

                ' Days in the calendar month of the period start, e.g. 31 for a January period, so
                ' the salary reflects the actual month length.
                dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mSALARIO = mTRABAJADOR.SueldoDiario * dias

                mISPT.CalculoReglamento113_(mSALARIO)
                ' Effective rate = monthly ISPT / monthly salary. Example: 6200 salary with 620
                ' ISPT gives 0.1, so a PGR3 total of 1000 yields 100.
                mFACTOR_ISPT = mISPT.ISPT / mSALARIO

                mVALOR = mCONCEPTOS("PGR3").Total * mFACTOR_ISPT
                mVAR51C.Total = mVALOR

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51D with Cap3 = 0 takes Cap1. Any other captured 51D gets the token total 0.01.
    ''' When 51D is not captured its Total is not touched. d_51x_REGLAMENTO_86_ reads the same Cap3
    ''' = 1 flag to take Cap1 as its concept-30 part.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim C51D As CLS_CONCEPTO
            C51D = mCONCEPTOS("51D")

            If C51D.Capturado Then
                If C51D.Cap3 = 0 Then
                    C51D.Total = C51D.Cap1
                Else
                    C51D.Total = 0.01
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51B with the first nonzero of Cap1, Cap2, Cap3, whether or not the concept is
    ''' flagged as captured. When all are zero, Total is left as is, so an amount already stored
    ''' (such as the one d_51x_REGLAMENTO_86_ writes) survives.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Try
            mCALC = mCONCEPTOS

            If mCALC("51B").Cap1 <> 0 Then              'AJUSTE POR REGLAMENTO 86
                mCALC("51B").Total = mCALC("51B").Cap1
            ElseIf mCALC("51B").Cap2 <> 0 Then
                mCALC("51B").Total = mCALC("51B").Cap2
            ElseIf mCALC("51B").Cap3 <> 0 Then
                mCALC("51B").Total = mCALC("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 when Cap1 is zero. Otherwise the amount is taken from
    ''' pending 51C balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim SALDO As Double
        Dim pre_saldo As CLS_SALDOS
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each pre_saldo In mSALDOS
                        If pre_saldo.ClaveConcepto = "51C" Then
                            ' Each matching balance contributes its scheduled discount while
                            ' enough remains, or else the whole remaining balance. Example: Saldo
                            ' 1000, Descuento 300 adds 300 and leaves 700; Saldo 200, Descuento
                            ' 300 adds 200 and leaves 0. Totals accumulate over matching rows,
                            ' while Saldo keeps the value from the last match.
                            SALDO = pre_saldo.Saldo - pre_saldo.Descuento
                            mCONCEPTOS("51C").Total += IIf(SALDO > 0, pre_saldo.Descuento, pre_saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(SALDO > 0, SALDO, 0)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 precedence for 51E with no Capturado check. When all three are zero,
    ''' the existing total stays.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Try
            mCALC = mCONCEPTOS

            If mCALC("51E").Cap1 <> 0 Then              'AJUSTE POR REGLAMENTO 86
                mCALC("51E").Total = mCALC("51E").Cap1
            ElseIf mCALC("51E").Cap2 <> 0 Then
                mCALC("51E").Total = mCALC("51E").Cap2
            ElseIf mCALC("51E").Cap3 <> 0 Then
                mCALC("51E").Total = mCALC("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worker's IMSS contribution (concept 52) from the integrated daily salary, rate
    ''' percentages from dbPORCIMSS and the contribution days of the period, unless a captured
    ''' amount or a low salary decides it first.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Dim C52 As CLS_CONCEPTO
        Dim mPERIODOS As CLS_PERIODO
        Dim mTRABAJADORES As CLS_TRABAJADORc
        Dim mANUALE As CLS_COLLECTION_CONCEPTOS
        Dim sdi As Double, smi As Double, cpt, pdt, crpt, ivt, cvt, _diastotal As Double, smi_d As Double
        Dim rPORCENTAJES() As DataRow
        Dim rPORCENTAJE As DataRow
        Dim IVT_dinero, CVT_dinero, cc As Double
        Dim IVT_especie, CVT_especie As Integer
        Dim dias_de_vigencia As Integer
        Dim dias_incapacidad_m_i_t As Integer
        Dim dias_autorizados As Integer
        Dim dias_de_vigencia_cpt As Integer, dias_de_vigencia_clubr As Integer, dias_de_vigencia_cc As Integer, dias_de_vigencia_ivt As Integer, dias_de_vigencia_cvt As Integer
        Dim dias_vigencia_imps As Integer, diasCalculosVigentes, dias_inca_faltas As Integer
        Dim pagoConfianza As Integer
        Dim gbSalarioMinimo As Double

        Try
            mCALC = mCONCEPTOS
            mPERIODOS = mPERIODO
            mTRABAJADORES = mTRABAJADOR
            mANUALE = mANUALES
            ' The minimum wage from the global parameters is the one used for the salary threshold
            ' and caps below.
            gbSalarioMinimo = gPARAMS02.SalarioMinimoDf

            smi_d = GetSalarioMinimo_(mTRABAJADORES, mPERIODOS)
            _diastotal = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '*********************INICIALIZACION DE VARIABLES************************************
            ''dias de vigencia
            dias_vigencia_imps = mANUALE("DAUS").AcumuladoMensual
            dias_vigencia_imps = dias_vigencia_imps - (mANUALE("DINCAP").AcumuladoMensual + mANUALE("DIASM").AcumuladoMensual + mANUALE("DIAST").AcumuladoMensual)

            'determinar cual va a ser el bloque de calculo que en realidad va a cubrir esta nomina
            'es decir; si la nomina es del 1 al 15 el primer bloque de calculo en realidad cubrio los dias 09 al 15 de sdf
            If diasCalculosVigentes >= 7 Then
                dias_vigencia_imps = dias_vigencia_imps - 7
            Else
                dias_vigencia_imps = 0
            End If

            ' Authorized absence days net of incapacity days (DINCAP, DIASM, DIAST). These are
            ' subtracted again for the IVT and CVT day counts.
            dias_inca_faltas = mCALC("DAUS").Total
            dias_inca_faltas = dias_inca_faltas - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)

            dias_vigencia_imps = dias_vigencia_imps + dias_inca_faltas
            dias_vigencia_imps = IIf(dias_vigencia_imps < 0, 0, dias_vigencia_imps)

            ' Paid days of the period: worked, vacation, pending, complementary, SEPD and DPXP
            ' days.
            diasCalculosVigentes = mCALC("DVIG").Total + mCALC("DVAC").Total + mCALC("DPEND").Total + mCALC("DIASC").Total + mCALC("SEPD").Total + mCALC("DPXP").Total

            pagoConfianza = 0
            ' One extra day is granted for 31-day months on month-end payrolls of type 2, for
            ' workers whose type starts with "C", when the PagoConfianza parameter is on.
            If _diastotal = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                pagoConfianza = 1
            End If
            ' The contribution days below take that day, but for a fortnight of 15 or more incapacity days.
            If Not (mPERIODO.Categoria = "QUINCENAL" And mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total >= 15) Then diasCalculosVigentes += pagoConfianza


            C52 = mCONCEPTOS("52")
            ' Days for the cpt, pdt and crpt parts exclude incapacities. The IVT and CVT counts
            ' also exclude net authorized absences. Example: 15 paid days, 2 incapacity days and
            ' DAUS 3 give 13 days for cpt and 12 for ivt.
            dias_de_vigencia_cpt = diasCalculosVigentes - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)
            dias_de_vigencia_clubr = diasCalculosVigentes - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)
            dias_de_vigencia_cc = diasCalculosVigentes - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)
            dias_de_vigencia_ivt = diasCalculosVigentes - dias_inca_faltas - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)

            '*****PARA LOS DE MATERNIDAD
            dias_de_vigencia_cvt = diasCalculosVigentes - dias_inca_faltas - (mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total)

            ' A captured amount takes precedence in Cap1, Cap2, Cap3 order. Only a Cap1 amount is
            ' also added to the DNOM total.
            If C52.Capturado Then
                If C52.Cap1 <> 0 Then
                    C52.Total = C52.Cap1
                    mCONCEPTOS("DNOM").Total += C52.Cap1
                ElseIf C52.Cap2 <> 0 Then
                    C52.Total = C52.Cap2
                ElseIf C52.Cap3 <> 0 Then
                    C52.Total = C52.Cap3
                Else
                    C52.Total = 0
                End If

            ElseIf mTRABAJADOR.SueldoIntegrado < (gbSalarioMinimo * 1.0452) Then
                mCONCEPTOS("52").Total = 0
            Else

                Dim vAguin As Double = ((mCALC("DVAC").Total * mCALC("21").Total) + mCALC("30").Total) / 365

                Dim vAguinTotal As Double = (mCALC("10").Total + mCALC("19").Total + mCALC("18").Total + mCALC("17").Total + mCALC("45").Total) / diasCalculosVigentes
                Dim vAguinResultado As Double = 0

                sdi = mTRABAJADOR.SueldoIntegrado
                ' Takes the most recent rate row dated up to now. Null columns become 0. With no
                ' row, every rate stays 0 and the contribution computes to 0.
                rPORCENTAJES = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If rPORCENTAJES.Length > 0 Then
                    rPORCENTAJE = rPORCENTAJES(0)
                    cpt = IIf(Not IsDBNull(rPORCENTAJE("cpt")), rPORCENTAJE("cpt"), 0)
                    pdt = IIf(Not IsDBNull(rPORCENTAJE("pdt")), rPORCENTAJE("pdt"), 0)
                    crpt = IIf(Not IsDBNull(rPORCENTAJE("crpt")), rPORCENTAJE("crpt"), 0)
                    ivt = IIf(Not IsDBNull(rPORCENTAJE("ivt")), rPORCENTAJE("ivt"), 0)
                    cvt = IIf(Not IsDBNull(rPORCENTAJE("cvt")), rPORCENTAJE("cvt"), 0)
                    CVT_especie = IIf(Not IsDBNull(rPORCENTAJE("cvst")), rPORCENTAJE("cvst"), 0)
                    IVT_especie = IIf(Not IsDBNull(rPORCENTAJE("ivst")), rPORCENTAJE("ivst"), 0)
                End If

                ''dias de vigencia
                dias_de_vigencia = mCALC("DVIG").Total + mCALC("DVAC").Total + mCALC("DPEND").Total + mCALC("DIASC").Total + mCALC("SEPD").Total + pagoConfianza + mCALC("DPXP").Total
                dias_incapacidad_m_i_t = mCALC("DINCAP").Total + mCALC("DIASM").Total + mCALC("DIAST").Total

                If (mPERIODO.Categoria = "QUINCENAL") And (dias_incapacidad_m_i_t >= 15) Then
                    dias_de_vigencia = dias_de_vigencia - pagoConfianza
                End If

                dias_autorizados = mCALC("DAUS").Total - dias_incapacidad_m_i_t
                dias_de_vigencia = IIf(dias_de_vigencia <= 0, 0, dias_de_vigencia)
                dias_incapacidad_m_i_t = IIf(dias_incapacidad_m_i_t <= 0, 0, dias_incapacidad_m_i_t)
                dias_autorizados = IIf(dias_autorizados <= 0, 0, dias_autorizados)

                If dias_de_vigencia < (dias_incapacidad_m_i_t + dias_autorizados) Then
                    dias_incapacidad_m_i_t = 0
                End If

                ' The cpt rate applies only to the salary above three minimum wages. Example: sdi
                ' 500, minimum 100, cpt 0.4, 13 days gives (500-300)*0.004*13 = 10.4. A salary
                ' under three minimums would go negative and is clamped to 0.
                vAguinResultado = (sdi - (gbSalarioMinimo * 3)) * (cpt / 100) * dias_de_vigencia_cpt

                If vAguinResultado < 0 Then vAguinResultado = 0

                smi = sdi * (pdt / 100) * dias_de_vigencia_clubr

                cc = sdi * (crpt / 100) * dias_de_vigencia_cc

                ' The IVT base is capped at IVT_especie minimum wages. Example: 25 times a minimum
                ' of 100 caps the base at 2500, so an sdi of 3000 is charged on 2500. CVT below
                ' uses the same cap with CVT_especie.
                If mTRABAJADOR.SueldoIntegrado >= (IVT_especie * gbSalarioMinimo) Then
                    IVT_dinero = gbSalarioMinimo * IVT_especie * (ivt / 100) * dias_de_vigencia_ivt
                Else
                    IVT_dinero = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * dias_de_vigencia_ivt
                End If

                If mTRABAJADOR.SueldoIntegrado >= (CVT_especie * gbSalarioMinimo) Then
                    CVT_dinero = gbSalarioMinimo * CVT_especie * (cvt / 100) * dias_de_vigencia_cvt
                Else
                    CVT_dinero = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * dias_de_vigencia_cvt
                End If

                If vAguinResultado < 0 Then vAguinResultado = 0

                ' The total is the sum of all five parts, and 52A is cleared whenever 52 is
                ' computed this way.
                mCONCEPTOS("52").Total = vAguinResultado + smi + cc + IVT_dinero + CVT_dinero
                mCONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 sets both 53 and 45 to Cap1, so the captured voucher amount also replaces
    ''' concept 45. Otherwise 53 mirrors 45's current total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCALC As CLS_COLLECTION_CONCEPTOS
            mCALC = mCONCEPTOS

            If mCALC("53").Capturado Then
                mCALC("53").Total = mCALC("53").Cap1
                mCALC("45").Total = mCALC("53").Cap1
            Else
                mCALC("53").Total = mCALC("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund 54 and its companion 54A follow concept 42 unless captured. A captured 54 with
    ''' Cap1 = 0 leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Try

            mCALC = mCONCEPTOS

            If mCALC("54").Capturado Then
                If mCALC("54").Cap1 <> 0 Then
                    mCALC("54").Total = mCALC("54").Cap1
                    mCALC("54A").Total = mCALC("54").Cap1
                End If
            Else
                mCALC("54").Total = mCALC("42").Total
                mCALC("54A").Total = mCALC("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function


    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCLS_TRABAJADORc As CLS_TRABAJADORc
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOS As CLS_PERIODO

        Try
            mCLS_TRABAJADORc = mTRABAJADOR
            mCALC = mCONCEPTOS
            mPERIODOS = mPERIODO

            If mCALC("55").Capturado Then
                mCALC("55").Total = mCALC("55").Cap1
            Else
                ' Worker kardex data is loaded before the alimony calculation. The call receives
                ' the current totals of PERC, 51, 51A, 52 and NOGR, so those concepts must already
                ' hold this period's values when it runs.
                mCLS_TRABAJADORc.LoadKardexBasico()
                mCALC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mCLS_TRABAJADORc.ClaveCompania, mCLS_TRABAJADORc.Clave, mPERIODOS.TipoNomina, mPERIODOS.Clave, mCALC("PERC").Total, mCALC("51").Total, mCALC("51A").Total, mCALC("52").Total, 0, 0, 0, 0, 0, 0, mCALC("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the INFONAVIT credit discount (56) by credit type: 1 and 4 as a percentage of
    ''' integrated salary, 2 as a fixed monthly amount, and 3 as a multiple of the minimum wage.
    ''' Type 3 also gets a month-end top-up.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOS As CLS_PERIODO
        Dim mTRABAJADORES As CLS_TRABAJADORc
        Dim mANUALE As CLS_COLLECTION_CONCEPTOS
        Dim dias_mes, dias_de_vigencia, fondo_infonavit, dias_de_credito_completo As Double, mStr As String
        Dim dias_incapacidad_afectan_imps As Integer
        Dim rFALTASThe_Infonavit() As DataRow, rINCAPACIDADESD_I_T_S_P_H_O() As DataRow
        Dim GbSalarioMinimo, sbimss, porcentaje_infonavit_x_sal As Double
        Dim rDESCUENTOsINFONAVIT() As DataRow
        Dim ajusteCredito As Double

        Try
            mPERIODOS = mPERIODO
            mANUALE = mANUALES
            mTRABAJADORES = mTRABAJADOR

            dias_mes = DateTime.DaysInMonth(mPERIODOS.FechaInicial.Year, mPERIODOS.FechaInicial.Month)

            mCALC = mCONCEPTOS

            If mCALC("56").Capturado Then
                If mCALC("56").Cap1 <> 0 Then
                    mCALC("56").Total = mCALC("56").Cap1
                ElseIf mCALC("56").Cap2 <> 0 Then
                    mCALC("56").Total = mCALC("56").Cap2
                ElseIf mCALC("56").Cap3 <> 0 Then
                    mCALC("56").Total = mCALC("56").Cap3
                Else
                    mCALC("56").Total = 0
                End If

            Else
                ' Tipo_mov_infonavit = 1 forces 56 to 0. Credit types outside 1–4 leave the total
                ' untouched.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from the worker's INFONAVIT calculation
                            ' days and subtract one day per absence (types F, O, P, R, S) and per
                            ' incapacity (I, M, T) recorded from the credit start date to the
                            ' period end. The result is clamped at 0.
                            dias_de_vigencia = mTRABAJADOR.DiasCalculoInfonavit

                            '*************************** S O L O   PA R A   F A L T A S *****************************************************
                            mStr = "(cve146='" & mTRABAJADORES.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADORES.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                 "fha194<='" & Format(mPERIODOS.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rFALTASThe_Infonavit = gdtFALTAS.Select(mStr)
                            dias_incapacidad_afectan_imps = rFALTASThe_Infonavit.Length
                            '*************************** fin solo para faltas **************************************************************

                            'NOTA: los I = incapacidades por riesgo, M= maternidad, T= ISSSTE invalidez y vida
                            mStr = "(CLAVE_TRABAJADOR='" & mTRABAJADORES.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADORES.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODOS.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rINCAPACIDADESD_I_T_S_P_H_O = gdtINCAPACIDADES.Select(mStr)
                            dias_incapacidad_afectan_imps = dias_incapacidad_afectan_imps + rINCAPACIDADESD_I_T_S_P_H_O.Length

                            dias_de_vigencia = dias_de_vigencia - dias_incapacidad_afectan_imps

                            If (dias_de_vigencia <= 0) Then
                                dias_de_vigencia = 0
                            End If

                        Else
                            ' Non-proportional credits use the period's paid days minus authorized
                            ' absences (DAUS).
                            dias_de_vigencia = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            dias_de_vigencia = dias_de_vigencia - (mCONCEPTOS("DAUS").Total)
                        End If
                        dias_de_credito_completo = mTRABAJADOR.DiasTopeInfonavit
                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                            ' Older credits take their percentage from a table row whose range
                            ' holds the salary measured in minimum wages. Example: sdi 450 with a
                            ' minimum of 100 gives 4.5. The 20, 25 or 30 column is chosen by
                            ' ValorCredito; any other value is used directly as the percentage.
                            ' With no matching row the percentage stays 0.
                            If mTRABAJADOR.FechaOtorgamiento <= New DateTime(1998, 1, 30) Then
                                GbSalarioMinimo = GetSalarioMinimo_(mTRABAJADORES, mPERIODOS)
                                sbimss = mTRABAJADOR.SueldoIntegrado / GbSalarioMinimo
                                rDESCUENTOsINFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbimss & " AND " & "Rango_superior >= " & sbimss)
                                If rDESCUENTOsINFONAVIT.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentaje_infonavit_x_sal = rDESCUENTOsINFONAVIT(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentaje_infonavit_x_sal = rDESCUENTOsINFONAVIT(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentaje_infonavit_x_sal = rDESCUENTOsINFONAVIT(0).Item("30%")
                                    Else
                                        porcentaje_infonavit_x_sal = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentaje_infonavit_x_sal = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of salary times vigency days. Example: 20% of 400 over 15
                            ' days gives 1200. fondo_infonavit holds the same percentage over the
                            ' worker's cap days.
                            mCONCEPTOS("56").Total = porcentaje_infonavit_x_sal * (mTRABAJADOR.SueldoIntegrado * dias_de_vigencia) / 100
                            fondo_infonavit = mTRABAJADOR.SueldoIntegrado * dias_de_credito_completo * (porcentaje_infonavit_x_sal / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 always charges half the monthly ValorCredito, regardless of
                            ' the days counted above.
                            mCONCEPTOS("56").Total = mTRABAJADOR.ValorCredito / 30 * 15
                            fondo_infonavit = mTRABAJADOR.ValorCredito
                            fondo_infonavit = fondo_infonavit / 30 * dias_de_credito_completo
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            porcentaje_infonavit_x_sal = gPARAMS02.SalarioMinimoDf
                            ' Type 3 charges ValorCredito minimum wages per month, prorated by
                            ' day. Example: minimum 100 and ValorCredito 15 give 1500 per month,
                            ' so 15 days give 750.
                            mCONCEPTOS("56").Total = porcentaje_infonavit_x_sal * mTRABAJADOR.ValorCredito / 30 * dias_de_vigencia
                            fondo_infonavit = porcentaje_infonavit_x_sal * mTRABAJADOR.ValorCredito
                            fondo_infonavit = fondo_infonavit / 30 * dias_de_credito_completo

                            ' On month-end payrolls with at least 30 accumulated DVIG plus SEPD
                            ' days, any shortfall between the monthly fund and the month's
                            ' accumulated 56 plus this period's amount is added. Example: fund
                            ' 1500, accumulated 700, current 750 adds 50. The top-up is also
                            ' recorded in Cap3.
                            If mPERIODO.IsMesFin Then
                                If mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total >= 30 Then
                                    If mCONCEPTOS("56").Total > 0 Then
                                        ajusteCredito = fondo_infonavit - (mANUALES("56").AcumuladoMensual + mCONCEPTOS("56").Total)
                                        If ajusteCredito > 0 Then
                                            mCONCEPTOS("56").Cap3 = ajusteCredito
                                            mCONCEPTOS("56").Total += ajusteCredito
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    mCONCEPTOS("56").Total = 0
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 56A from the first nonzero of Cap1, Cap2, Cap3. When all are zero the existing total is
    ''' kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS
        Try
            mCALC = mCONCEPTOS
            If mCALC("56A").Cap1 <> 0 Then
                mCALC("56A").Total = mCALC("56A").Cap1
            ElseIf mCALC("56A").Cap2 <> 0 Then
                mCALC("56A").Total = mCALC("56A").Cap2
            ElseIf mCALC("56A").Cap3 <> 0 Then
                mCALC("56A").Total = mCALC("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture precedence for 56C, without checking Capturado. When nothing is captured, 56C
    ''' keeps its current total.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCALC As CLS_COLLECTION_CONCEPTOS

        Try
            mCALC = mCONCEPTOS

            If mCALC("56C").Cap1 <> 0 Then
                mCALC("56C").Total = mCALC("56C").Cap1
            ElseIf mCALC("56C").Cap2 <> 0 Then
                mCALC("56C").Total = mCALC("56C").Cap2
            ElseIf mCALC("56C").Cap3 <> 0 Then
                mCALC("56C").Total = mCALC("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try
    End Function

End Class
