' Computes the payroll deduction concepts 52 through 56B for one worker and period. It reads and
' writes Total, Exento and Gravado on the shared concept collection, so each method leaves its
' result there rather than returning it. Most methods take Cap1 when a concept is flagged
' Capturado. Otherwise they derive the value from other concepts, from global parameters in
' gPARAMS02 or from tables in MOD_TABLAS. Results feed one another: d_52_Imss writes 52 and 52A,
' d_53D_VALES_DESPENSA_ scales 53, and d_55_PENSION_ALIMENTICIA_ passes 52 and the 51 concepts on,
' so those values are only current if their producers ran first in the same pass. Every method
' catches any exception and shows its message in a message box, keeping whatever totals were
' already assigned.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the worker's IMSS quota as concept 52 from five rate components, each multiplied by
    ''' its own count of days, and copies the pension and old-age portion into 52A. The operacion
    ''' argument only matters for the extra 31st day, which is granted only when it equals "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim SUELDO_DIARIO_AUMENTADO, PCV_HIPOTECARIO As Double
            Dim PCV_PATRONAL, PCV_OBRERO, PCV_PATRONAL_ACCI, PVC_TRABA As Double
            Dim d52_cpt, d52_pdt, d52_crpt, d52_ivt, d52_cvt As Double
            Dim d52_cvst As Integer
            Dim d52_ivst As Integer
            Dim cuota_fija, excedente, pensionados, gpv_vejez, prest_dinero As Double
            Dim SueldoMinimo As Double


            Dim dias_incapacidad, DIAS_BAJAS, dias_vacaciones As Integer
            Dim DiasTrabajados As Integer

            Dim mROW() As DataRow
            Dim rDatos As DataRow

            With mCONCEPTOS
                ' The base wage for the three-wage threshold and both caps below is the daily UMA
                ' when concept 52 has AplicaUma "SI", otherwise the minimum wage from gPARAMS02.
                SueldoMinimo = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SUELDO_DIARIO_AUMENTADO = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim DiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                Dim DiasMesTrabajados As Integer
                DiasMesTrabajados = mANUALES.Item("DAUS").AcumuladoMensual
                DiasMesTrabajados -= (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                If DiasTrabajados >= 7 Then
                    DiasMesTrabajados -= 7
                Else
                    DiasMesTrabajados = 0
                End If
                Dim DiasAguinaldoTrabajados As Integer
                ' DAUS total less the DINCAP, DIASM and DIAST totals; it is subtracted only from
                ' the day counts of the last two components. Example: DAUS 5 with 3 such days
                ' gives 2.
                DiasAguinaldoTrabajados = .Item("DAUS").Total
                DiasAguinaldoTrabajados -= (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasTrabajadosTotal As Integer
                DiasTrabajadosTotal = DiasMesTrabajados + DiasAguinaldoTrabajados
                DiasTrabajadosTotal = IIf(DiasTrabajadosTotal < 0, 0, DiasTrabajadosTotal)

                Dim DiasPagados As Integer
                Dim DiasPagadosReales As Integer
                ' Paid days start as the DVIG plus DPEND totals.
                DiasPagados = .Item("DVIG").Total + .Item("DPEND").Total
                Dim AdicionDias As Integer = 0
                ' One extra day is added in 31-day months for month-end periods whose category
                ' starts with Q or M. It also needs factor category "C", the PagoConfianza
                ' parameter on and operacion "N".
                If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    AdicionDias = 1
                End If
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = .Item("52")
                DiasPagados += AdicionDias
                Dim dias_complemento1, dias_complemento2, dias_complemento3, dias_complemento4, dias_complemento5 As Integer
                ' Complements 1 to 3 are paid days less DINCAP, DIASM and DIAST; 4 and 5 also
                ' subtract DiasAguinaldoTrabajados. Example: DVIG 15 plus the extra day gives 16;
                ' with 3 such absence days complement 1 is 13, and with DiasAguinaldoTrabajados 2
                ' complement 4 is 11.
                dias_complemento1 = DiasPagados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                dias_complemento2 = DiasPagados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                dias_complemento3 = DiasPagados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                dias_complemento4 = DiasPagados - DiasAguinaldoTrabajados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                dias_complemento5 = DiasPagados - DiasAguinaldoTrabajados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Negative day counts are clamped to 0, so heavy absences make a component 0
                ' instead of a credit.
                dias_complemento1 = IIf(dias_complemento1 < 0, 0, dias_complemento1)
                dias_complemento2 = IIf(dias_complemento2 < 0, 0, dias_complemento2)
                dias_complemento3 = IIf(dias_complemento3 < 0, 0, dias_complemento3)
                dias_complemento4 = IIf(dias_complemento4 < 0, 0, dias_complemento4)
                dias_complemento5 = IIf(dias_complemento5 < 0, 0, dias_complemento5)

                ' A captured value wins, taking the first nonzero of Cap1, Cap2 and Cap3; only a
                ' Cap1 capture is also added to DNOM, and this branch leaves 52A untouched.
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                        .Item("DNOM").Total += mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' Workers whose SueldoDiario is below 1.0452 times the minimum wage get 0 for
                    ' concept 52; this test always uses the minimum wage, never the UMA, and it
                    ' also leaves 52A untouched.
                    If mTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then  ''cambio en el salario minimo    ''CORRECCION 3-04-09
                        .Item("52").Total = 0
                    Else
                        PCV_OBRERO = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        PCV_PATRONAL_ACCI = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasPagados
                        ''19 cuando el trabajador tiene mas de un perio de pago 
                        ''10 patronal cuota fija
                        Dim SDtemp As Double
                        ' All five components use the integrated daily wage, not the SueldoDiario
                        ' used in the threshold test.
                        SDtemp = mTRABAJADOR.SueldoIntegrado
                        ' The newest rate row dated at or before the period's end is used. If there is none,
                        ' every rate stays 0, so all five components are 0 and concept 52 ends at
                        ' 0.
                        mROW = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                        If mROW.Length > 0 Then
                            rDatos = mROW(0)

                            ' Missing rate values read as 0. cpt, pdt, crpt, ivt and cvt are
                            ' percentages divided by 100 below. ivst and cvst are multiples of
                            ' SueldoMinimo that cap the wage for the last two components; they are
                            ' stored in Integer variables, so fractional values get rounded.
                            d52_cpt = IIf(Not IsDBNull(rDatos.Item("cpt")), rDatos.Item("cpt"), 0)
                            d52_pdt = IIf(Not IsDBNull(rDatos.Item("pdt")), rDatos.Item("pdt"), 0)
                            d52_crpt = IIf(Not IsDBNull(rDatos.Item("crpt")), rDatos.Item("crpt"), 0)
                            d52_ivt = IIf(Not IsDBNull(rDatos.Item("ivt")), rDatos.Item("ivt"), 0)
                            d52_cvt = IIf(Not IsDBNull(rDatos.Item("cvt")), rDatos.Item("cvt"), 0)
                            d52_cvst = IIf(Not IsDBNull(rDatos.Item("cvst")), rDatos.Item("cvst"), 0)
                            d52_ivst = IIf(Not IsDBNull(rDatos.Item("ivst")), rDatos.Item("ivst"), 0)
                        End If

                        ' The fixed part applies only to the wage above three base wages and is
                        ' floored at 0. Example: integrated wage 500, base 100, cpt 0.4 and 13
                        ' days give 200 times 0.004 times 13, which is 10.4.
                        cuota_fija = (SDtemp - (SueldoMinimo * 3)) * (d52_cpt / 100) * dias_complemento1
                        If cuota_fija < 0 Then
                            cuota_fija = 0
                        End If

                        ' excedente and prest_dinero apply their rates to the whole integrated
                        ' wage, over complement days 2 and 3.
                        excedente = SDtemp * (d52_pdt / 100) * dias_complemento2
                        prest_dinero = SDtemp * (d52_crpt / 100) * dias_complemento3

                        ' The wage is capped at ivst base wages before the ivt rate applies.
                        ' Example: ivst 25 and base 100 give a cap of 2500, so a wage of 3000 is
                        ' charged on 2500.
                        If mTRABAJADOR.SueldoIntegrado >= d52_ivst * SueldoMinimo Then
                            pensionados = (SueldoMinimo * d52_ivst * (d52_ivt / 100)) * dias_complemento4
                        Else
                            pensionados = (mTRABAJADOR.SueldoIntegrado * (d52_ivt / 100)) * dias_complemento4
                        End If

                        ' Same cap rule with cvst and cvt, over complement 5 days.
                        If mTRABAJADOR.SueldoIntegrado >= d52_cvst * SueldoMinimo Then
                            gpv_vejez = SueldoMinimo * d52_cvst * (d52_cvt / 100) * dias_complemento5
                        Else
                            gpv_vejez = mTRABAJADOR.SueldoIntegrado * (d52_cvt / 100) * dias_complemento5
                        End If
                        If cuota_fija < 0 Then
                            cuota_fija = 0
                        End If
                        ' Concept 52 is the sum of the five parts.
                        .Item("52").Total = cuota_fija + excedente + prest_dinero + pensionados + gpv_vejez

                        ' 52A keeps only the pensionados and gpv_vejez parts;
                        ' d_52A_IMSS_CESENTIA_VEJEZ_ keeps this value unless 52A is captured.
                        .Item("52A").Total = pensionados + gpv_vejez
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 52A with Cap1 when captured, otherwise keeps the total already set, for example by
    ''' d_52_Imss. In both cases Exento and Gravado are reset to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 52D is set only from a Cap1 capture and otherwise kept; its Exento and Gravado are always
    ''' reset to 0.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45, keeping them equal; without a capture 53
    ''' copies the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53A takes Cap1 only when captured and always has Exento and Gravado zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53B changes only when captured, taking Cap1; unlike 53A, its Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53C changes only when captured, taking Cap1; Exento and Gravado are left as they are.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53D takes Cap1 when captured. Otherwise it is computed only for company "002" at month end
    ''' with TipoFactor SPA, SNA or SMB; in every other case it is left unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    ' One thousandth of concept 53, so d_53_VALES_DESPENSA_ must run first.
                    ' Example: 53 of 1200 gives 1.2.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount: a nonzero captured Cap1, or else the 42
    ''' total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A capture with Cap1 of 0 leaves both totals as they were.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Payroll type 6 ends with 0 in both concepts even though 42 was copied first.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54D changes only when captured, taking Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 55 comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It receives PERC,
    ''' the 51 plus 51B plus 51C subtotal, 51A, 52 and NOGR, so those concepts must already hold
    ''' their totals for this pass.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim SUBTOTAL As Double
                    SUBTOTAL = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' The worker's kardex data is loaded right before the shared calculation is
                    ' called.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, SUBTOTAL, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type. Types 1 and 4 take a percentage of the
    ''' integrated wage, type 2 prorates a fixed monthly amount by day, and type 3 applies a
    ''' bimonthly factor; each is multiplied by a count of days. Tipo_mov_infonavit 1 sets 56 to 0,
    ''' and credit types outside 1 to 4 leave it unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rows() As DataRow
            Dim ValorCreditoUMA As Double
            Dim DiasCalculoInfonavit As Double

            Dim SueldoMin As Double
            Dim DiasMes As Double

            Dim mPeriodotemp As CLS_PERIODO
            Dim mTrabajadorTemp As CLS_TRABAJADORc
            Dim ValorCreditoPorc As Double = 0

            mPeriodotemp = mPERIODO
            mTrabajadorTemp = mTRABAJADOR

            ' Workers with factor category C spread a monthly amount over a flat 30 days; all
            ' others use the real length of the start month.
            DiasMes = IIf(mTrabajadorTemp.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPeriodotemp.FechaInicial.Year, mPeriodotemp.FechaInicial.Month))

            Dim AdicionDias As Integer = 0
            ' Same extra 31st-day rule as d_52_Imss but without the operacion test; it is added
            ' only to the non-proportional day count.
            If DateTime.DaysInMonth(mPeriodotemp.FechaInicial.Year, mPeriodotemp.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                AdicionDias = 1
            End If

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = .Item("56")
                ' The first nonzero of Cap1, Cap2 and Cap3 wins; a capture with all three at 0
                ' sets 56 to 0.
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        mCONCEPTO.Total = 0
                    Else
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional Then
                                ' Proportional credits start from the worker's own
                                ' DiasCalculoInfonavit. They lose one day for each absence row of
                                ' type F, O, P, R or S and each incapacity row of type I, M or T
                                ' dated from the credit start to the period end. The result is
                                ' floored at 0.
                                DiasCalculoInfonavit = mTRABAJADOR.DiasCalculoInfonavit
                                Dim aFiltro As String
                                aFiltro = "(cve146='" & mTrabajadorTemp.Clave.Trim & "') and " &
                                                     "(fha194>='" & Format(mTrabajadorTemp.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                                     "fha194<='" & Format(mPeriodotemp.FechaFinal, "dd/MM/yyyy") & "') " &
                                                     "and (tipo IN ('F','O','P','R','S'))"

                                Dim anterior As Integer

                                rows = MOD_TABLAS.gdtFALTAS.Select(aFiltro)
                                anterior = rows.Length
                                aFiltro = "(CLAVE_TRABAJADOR='" & mTrabajadorTemp.Clave.Trim & "') and " &
                                         "(FECHA>='" & Format(mTrabajadorTemp.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                         "FECHA<='" & Format(mPeriodotemp.FechaFinal, "dd/MM/yyyy") & "') " &
                                         "and (tipo in ('I','M','T'))"
                                Dim aRows1() As DataRow

                                aRows1 = MOD_TABLAS.gdtINCAPACIDADES.Select(aFiltro)

                                anterior += aRows1.Length
                                DiasCalculoInfonavit -= anterior
                                If DiasCalculoInfonavit <= 0 Then
                                    DiasCalculoInfonavit = 0
                                End If

                            Else

                                ' Otherwise the days are this period's DNOM, DVAC, DIASC, DPEND
                                ' and SEPD totals plus the extra day; for example 15 plus 1 gives
                                ' 16.
                                DiasCalculoInfonavit = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                DiasCalculoInfonavit += AdicionDias
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' porcentaje

                                ' Credits granted on or before the cutoff date look up a
                                ' percentage from the wage expressed in base wages; later credits
                                ' use ValorCredito directly as the percentage.
                                If mTrabajadorTemp.FechaOtorgamiento <= #1/30/1998# Then
                                    SueldoMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ValorCreditoUMA = mTrabajadorTemp.SueldoIntegrado / SueldoMin
                                    ' Uses the table row whose Rango_inferior is below the ratio
                                    ' and whose Rango_superior is at or above it. For ValorCredito
                                    ' 20, 25 or 30 the percentage comes from the matching column,
                                    ' and any other value is used as is. With no matching row the
                                    ' percentage stays 0, so 56 becomes 0.
                                    rows = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CStr(ValorCreditoUMA) & " AND Rango_superior >= " & CStr(ValorCreditoUMA))
                                    If rows.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then ''Actualmente esta pasando infonavit fijo o factor, vienen directamente de los datos no hay que calcular x UMAS
                                            ValorCreditoPorc = rows(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            ValorCreditoPorc = rows(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            ValorCreditoPorc = rows(0).Item("30%")
                                        Else
                                            ValorCreditoPorc = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ValorCreditoPorc = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: 25 percent on an integrated wage of 400 over 16 days
                                ' gives 25 times 6400 divided by 100, which is 1600.
                                mCONCEPTO.Total = ValorCreditoPorc * (mTRABAJADOR.SueldoIntegrado * DiasCalculoInfonavit) / 100

                                Dim SD As Double
                                SD = mTRABAJADOR.SueldoIntegrado

                                Dim PorCreditoTemp As Double
                                PorCreditoTemp = ValorCreditoPorc / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' A fixed monthly amount prorated by day: ValorCredito 900 over 30
                                ' days for 16 days gives 480.
                                mCONCEPTO.Total = mTRABAJADOR.ValorCredito / DiasMes * DiasCalculoInfonavit

                                Dim SD As Double
                                SD = mTRABAJADOR.ValorCredito / 30

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then '   factor de descuento 0.4=28.00

                                Dim InfonavitFijo As Object

                                ' A positive FactorSubcidio replaces the base wage as the
                                ' multiplier; either way the amount is doubled and spread over the
                                ' period's Dias_Bim days.
                                If gPARAMS02.FactorSubcidio > 0 Then

                                    InfonavitFijo = gPARAMS02.FactorSubcidio

                                    mCONCEPTO.Total = (InfonavitFijo * mTRABAJADOR.ValorCredito * 2 / mPeriodotemp.Dias_Bim * DiasCalculoInfonavit)

                                    Dim SD As Double
                                    SD = CDbl(InfonavitFijo * mTRABAJADOR.ValorCredito) / 30


                                Else

                                    SueldoMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Example: base 100, ValorCredito 5, Dias_Bim 61 and 16 days
                                    ' give 1000 divided by 61 times 16, about 262.30.
                                    mCONCEPTO.Total = SueldoMin * mTRABAJADOR.ValorCredito * 2 / mPeriodotemp.Dias_Bim * DiasCalculoInfonavit

                                    Dim SD As Double

                                    SD = SueldoMin * mTRABAJADOR.ValorCredito / 30
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56B changes only when captured, taking Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56A ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3; if all
    ''' three are 0 its total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
