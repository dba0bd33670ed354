' Calculates payroll concepts for one worker by reading and overwriting entries of a concept
' collection keyed by code strings such as "45", "PGR1" or "IMP1", with global parameters taken
' from gPARAMS02. Captured entries (Capturado, Cap1 to Cap3) override or replace the computed
' amounts. p_45, p_50 and p_56B add into the PSGR and PGR1 running totals that the d_51 ISPT
' methods read as their taxable base, so those methods only see contributions made before they
' run. Each method catches its own exceptions and shows them in a MessageBox, so a failure leaves
' the collection partly updated and processing goes on.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.data.SqlClient
Imports VB = Microsoft.VisualBasic

Imports MinetraLogic

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO_CV
Implements I_FORMULARIO






    ''' <summary>
    ''' Splits voucher concept 45 into an exempt part, capped by the remaining monthly exempt
    ''' allowance, and a taxable part that is added to PSGR. The exempt portion is mirrored into 49
    ''' and EX49. The EX49 monthly accumulation in mANUALES is what reduces the allowance on later
    ''' runs. mSALDOS and mTIEMPoEXTRA are accepted but not read.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch can put the worker key in its message.
        Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
        Try

            Dim EsPeriodoMensual As Boolean
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objAnualesMan As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim UMAAplicacion, UMAExentoLEY As Double
            Dim SalarioMensualUMA, SalarioMensualUMAExento, SaldoAcumuladoVales As Double
            Dim CuotaVales As Double
            Dim CapturaVales As Double
            Dim ImporteVales As Double

            ' Daily reference for the taxable cap is UMA_Diario when concept 45 has AplicaUma
            ' "SI", otherwise SalarioMinimoDf. IIf evaluates both arguments, so both parameters
            ' are read either way.
            UMAAplicacion = IIf(objConceptos.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exempt limit uses its own switch, Exento_UMA. The cap and the exempt allowance
            ' can therefore rest on different daily references.
            UMAExentoLEY = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Both daily references become monthly amounts by multiplying by 30.
            SalarioMensualUMA = UMAAplicacion * 30
            SalarioMensualUMAExento = UMAExentoLEY * 30

            ' Remaining exempt room is the monthly exempt amount minus what EX49 has already
            ' accumulated. Example: a reference of 100 gives 3000, and with 2500 accumulated the
            ' balance is 500. A negative result is floored to 0 on the next line, so once the
            ' allowance is used up everything becomes taxable.
            SaldoAcumuladoVales = SalarioMensualUMAExento - objAnualesMan.Item("EX49").AcumuladoMensual
            SaldoAcumuladoVales = IIf(SaldoAcumuladoVales <= 0, 0, SaldoAcumuladoVales)

            ' Each branch sets ImporteVales and CapturaVales. The Total, Exento and PSGR writes
            ' after the If run for both captured and calculated vouchers.
            If objConceptos.Item("45").Capturado Then

                ' In the captured case the first capture field is the full voucher amount, with no
                ' 30 multiplication and no period proration.
                ImporteVales = objConceptos.Item("45").Cap1
                ' The exempt part is the smaller of the amount and the remaining balance. With a
                ' balance of 500 and Cap1 800, CapturaVales is 500 and 300 ends up taxable.
                If ImporteVales > SaldoAcumuladoVales Then
                    CapturaVales = SaldoAcumuladoVales
                Else
                    CapturaVales = ImporteVales
                End If

            Else

                ' True only when the period category begins with "S". For any other category with
                ' no capture, ImporteVales stays 0 and the writes below are skipped, so concepts
                ' 45, 49 and EX49 keep their earlier values.
                EsPeriodoMensual = Mid(objPeriodo.Categoria, 1, 1) = "S"


                If EsPeriodoMensual = True Then

                    ' Uses ValesDespensaSc when the worker's CategoriaFactor is "S", otherwise
                    ' ValesDespensaCc, then scales it by 7/30. Example: 3000 gives 700.
                    ImporteVales = IIf(objTrabajador.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc,
                                                                                gPARAMS02.ValesDespensaCc) / 30 * 7
                    ' The calculated amount may not exceed the monthly taxable reference. The
                    ' captured path above has no such cap.
                    If ImporteVales > SalarioMensualUMA Then
                        ImporteVales = SalarioMensualUMA
                    End If

                    ' Same minimum rule as the captured path: the exempt portion is limited by the
                    ' remaining allowance.
                    If ImporteVales > SaldoAcumuladoVales Then
                        CapturaVales = SaldoAcumuladoVales
                    Else
                        CapturaVales = ImporteVales
                    End If

                End If

            End If

                ' Nothing is written when the amount is zero or negative, so earlier values of
                ' these concepts survive.
                If ImporteVales > 0 Then

                    'Calculo Total Exento y Gravado
                    objConceptos.Item("45").Total = ImporteVales
                    objConceptos.Item("45").Exento = CapturaVales

                    objConceptos.Item("49").Total = CapturaVales
                    objConceptos.Item("EX49").Total = CapturaVales

                    ' Only the taxable remainder (Total minus Exento) goes into PSGR. Because PSGR
                    ' is accumulated with +=, running this method twice in one calculation adds it
                    ' twice.
                    objConceptos.Item("PSGR").Total += objConceptos.Item("45").Total - objConceptos.Item("45").Exento
                End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + objTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes voucher complement 45A prorated by worked days, with formulas that differ by
    ''' company key, ClaveSucursal key and CategoriaFactor. The result is entirely taxable because
    ''' Exento is forced to 0 and Gravado equals Total. Unlike concept 45, nothing is added to PGR1
    ''' or PSGR here.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim objAnualesMan As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim objPeriodo As CLS_PERIODO = mPERIODO


            ' Reset first, so a worker whose company and factor match none of the branches below
            ' ends with a 45A total of 0 rather than a leftover value.
            objConceptos.Item("45A").Total = 0

            objTrabajador.LoadKardexBasico()

            ' Number of calendar days in the month that contains the period's start date. It is
            ' the divisor used for factors other than "C".
            Dim DiasPeriodoMensual As Double = DateTime.DaysInMonth(VB.DateAndTime.Year(objPeriodo.FechaInicial), VB.DateAndTime.Month(objPeriodo.FechaInicial))

            'DIAS
            Dim Dias, DiasAcum, ImporteUFT, ImporteUFTLey As Double

            ' Worked days for this run are the DVIG, DVAC, SEPD and DPEND totals, minus DAUS, plus
            ' DIASO. Every 45A formula below multiplies by this count.
            Dias = objConceptos.Item("DVIG").Total + objConceptos.Item("DVAC").Total + objConceptos.Item("SEPD").Total + objConceptos.Item("DPEND").Total
            Dias -= objConceptos.Item("DAUS").Total
            Dias += objConceptos.Item("DIASO").Total


            DiasAcum = objAnualesMan.Item("DVIG").AcumuladoMensual + objAnualesMan.Item("DVAC").AcumuladoMensual + objAnualesMan.Item("SEPD").AcumuladoMensual + objAnualesMan.Item("DPEND").AcumuladoMensual
            DiasAcum -= objAnualesMan.Item("DAUS").AcumuladoMensual
            DiasAcum += objAnualesMan.Item("DIASO").AcumuladoMensual

            ImporteUFT = IIf(objConceptos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias
            ImporteUFTLey = ImporteUFT

            ' In the captured case, Cap1 is treated as a whole-month amount and prorated to the
            ' worked days. The company checks are separate If blocks, not ElseIf, so any matching
            ' block sets the total.
            If objConceptos.Item("45A").Capturado Then

                'Sig. 30 Mayo 
                If (objTrabajador.ClaveCompania.Trim = "001") Or (objTrabajador.ClaveCompania.Trim = "004") Then


                    ' Factor "C" divides by a fixed 30, while other factors divide by the month's
                    ' real day count. Example: Cap1 600 with 15 days gives 300 under "C", and
                    ' about 290.32 in a 31-day month otherwise.
                    If objTrabajador.CategoriaFactor.Trim = "C" Then ' Si se aplica proporcional a dias lab, Q/30; * Dias lab
                        objConceptos.Item("45A").Total = (objConceptos.Item("45A").Cap1 / 30) * Dias
                    Else
                        objConceptos.Item("45A").Total = objConceptos.Item("45A").Cap1 / DiasPeriodoMensual * Dias
                    End If

                End If

                ' Company "005" only qualifies with ClaveSucursal "005" here and "012" in the next
                ' block. Other ClaveSucursal values of that company keep the 0 set at the start.
                If (objTrabajador.ClaveCompania.Trim = "005") And (objTrabajador.ClaveSucursal.Trim = "005") Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then ' Si se aplica proporcional a dias lab, Q/30; * Dias lab
                        objConceptos.Item("45A").Total = (objConceptos.Item("45A").Cap1 / 30) * Dias
                    Else
                        objConceptos.Item("45A").Total = objConceptos.Item("45A").Cap1 / DiasPeriodoMensual * Dias
                    End If
                End If

                If (objTrabajador.ClaveCompania.Trim = "005") And (objTrabajador.ClaveSucursal.Trim = "012") Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then ' Si se aplica proporcional a dias lab, Q/30; * Dias lab
                        objConceptos.Item("45A").Total = (objConceptos.Item("45A").Cap1 / 30) * Dias
                    Else
                        objConceptos.Item("45A").Total = objConceptos.Item("45A").Cap1 / DiasPeriodoMensual * Dias
                    End If
                End If

                ' Companies "002" and "003" use the same two proration formulas.
                If (objTrabajador.ClaveCompania.Trim = "002") Or (objTrabajador.ClaveCompania.Trim = "003") Then 'Clinica
                    If objTrabajador.CategoriaFactor.Trim = "C" Then ' Si se aplica proporcional a dias lab, Q/30; * Dias lab
                        objConceptos.Item("45A").Total = (objConceptos.Item("45A").Cap1 / 30) * Dias
                    Else
                        objConceptos.Item("45A").Total = objConceptos.Item("45A").Cap1 / DiasPeriodoMensual * Dias
                    End If
                End If


                ' For company "006" only factor "S" is prorated from the capture. A captured 45A
                ' for a "C" worker of this company stays at 0.
                If (objTrabajador.ClaveCompania.Trim = "006") Then 'Administrativa
                    If objTrabajador.CategoriaFactor.Trim = "S" Then ' Si NO prpoporcional a dias lab, Q * Dias lab
                        objConceptos.Item("45A").Total = objConceptos.Item("45A").Cap1 / DiasPeriodoMensual * Dias
                    End If
                End If

            Else
                ' Without a capture, only company "006" with factor "C" gets a computed amount.
                ' Every other worker keeps 0.
                If (objTrabajador.ClaveCompania.Trim = "006") AndAlso (objTrabajador.CategoriaFactor.Trim = "C") Then 'Administrativa

                    ImporteUFTLey = IIf(objConceptos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias

                    ' The amount is 0.1 times SueldoDiario per worked day, capped at the daily
                    ' reference times the worked days. Example: SueldoDiario 1500 and 10 days give
                    ' 1500; with a daily reference of 100 the cap is 1000, so Total becomes 1000.
                    objConceptos.Item("45A").Total = objTrabajador.SueldoDiario * 0.1 * Dias

                    If objConceptos.Item("45A").Total > ImporteUFTLey Then
                        objConceptos.Item("45A").Total = ImporteUFTLey
                    End If

                End If
            End If

            'Exento

            objConceptos.Item("45A").Exento = 0
            ' Gravado is derived after Exento is zeroed, so the full total is taxable.
            objConceptos.Item("45A").Gravado = objConceptos.Item("45A").Total - objConceptos.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes incapacity subsidy 46, but only when gPARAMS02.Subsidio_Incap is non-zero;
    ''' otherwise the concept is not touched at all.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then

                ' The first non-zero capture decides the formula. Cap1 is days paid at 0.4 times
                ' SueldoDiario, Cap2 is days at the full SueldoDiario, and Cap3 is a fixed amount.
                ' Example: SueldoDiario 500 with Cap1 3 gives 600. With all captures zero, Total
                ' keeps its previous value.
                If objConceptos.Item("46").Cap1 <> 0 Then
                    objConceptos.Item("46").Total = objTrabajador.SueldoDiario * 0.4 * objConceptos.Item("46").Cap1
                ElseIf objConceptos.Item("46").Cap2 <> 0 Then
                    objConceptos.Item("46").Total = objTrabajador.SueldoDiario * objConceptos.Item("46").Cap2
                ElseIf objConceptos.Item("46").Cap3 <> 0 Then
                    objConceptos.Item("46").Total = objConceptos.Item("46").Cap3
                End If

                ' Subsidio_Incap 1 makes the whole amount taxable and 2 makes it all exempt. Any
                ' other non-zero value sets Total but leaves Exento and Gravado untouched.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    objConceptos.Item("46").Exento = 0
                    objConceptos.Item("46").Gravado = objConceptos.Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    objConceptos.Item("46").Exento = objConceptos.Item("46").Total
                    objConceptos.Item("46").Gravado = 0
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Carries a captured net-salary adjustment into concept 50 and adds it to the PGR1 base that
    ''' the ISPT methods read.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' The first non-zero capture field wins. If all three are zero, Total keeps whatever
            ' value it already had, and that value is still added to PGR1 below.
            If objConceptos.Item("50").Cap1 <> 0 Then
                objConceptos.Item("50").Total = objConceptos.Item("50").Cap1
            ElseIf objConceptos.Item("50").Cap2 <> 0 Then
                objConceptos.Item("50").Total = objConceptos.Item("50").Cap2
            ElseIf objConceptos.Item("50").Cap3 <> 0 Then
                objConceptos.Item("50").Total = objConceptos.Item("50").Cap3
            End If
            ' PGR1 accumulates with +=, so each call adds the total again. This has to happen
            ' before the d_51 methods read PGR1.
            objConceptos.Item("PGR1").Total += objConceptos.Item("50").Total

            ' Fully taxable: Exento is 0 and Gravado equals Total.
            objConceptos.Item("50").Exento = 0
            objConceptos.Item("50").Gravado = objConceptos.Item("50").Total - objConceptos.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-to-total pattern as concept 50 to 56B: first non-zero capture,
    ''' added to PGR1, fully taxable. The period, annual, balance and overtime arguments are not
    ''' read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If objConceptos.Item("56B").Cap1 <> 0 Then
                objConceptos.Item("56B").Total = objConceptos.Item("56B").Cap1
            ElseIf objConceptos.Item("56B").Cap2 <> 0 Then
                objConceptos.Item("56B").Total = objConceptos.Item("56B").Cap2
            ElseIf objConceptos.Item("56B").Cap3 <> 0 Then
                objConceptos.Item("56B").Total = objConceptos.Item("56B").Cap3
            End If

            ' Added to PGR1 even when no capture is set, in which case the previous Total is what
            ' gets added.
            objConceptos.Item("PGR1").Total += objConceptos.Item("56B").Total
            objConceptos.Item("56B").Exento = 0
            objConceptos.Item("56B").Gravado = objConceptos.Item("56B").Total - objConceptos.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into the 890Z total only when the concept is marked as captured. Otherwise the
    ''' total is left unchanged, and Exento and Gravado are never set here.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If objConceptos.Item("890Z").Capturado = True Then
                objConceptos.Item("890Z").Total = objConceptos.Item("890Z").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only rule as p_890Z_AJUSTE_, here to deduction concept 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If objConceptos.Item("590Z").Capturado = True Then
                objConceptos.Item("590Z").Total = objConceptos.Item("590Z").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 51B as the extra tax caused by concepts 08A, 31 and 31A when their
    ''' Reglamento is 86. For each one, a monthly slice of the amount is added to the monthly
    ''' salary, and the tax on that sum is compared with the tax on the salary alone. The resulting
    ''' marginal rate is then applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' As New gives each variable its own CLS_IMPUESTOS instance. obj113_NOSUBS holds the
        ' baseline tax, and obj113_SUBS_PTU is recomputed for each concept.
        Dim obj113_NOSUBS, obj113_SUBS, obj113_SUBS_PTU As New CLS_IMPUESTOS
        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            Dim DiasMesFin As Double = DateTime.DaysInMonth(VB.DateAndTime.Year(objPeriodo.FechaInicial), VB.DateAndTime.Month(objPeriodo.FechaInicial))

            Dim SueldoMensual, PTU, PTUMes, PTUNetoAdicional, PTUNetoMes As Double
            Dim Imp86, ImpReal86_31, ImpReal86_31A, ImpReal86_08A As Double

            ' Monthly salary is SueldoDiario times 30. The baseline ISPT on it is computed once
            ' and subtracted for every concept below.
            SueldoMensual = objTrabajador.SueldoDiario * 30
            ImpReal86_31 = 0
            ImpReal86_08A = 0

            obj113_NOSUBS.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            ' A captured 51B replaces the whole computation with Cap1.
            If objConceptos.Item("51B").Capturado Then

                objConceptos.Item("51B").Total = objConceptos.Item("51B").Cap1
            Else
                If objConceptos.Item("08A").Reglamento = 86 Then

                    ' 08A uses its full total. Concept 31 subtracts its exempt part EX31, and 31A
                    ' uses its full total.
                    PTU = objConceptos.Item("08A").Total

                    ' The monthly slice is amount / 365 * 30.4. Example: PTU 3650 gives a slice of
                    ' 304. If the tax on salary plus 304 exceeds the baseline by 30.4, the rate is
                    ' 0.1 and the tax for 08A is 365.
                    PTUMes = PTU / 365 * 30.4
                    PTUNetoMes = SueldoMensual + PTUMes

                    ' The same object is recalculated for each concept, so its ISPT must be read
                    ' right after each call, as the next line does.
                    obj113_SUBS_PTU.CalculoReglamento113SinSubsEmp_(PTUNetoMes)
                    PTUNetoAdicional = obj113_SUBS_PTU.ISPT - obj113_NOSUBS.ISPT

                    ' A zero slice yields no tax instead of a division by zero.
                    If PTUMes <> 0 Then
                        Imp86 = PTUNetoAdicional / PTUMes
                        ImpReal86_08A = PTU * Imp86
                    Else
                        ImpReal86_08A = 0
                    End If


                Else
                    ImpReal86_08A = 0
                End If


                If objConceptos.Item("31").Reglamento = 86 Then

                    PTU = objConceptos.Item("31").Total - objConceptos.Item("EX31").Total


                    PTUMes = PTU / 365 * 30.4
                    PTUNetoMes = SueldoMensual + PTUMes

                    obj113_SUBS_PTU.CalculoReglamento113SinSubsEmp_(PTUNetoMes)
                    PTUNetoAdicional = obj113_SUBS_PTU.ISPT - obj113_NOSUBS.ISPT

                    If PTUMes <> 0 Then
                        Imp86 = PTUNetoAdicional / PTUMes
                        ' Concepts 31 and 31A add into one shared accumulator, while 08A has its
                        ' own. The two are summed at the end.
                        ImpReal86_31 += PTU * Imp86
                    Else
                        ImpReal86_31 += 0
                    End If

                Else
                    ImpReal86_31 += 0
                End If

                If objConceptos.Item("31A").Reglamento = 86 Then

                    PTU = objConceptos.Item("31A").Total

                    PTUMes = PTU / 365 * 30.4
                    PTUNetoMes = SueldoMensual + PTUMes

                    obj113_SUBS_PTU.CalculoReglamento113SinSubsEmp_(PTUNetoMes)
                    PTUNetoAdicional = obj113_SUBS_PTU.ISPT - obj113_NOSUBS.ISPT

                    If PTUMes <> 0 Then
                        Imp86 = PTUNetoAdicional / PTUMes
                        ImpReal86_31 += PTU * Imp86
                    Else
                        ImpReal86_31 += 0
                    End If
                Else
                    ImpReal86_31 += 0
                End If

                ' The three contributions are summed and floored at 0, so a lower combined tax
                ' never produces a negative deduction.
                objConceptos.Item("51B").Total = ImpReal86_31 + ImpReal86_08A

                If objConceptos.Item("51B").Total < 0 Then
                    objConceptos.Item("51B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overridable entry point that hands the whole calculation to CalculaISRNominaSegunTabla with
    ''' the same worker, period and concept collection, showing any exception in a MessageBox.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Computes the tax IMP1 and credit CRED from the PGR1 plus PSGR base, then puts a positive
    ''' difference into 51 or a negative one into 51A. In the IsMesFin period it works on the
    ''' monthly accumulation and subtracts what earlier runs already booked. Otherwise it projects
    ''' the base to DiasProyecta days and prorates the results back to the worked days. Captures on
    ''' PGR1, IMP1, CRED, 51 and 51A override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim objAnualesMan As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim obj113 As CLS_TABLAS_IMPUESTOS

            Dim ISPT, LimiteInferior, CuotaFija, Excedente, Credito, Neto, Subsidio, BaseGrv, DiasProyectaInt As Double
            Dim Dias, DiasAcum As Double

            ' Projection length taken from gPARAMS02. It is used both to scale the base up and to
            ' prorate tax and credit back down.
            DiasProyectaInt = gPARAMS02.DiasProyecta

            ' Worked days here are DVIG, SEPD, DPEND, DVAC and DIASC minus DAUS. This differs from
            ' the 45A count, which adds DIASO instead of DIASC.
            Dias = objConceptos.Item("DVIG").Total + objConceptos.Item("SEPD").Total + objConceptos.Item("DPEND").Total + objConceptos.Item("DVAC").Total + objConceptos.Item("DIASC").Total
            Dias -= objConceptos.Item("DAUS").Total

            ' Same day count, taken from the monthly accumulations of earlier runs.
            DiasAcum = objAnualesMan.Item("DVIG").AcumuladoMensual + objAnualesMan.Item("SEPD").AcumuladoMensual + objAnualesMan.Item("DPEND").AcumuladoMensual + objAnualesMan.Item("DVAC").AcumuladoMensual + objAnualesMan.Item("DIASC").AcumuladoMensual
            DiasAcum -= objAnualesMan.Item("DAUS").AcumuladoMensual

            'ZALBENO 30 mayo 2017 (Proyectados)
            If objConceptos.Item("PGR1").Total + objConceptos.Item("PSGR").Total > 0 Then

                ' When IsMesFin is set, the base is accumulated plus current PGR1 and PSGR.
                ' Otherwise the base is their average per day over Dias plus DiasAcum, projected
                ' to DiasProyecta days. Example: 6000 accumulated plus 3000 now, over 15 + 15 days
                ' with DiasProyecta 30, gives 9000. If Dias is not positive, the base is 0.
                If objPeriodo.IsMesFin Then
                    BaseGrv = IIf(Dias > 0,
                          objAnualesMan.Item("PGR1").AcumuladoMensual + objConceptos.Item("PGR1").Total + objAnualesMan.Item("PSGR").AcumuladoMensual + objConceptos.Item("PSGR").Total, 0)
                Else
                    BaseGrv = IIf(Dias > 0,
                          (objAnualesMan.Item("PGR1").AcumuladoMensual + objConceptos.Item("PGR1").Total + objAnualesMan.Item("PSGR").AcumuladoMensual + objConceptos.Item("PSGR").Total) / (Dias + DiasAcum) * DiasProyectaInt, 0)
                End If


                ' A non-zero PGR1 capture replaces both the PGR1 total and the base, dropping PSGR
                ' and the projection. The first non-zero capture field wins.
                If objConceptos.Item("PGR1").Cap1 <> 0 Then
                    objConceptos.Item("PGR1").Total = objConceptos.Item("PGR1").Cap1
                    BaseGrv = objConceptos.Item("PGR1").Total
                ElseIf objConceptos.Item("PGR1").Cap2 <> 0 Then
                    objConceptos.Item("PGR1").Total = objConceptos.Item("PGR1").Cap2
                    BaseGrv = objConceptos.Item("PGR1").Total
                ElseIf objConceptos.Item("PGR1").Cap3 <> 0 Then
                    objConceptos.Item("PGR1").Total = objConceptos.Item("PGR1").Cap3
                    BaseGrv = objConceptos.Item("PGR1").Total
                End If

                ' The 113 row found for the base supplies the tax bracket, and the 115 row
                ' supplies the credit.
                obj113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrv)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGrv)
                Dim obj115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGrv)

                LimiteInferior = obj113.LimiteInferior
                CuotaFija = obj113.CuotaFija
                Excedente = obj113.Excedente / 100
                ' Bracket formula: (base minus lower limit) times the excess rate, plus the fixed
                ' fee. Excedente is stored as a percentage. Example: base 9000, limit 8000, rate
                ' 20 and fee 500 give 700.
                ISPT = (BaseGrv - LimiteInferior) * Excedente + CuotaFija

                ' When IsMesFin is set, tax already booked in earlier runs is subtracted.
                ' Otherwise the projected tax is prorated to worked days, for example 700 / 30 *
                ' 15 = 350.
                If objPeriodo.IsMesFin Then
                    ISPT -= objAnualesMan.Item("IMP1").AcumuladoMensual
                Else
                    ISPT = ISPT / DiasProyectaInt * Dias  'Proyectado

                End If

                objConceptos.Item("IMP1").Total = ISPT

                ' A captured IMP1 is applied after the calculation, so the credit below still
                ' comes from the computed table rows.
                If objConceptos.Item("IMP1").Capturado = True Then
                    objConceptos.Item("IMP1").Total = objConceptos.Item("IMP1").Cap1
                End If

                objConceptos.Item("SUBS").Total = 0

                Credito = obj115.CuotaFija

                ' When IsMesFin is set, the credit minus credit already booked is divided by
                ' objPeriodo.Dias and multiplied by the worked days. Otherwise it is prorated the
                ' same way as the tax.
                If objPeriodo.IsMesFin Then
                    Credito -= objAnualesMan.Item("CRED").AcumuladoMensual
                    Credito /= objPeriodo.Dias
                    Credito *= Dias
                Else
                    Credito = Credito / DiasProyectaInt * Dias ' Proyectado
                End If

                objConceptos.Item("CRED").Total = Credito

                If objConceptos.Item("CRED").Capturado = True Then
                    objConceptos.Item("CRED").Total = objConceptos.Item("CRED").Cap1
                End If

            Else
                ' With no taxable income in this run, tax, subsidy and credit are all cleared.
                objConceptos.Item("IMP1").Total = 0
                objConceptos.Item("SUBS").Total = 0
                objConceptos.Item("CRED").Total = 0
            End If

            'subsidio se eliminó 31 julio 2016
            Neto = objConceptos.Item("IMP1").Total - objConceptos.Item("CRED").Total
            ' A positive net goes to 51, and a negative one goes to 51A as a negative number. A
            ' net of exactly 0 writes neither, so both keep their earlier values.
            If Neto > 0 Then
                objConceptos.Item("51").Total = Neto
                objConceptos.Item("51A").Total = 0
            ElseIf Neto < 0 Then
                objConceptos.Item("51").Total = 0
                objConceptos.Item("51A").Total = Neto
            End If

            ' This final adjustment runs only when IsMesFin is set and PERC is positive.
            If objPeriodo.IsMesFin = True And objConceptos.Item("PERC").Total > 0 Then

                'ISR
                Dim DiasMesFin As Integer = DateTime.DaysInMonth(VB.DateAndTime.Year(objPeriodo.FechaInicial), VB.DateAndTime.Month(objPeriodo.FechaInicial))
                ' Days for the credit are current plus accumulated DVIG, SEPD, DPEND and DVAC,
                ' minus DAUS and minus the absolute value of DINCAP, so a negative DINCAP still
                ' lowers the count.
                Dim Dias_TPER As Double = 0

                Dias_TPER += objConceptos.Item("DVIG").Total + objConceptos.Item("SEPD").Total + objConceptos.Item("DPEND").Total + objConceptos.Item("DVAC").Total
                Dias_TPER -= objConceptos.Item("DAUS").Total + (IIf(objConceptos.Item("DINCAP").Total < 0, objConceptos.Item("DINCAP").Total * -1, objConceptos.Item("DINCAP").Total))
                Dias_TPER += objAnualesMan.Item("DVIG").AcumuladoMensual + objAnualesMan.Item("SEPD").AcumuladoMensual + objAnualesMan.Item("DPEND").AcumuladoMensual + objAnualesMan.Item("DVAC").AcumuladoMensual
                Dias_TPER -= objAnualesMan.Item("DAUS").AcumuladoMensual + (IIf(objAnualesMan.Item("DINCAP").AcumuladoMensual < 0, objAnualesMan.Item("DINCAP").AcumuladoMensual * -1, objAnualesMan.Item("DINCAP").AcumuladoMensual))

                'Ya no hay subsidio; si hay ISR a favor se aplican los creditos al salario
                If (objTrabajador.Aplica_Dev_ISR = True) And (objConceptos.Item("IMP1").Total < 0) Then

                    ' With Aplica_Dev_ISR set and a negative tax, the negative IMP1 is moved into
                    ' concept 800 as a positive amount and 51 is cleared. 51A becomes minus the
                    ' credit prorated by Dias_TPER over the days of the month. Example: CRED 310,
                    ' a 31-day month and 20 days give 51A of -200.
                    objConceptos.Item("800").Total = objConceptos.Item("IMP1").Total * -1

                    objConceptos.Item("51").Total = 0

                    objConceptos.Item("51A").Total = (objConceptos.Item("CRED").Total / DiasMesFin) * Dias_TPER * -1

                    If objConceptos.Item("PERC").Total <= 0 Then
                        objConceptos.Item("IMP1").Total = 0
                        objConceptos.Item("CRED").Total = 0
                        objConceptos.Item("800").Total = 0
                    End If

                ElseIf (objTrabajador.Aplica_Dev_ISR = False) And (objConceptos.Item("IMP1").Total < 0) Then
                    ' Without Aplica_Dev_ISR, a negative tax clears tax, credit, 51 and 51A.
                    objConceptos.Item("IMP1").Total = 0
                    objConceptos.Item("CRED").Total = 0
                    objConceptos.Item("51").Total = 0
                    objConceptos.Item("51A").Total = 0
                End If

            End If

            ' Captured 51 and 51A are applied last, and each one zeroes the other. Since 51A is
            ' checked second, it wins when both are captured.
            If objConceptos.Item("51").Capturado = True Then
                objConceptos.Item("51").Total = objConceptos.Item("51").Cap1
                objConceptos.Item("51A").Total = 0
            End If
            If objConceptos.Item("51A").Capturado = True Then
                objConceptos.Item("51").Total = 0
                objConceptos.Item("51A").Total = objConceptos.Item("51A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + objTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projection variant that spreads the remaining monthly tax and credit evenly over this run
    ''' and the runs still left in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim objTrabajador As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim objConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim objAnualesMan As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior, CuotaFija, Excedente, Credito, Neto, Subsidio, BaseGrv As Double
            ' Counts this run and the ones after it. With SecuenciasMes 4 and SecuenciaActual 2
            ' the count is 3, and it never drops below 1, so the divisions below stay defined.
            Dim mSecAct As Integer = objPeriodo.SecuenciasMes - objPeriodo.SecuenciaActual + 1
            If mSecAct <= 0 Then
                mSecAct = 1
            End If



            ' A captured PGR1 is used as the monthly base as is. Otherwise this run's PGR1 is
            ' assumed to repeat for each remaining run and is added to what earlier runs
            ' accumulated. Example: 2000 now, 3 runs left and 4000 accumulated give 10000. PSGR is
            ' not part of this base.
            If objConceptos.Item("PGR1").Capturado Then
                objConceptos.Item("PGR1").Total = objConceptos.Item("PGR1").Cap1
                BaseGrv = objConceptos.Item("PGR1").Total
            Else
                BaseGrv = objConceptos.Item("PGR1").Total * mSecAct + objAnualesMan.Item("PGR1").AcumuladoMensual
            End If

            ' Tax is computed only when this run's PGR1 is positive. Otherwise IMP1, CRED and SUBS
            ' are cleared.
            If objConceptos.Item("PGR1").Total > 0 Then
                Dim obj113_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrv)
                Dim obj114_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGrv)
                Dim obj115_ = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGrv)


                If objConceptos.Item("IMP1").Capturado Then
                    objConceptos.Item("IMP1").Total = objConceptos.Item("IMP1").Cap1
                Else
                    LimiteInferior = obj113_.LimiteInferior
                    CuotaFija = obj113_.CuotaFija
                    Excedente = obj113_.Excedente / 100
                    Dim ISPT As Double = (BaseGrv - LimiteInferior) * Excedente + CuotaFija

                    ' This is the monthly tax minus tax already booked, before it is split over
                    ' the remaining runs.
                    objConceptos.Item("IMP1").Total = ISPT - objAnualesMan.Item("IMP1").AcumuladoMensual
                End If

                If objConceptos.Item("CRED").Capturado Then
                    objConceptos.Item("CRED").Total = objConceptos.Item("CRED").Cap1
                Else
                    Credito = obj115_.CuotaFija

                    ' This is the credit from the 115 row minus credit already booked.
                    objConceptos.Item("CRED").Total = Credito - objAnualesMan.Item("CRED").AcumuladoMensual
                End If

                ' Both values are divided by mSecAct, including captured ones, so a captured IMP1
                ' or CRED is treated as the amount for the rest of the month. Example: 900 of
                ' remaining tax with 3 runs left books 300 now.
                objConceptos.Item("IMP1").Total = objConceptos.Item("IMP1").Total / mSecAct
                objConceptos.Item("CRED").Total = objConceptos.Item("CRED").Total / mSecAct
            Else
                objConceptos.Item("IMP1").Total = 0
                objConceptos.Item("CRED").Total = 0
                objConceptos.Item("SUBS").Total = 0
            End If


            ' Same split as d_51_ISPT_: a positive net goes to 51, a negative net to 51A, and zero
            ' leaves both untouched.
            Neto = objConceptos.Item("IMP1").Total - objConceptos.Item("CRED").Total
            If Neto > 0 Then
                objConceptos.Item("51").Total = Neto
                objConceptos.Item("51A").Total = 0
            ElseIf Neto < 0 Then
                objConceptos.Item("51").Total = 0
                objConceptos.Item("51A").Total = Neto
            End If

            ' Captured overrides use the first non-zero capture field and zero the other concept.
            ' If all captures are zero, the computed total stays. 51A is handled last, so it wins
            ' when both are captured.
            If objConceptos.Item("51").Capturado Then
                If objConceptos.Item("51").Cap1 <> 0 Then
                    objConceptos.Item("51").Total = objConceptos.Item("51").Cap1
                ElseIf objConceptos.Item("51").Cap2 <> 0 Then
                    objConceptos.Item("51").Total = objConceptos.Item("51").Cap2
                ElseIf objConceptos.Item("51").Cap3 <> 0 Then
                    objConceptos.Item("51").Total = objConceptos.Item("51").Cap3
                End If
                objConceptos.Item("51A").Total = 0
            End If

            If objConceptos.Item("51A").Capturado Then
                If objConceptos.Item("51A").Cap1 <> 0 Then
                    objConceptos.Item("51A").Total = objConceptos.Item("51A").Cap1
                ElseIf objConceptos.Item("51A").Cap2 <> 0 Then
                    objConceptos.Item("51A").Total = objConceptos.Item("51A").Cap2
                ElseIf objConceptos.Item("51A").Cap3 <> 0 Then
                    objConceptos.Item("51A").Total = objConceptos.Item("51A").Cap3
                End If
                objConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + objTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto and passes the Operacion string through unchanged.
    ''' Exceptions are reported in a MessageBox.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

End Class
End Namespace
