' Computes payroll deduction concepts 52 through 56B for one worker and period by reading and
' writing Total values in the shared concept collection passed to every function. Most functions
' start the same way: when a concept is marked Capturado, a captured value (Cap1, and in some
' cases Cap2 or Cap3) becomes its Total; otherwise a formula builds it from other concepts'
' totals, worker fields, gPARAMS02 settings and global DataTables. Several functions read totals
' written elsewhere: d_53 reads 45, d_53D reads 53, d_54 reads 42, and d_55 reads 51, 51A, 51B,
' 51C and 52, so those must be calculated first. d_52 also fills 52A, which d_52A then keeps
' unless 52A is captured. Each function catches its own exceptions and shows them in a message
' box, so totals set before a failure stay as written.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports MinetraLogic
Imports MinetraModel
Partial Public Class CLS_CRYSTAL_DRANORO    : Implements I_FORMULARIO
    ''' <summary>
    ''' Builds concept 52 as the sum of five parts, each a rate from the newest dbPORCIMSS row
    ''' applied to a salary base and multiplied by one of five day counts. The same run writes 52A
    ''' and, for a Cap1 capture, adds to DNOM.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim smVar1 As CLS_CONCEPTO
            Dim mTRABAJADOR01 As CLS_TRABAJADORc

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES01 As CLS_COLLECTION_CONCEPTOS

            Dim mDiasBimIMSS As Double
            Dim mSalarioMinimo As Double

            Dim mPorcCuotaFija As Double
            Dim mPorcExcedente As Double
            Dim mPorcPrestDinero As Double
            Dim mPorcGastosMed As Double
            Dim mPorcInvalidez As Double

            Dim mCanexcedente As Integer
            Dim mCanGastosMed As Integer

            Dim mDiasVigenciaIMSSPatron As Integer
            Dim mDiasVigenciaIMSSPatronI As Integer
            Dim mDiasVigenciaIMSSPatronII As Integer
            Dim mDiasVigenciaIMSSPatronIII As Integer
            Dim mDiasVigenciaIMSSTrab As Integer

            Dim reteIMSSCuotaFija As Double
            Dim reteIMSSExcedente As Double
            Dim reteIMSSPrestDinero As Double
            Dim reteIMSSGastosMed As Double
            Dim reteIMSSInvalidez As Double

            mCONCEPTOS01 = mCONCEPTOS
            mTRABAJADOR01 = mTRABAJADOR
            mANUALES01 = mANUALES

            ' mDiasBimIMSS is UMA_Diario when concept 52 has AplicaUma "SI", otherwise
            ' SalarioMinimoDf. It is the daily base for the fixed-fee threshold and for the two
            ' capped parts below.
            mDiasBimIMSS = IIf(mCONCEPTOS01("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSalarioMinimo = IIf(mCONCEPTOS01("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Days in the month of the period's start date, for example 31 for a period starting
            ' in January. Here it only decides whether the extra day below applies.
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim mDiasKarDaus As Integer

            Dim mAjustemensualDaus As Double

            Dim mDiasAus As Integer

            Dim mDiasVigencia As Integer

            Dim MdiasCondEmpleado As Integer = 0

            mAjustemensualDaus = mANUALES("DAUS").AcumuladoMensual

            mDiasAus = mAjustemensualDaus
            ' Starts from the monthly DAUS accumulation minus the monthly DINCAP, DIASM and DIAST
            ' accumulations. The check on MdiasCondEmpleado then takes 7 more days off or resets
            ' the count to 0.
            mDiasAus = mDiasAus - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            If MdiasCondEmpleado >= 7 Then
                mDiasAus = mDiasAus - 7
            Else
                mDiasAus = 0
            End If

            mDiasKarDaus = mCONCEPTOS01("DAUS").Total

            ' Current-period DAUS minus the current DINCAP, DIASM and DIAST totals. For example,
            ' DAUS 3 with DINCAP 2 gives 1. This can be negative, and it is later taken off the
            ' day counts for the capped parts.
            mDiasKarDaus = mDiasKarDaus - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)


            Dim mDiasIgss As Integer
            mDiasIgss = mDiasAus + mDiasKarDaus

            mDiasIgss = IIf(mDiasIgss < 0, 0, mDiasIgss)

            ' Days the worker is covered this period: DVIG plus DPEND totals.
            mDiasVigencia = mCONCEPTOS01("DVIG").Total + mCONCEPTOS01("DPEND").Total

            Dim diaadicTRAB As Integer = 0
            ' Adds one day only when all of these hold: the month has 31 days, the category starts
            ' with Q or M, the period ends the month, the worker's CategoriaFactor is "C",
            ' PagoConfianza is on, and operacion is "N". For example, DVIG 15 becomes 16.
            If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                diaadicTRAB = 1
            End If

            ' smVar1 is the collection's own concept 52 entry, so the Total set through it in the
            ' capture branch is what callers see.
            smVar1 = mCONCEPTOS("52")
            mDiasVigencia = mDiasVigencia + diaadicTRAB

            mDiasVigenciaIMSSPatron = mDiasVigencia

            mDiasVigenciaIMSSPatron = mDiasVigenciaIMSSPatron - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)


            mDiasVigenciaIMSSPatronI = mDiasVigencia

            mDiasVigenciaIMSSPatronI = mDiasVigenciaIMSSPatronI - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)

            mDiasVigenciaIMSSPatronII = mDiasVigencia

            mDiasVigenciaIMSSPatronII = mDiasVigenciaIMSSPatronII - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)


            mDiasVigenciaIMSSPatronIII = mDiasVigencia - mDiasKarDaus

            mDiasVigenciaIMSSPatronIII = mDiasVigenciaIMSSPatronIII - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)

            mDiasVigenciaIMSSTrab = mDiasVigencia - mDiasKarDaus

            mDiasVigenciaIMSSTrab = mDiasVigenciaIMSSTrab - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total)

            ' Clamps every day count at zero, so large deductions cannot make a contribution part
            ' negative.
            mDiasVigenciaIMSSPatron = IIf(mDiasVigenciaIMSSPatron < 0, 0, mDiasVigenciaIMSSPatron)
            mDiasVigenciaIMSSPatronI = IIf(mDiasVigenciaIMSSPatronI < 0, 0, mDiasVigenciaIMSSPatronI)
            mDiasVigenciaIMSSPatronII = IIf(mDiasVigenciaIMSSPatronII < 0, 0, mDiasVigenciaIMSSPatronII)
            mDiasVigenciaIMSSPatronIII = IIf(mDiasVigenciaIMSSPatronIII < 0, 0, mDiasVigenciaIMSSPatronIII)
            mDiasVigenciaIMSSTrab = IIf(mDiasVigenciaIMSSTrab < 0, 0, mDiasVigenciaIMSSTrab)


            ' Capture branch: Cap values are tested as Booleans, so the first nonzero of Cap1,
            ' Cap2 or Cap3 becomes the total, and all zero gives 0. Only a Cap1 capture is also
            ' added to DNOM, and 52A is not touched here.
            If smVar1.Capturado Then
                If smVar1.Cap1 Then
                    smVar1.Total = smVar1.Cap1
                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total + smVar1.Cap1
                ElseIf smVar1.Cap2 Then
                    smVar1.Total = smVar1.Cap2
                ElseIf smVar1.Cap3 Then
                    smVar1.Total = smVar1.Cap3
                Else
                    smVar1.Total = 0
                End If
            Else
                ' Workers whose SueldoDiario is below SalarioMinimoDf times 1.0452 get concept 52
                ' set to 0. In that case 52A keeps whatever value it already had.
                Dim Salario_Min_DF_AAA As Double = (gPARAMS02.SalarioMinimoDf * 1.0452)

                If mTRABAJADOR.SueldoDiario < (Salario_Min_DF_AAA) Then
                    mCONCEPTOS("52").Total = 0
                Else
                    Dim mDiasVacIMSS As Double
                    Dim mPrimaVac As Double
                    Dim mPtu As Double
                    Dim mSalarioDiarioQuincen As Double
                    Dim mSueldosPatron As Double


                    mDiasVacIMSS = mCONCEPTOS01("DVAC").Total
                    mPrimaVac = mCONCEPTOS01("21").Total
                    mPtu = mCONCEPTOS01("30").Total


                    mSalarioDiarioQuincen = ((mDiasVacIMSS * mPrimaVac) + mPtu) / 365

                    mSueldosPatron = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mDiasVigencia

                    ' The worker's integrated daily salary is the base for the fixed-fee, excess
                    ' and cash-benefit parts.
                    Dim sCA24XS As Double = mTRABAJADOR.SueldoIntegrado


                    Dim mDatosRowIMSS As DataRow()

                    ' Takes rows with FECHA not later than now, newest first, and uses only the
                    ' first one. If no row matches, every rate and cap stays 0, so every part
                    ' below is 0.
                    mDatosRowIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If mDatosRowIMSS.Length > 0 Then
                        With mDatosRowIMSS(0)
                            ' A DBNull column reads as 0. The five rates are percentages, and cvst
                            ' and ivst are caps expressed as multiples of the daily base.
                            mPorcCuotaFija = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                            mPorcExcedente = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                            mPorcPrestDinero = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                            mPorcGastosMed = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                            mPorcInvalidez = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                            mCanexcedente = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                            mCanGastosMed = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                        End With
                    End If


                    ' The fixed fee applies only to salary above three daily bases. Example:
                    ' salary 500, base 100, rate 20 and 15 days give (500 - 300) × 0.2 × 15 = 600.
                    ' A salary below three bases goes negative here and is clamped to 0.
                    reteIMSSCuotaFija = (sCA24XS - mDiasBimIMSS * 3) * (mPorcCuotaFija / 100) * mDiasVigenciaIMSSPatron

                    If reteIMSSCuotaFija < 0 Then reteIMSSCuotaFija = 0

                    ' Excess and cash-benefit parts use the full integrated salary with no cap.
                    ' They differ only in rate and day count.
                    reteIMSSExcedente = sCA24XS * (mPorcExcedente / 100) * mDiasVigenciaIMSSPatronI

                    reteIMSSPrestDinero = sCA24XS * (mPorcPrestDinero / 100) * mDiasVigenciaIMSSPatronII

                    ' Salary is capped at mCanGastosMed daily bases. Example: cap 25 and base 100
                    ' give a limit of 2500. A salary of 3000 is charged on 2500, while 2000 is
                    ' charged on 2000. A cap of 0 always takes the first branch and yields 0.
                    If mTRABAJADOR.SueldoIntegrado >= mCanGastosMed * mDiasBimIMSS Then
                        reteIMSSGastosMed = mDiasBimIMSS * mCanGastosMed * (mPorcGastosMed / 100) * mDiasVigenciaIMSSPatronIII
                    Else
                        reteIMSSGastosMed = mTRABAJADOR.SueldoIntegrado * (mPorcGastosMed / 100) * mDiasVigenciaIMSSPatronIII
                    End If

                    ' Same capping as above, but with the cvst multiple, the cvt rate and the
                    ' worker's own day count, mDiasVigenciaIMSSTrab.
                    If mTRABAJADOR.SueldoIntegrado >= mCanexcedente * mDiasBimIMSS Then
                        reteIMSSInvalidez = mDiasBimIMSS * mCanexcedente * (mPorcInvalidez / 100) * mDiasVigenciaIMSSTrab
                    Else
                        reteIMSSInvalidez = mTRABAJADOR.SueldoIntegrado * (mPorcInvalidez / 100) * mDiasVigenciaIMSSTrab
                    End If


                    If reteIMSSCuotaFija < 0 Then
                        reteIMSSCuotaFija = 0
                    End If


                    ' 52 holds all five parts, while 52A holds only the two capped parts. d_52A
                    ' keeps that 52A value unless 52A is captured.
                    mCONCEPTOS("52").Total = reteIMSSCuotaFija + reteIMSSExcedente + reteIMSSPrestDinero + reteIMSSGastosMed + reteIMSSInvalidez
                    mCONCEPTOS("52A").Total = reteIMSSGastosMed + reteIMSSInvalidez
                End If
            End If

        Catch Ex As Exception
            ' On any error, totals written before the failure remain in the collection.
            MessageBox.Show("d_52_IMSS_ : " & Ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Leaves the 52A total that d_52 wrote unless 52A is captured, in which case Cap1 replaces it.
    ''' Exento and Gravado are reset to 0 in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS


            If mCONCEPTOS01("52A").Capturado Then
                mCONCEPTOS01("52A").Total = mCONCEPTOS01("52A").Cap1
            End If

            mCONCEPTOS01("52A").Exento = 0
            mCONCEPTOS01("52A").Gravado = 0


        Catch Ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 52D has no formula: only a capture sets its total from Cap1. Exento and Gravado are
    ''' reset to 0 either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS

            If mCONCEPTOS01("52D").Capturado Then
                mCONCEPTOS01("52D").Total = mCONCEPTOS01("52D").Cap1
            End If

            mCONCEPTOS01("52D").Exento = 0
            mCONCEPTOS01("52D").Gravado = 0


        Catch Ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A Cap1 capture is written to both 53 and 45 so the two stay equal. Without a capture, 53
    ''' copies 45's total, so 45 must already be calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS


            mCONCEPTOS01 = mCONCEPTOS

            If mCONCEPTOS01("53").Capturado Then
                mCONCEPTOS01("53").Total = mCONCEPTOS01("53").Cap1
                mCONCEPTOS01("45").Total = mCONCEPTOS01("53").Cap1
            Else
                mCONCEPTOS01("53").Total = mCONCEPTOS01("45").Total
            End If

        Catch Ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53A follows the capture-only pattern, and Exento and Gravado are reset to 0 on every
    ''' call.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS


            If mCONCEPTOS01("53A").Capturado Then
                mCONCEPTOS01("53A").Total = mCONCEPTOS01("53A").Cap1
            End If


            mCONCEPTOS01("53A").Exento = 0
            mCONCEPTOS01("53A").Gravado = 0

        Catch Ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture changes 53B. Without one, its existing total is left untouched, and Exento
    ''' and Gravado are not reset here.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS

            If mCONCEPTOS01("53B").Capturado Then
                mCONCEPTOS01("53B").Total = mCONCEPTOS01("53B").Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only handling as 53B, applied to concept 53C.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS

            If mCONCEPTOS01("53C").Capturado Then
                mCONCEPTOS01("53C").Total = mCONCEPTOS01("53C").Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 53D is calculated only for the cases tested below. Any other worker keeps
    ''' the existing total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR01 As CLS_TRABAJADORc
            Dim mPERIODO01 As CLS_PERIODO

            mCONCEPTOS01 = mCONCEPTOS
            mTRABAJADOR01 = mTRABAJADOR
            mPERIODO01 = mPERIODO

            If mCONCEPTOS01("53D").Capturado Then

                mCONCEPTOS01("53D").Total = mCONCEPTOS01("53D").Cap1

            Else

                ' Trims are applied before comparing. The case covers company "002" at month end
                ' with TipoFactor SPA, SNA or SMB, and the total is 53 times 0.001, for example
                ' 2000 giving 2. This reads 53, so d_53 must run first.
                If mTRABAJADOR01.ClaveCompania.Trim = "002" And mPERIODO01.IsMesFin And (mTRABAJADOR01.TipoFactor.Trim = "SPA" Or mTRABAJADOR01.TipoFactor.Trim = "SNA" Or mTRABAJADOR01.TipoFactor.Trim = "SMB") Then
                    mCONCEPTOS01("53D").Total = mCONCEPTOS01("53").Total * 0.001
                End If

            End If


        Catch Ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture with nonzero Cap1 sets both 54 and 54A. A capture with Cap1 zero leaves both
    ''' unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Dim mPERIODO01 As CLS_PERIODO

            mCONCEPTOS01 = mCONCEPTOS

            mPERIODO01 = mPERIODO

            If mCONCEPTOS01("54").Capturado Then
                If mCONCEPTOS01("54").Cap1 Then
                    mCONCEPTOS01("54").Total = mCONCEPTOS01("54").Cap1
                    mCONCEPTOS01("54A").Total = mCONCEPTOS01("54").Cap1
                End If
            Else
                ' Without a capture, both 54 and 54A copy concept 42, except that TipoNomina 6
                ' forces both to 0.
                mCONCEPTOS01("54").Total = mCONCEPTOS01("42").Total
                mCONCEPTOS01("54A").Total = mCONCEPTOS01("42").Total
                If mPERIODO01.TipoNomina = 6 Then
                    mCONCEPTOS01("54").Total = 0
                    mCONCEPTOS01("54A").Total = 0
                End If
            End If


        Catch Ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54D changes only when captured, taking Cap1 as its total.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS

            If mCONCEPTOS01("54D").Capturado Then
                mCONCEPTOS01("54D").Total = mCONCEPTOS01("54D").Cap1
            End If


        Catch Ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' LoadKardexBasico is called on the worker before that call.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("55")
                If .Capturado Then
                    .Total = .Cap1
                Else

                    Dim mDED As Double

                    ' 51, 51B and 51C are summed into one deduction argument. 51A and 52 are
                    ' passed separately along with PERC, NOGR and six zeros, so all of them must
                    ' be calculated before this function.
                    mDED = mCONCEPTOS("51").Total + mCONCEPTOS("51B").Total + mCONCEPTOS("51C").Total
                    mTRABAJADOR.LoadKardexBasico()

                    .Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                     mCONCEPTOS("PERC").Total, mDED, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0,
                                                                     mCONCEPTOS("NOGR").Total)

                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates the credit deduction, concept 56, from a day count and the worker's credit type.
    ''' A capture uses the first nonzero of Cap1, Cap2 or Cap3. Tipo_mov_infonavit 1 forces 0.
    ''' Credit types outside 1 to 4 leave the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOS01 As CLS_CONCEPTO
            Dim mPERIODO01 As CLS_PERIODO
            Dim mTRABAJADOR01 As CLS_TRABAJADORc

            Dim mDiasCredito As Double

            Dim mDiasBimestre As Double
            Dim mSalarioMinimoBimestre As Double
            Dim mSalarioIntInfo As Double
            Dim PorcentAjeInfo As Double = 0

            'BUSQUEDA DE DIAS DE CREDITO

            Dim SQLdtFALTAS As String

            Dim mINCAPACIDADES As DataRow()


            Dim mInDiasFaltas As Integer
            Dim mInDiasIncap As Integer

            mPERIODO01 = mPERIODO
            mTRABAJADOR01 = mTRABAJADOR

            ' 30 for CategoriaFactor "C", otherwise the days in the start month. It is used only
            ' by credit type 2.
            mDiasBimestre = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(mPERIODO01.FechaInicial.Year, mPERIODO01.FechaInicial.Month))

            Dim PagoConf As Integer = 0

            ' Same extra-day rule as in d_52 but without the operacion check. It is added only to
            ' the non-proportional day count.
            If System.DateTime.DaysInMonth(mPERIODO01.FechaInicial.Year, mPERIODO01.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                PagoConf = 1
            End If

            mCONCEPTOS01 = mCONCEPTOS("56")

            If mCONCEPTOS01.Capturado Then
                If mCONCEPTOS01.Cap1 Then
                    mCONCEPTOS01.Total = mCONCEPTOS01.Cap1
                ElseIf mCONCEPTOS01.Cap2 Then
                    mCONCEPTOS01.Total = mCONCEPTOS01.Cap2
                ElseIf mCONCEPTOS01.Cap3 Then
                    mCONCEPTOS01.Total = mCONCEPTOS01.Cap3
                Else
                    mCONCEPTOS01.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per matching row. Rows are counted from gdtFALTAS with types F, O, P, R
                        ' or S and from gdtINCAPACIDADES with types I, M or T, between
                        ' FechaIniciaCredito and the period's FechaFinal.
                        If mTRABAJADOR.InfonavitProporcional Then
                            mDiasCredito = mTRABAJADOR.DiasCalculoInfonavit
                            ' Single quotes in the worker key are doubled so the filter expression
                            ' stays valid. Dates go into the filter as dd/MM/yyyy text.
                            SQLdtFALTAS = "(cve146='" & mTRABAJADOR01.Clave.Trim.Replace("'", "''") & "') " & _
                                           "and (fha194>='" & Format(mTRABAJADOR01.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            mINCAPACIDADES = gdtFALTAS.Select(SQLdtFALTAS)
                            mInDiasFaltas = mINCAPACIDADES.Length

                            SQLdtFALTAS = "(CLAVE_TRABAJADOR='" & mTRABAJADOR01.Clave.Trim.Replace("'", "''") & "') " & _
                                           "and (FECHA>='" & Format(mTRABAJADOR01.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            mINCAPACIDADES = gdtINCAPACIDADES.Select(SQLdtFALTAS)
                            mInDiasIncap = mINCAPACIDADES.Length

                            mInDiasFaltas = mInDiasFaltas + mInDiasIncap
                            ' Example: 15 days less 2 absence rows and 1 incapacity row gives 12.
                            ' A result of 0 or below becomes 0.
                            mDiasCredito = mDiasCredito - mInDiasFaltas

                            If mDiasCredito <= 0 Then
                                mDiasCredito = 0
                            End If
                        Else
                            ' Non-proportional mode adds the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' totals plus the extra day from PagoConf.
                            mDiasCredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            mDiasCredito = mDiasCredito + PagoConf
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Percentage credits granted on or before 30/1/1998 express salary in
                            ' daily bases and look up the table row whose range holds it. The
                            ' lower bound is exclusive and the upper bound inclusive. If no row
                            ' matches, the percentage stays 0 and so does the total.
                            If mTRABAJADOR01.FechaOtorgamiento <= CDate("30/1/1998") Then
                                mSalarioMinimoBimestre = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mSalarioIntInfo = mTRABAJADOR01.SueldoIntegrado / mSalarioMinimoBimestre

                                Dim mQuerydtDANHOS As String
                                Dim mDatosRowDANHOS As DataRow()

                                mQuerydtDANHOS = "Rango_inferior < " & mSalarioIntInfo & " AND Rango_superior >= " & mSalarioIntInfo

                                mDatosRowDANHOS = gdtDESCUENTOsINFONAVIT.Select(mQuerydtDANHOS)


                                If mDatosRowDANHOS.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the matching column. Any
                                    ' other value is used as the percentage itself.
                                    If mTRABAJADOR01.ValorCredito = 20 Then
                                        PorcentAjeInfo = mDatosRowDANHOS(0)("20%")
                                    ElseIf mTRABAJADOR01.ValorCredito = 25 Then
                                        PorcentAjeInfo = mDatosRowDANHOS(0)("25%")
                                    ElseIf mTRABAJADOR01.ValorCredito = 30 Then
                                        PorcentAjeInfo = mDatosRowDANHOS(0)("30%")
                                    Else
                                        PorcentAjeInfo = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcentAjeInfo = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: percentage 20, integrated salary 400 and 15 days give 20 ×
                            ' 6000 / 100 = 1200.
                            mCONCEPTOS01.Total = PorcentAjeInfo * (mTRABAJADOR.SueldoIntegrado * mDiasCredito) / 100


                            Dim SumaBimestre As Double = 0

                            SumaBimestre = mTRABAJADOR.SueldoIntegrado
                            SumaBimestre = (PorcentAjeInfo / 100)


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' Type 2 prorates a fixed amount over mDiasBimestre. Example:
                            ' ValorCredito 3000, 30 days and 15 credit days give 1500.
                            mCONCEPTOS01.Total = ((mTRABAJADOR.ValorCredito / mDiasBimestre) * mDiasCredito)
                            Dim SumaBimestre As Double = (mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 multiplies a factor by ValorCredito × 2, divides by the
                            ' period's Dias_Bim and multiplies by the credit days. The factor is
                            ' FactorSubcidio when positive, otherwise UMA_Diario or
                            ' SalarioMinimoDf. Example: 100 × 10 × 2 / 60 × 15 = 500.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim mSalarioMinimoBimestre2 As Object = gPARAMS02.FactorSubcidio

                                mCONCEPTOS01.Total = ((mSalarioMinimoBimestre2 * (mTRABAJADOR.ValorCredito) * 2) / mPERIODO01.Dias_Bim) * mDiasCredito
                                Dim SumaBimestre As Double = CDbl(mSalarioMinimoBimestre2 * mTRABAJADOR.ValorCredito) / 30
                            Else
                                mSalarioMinimoBimestre = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                mCONCEPTOS01.Total = ((mSalarioMinimoBimestre * mTRABAJADOR.ValorCredito * 2) / mPERIODO01.Dias_Bim) * mDiasCredito
                                Dim SumaBimestre As Double = (mSalarioMinimoBimestre * mTRABAJADOR.ValorCredito) / 30
                            End If

                        End If
                    End If


                Else
                    mCONCEPTOS01.Total = 0
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56B takes Cap1 only when captured; otherwise its total is left as is.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS01 As CLS_CONCEPTO


            mCONCEPTOS01 = mCONCEPTOS("56B")
            If mCONCEPTOS01.Capturado Then
                mCONCEPTOS01.Total = mCONCEPTOS01.Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' No Capturado check here: the first nonzero of Cap1, Cap2 or Cap3 becomes the total. When all
    ''' three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("56A")
                If .Cap1 Then
                    .Total = .Cap1
                ElseIf .Cap2 Then
                    .Total = .Cap2
                ElseIf .Cap3 Then
                    .Total = .Cap3
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & Ex.Message)
        End Try
    End Function


End Class
