' Computes the payroll deductions 52 through 59 for one worker and one period. Each method reads
' and writes the Total, Saldo and Cap fields of entries in the concept collection passed in, keyed
' by code, and returns no value of its own. Most methods first check whether the concept was
' Capturado and, if so, take a Cap value as the total. Otherwise they derive the amount from other
' concepts' totals, worker and period data, global parameters and global tables. Some methods read
' totals that other formulas set, such as 52 read by 55 and 42 read by 54, so the order of calls
' matters. Any exception is shown in a message box and leaves the totals as far as they were
' written.
Imports MINETRA.FVP.CORE

Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Captured mode takes the first nonzero of Cap1, Cap2, Cap3 (else 0). Cap1 also overwrites
    ''' DVIG's total. Computed mode sums five parts: a share on salary above three times the base,
    ''' two shares on the full salary, and two shares on a salary capped at a multiple of the base.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mSALARIO_MINIMO As Double
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTRABAJADOR_L As CLS_TRABAJADORc
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            Dim mSBC As Double
            mCONCEPTOS_L = mCONCEPTOS
            mTRABAJADOR_L = mTRABAJADOR
            ' The base is the daily UMA when concept 52 has AplicaUma "SI", otherwise the minimum
            ' wage. It feeds both the three-times excess and the caps below.
            mSALARIO_MINIMO = IIf(mCONCEPTOS_L.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSBC = IIf(mCONCEPTOS_L.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDIAS_MES As Integer
            Dim mDIAS_VIGENTES As Integer
            Dim mSBC_VACA_VIGEN As Double

            Dim mVALOR_VACACIONES As Double
            mDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mDIAS_VIGENTES = mCONCEPTOS_L.Item("DVIG").Total + mCONCEPTOS_L.Item("DPXP").Total
            mCONCEPTO = mCONCEPTOS("52")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' This threshold always uses SalarioMinimoDf, whatever AplicaUma says. For
                ' example, a minimum wage of 100 gives a threshold of 104.52. A worker earning
                ' less ends with total 0, and no rate lookup is done.
                If mTRABAJADOR_L.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS_L.Item("52").Total = 0
                    Exit Function
                End If

                mSBC_VACA_VIGEN = (mCONCEPTOS_L.Item("DVAC").Total * (mCONCEPTOS_L.Item("21").Total) + mCONCEPTOS_L.Item("30").Total) / 365
                mVALOR_VACACIONES = (mCONCEPTOS_L.Item("10").Total + _
                                      mCONCEPTOS_L.Item("19").Total + _
                                      mCONCEPTOS_L.Item("18").Total + _
                                      mCONCEPTOS_L.Item("17").Total + _
                                      mCONCEPTOS_L.Item("45").Total) / mTRABAJADOR_L.DiasTrabajados

                Dim mSue As Double = mTRABAJADOR_L.SueldoIntegrado

                ' Sorting by FECHA descending and taking the first row picks the latest rate row
                ' dated no later than the current moment.
                Dim drr() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                Dim dr As DataRow

                Dim Cpt As Double ' enfermedades  y matern pago en especie
                Dim Pdt As Double '  prestaciones en dinero    
                Dim Crpt As Double ' Cesantía y vejez empleado
                Dim Ivt As Double   ' inv,vida y guarderias trabajador
                Dim Cvt As Double '  Cesantía y vejez trabajador
                ' Cvst and Ivst are Integer, so fractional values read from the table are rounded
                ' when assigned.
                Dim Cvst As Integer ' Cesantía y vejez siut
                Dim Ivst As Integer ' Invalidez y vida cuota siut

                ' With no matching row, all rates stay 0, and every part below comes out 0.
                If drr.Length > 0 Then
                    dr = drr(0)
                    Cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                    Pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                    Crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                    Ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                    Cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                    Cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                    Ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                End If

                Dim mDIAS_PRESTACION As Integer
                ' Assigning the sum of the four day totals to an Integer rounds any fractional
                ' days.
                mDIAS_PRESTACION = mCONCEPTOS_L.Item("DVIG").Total + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total

                Dim mDIAS_DOMINGOS_ As Integer = mCONCEPTOS_L.Item("DAUS").Total
                Dim mINCAPACIDAD As Integer = mCONCEPTOS_L.Item("DINCAP").Total

                Dim mSBC_D As Double

                ' Only the part of the salary above three times the base is charged. For example,
                ' salary 500, base 100, Cpt 0.4 and 15 days give (500-300)*0.004*15 = 12. A salary
                ' below 300 gives a negative value, which is clamped to 0.
                mSBC_D = (mSue - (mSALARIO_MINIMO * 3)) * (Cpt / 100) * (mDIAS_PRESTACION + mDIAS_DOMINGOS_)
                If mSBC_D < 0 Then mSBC_D = 0

                ' Unlike the capped parts below, these two use the full salary and also count the
                ' DAUS days.
                Dim mRetiro_P As Double = (mSue) * (Pdt / 100) * (mDIAS_PRESTACION + mDIAS_DOMINGOS_)
                Dim mCeseVej_P As Double = (mSue) * (Crpt / 100) * (mDIAS_PRESTACION + mDIAS_DOMINGOS_)

                Dim mRESULTADO_CIA As Double
                Dim mRESULTADO_CIAC As Double


                ' The salary is capped at Ivst times the base. For example, Ivst 25 and base 100
                ' cap it at 2500, so a salary of 3000 is charged as 2500 * Ivt% per day. DAUS days
                ' are not included here.
                If mTRABAJADOR_L.SueldoIntegrado >= (Ivst * mSALARIO_MINIMO) Then
                    mRESULTADO_CIA = (mSALARIO_MINIMO * Ivst * (Ivt / 100)) * mDIAS_PRESTACION
                Else
                    mRESULTADO_CIA = (mTRABAJADOR_L.SueldoIntegrado * (Ivt / 100)) * mDIAS_PRESTACION
                End If

                ' Same cap rule as above, using Cvst and Cvt.
                If mTRABAJADOR_L.SueldoIntegrado >= (Cvst * mSALARIO_MINIMO) Then
                    mRESULTADO_CIAC = (mSALARIO_MINIMO * Cvst * (Cvt / 100)) * mDIAS_PRESTACION
                Else
                    mRESULTADO_CIAC = (mTRABAJADOR_L.SueldoIntegrado * (Cvt / 100)) * mDIAS_PRESTACION
                End If


                If mSBC_D < 0 Then mSBC_D = 0

                ' The sum of the five parts becomes the deduction. Entry 52A is reset to 0 every
                ' time this branch runs.
                mCONCEPTOS_L.Item("52").Total = mSBC_D + mRetiro_P + mCeseVej_P + mRESULTADO_CIA + mRESULTADO_CIAC
                mCONCEPTOS_L.Item("52A").Total = 0 'No se grabará este calculo


            End If
        Catch ex As Exception
            ' On any exception, the totals stay as already written and the function returns
            ' Nothing.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 sets both 53 and 45 to that amount. A captured zero Cap1 leaves both
    ''' untouched. Otherwise 53 becomes 45 plus 45A.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("53").Capturado = True Then
                If mCONCEPTOS_L.Item("53").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("53").Total = mCONCEPTOS_L.Item("53").Cap1
                    mCONCEPTOS_L.Item("45").Total = mCONCEPTOS_L.Item("53").Cap1
                End If
            Else
                mCONCEPTOS_L.Item("53").Total = mCONCEPTOS_L.Item("45").Total + mCONCEPTOS_L.Item("45A").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is copied even if it is zero. When not captured, the total is set to 1
    ''' only in a month-closing period and is left as it was otherwise.
    ''' </summary>
    Public Function d_53B_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("53B").Capturado = True Then
                mCONCEPTOS_L.Item("53B").Total = mCONCEPTOS_L.Item("53B").Cap1
            Else
                If mPERIODO.IsMesFin = True Then : mCONCEPTOS_L.Item("53B").Total = 1 : End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 42 into both 54 and 54A, unless a nonzero Cap1 was captured. A captured zero
    ''' Cap1 changes nothing.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("54").Capturado = True Then
                If mCONCEPTOS_L.Item("54").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("54").Total = mCONCEPTOS_L.Item("54").Cap1
                    mCONCEPTOS_L.Item("54A").Total = mCONCEPTOS_L.Item("54").Cap1
                End If

            Else
                mCONCEPTOS_L.Item("54").Total = mCONCEPTOS_L.Item("42").Total
                mCONCEPTOS_L.Item("54A").Total = mCONCEPTOS_L.Item("42").Total
                ' When an annual record for 54 exists, the balance adds the annual accumulation
                ' and the current total, then subtracts half of 54B's annual accumulation.
                ' Division binds before subtraction, so only 54B is halved: annual 1000, current
                ' 100 and 54B 400 give 1100 - 200 = 900.
                If mANUALES("54") IsNot Nothing Then
                    mCONCEPTOS_L.Item("54").Saldo = (mANUALES("54").AcumuladoAnual + mCONCEPTOS_L.Item("54").Total) - mANUALES("54B").AcumuladoAnual / 2
                    mCONCEPTOS_L.Item("54A").Saldo = (mANUALES("54A").AcumuladoAnual + mCONCEPTOS_L.Item("54A").Total) - mANUALES("54B").AcumuladoAnual / 2
                Else
                    ' With no annual record, the balance equals this period's total.
                    mCONCEPTOS_L.Item("54").Saldo = mCONCEPTOS_L.Item("54").Total
                    mCONCEPTOS_L.Item("54A").Saldo = mCONCEPTOS_L.Item("54A").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is taken as is. Otherwise the worker's kardex is loaded and the amount
    ''' is delegated to CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_L As CLS_PERIODO
            Dim mTRABAJADOR_L As CLS_TRABAJADORc
            mTRABAJADOR_L = mTRABAJADOR
            mCONCEPTOS_L = mCONCEPTOS
            mPERIODO_L = mPERIODO
            If mCONCEPTOS_L.Item("55").Capturado = True Then
                mCONCEPTOS_L.Item("55").Total = mCONCEPTOS_L.Item("55").Cap1
            Else

                ' Loaded before the call below, which works from the worker's company, key,
                ' payroll type and period.
                mTRABAJADOR_L.LoadKardexBasico()

                ' Passes the current totals of PERC, 51, 51A, 52, 51B and NOGR as they stand when
                ' this runs. They need to be computed earlier in the run for the result to reflect
                ' this period.
                mCONCEPTOS_L.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR_L.ClaveCompania, _
                                                                                       mTRABAJADOR_L.Clave, _
                                                                                       mPERIODO_L.TipoNomina, _
                                                                                       mPERIODO_L.Clave, _
                                                                                       mCONCEPTOS_L.Item("PERC").Total, _
                                                                                       mCONCEPTOS_L.Item("51").Total, _
                                                                                       mCONCEPTOS_L.Item("51A").Total, _
                                                                                       mCONCEPTOS_L.Item("52").Total, _
                                                                                       0, _
                                                                                       0, _
                                                                                       0, _
                                                                                       0, _
                                                                                       mCONCEPTOS_L.Item("51B").Total, _
                                                                                       0, _
                                                                                       mCONCEPTOS_L.Item("NOGR").Total)


            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is used. Otherwise the deduction is computed only when
    ''' Tipo_mov_infonavit is not 1, and is 0 when it is. The rule depends on TipoCredito: 1 or 4
    ''' use a percentage of salary, 2 a fixed amount, 3 multiples of a base, and any other type a
    ''' prorated fixed amount.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mTRABAJADOR_L As CLS_TRABAJADORc
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_L As CLS_PERIODO
            Dim mDIAS_VIGENTES As Double
            Dim mDIAS As Double = 0
            Dim mDIAS_MES As Double
            Dim mRESULTADO_CREDITO_INFONAVIT As Double
            mTRABAJADOR_L = mTRABAJADOR
            mCONCEPTOS_L = mCONCEPTOS
            mPERIODO_L = mPERIODO

            mDIAS_VIGENTES = mPERIODO_L.Dias
            mDIAS_VIGENTES = 15

            mDIAS_MES = DateTime.DaysInMonth(mPERIODO_L.FechaInicial.Year, mPERIODO_L.FechaInicial.Month)
            mDIAS = 0

            Dim mDV As Integer
            ' Math.Round uses banker's rounding by default, so 14.5 becomes 14 and 15.5 becomes
            ' 16. mDV is that rounded value of DVIG.
            Dim mDV_REDONDEO As Double = Math.Round(mCONCEPTOS_L.Item("DVIG").Total, 0)
            Dim mDV2 As Double = mCONCEPTOS_L.Item("DVIG").Total
            mDV = mDV_REDONDEO

            If mTRABAJADOR_L.FechaIniciaCredito >= mPERIODO_L.FechaInicial And mTRABAJADOR_L.FechaIniciaCredito <= mPERIODO_L.FechaFinal Then
                ' The count is inclusive of both ends. For example, a credit starting on day 10 of
                ' a period ending on day 15 gives 6 days.
                mDIAS = DateDiff(DateInterval.Day, mTRABAJADOR_L.FechaIniciaCredito, mPERIODO_L.FechaFinal) + 1
            End If

            Dim mQUERY As String
            Dim mTIENE_FALTAS As Integer = 0
            Dim mTIENE_INCAP As Integer = 0

            If mCONCEPTOS_L.Item("56").Capturado = True Then
                mCONCEPTOS_L.Item("56").Total = mCONCEPTOS_L.Item("56").Cap1

            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    ' Counts rows of type F, S, P or X for this worker between the period's cut
                    ' dates. Only the number of matching rows is used, not their contents.
                    mQUERY = "(cve146='" + mTRABAJADOR_L.Clave + "') and (fha194>='" & Format(mPERIODO_L.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    mTIENE_FALTAS = gdtFALTAS.Select(mQUERY).Length

                    ' Counts the worker's incapacity rows within the same cut dates.
                    mQUERY = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_L.Clave & "') and (fecha>='" & Format(mPERIODO_L.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    mTIENE_INCAP = gdtINCAPACIDADES.Select(mQUERY).Length

                    Dim mESBAJA As Boolean = False

                    ' Last movement A or R with a date inside the period sets this flag.
                    If (mTRABAJADOR_L.UltimoMovimiento = "A" Or mTRABAJADOR_L.UltimoMovimiento = "R") And (mTRABAJADOR_L.FechaUltimoMov >= mPERIODO_L.FechaInicial And mTRABAJADOR_L.FechaUltimoMov <= mPERIODO_L.FechaFinal) Then
                        mESBAJA = True
                    End If

                    If mTRABAJADOR_L.TipoCredito = 1 Or mTRABAJADOR_L.TipoCredito = 4 Then 'Porcentaje de Salario 
                        ' Credits granted on or before the fixed cutoff date use the rate from the
                        ' discount table. Later credits use ValorCredito directly as the
                        ' percentage.
                        If mTRABAJADOR_L.FechaOtorgamiento <= CDate("30/1/1998") Then

                            Dim mSalminsec As Double = IIf(mCONCEPTOS_L.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The salary is expressed as a multiple of the base. For example, 350
                            ' over a base of 100 is 3.5, which selects the row whose lower bound
                            ' is below 3.5 and whose upper bound is at least 3.5.
                            Dim mVecesSM As Double = mTRABAJADOR_L.SueldoIntegrado / mSalminsec
                            Dim drVeces() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVecesSM & " AND Rango_superior >= " & mVecesSM)
                            Dim mvalorCred As Double = 0
                            If drVeces.Length > 0 Then
                                ' Values 20, 25 and 30 select the matching column of the table
                                ' row. Any other value is used as the percentage itself. If no row
                                ' matched, the rate stays 0 and the total is 0.
                                If mTRABAJADOR_L.ValorCredito = 20 Then
                                    mvalorCred = drVeces(0).Item("20%")
                                ElseIf mTRABAJADOR_L.ValorCredito = 25 Then
                                    mvalorCred = drVeces(0).Item("25%")
                                ElseIf mTRABAJADOR_L.ValorCredito = 30 Then
                                    mvalorCred = drVeces(0).Item("30%")
                                Else
                                    mvalorCred = mTRABAJADOR_L.ValorCredito
                                End If
                            End If

                            ' Rate percent times salary times payable days, where the days are the
                            ' rounded DVIG plus DPEND, DVAC and DPXP. For example, rate 20, salary
                            ' 300 and 15 days give 20*300*15/100 = 900.
                            mCONCEPTOS_L.Item("56").Total = ((mvalorCred * (mTRABAJADOR_L.SueldoIntegrado * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total))) / 100)
                        Else
                            mCONCEPTOS_L.Item("56").Total = ((mTRABAJADOR_L.ValorCredito * (mTRABAJADOR_L.SueldoIntegrado * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total))) / 100)
                        End If

                    ElseIf mTRABAJADOR_L.TipoCredito = 2 Then 'cuota fija
                        ' The daily amount is twice ValorCredito spread over Dias_Bim. For
                        ' example, 1000*2/61 ≈ 32.79 per day, times 15 days ≈ 491.80.
                        If mTRABAJADOR_L.FechaOtorgamiento < mPERIODO_L.FechaInicial Then
                            If mTIENE_FALTAS = 0 And mTIENE_INCAP = 0 And mESBAJA = False Then
                                mRESULTADO_CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim
                                mCONCEPTOS_L.Item("56").Total = mRESULTADO_CREDITO_INFONAVIT * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total)
                            Else
                                mRESULTADO_CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim
                                mCONCEPTOS_L.Item("56").Total = mRESULTADO_CREDITO_INFONAVIT * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total)
                            End If
                        ElseIf mTRABAJADOR_L.FechaIniciaCredito >= mPERIODO_L.FechaInicial And mTRABAJADOR_L.FechaIniciaCredito <= mPERIODO_L.FechaFinal Then
                            'Se resta las faltas e incapacidades que se tengan esos dias para hacer un descuento proporcional si entra a laborar durante el perido
                            mDIAS = DateDiff(DateInterval.Day, mTRABAJADOR_L.FechaIniciaCredito, mPERIODO_L.FechaFinal) + 1
                            mTIENE_FALTAS = 0
                            mTIENE_INCAP = 0
                            mQUERY = "(cve146='" + mTRABAJADOR_L.Clave + "') and (fha194>='" & Format(mTRABAJADOR_L.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            mTIENE_FALTAS = gdtFALTAS.Select(mQUERY).Length

                            mQUERY = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_L.Clave & "') and (fecha>='" & Format(mTRABAJADOR_L.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mTIENE_INCAP = gdtINCAPACIDADES.Select(mQUERY).Length
                            mDIAS = mDIAS - (mTIENE_INCAP + mTIENE_FALTAS)
                            mRESULTADO_CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim
                            mCONCEPTOS_L.Item("56").Total = mRESULTADO_CREDITO_INFONAVIT * mDIAS
                        End If
                    ElseIf mTRABAJADOR_L.TipoCredito = 3 Then 'VSM

                        ' The daily multiplier is FactorSubcidio when it is positive. Otherwise it
                        ' is the base chosen by concept 56's AplicaUma flag.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim MFACTOR_SUBSIDIO As Double = gPARAMS02.FactorSubcidio
                            mRESULTADO_CREDITO_INFONAVIT = MFACTOR_SUBSIDIO * mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim
                            mCONCEPTOS_L.Item("56").Total = mRESULTADO_CREDITO_INFONAVIT * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total)
                        Else
                            Dim mSalario_minimo As Double = IIf(mCONCEPTOS_L.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim MFACTOR_SUBSIDIO As Double = mSalario_minimo

                            mCONCEPTOS_L.Item("56").Total = MFACTOR_SUBSIDIO * mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim * (mDV + mCONCEPTOS_L.Item("DPEND").Total + mCONCEPTOS_L.Item("DVAC").Total + mCONCEPTOS_L.Item("DPXP").Total)
                        End If

                    Else
                        '' Caso de 20 de Febrero de 2002 al 3 de Marzo del 2008 en que se descuenta igual que la Cuota Fija al tener el infonavit dos descuentos distintos
                        If mTRABAJADOR_L.FechaIniciaCredito >= mPERIODO_L.FechaInicial And mTRABAJADOR_L.FechaIniciaCredito <= mPERIODO_L.FechaFinal Then
                            mDIAS = DateDiff(DateInterval.Day, mTRABAJADOR_L.FechaIniciaCredito, mPERIODO_L.FechaFinal) + 1
                            mTIENE_FALTAS = 0
                            mTIENE_INCAP = 0
                            mQUERY = "(cve146='" + mTRABAJADOR_L.Clave + "') and (fha194>='" & Format(mTRABAJADOR_L.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            mTIENE_FALTAS = gdtFALTAS.Select(mQUERY).Length

                            mQUERY = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_L.Clave & "') and (fecha>='" & Format(mTRABAJADOR_L.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_L.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mTIENE_INCAP = gdtINCAPACIDADES.Select(mQUERY).Length
                            mDIAS = mDIAS - (mTIENE_INCAP + mTIENE_FALTAS)
                            mRESULTADO_CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito * 2 / mPERIODO_L.Dias_Bim
                            mCONCEPTOS_L.Item("56").Total = mRESULTADO_CREDITO_INFONAVIT * mDIAS
                        End If

                    End If
                    ' At the end of a bimester, the insurance premium is added on top of any
                    ' positive deduction. A zero deduction gets no premium.
                    If mPERIODO_L.IsBimestreFin AndAlso mCONCEPTOS_L.Item("56").Total > 0 Then
                        mCONCEPTOS_L.Item("56").Total += gPARAMS02.PolizaSeguroInfonavit
                    End If
                Else
                    mCONCEPTOS_L.Item("56").Total = 0

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 whether or not the concept was captured. If all
    ''' three are zero, the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("56A").Cap1 <> 0 Then
                mCONCEPTOS_L.Item("56A").Total = mCONCEPTOS_L.Item("56A").Cap1
            ElseIf mCONCEPTOS_L.Item("56A").Cap2 <> 0 Then
                mCONCEPTOS_L.Item("56A").Total = mCONCEPTOS_L.Item("56A").Cap2
            ElseIf mCONCEPTOS_L.Item("56A").Cap3 <> 0 Then
                mCONCEPTOS_L.Item("56A").Total = mCONCEPTOS_L.Item("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            ' Cap1 wins when it is nonzero or when the concept is captured, so a captured zero
            ' Cap1 sets the total to 0. Otherwise the first nonzero of Cap2 and Cap3 is used, and
            ' with both zero the total is untouched.
            If mCONCEPTOS_L.Item("57").Cap1 <> 0 Or mCONCEPTOS_L.Item("57").Capturado = True Then
                mCONCEPTOS_L.Item("57").Total = mCONCEPTOS_L.Item("57").Cap1
            ElseIf mCONCEPTOS_L.Item("57").Cap2 <> 0 Then
                mCONCEPTOS_L.Item("57").Total = mCONCEPTOS_L.Item("57").Cap2
            ElseIf mCONCEPTOS_L.Item("57").Cap3 <> 0 Then
                mCONCEPTOS_L.Item("57").Total = mCONCEPTOS_L.Item("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the total is Cap1 or 0. When not captured, the fixed monthly amount is
    ''' charged only in a month-closing period to a worker of type SA with a positive 01 total.
    ''' Otherwise the total is left as is.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_L As CLS_PERIODO
            mCONCEPTOS_L = mCONCEPTOS
            mPERIODO_L = mPERIODO
            If mCONCEPTOS_L.Item("58").Capturado = True Then
                If mCONCEPTOS_L.Item("58").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("58").Total = mCONCEPTOS_L.Item("58").Cap1
                    Exit Function
                Else
                    mCONCEPTOS_L.Item("58").Total = 0
                    Exit Function
                End If
            Else
                If mPERIODO_L.IsMesFin = True AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "SA" And mCONCEPTOS_L.Item("01").Total > 0) Then
                    mCONCEPTOS_L.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Exit Function
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("58A").Capturado = True Then
                If mCONCEPTOS_L.Item("58A").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("58A").Total = mCONCEPTOS_L.Item("58A").Cap1
                Else
                    mCONCEPTOS_L.Item("58A").Total = 0
                End If
            Else
                ' Charges the enrollment fee once. The worker must be of type SA, have no annual
                ' PERC yet, have a hire date after the period's cut start, and have last movement
                ' A. Otherwise the total is not changed.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mANUALES.Item("PERC").AcumuladoAnual = 0 And mTRABAJADOR.FechaIngreso > mPERIODO.FechaCorteInicial And mTRABAJADOR.UltimoMovimiento = "A" Then
                    mCONCEPTOS_L.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the total is Cap1 or 0. When not captured, a type SA worker with a positive
    ''' 01 total gets the fixed 2.5, and others keep their current total.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_L = mCONCEPTOS
            If mCONCEPTOS_L.Item("58B").Capturado = True Then
                If mCONCEPTOS_L.Item("58B").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("58B").Total = mCONCEPTOS_L.Item("58B").Cap1
                Else
                    mCONCEPTOS_L.Item("58B").Total = 0
                End If
            Else
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mCONCEPTOS_L.Item("01").Total > 0 Then
                    mCONCEPTOS_L.Item("58B").Total = 2.5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the total is Cap1 or 0. When not captured, 20% of the daily base is charged
    ''' per eligible day.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_L As CLS_COLLECTION_CONCEPTOS
            Dim mDIAS_COMEDOR As Integer
            Dim mSALARIO_MINIMO As Double
            mCONCEPTOS_L = mCONCEPTOS
            mSALARIO_MINIMO = IIf(mCONCEPTOS_L.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS_L.Item("59").Capturado = True Then
                If mCONCEPTOS_L.Item("59").Cap1 <> 0 Then
                    mCONCEPTOS_L.Item("59").Total = mCONCEPTOS_L.Item("59").Cap1
                Else
                    mCONCEPTOS_L.Item("59").Total = 0
                End If
            Else
                ' DVIG, DVAC and DPEND are summed without DPXP. Being Integer, fractional totals
                ' are rounded.
                mDIAS_COMEDOR = mCONCEPTOS_L.Item("DVIG").Total + _
                                    mCONCEPTOS_L.Item("DVAC").Total + _
                                    mCONCEPTOS_L.Item("DPEND").Total
                ' Example: base 100 and 15 days give 100*0.2*15 = 300.
                mCONCEPTOS_L.Item("59").Total = (mSALARIO_MINIMO * 0.2) * mDIAS_COMEDOR
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

End Class
