' Computes payroll deduction concepts 52 through 56B for one worker and period, writing each
' result into the Total (and sometimes Exento and Gravado) of entries in the concept collection
' passed in rather than through the return value. Most methods share one pattern: a captured
' concept takes its Cap1 (or the first nonzero of Cap1 to Cap3), and otherwise a formula or a copy
' of another concept applies. Several methods read totals that others write, so the order of calls
' matters: 53 copies 45, 53D takes a share of 53, 54 copies 42, and 55 reads 52, so those sources
' must be computed first. d_52 takes rates from the newest dbPORCIMSS row and day counts from the
' period concepts, while d_56 combines worker credit data with the gdtFALTAS, gdtINCAPACIDADES and
' discount tables. Each method catches its own exceptions and shows them in a message box instead
' of rethrowing, so a failure leaves whatever totals were already written in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.GLOBALES

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the IMSS quota into concept 52, and its CV share into 52A, from the integrated
    ''' daily salary, percentage rates and several day counts. The counts all derive from DVIG plus
    ''' DPEND, less incapacity days (DINCAP, DIASM, DIAST).
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
   ByVal operacion As String) As Object
        Try

            Dim conCuotaImss As CLS_CONCEPTO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim lstCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lstKardex As CLS_COLLECTION_CONCEPTOS
            Dim tableINFORMACION As DataRow()
            Dim oIMSS As DataRow
            Dim Cuota_Fija As Double
            Dim Cuota_Excedent As Double
            Dim Cuota_Pens_Pat As Double
            Dim Cuota_Invalidez As Double
            Dim Cuota_exced_obrero As Double
            Dim umadiario As Double
            Dim salariominimoDf As Double
            Dim factorobrero As Integer
            Dim factorpatron As Integer
            Dim excedente_patron As Double
            Dim cuota_fija_patron As Double
            Dim invalidez_patron As Double
            Dim pension_obrero As Double
            Dim pension_patron As Double
            Dim Dias_Patron As Integer
            Dim Dias_Obrero As Integer
            Dim Dias_Integrado As Integer
            Dim Dias_Patron_CV As Integer
            Dim Dias_Obrero_CV As Integer
            Dim Dias_Imss As Integer
            Dim Dia_Adicional As Integer
            Dim Dias_Patronal_Kardex As Integer
            Dim incapacidadPat As Integer

            lstCONCEPTOS = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            lstKardex = mANUALES

            ' Concept 52's AplicaUma flag selects the daily reference amount: the UMA when it is
            ' "SI", and the DF minimum wage otherwise. That amount is the base for the three-times
            ' excedent threshold and for the CV caps.
            umadiario = IIf(lstCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            salariominimoDf = IIf(lstCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' se calculan dias de ausencia de la kardex
            Dias_Patronal_Kardex = lstKardex("DAUS").AcumuladoMensual
            Dias_Patronal_Kardex = Dias_Patronal_Kardex - (lstKardex("DINCAP").AcumuladoMensual + lstKardex("DIASM").AcumuladoMensual + lstKardex("DIAST").AcumuladoMensual)

            If incapacidadPat >= 7 Then
                Dias_Patronal_Kardex = Dias_Patronal_Kardex - 7
            Else
                Dias_Patronal_Kardex = 0
            End If

            ' Period absences for this payroll are DAUS less the three incapacity counts, so an
            ' absence already counted as incapacity is not subtracted twice from the CV days
            ' below.
            Dim Dias_Ausentes As Integer = lstCONCEPTOS("DAUS").Total
            Dias_Ausentes = Dias_Ausentes - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)

            Dim Dias_Ausentes_Total As Integer = Dias_Patronal_Kardex + Dias_Ausentes
            Dias_Ausentes_Total = IIf(Dias_Ausentes_Total < 0, 0, Dias_Ausentes_Total)

            'Estableciendo bien los dias que necesita para las cuotas
            Dias_Imss = lstCONCEPTOS("DVIG").Total + lstCONCEPTOS("DPEND").Total

            Dia_Adicional = 0
            ' One extra quota day is added only when all six conditions hold: a 31-day month, a
            ' period category starting with "Q" or "M", a month-end period, a worker with
            ' CategoriaFactor "C", the PagoConfianza parameter on, and operacion "N".
            If Dias_Mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                Dia_Adicional = 1
                'Se suma un dia mas al mes de 31 dias
                'solo confianza
            End If

            ' conCuotaImss and lstCONCEPTOS("52") refer to the same entry, so both the captured
            ' branch and the calculated branch write the same Total.
            conCuotaImss = mCONCEPTOS("52")

            Dias_Imss = Dias_Imss + Dia_Adicional

            ' Worked example: DVIG 15, DPEND 0 and the extra day give Dias_Imss 16. With DINCAP 2,
            ' Dias_Patron, Dias_Obrero and Dias_Integrado are all 14. With 3 absences, both CV
            ' counts are 11.
            Dias_Patron = Dias_Imss - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)
            Dias_Obrero = Dias_Imss - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)
            Dias_Integrado = Dias_Imss - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)
            Dias_Patron_CV = Dias_Imss - Dias_Ausentes - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)
            Dias_Obrero_CV = Dias_Imss - Dias_Ausentes - (lstCONCEPTOS("DINCAP").Total + lstCONCEPTOS("DIASM").Total + lstCONCEPTOS("DIAST").Total)

            ' Negative day counts, which occur when incapacities or absences exceed the valid
            ' days, are floored at 0 so no quota can turn into a refund.
            Dias_Patron = IIf(Dias_Patron < 0, 0, Dias_Patron)
            Dias_Obrero = IIf(Dias_Obrero < 0, 0, Dias_Obrero)
            Dias_Integrado = IIf(Dias_Integrado < 0, 0, Dias_Integrado)
            Dias_Patron_CV = IIf(Dias_Patron_CV < 0, 0, Dias_Patron_CV)
            Dias_Obrero_CV = IIf(Dias_Obrero_CV < 0, 0, Dias_Obrero_CV)

            ' A captured value overrides the calculation. Cap1 wins first, then Cap2, then Cap3,
            ' and 0 when all three are zero. Only the Cap1 case also adds its amount to the DNOM
            ' total.
            If conCuotaImss.Capturado Then
                If conCuotaImss.Cap1 <> 0 Then
                    conCuotaImss.Total = conCuotaImss.Cap1
                    mCONCEPTOS("DNOM").Total += conCuotaImss.Cap1
                ElseIf conCuotaImss.Cap2 <> 0 Then
                    conCuotaImss.Total = conCuotaImss.Cap2
                ElseIf conCuotaImss.Cap3 <> 0 Then
                    conCuotaImss.Total = conCuotaImss.Cap3
                Else
                    conCuotaImss.Total = 0
                End If
            ElseIf oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                lstCONCEPTOS("52").Total = 0
            Else
                Dim factor_prima_vacacional As Double = (lstCONCEPTOS("DVAC").Total * lstCONCEPTOS("21").Total + lstCONCEPTOS("30").Total) / 365
                Dim factor_variable As Double = (lstCONCEPTOS("10").Total + lstCONCEPTOS("19").Total + lstCONCEPTOS("18").Total + lstCONCEPTOS("17").Total + lstCONCEPTOS("45").Total) / Dias_Imss

                ' Every quota below is based on SueldoIntegrado, not SueldoDiario.
                Dim salario As Double = oTrabajador.SueldoIntegrado

                'Obtengo de la tabla de impuesto al ingreso los % con los que se calculan las cuotas del imss
                tableINFORMACION = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                ' The rate row is the most recent one dated on or before now. If no row qualifies,
                ' all rates and factors stay 0 and every quota computes to 0.
                If tableINFORMACION.Length > 0 Then
                    oIMSS = tableINFORMACION(0)

                    ' A null rate column counts as 0. The rates are percentages and are divided by
                    ' 100 below.
                    Cuota_Fija = IIf(Not IsDBNull(oIMSS!cpt), oIMSS("cpt"), 0)
                    Cuota_Excedent = IIf(Not IsDBNull(oIMSS!pdt), oIMSS("pdt"), 0)
                    Cuota_Pens_Pat = IIf(Not IsDBNull(oIMSS!crpt), oIMSS("crpt"), 0)
                    Cuota_Invalidez = IIf(Not IsDBNull(oIMSS!ivt), oIMSS("ivt"), 0)
                    Cuota_exced_obrero = IIf(Not IsDBNull(oIMSS!cvt), oIMSS("cvt"), 0)
                    ' The two CV cap multipliers are held in Integer variables, so whatever the
                    ' columns hold is converted to a whole number of UMA multiples.
                    factorobrero = IIf(Not IsDBNull(oIMSS("cvst")), oIMSS("cvst"), 0)
                    factorpatron = IIf(Not IsDBNull(oIMSS("ivst")), oIMSS("ivst"), 0)
                End If

                'calculos 
                excedente_patron = ((salario - (umadiario * 3)) * (Cuota_Fija / 100)) * Dias_Patron
                ' A salary at or below three times umadiario makes the excedent negative, so it is
                ' clamped to 0. Example: salario 500, umadiario 100, rate 1.1 and 15 days give
                ' (500 - 300) × 0.011 × 15 = 33.
                If excedente_patron < 0 Then
                    excedente_patron = 0
                End If
                ' These two quotas apply their rates to the whole integrated salary, each times
                ' its own day count, with no threshold or cap.
                cuota_fija_patron = (salario * (Cuota_Excedent / 100)) * Dias_Obrero
                pension_patron = (salario * (Cuota_Pens_Pat / 100)) * Dias_Integrado

                ' The employer CV base is capped at factorpatron times umadiario. Example: with
                ' factor 25 and umadiario 100 the cap is 2500, so a salary of 3000 is charged on
                ' 2500 and a salary of 500 on 500.
                If oTrabajador.SueldoIntegrado >= factorpatron * umadiario Then
                    invalidez_patron = ((umadiario * factorpatron) * (Cuota_Invalidez / 100)) * Dias_Patron_CV
                Else
                    invalidez_patron = (oTrabajador.SueldoIntegrado * (Cuota_Invalidez / 100)) * Dias_Patron_CV
                End If

                ' The worker CV portion uses the same cap rule, with factorobrero and the cvt
                ' rate, over the CV days.
                If oTrabajador.SueldoIntegrado >= factorobrero * umadiario Then
                    pension_obrero = ((umadiario * factorobrero) * (Cuota_exced_obrero / 100)) * Dias_Obrero_CV
                Else
                    pension_obrero = (oTrabajador.SueldoIntegrado * (Cuota_exced_obrero / 100)) * Dias_Obrero_CV
                End If

                If excedente_patron < 0 Then
                    excedente_patron = 0
                End If

                ' Concept 52 holds the sum of all five parts, and 52A records only the two CV
                ' parts. 52A is therefore a breakdown already contained in 52, not an extra
                ' deduction.
                lstCONCEPTOS("52").Total = excedente_patron + cuota_fija_patron + pension_patron + invalidez_patron + pension_obrero
                lstCONCEPTOS("52A").Total = invalidez_patron + pension_obrero
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 52A keeps the value d_52 wrote unless it is captured, in which case Cap1 replaces
    ''' it. In both cases its exempt and taxable amounts are reset to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' The IMSS refund 52D only takes a value when captured, from Cap1. Its exempt and taxable
    ''' parts are zeroed either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 mirrors concept 45. A captured Cap1 is written into both 53 and 45, so the two
    ''' stay equal; otherwise 53 copies the 45 total, which must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' The extraordinary union fee 53A only takes a value when captured, from Cap1. Its exempt and
    ''' taxable parts are zeroed either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message())
        End Try


    End Function

    ''' <summary>
    ''' When 53B is not captured its Total is left as it was.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' As with 53B, only a captured 53C changes the Total.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Outside capture, 53D is set only for company "002" in a month-end period with TipoFactor
    ''' SPA, SNA or SMB. It is 0.001 of the 53 total, so 53 = 1000 gives 1. In every other case its
    ''' Total is left untouched.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' The savings fund deduction 54 and its mirror 54A are set together so they always hold the
    ''' same amount.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                ' A captured 54 with Cap1 equal to 0 changes neither total.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1

                    End If
                Else
                    ' Without capture both copy concept 42, which must be computed first. They are
                    ' zeroed again for payroll type 6.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' The advance 54D only changes when captured, from Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Alimony 55 is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. The base is the sum of
    ''' 51, 51B and 51C, and the call also passes the PERC, 51A, 52 and NOGR totals, so those
    ''' concepts must be computed beforehand.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mcto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            With mcto
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim Base As Double
                    Base = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' The worker's basic kardex is loaded before the shared calculation runs.
                    oTrabajador.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTrabajador.ClaveCompania, _
                                                                               oTrabajador.Clave, mPER.TipoNomina, mPER.Clave, .Item("PERC").Total, Base, .Item("51A").Total, .Item("52").Total, _
                                                                               0, _
                                                                               0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Computes the Infonavit credit deduction 56 from the credit type and a day count. Types 1 and
    ''' 4 charge a percentage of the integrated salary, type 2 a monthly amount prorated by days,
    ''' and type 3 a multiple of a factor or the UMA spread over the bimester.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mPago As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim cto As CLS_CONCEPTO
            Dim DiasLaborados As Double
            Dim Dias_dato As Double = 0
            Dim DiasMes As Double
            Dim umadiario As Double
            Dim salariominimoDf As Double
            '15/11/2012
            Dim SM As Double = 0
            Dim VSM As Double = 0
            Dim Tabla As DataRow()
            Dim Dias_Integrado As Double
            Dim ValorDescuento As Double = 0
            Dim FactorSubsidio As Double
            mPago = mPERIODO
            oTrabajador = mTRABAJADOR
            ' The month length used for type 2 is a fixed 30 for workers with CategoriaFactor "C",
            ' and the calendar days of the period's starting month for everyone else.
            DiasMes = IIf(oTrabajador.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPago.FechaInicial.Year, mPago.FechaInicial.Month))
            Dim incapacidadPat As Integer = 0
            ' Here incapacidadPat is the extra day for 31-day month-end confianza periods, under
            ' the same conditions as d_52 except that no operacion is checked. It is added to the
            ' day count only in the non-proportional path.
            If Date.DaysInMonth(mPago.FechaInicial.Year, mPago.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                incapacidadPat = 1
                'Se resta un dia mas al mes de 31 dias' 
                'solo confianza
            End If


            cto = mCONCEPTOS("56")
            ' Capture priority is Cap1, then Cap2, then Cap3, and 0 when all are zero.
            If cto.Capturado Then
                If cto.Cap1 <> 0 Then
                    cto.Total = cto.Cap1
                ElseIf cto.Cap2 <> 0 Then
                    cto.Total = cto.Cap2
                ElseIf cto.Cap3 <> 0 Then
                    cto.Total = cto.Cap3
                Else
                    cto.Total = 0
                End If
            Else
                ' Tipo_mov_infonavit equal to 1 forces the deduction to 0. Credit types other than
                ' 1 to 4 leave the Total as it was.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode the days start from DiasCalculoInfonavit. One
                            ' day is subtracted for each absence row (types F, O, P, R, S) and
                            ' each incapacity row (types I, M, T) dated from the credit start
                            ' through the period end, with a floor of 0.
                            Dias_dato = mTRABAJADOR.DiasCalculoInfonavit
                            Dim Faltas As Integer = 0
                            Dim querys As String = "(cve146='" + mTRABAJADOR.Clave.Trim() + "') and " + _
                                                   "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPago.FechaFinal, "dd/MM/yyyy") & "') and " + _
                                                   "(tipo IN ('F','O','P','R','S'))"
                            Dim registrosF() As DataRow = gdtFALTAS.Select(querys)
                            Faltas = registrosF.Length
                            'DIFERENCIA DE INCAPACIDADES
                            'Por Maternidad, Matrimonio o accidente de trabajo.
                            querys = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim() + "') and " + _
                                                    "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPago.FechaFinal, "dd/MM/yyyy") & "') and " + _
                                                    "(tipo in ('I','M','T'))"
                            'Descontamos las incapacidades por maternidad, accidente de trabajo y matrimonio.
                            Dim registrosI() As DataRow = gdtINCAPACIDADES.Select(querys)
                            Faltas += registrosI.Length
                            Dias_dato = Dias_dato - Faltas
                            If Dias_dato <= 0 Then
                                Dias_dato = 0
                            End If
                        Else
                            ' In non-proportional mode the days are the sum of paid, vacation,
                            ' DIASC, pending and SEPD days, plus the possible extra day.
                            Dias_dato = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias_dato = Dias_dato + incapacidadPat
                        End If

                        '19/11/2012
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' For credits granted on or before the cutoff, the percentage comes
                            ' from a table row. SM is the integrated salary in multiples of
                            ' umadiario, and the chosen row satisfies Rango_inferior < SM <=
                            ' Rango_superior. A ValorCredito of 20, 25 or 30 picks that column;
                            ' any other value is used as the percentage directly.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                umadiario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                SM = mTRABAJADOR.SueldoIntegrado / umadiario
                                Tabla = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SM & " AND Rango_superior >= " & SM)
                                'De la tabla obtenemos el valor inferior e inferior.
                                If Tabla.Length > 0 Then
                                    'Le asignamos el valor de la asignacion que se le agarrara al trabajador.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        ValorDescuento = Tabla(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        ValorDescuento = Tabla(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        ValorDescuento = Tabla(0)("30%")
                                    Else
                                        ValorDescuento = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorDescuento = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: percentage 25, integrated salary 400 and 15 days give 25 ×
                            ' 6000 / 100 = 1500. If no table row matched, ValorDescuento stays 0
                            ' and so does the total.
                            cto.Total = ValorDescuento * (mTRABAJADOR.SueldoIntegrado * Dias_dato) / 100
                            'solo confianza
                            Dias_Integrado = mTRABAJADOR.SueldoIntegrado
                            VSM = ValorDescuento / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Example: ValorCredito 3000, DiasMes 30 and 15 days give 3000 / 30 ×
                            ' 15 = 1500.
                            cto.Total = mTRABAJADOR.ValorCredito / DiasMes * Dias_dato
                            'solo confianza
                            Dias_Integrado = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            If gPARAMS02.FactorSubcidio > 0 Then
                                FactorSubsidio = gPARAMS02.FactorSubcidio
                                ' Twice the monthly amount is spread over the bimester's days and
                                ' then multiplied by the days worked. Example: factor 100,
                                ' ValorCredito 20, Dias_Bim 61 and 15 days give 4000 / 61 × 15 ≈
                                ' 983.61. Without a factor, umadiario takes its place.
                                cto.Total = FactorSubsidio * mTRABAJADOR.ValorCredito * 2 / mPago.Dias_Bim * Dias_dato
                                Dias_Integrado = FactorSubsidio * mTRABAJADOR.ValorCredito / 30
                            Else
                                umadiario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                cto.Total = umadiario * mTRABAJADOR.ValorCredito * 2 / mPago.Dias_Bim * Dias_dato
                                Dias_Integrado = umadiario * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    End If
                Else
                    cto.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' The refund 56B only changes when captured, from Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' 56A does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total,
    ''' and when all three are zero the Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'd56A
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message())
        End Try
    End Function

End Class
