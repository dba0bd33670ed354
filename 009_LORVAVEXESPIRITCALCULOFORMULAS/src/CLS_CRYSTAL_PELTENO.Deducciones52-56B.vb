' Computes payroll deductions 52 through 56B for one worker in one pay period. Each function reads
' and writes Total, Exento or Gravado on the shared concept collection, which is keyed by concept
' code. A captured value usually comes first, taken from Cap1 or from the first nonzero of Cap1 to
' Cap3; otherwise the amount is derived from other concepts, from the global parameters in
' gPARAMS02 and from global lookup tables. Several functions depend on totals that other functions
' write. For example, 53 reads or writes 45, 53D reads 53, 54 copies 42, 55 uses 52 and the 51
' concepts, and 52 writes 52A before d_52A_IMSS_CESENTIA_VEJEZ_ may replace it, so calling order
' matters.
Imports LORVAVEX.ESPIRIT.COMMON.DB
Imports System.Data.OleDb
Imports System.Data.DataRow
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_PELTENO


    ''' <summary>
    ''' Computes concept 52 as the sum of five contribution parts. Each part is a daily base times a
    ''' percentage from the newest dbPORCIMSS row times a day count. The last two parts alone are
    ''' also stored in 52A. A captured value overrides the computation, and a worker under the
    ''' salary threshold gets 0. mSALDOS and mTIEMPoEXTRA are not read, and operacion only enters
    ''' the extra-day test.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Sm As Double
            ' Sm is the daily unit behind the excess threshold and the salary caps: UMA_Diario
            ' when concept 52 has AplicaUma "SI", otherwise SalarioMinimoDf.
            Sm = IIf(xCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SalarioMinimobase As Double
            SalarioMinimobase = IIf(xCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DIAS_MES As Integer
            ' Days in the calendar month where the period starts; it is only compared with 31 in
            ' the extra-day test below.
            DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasAnteriores As Integer

            ' Starts from the annual DAUS monthly accumulation and removes the DINCAP, DIASM and
            ' DIAST accumulations.
            DiasAnteriores = xANUALES("DAUS").AcumuladoMensual
            DiasAnteriores = DiasAnteriores - (xANUALES("DINCAP").AcumuladoMensual + xANUALES("DIASM").AcumuladoMensual + xANUALES("DIAST").AcumuladoMensual)

            Dim MesPeriodo As Integer
            If MesPeriodo >= 7 Then
                DiasAnteriores = DiasAnteriores - 7
            Else
                DiasAnteriores = 0
            End If

            Dim DiasActuales As Integer
            ' DiasActuales is this period's DAUS total less the DINCAP, DIASM and DIAST totals.
            ' For example, DAUS 15 and DINCAP 2 with the others at 0 gives 13. It is subtracted
            ' again from the two day counts used by the last two parts.
            DiasActuales = xCONCEPTOS("DAUS").Total
            DiasActuales = DiasActuales - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)
            Dim DiasPTU As Integer
            DiasPTU = DiasAnteriores + DiasActuales
            DiasPTU = IIf(DiasPTU < 0, 0, DiasPTU)

            Dim dias_laborados As Integer
            ' The base day count is this period's DVIG plus DPEND totals.
            dias_laborados = xCONCEPTOS("DVIG").Total + xCONCEPTOS("DPEND").Total
            Dim APicaPrima As Integer
            APicaPrima = 0

            ' Adds one day only when all of these hold: the month has 31 days, the period category
            ' starts with Q or M, the period closes the month, CategoriaFactor is C, PagoConfianza
            ' is on and operacion is N. d_56_CreditoInfonavit uses the same test without
            ' operacion.
            If (DIAS_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                APicaPrima = 1
            End If
            Dim cIMSS052 As CLS_CONCEPTO
            cIMSS052 = mCONCEPTOS("52")
            dias_laborados = dias_laborados + APicaPrima
            Dim dias_laba_a_pagar As Integer
            ' The three counts below are computed the same way, by subtracting the DINCAP, DIASM
            ' and DIAST totals. The two INFO counts also subtract DiasActuales. Example: DVIG 15,
            ' DPEND 0 and the extra day give 16; with DINCAP 2 the first three counts are 14, and
            ' with DiasActuales 13 the INFO counts are 16 - 13 - 2 = 1.
            dias_laba_a_pagar = dias_laborados - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)

            Dim dias_laba_a_pagar_FR As Integer
            dias_laba_a_pagar_FR = dias_laborados - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)

            Dim dias_laba_a_pagar_IMSS As Integer
            dias_laba_a_pagar_IMSS = dias_laborados - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)

            Dim dias_laba_a_pagar_INFO As Integer
            dias_laba_a_pagar_INFO = dias_laborados - DiasActuales - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)

            Dim dias_laba_a_pagar_INFO_COBRO As Integer
            dias_laba_a_pagar_INFO_COBRO = dias_laborados - DiasActuales - (xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total)


            ' Negative day counts become 0, so no part can turn negative through its day count.
            dias_laba_a_pagar = IIf(dias_laba_a_pagar < 0, 0, dias_laba_a_pagar)
            dias_laba_a_pagar_FR = IIf(dias_laba_a_pagar_FR < 0, 0, dias_laba_a_pagar_FR)
            dias_laba_a_pagar_IMSS = IIf(dias_laba_a_pagar_IMSS < 0, 0, dias_laba_a_pagar_IMSS)
            dias_laba_a_pagar_INFO = IIf(dias_laba_a_pagar_INFO < 0, 0, dias_laba_a_pagar_INFO)
            dias_laba_a_pagar_INFO_COBRO = IIf(dias_laba_a_pagar_INFO_COBRO < 0, 0, dias_laba_a_pagar_INFO_COBRO)


            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, else 0. Only a Cap1
            ' value is also added to DNOM's Total. 52A is not written on this path.
            If cIMSS052.Capturado = True Then
                If cIMSS052.Cap1 <> 0 Then
                    cIMSS052.Total = cIMSS052.Cap1
                    mCONCEPTOS("DNOM").Total += cIMSS052.Cap1
                ElseIf cIMSS052.Cap2 <> 0 Then
                    cIMSS052.Total = cIMSS052.Cap2
                ElseIf cIMSS052.Cap3 <> 0 Then
                    cIMSS052.Total = cIMSS052.Cap3
                Else
                    cIMSS052.Total = 0
                End If
            Else

                ' A worker whose daily salary is under SalarioMinimoDf times 1.0452 gets 52 set to
                ' 0, and 52A keeps whatever Total it already held.
                If TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    xCONCEPTOS("52").Total = 0
                Else
                    Dim PorVac As Double
                    Dim PorOtros_Ing As Double


                    PorVac = (xCONCEPTOS("DVAC").Total * xCONCEPTOS("21").Total + xCONCEPTOS("30").Total) / 365
                    PorOtros_Ing = (xCONCEPTOS("10").Total + xCONCEPTOS("19").Total + xCONCEPTOS("18").Total + xCONCEPTOS("17").Total + xCONCEPTOS("45").Total) / dias_laborados

                    Dim salario_diario_integrado As Double

                    ' Every contribution part below uses the stored SueldoIntegrado as its salary
                    ' base.
                    salario_diario_integrado = TRABAJADOR.SueldoIntegrado

                    Dim xRow As DataRow()

                    Dim cpt As Double
                    Dim pdt As Double
                    Dim crpt As Double
                    Dim ivt As Double
                    Dim cvt As Double


                    Dim cvst As Integer
                    Dim ivst As Integer

                    ' Uses the rate row with the latest FECHA up to the start of the pay period,
                    ' as the provision does. If there is none, every rate stays 0 and the
                    ' computed deduction is 0.
                    xRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    If xRow.Length > 0 Then
                        With xRow(0)
                            ' Null columns become 0. cvst and ivst are integer multiples of Sm
                            ' that cap the base of the last two parts. The other columns are
                            ' percentages that are divided by 100 below.
                            cpt = IIf(Not IsDBNull(!cpt), !cpt, 0)
                            pdt = IIf(Not IsDBNull(!pdt), !pdt, 0)
                            crpt = IIf(Not IsDBNull(!crpt), !crpt, 0)
                            ivt = IIf(Not IsDBNull(!ivt), !ivt, 0)
                            cvt = IIf(Not IsDBNull(!cvt), !cvt, 0)
                            cvst = IIf(Not IsDBNull(!cvst), !cvst, 0)
                            ivst = IIf(Not IsDBNull(!ivst), !ivst, 0)
                        End With
                    End If

                    Dim JOSE_MARIA_ENFERMEDAD As Double

                    Dim JOSE_MARIA_ENFERMEDAD_MATERNIDAD_DIARIO As Double

                    ' The first part charges only the salary above three times Sm and is clamped
                    ' to 0 at or below that line. Example: salary 500, Sm 100, cpt 0.4 and 14 days
                    ' give (500 - 300) * 0.004 * 14 = 11.2.
                    JOSE_MARIA_ENFERMEDAD = ((salario_diario_integrado - (Sm * 3)) * (cpt / 100)) * dias_laba_a_pagar
                    If (JOSE_MARIA_ENFERMEDAD < 0) Then
                        JOSE_MARIA_ENFERMEDAD = 0
                    End If
                    ' The second and third parts apply pdt and crpt to the whole integrated
                    ' salary. Their day counts equal the first part's day count.
                    JOSE_MARIA_ENFERMEDAD_MATERNIDAD_DIARIO = salario_diario_integrado * (pdt / 100) * dias_laba_a_pagar_FR

                    Dim MEDICA_FAMILIAR_DIARIO As Double
                    MEDICA_FAMILIAR_DIARIO = (salario_diario_integrado * (crpt / 100)) * dias_laba_a_pagar_IMSS


                    Dim INVALIDEZ_DIARIO As Double

                    Dim cesantia_vejez As Double


                    'cambio para que la base gravable de imss sea el tope del IMSS Abril 21
                    If TRABAJADOR.SueldoIntegrado >= (ivst * Sm) Then
                        ' Once the salary reaches ivst times Sm, the base is capped at that
                        ' product. Example: Sm 100, ivst 25, salary 3000, ivt 0.625 and 1 day give
                        ' 2500 * 0.00625 = 15.625 instead of 18.75.
                        INVALIDEZ_DIARIO = ((Sm * ivst * (ivt / 100)) * dias_laba_a_pagar_INFO)
                    Else
                        INVALIDEZ_DIARIO = TRABAJADOR.SueldoIntegrado * (ivt / 100) * dias_laba_a_pagar_INFO
                    End If


                    ' Uses the same capping rule with cvst and cvt. The INFO_COBRO count equals
                    ' the INFO count, so this part and the previous one use the same number of
                    ' days.
                    If TRABAJADOR.SueldoIntegrado >= (cvst * Sm) Then
                        cesantia_vejez = (Sm * cvst * (cvt / 100)) * dias_laba_a_pagar_INFO_COBRO
                    Else
                        cesantia_vejez = ((TRABAJADOR.SueldoIntegrado * (cvt / 100)) * dias_laba_a_pagar_INFO_COBRO)
                    End If


                    If (JOSE_MARIA_ENFERMEDAD < 0) Then
                        JOSE_MARIA_ENFERMEDAD = 0
                    End If

                    ' 52 is the sum of all five parts, while 52A gets only the last two.
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces 52A afterwards only when 52A is
                    ' captured.
                    xCONCEPTOS("52").Total = JOSE_MARIA_ENFERMEDAD + JOSE_MARIA_ENFERMEDAD_MATERNIDAD_DIARIO + MEDICA_FAMILIAR_DIARIO + INVALIDEZ_DIARIO + cesantia_vejez
                    xCONCEPTOS("52A").Total = INVALIDEZ_DIARIO + cesantia_vejez

                End If
            End If


        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so any Totals assigned before
            ' the failure stay as written.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Keeps 52A as d_52_Imss left it unless 52A is captured, in which case Cap1 replaces it.
    ''' Exento and Gravado are then set to 0 in both cases.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("52A").Capturado = True Then
                xCONCEPTOS("52A").Total = xCONCEPTOS("52A").Cap1
            End If
            xCONCEPTOS("52A").Exento = 0
            xCONCEPTOS("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 52D, and otherwise its Total is left unchanged. Exento and Gravado
    ''' are set to 0 either way.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("52D").Capturado = True Then
                xCONCEPTOS("52D").Total = xCONCEPTOS("52D").Cap1
            End If
            xCONCEPTOS("52D").Exento = 0
            xCONCEPTOS("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Links 53 and 45 in both directions. A captured Cap1 is written to both, otherwise 53 copies
    ''' 45's current Total, so 45 has to be computed before this runs.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("53").Capturado = True Then
                xCONCEPTOS("53").Total = xCONCEPTOS("53").Cap1
                xCONCEPTOS("45").Total = xCONCEPTOS("53").Cap1
            Else
                xCONCEPTOS("53").Total = xCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53A. Exento and Gravado are set to 0 whether or not it is
    ''' captured.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("53A").Capturado = True Then
                xCONCEPTOS("53A").Total = xCONCEPTOS("53A").Cap1
            End If
            xCONCEPTOS("53A").Exento = 0
            xCONCEPTOS("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53B. Unlike 53A, this function does not touch Exento or Gravado.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("53B").Capturado = True Then
                xCONCEPTOS("53B").Total = xCONCEPTOS("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53C, and otherwise its Total keeps its earlier value.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("53C").Capturado = True Then
                xCONCEPTOS("53C").Total = xCONCEPTOS("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 comes first. Otherwise only company 002, at month end, with TipoFactor SPA,
    ''' SNA or SMB, gets 0.1 percent of 53's Total; for example 1500 gives 1.5. Any other worker
    ''' keeps the previous 53D Total, and 53 must already be final.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            If xCONCEPTOS("53D").Capturado = True Then
                xCONCEPTOS("53D").Total = xCONCEPTOS("53D").Cap1
            ElseIf Trabajador.ClaveCompania.Trim = "002" And xPeriodo.IsMesFin And (Trabajador.TipoFactor.Trim = "SPA" Or Trabajador.TipoFactor.Trim = "SNA" Or Trabajador.TipoFactor.Trim = "SMB") Then
                xCONCEPTOS("53D").Total = xCONCEPTOS("53").Total * 0.001
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 goes to both 54 and 54A, while a captured zero leaves both
    ''' unchanged. Without capture, both copy 42's Total, and payroll type 6 then forces both to 0.
    ''' mSALDOS and mANUALES are not read.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            If xCONCEPTOS("54").Capturado = True Then
                If xCONCEPTOS("54").Cap1 <> 0 Then
                    xCONCEPTOS("54").Total = xCONCEPTOS("54").Cap1
                    xCONCEPTOS("54A").Total = xCONCEPTOS("54").Cap1
                End If
            Else
                xCONCEPTOS("54").Total = xCONCEPTOS("42").Total
                xCONCEPTOS("54A").Total = xCONCEPTOS("42").Total
                If xPERIODO.TipoNomina = 6 Then
                    xCONCEPTOS("54").Total = 0
                    xCONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 54D; otherwise its Total is left as it was.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("54D").Capturado = True Then
                xCONCEPTOS("54D").Total = xCONCEPTOS("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 comes first. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia with PERC, the sum of 51, 51B and 51C, 51A, 52, NOGR
    ''' and zeros for the remaining amounts. Those concepts therefore have to be computed before
    ''' this runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            If xCONCEPTOS("55").Capturado = True Then
                xCONCEPTOS("55").Total = xCONCEPTOS("55").Cap1
            Else
                Dim deducciones As Double = xCONCEPTOS("51").Total + xCONCEPTOS("51B").Total + xCONCEPTOS("51C").Total
                ' LoadKardexBasico runs on the same worker object just before the pension amount
                ' is calculated.
                xTRABAJADOR.LoadKardexBasico()
                xCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(xTRABAJADOR.ClaveCompania, xTRABAJADOR.Clave, CStr(xPERIODO.TipoNomina), xPERIODO.Clave,
                                                                         xCONCEPTOS("PERC").Total, deducciones, xCONCEPTOS("51A").Total,
                                                                         xCONCEPTOS("52").Total, 0, 0, 0, 0,
                                                                         0, 0, xCONCEPTOS("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 by credit type. Types 1 and 4 take a percentage of the integrated salary
    ''' per day, type 2 prorates a fixed monthly amount, and type 3 spreads a multiple of a daily
    ''' base over the bimester's days. The day count comes either from DiasCalculoInfonavit less
    ''' absences and disabilities since the credit began, or from this period's paid-day concepts.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cINFONAVIT As CLS_CONCEPTO
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasMes As Double
            Dim Meses_Cumplidos As Double
            Dim Valor_UMA As Double = 0.0

            ' DiasMes is only used to prorate type 2. It is 30 for CategoriaFactor C and otherwise
            ' the real length of the starting month.
            DiasMes = IIf((TRABAJADOR.CategoriaFactor.Trim = "C"), 30, Date.DaysInMonth(xPERIODO.FechaInicial.Year,
                                                                                        xPERIODO.FechaInicial.Month))
            Dim PagaConfianza As Integer = 0

            ' Same extra-day test as in d_52_Imss but without operacion. The extra day is only
            ' added in the non-proportional branch.
            If (Date.DaysInMonth(xPERIODO.FechaInicial.Year, xPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                PagaConfianza = 1
            End If
            cINFONAVIT = mCONCEPTOS("56")

            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, else 0.
            If cINFONAVIT.Capturado = True Then
                If cINFONAVIT.Cap1 <> 0 Then
                    cINFONAVIT.Total = cINFONAVIT.Cap1
                ElseIf cINFONAVIT.Cap2 <> 0 Then
                    cINFONAVIT.Total = cINFONAVIT.Cap2
                ElseIf cINFONAVIT.Cap3 <> 0 Then
                    cINFONAVIT.Total = cINFONAVIT.Cap3
                Else
                    cINFONAVIT.Total = 0
                End If
            Else

                ' Tipo_mov_infonavit 1 forces 0. A credit type outside 1 to 4 leaves Total exactly
                ' as it was.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' for each matching row, then clamps at 0. Rows are absences of type
                            ' F, O, P, R or S and disabilities of type I, M or T, dated from the
                            ' credit start to the period end. Example: 60 days, 3 absence rows and
                            ' 2 disability rows give 55.
                            Meses_Cumplidos = mTRABAJADOR.DiasCalculoInfonavit
                            'Calculo retenciones INFONAVIT
                            Dim xROW2 As DataRow()
                            Dim NoLaborados As Integer
                            Dim Condic As String


                            ' Filters the worker's rows by key and date range. The number of rows
                            ' found is what gets subtracted, not a sum of days.
                            Condic = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(xPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            xROW2 = gdtFALTAS.Select(Condic)
                            NoLaborados = xROW2.Length

                            Condic = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(xPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            xROW2 = gdtINCAPACIDADES.Select(Condic)
                            NoLaborados = NoLaborados + xROW2.Length

                            Meses_Cumplidos = Meses_Cumplidos - NoLaborados
                            If Meses_Cumplidos <= 0 Then
                                Meses_Cumplidos = 0
                            End If

                        Else
                            ' Non-proportional mode adds this period's DNOM, DVAC, DIASC, DPEND
                            ' and SEPD totals plus the extra day. Example: DNOM 15, others 0,
                            ' extra day 1 gives 16.
                            Meses_Cumplidos = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Meses_Cumplidos = Meses_Cumplidos + PagaConfianza

                        End If

                        Dim PorcentajePorDiferirInfonavit As Double = 0
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the cutoff date take their percentage
                            ' from gdtDESCUENTOsINFONAVIT. The row used has Rango_inferior below
                            ' and Rango_superior at or above the salary-to-base ratio, and its
                            ' column is picked by ValorCredito 20, 25 or 30. Any other
                            ' ValorCredito is used directly. If no row matches, the percentage
                            ' stays 0, and later credits use ValorCredito directly.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Valor_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim NumerodeSMVZ As Double
                                ' The ratio is the integrated salary over the chosen base.
                                ' Example: salary 450 and base 100 give 4.5, which matches a row
                                ' from 4 to 5 but not one from 4.5 to 5.
                                NumerodeSMVZ = (mTRABAJADOR.SueldoIntegrado) / Valor_UMA

                                Dim xROW_DescuentoInfonavit As DataRow()


                                xROW_DescuentoInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NumerodeSMVZ & " AND Rango_superior >= " & NumerodeSMVZ)
                                If xROW_DescuentoInfonavit.Length > 0 Then
                                    With xROW_DescuentoInfonavit(0)
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            PorcentajePorDiferirInfonavit = (.Item("20%"))
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            PorcentajePorDiferirInfonavit = (.Item("25%"))
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            PorcentajePorDiferirInfonavit = (.Item("30%"))
                                        Else
                                            PorcentajePorDiferirInfonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End With
                                End If
                            Else
                                PorcentajePorDiferirInfonavit = mTRABAJADOR.ValorCredito
                            End If
                            ' Amount is percentage times salary times days over 100. Example: 20
                            ' percent, salary 400 and 15 days give 20 * 6000 / 100 = 1200.
                            cINFONAVIT.Total = (PorcentajePorDiferirInfonavit * (mTRABAJADOR.SueldoIntegrado * Meses_Cumplidos)) / 100
                            Dim variable_suspedida1 As Double = mTRABAJADOR.SueldoIntegrado
                            Dim variable_suspedida2 As Double = PorcentajePorDiferirInfonavit / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates ValorCredito by DiasMes and caps the result at
                            ' ValorCredito. Example: 1500 over 30 days for 16 days gives 800,
                            ' while 31 days would give 1550 and be capped at 1500.
                            cINFONAVIT.Total = (mTRABAJADOR.ValorCredito / DiasMes) * Meses_Cumplidos
                            If cINFONAVIT.Total > mTRABAJADOR.ValorCredito Then
                                cINFONAVIT.Total = mTRABAJADOR.ValorCredito
                            End If
                            Dim variable_suspedida1 As Double = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by FactorSubcidio when that is
                            ' positive, otherwise by the base chosen through AplicaUma. It then
                            ' doubles the product and divides by the period's Dias_Bim per day.
                            ' Example: base 100, ValorCredito 10, Dias_Bim 61 and 15 days give
                            ' 2000 / 61 * 15, about 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Sbc As Object = gPARAMS02.FactorSubcidio
                                cINFONAVIT.Total = ((Sbc * mTRABAJADOR.ValorCredito * 2) / xPERIODO.Dias_Bim) * Meses_Cumplidos
                                Dim variable_suspedida1 As Double = CDbl(Sbc * mTRABAJADOR.ValorCredito) / 30

                            Else
                                Valor_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                cINFONAVIT.Total = ((Valor_UMA * mTRABAJADOR.ValorCredito * 2) / xPERIODO.Dias_Bim) * Meses_Cumplidos
                                Dim variable_suspedida1 As Double = (Valor_UMA * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If

                Else
                    cINFONAVIT.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 56B, and otherwise its Total keeps its earlier value.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("56B").Capturado = True Then
                xCONCEPTOS("56B").Total = xCONCEPTOS("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
