' Computes a worker's payroll day counts and employer provisions for one period, and each function
' writes its result into the Total (and sometimes Cap1) of entries in the shared concept
' collection, keyed by concept code. Whenever a concept is flagged Capturado, its entered Cap1
' value is used instead of the formula. The functions read each other's results through that
' collection, so the run order matters: DVAC and DVAA come first, day totals such as DVIG, DNOM
' and SEPD come next, then exempt amounts, and then the IMSS, INFONAVIT and aguinaldo provisions.
' Settings come from gPARAMS02 and lookup tables from MOD_TABLAS. Every function has no declared
' return type and returns nothing. Any exception is shown in a message box and is not rethrown, so
' a failing concept keeps whatever Total it already had.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_TORTANOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Counts vacation days as rows in gdtVACACIONES that match the worker, have absence code V,
    ''' and fall inside the period window. Each matching row counts as one day, so two rows on the
    ''' same date count twice.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mWHERE_FECHAS As String

        Dim FECHA_MINIMA_ As Date
        Dim FECHA_MAXIMA_ As Date

        Dim mVACACIONES_PAGO As Integer
        mVACACIONES_PAGO = 0
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            mVACACIONES_PAGO = 0
            ' A captured DVAC skips the table lookup entirely and takes the entered Cap1 as the
            ' day count.
            If (mCONCEPTOS("DVAC").Capturado) Then
                mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
            Else
                ' Setting "A" counts against the period's cut-off dates, and any other value uses
                ' the calendar start and end dates.
                If ((gPARAMS02.TipoCorteVacaciones = "A")) Then
                    'FECHAS DE CORTE
                    FECHA_MINIMA_ = P.FechaCorteInicial
                    FECHA_MAXIMA_ = P.FechaCorteFinal
                Else
                    'FECHAS NATURALES
                    FECHA_MINIMA_ = P.FechaInicial
                    FECHA_MAXIMA_ = P.FechaFinal
                End If
                ' A last movement inside the window becomes the new start. For example, with a
                ' window of the 1st to the 15th and a last movement on the 10th, only rows from
                ' the 10th to the 15th are counted.
                If ((T.FechaUltimoMov >= FECHA_MINIMA_ And T.FechaUltimoMov <= FECHA_MAXIMA_)) Then
                    FECHA_MINIMA_ = T.FechaUltimoMov
                End If

                ' The dates are written as dd/MM/yyyy text inside the row filter, with the trimmed
                ' worker key and absence code V.
                mWHERE_FECHAS = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FECHA_MINIMA_, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_MAXIMA_, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mVACACIONES_PAGO = MOD_TABLAS.gdtVACACIONES.Select(mWHERE_FECHAS).Length
                mCONCEPTOS("DVAC").Total = mVACACIONES_PAGO
            End If

        Catch EX As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts advance-vacation days for DVAA from gdtVACACIONESANTI and stores the count in both
    ''' Cap1 and Total. A captured DVAA keeps its entered Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mWHERE_FECHAS As String
        Dim FECHA_MINIMA_ As Date
        Dim FECHA_MAXIMA_ As Date

        Dim mVACACIONES_PAGO As Integer
        mVACACIONES_PAGO = 0
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            mVACACIONES_PAGO = 0

            If (mCONCEPTOS("DVAA").Capturado) Then
                mCONCEPTOS("DVAA").Total = mCONCEPTOS("DVAA").Cap1
            Else
                If ((gPARAMS02.TipoCorteVacaciones = "A")) Then
                    'FECHAS DE CORTE
                    FECHA_MINIMA_ = P.FechaCorteInicial
                    FECHA_MAXIMA_ = P.FechaCorteFinal
                Else
                    'FECHAS NATURALES
                    FECHA_MINIMA_ = P.FechaInicial
                    FECHA_MAXIMA_ = P.FechaFinal
                End If

                If ((T.FechaUltimoMov >= FECHA_MINIMA_ And T.FechaUltimoMov <= FECHA_MAXIMA_)) Then
                    FECHA_MINIMA_ = T.FechaUltimoMov
                End If

                ' The filter holds only the worker key and absence code V, so every such row for
                ' the worker in this table counts, whatever its date.
                mWHERE_FECHAS = "(CLAVE_TRABAJADOR = '" & T.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                mVACACIONES_PAGO = gdtVACACIONESANTI.Select(mWHERE_FECHAS).Length
                mCONCEPTOS("DVAA").Cap1 = mVACACIONES_PAGO
                mCONCEPTOS("DVAA").Total = mVACACIONES_PAGO
            End If

        Catch EX As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as the worker's days worked minus vacation-type days (DVAC + DIASC + DPXP), so
    ''' DVAC must already be computed. For example, 15 days worked with DVAC 3 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_VACACIONES_LIMPIO As Double = 0
        Dim DIAS_AUSENTISMOS As Double = 0
        Try
            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            If C("DVIG").Capturado Then
                mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Cap1
            Else

                ' DIASC and DPXP are subtracted the same way as DVAC. The absence sum on the next
                ' line is used only in the quincenal check below.
                DIAS_VACACIONES_LIMPIO = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPXP").Total
                DIAS_AUSENTISMOS = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total
                mCONCEPTOS("DVIG").Total = T.DiasTrabajados - DIAS_VACACIONES_LIMPIO

                If (gPARAMS02.PagoVigencia = "NO") Then
                    ' This applies only when PagoVigencia is "NO" and the period category starts
                    ' with "Q". If absences exceed days worked (for example 16 against 15), DVIG
                    ' goes back to the full 15 days worked instead of the vacation-reduced value.
                    If (Mid(P.Categoria, 1, 1) = "Q" And DIAS_AUSENTISMOS > T.DiasTrabajados) Then
                        mCONCEPTOS("DVIG").Total = T.DiasTrabajados
                    End If
                End If
                '10/JUN/2016 Verifica que los dias de vigencia no sean negativos
                If (mCONCEPTOS("DVIG").Total < 0) Then
                    mCONCEPTOS("DVIG").Total = 0
                End If
            End If

        Catch EX As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' DIAS DE NOMINA
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes DNOM, the payroll days. A captured DNOM also overwrites DVIG. A captured DVIG
        ' (when DNOM is not captured) is copied into DNOM. Otherwise DNOM is derived from days
        ' worked, vacations, the seventh day and absences. The result is never left negative.
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim VACACIONES As Double = 0
        Dim INCAPACIDADES As Double = 0

        Dim DIAS_AUSENTISMOS As Double = 0
        Dim DIAS_TOTAL_DIAS_CAP As Double = 0
        Try
            T = mTRABAJADOR
            C = mCONCEPTOS

            If (C("DNOM").Capturado) Then
                'Asume los capturados
                C("DNOM").Total = C("DNOM").Cap1
                ' DVIG is forced to match the captured DNOM, so a later SEPD built from either one
                ' uses the same day count.
                C("DVIG").Total = C("DNOM").Cap1
            ElseIf C("DVIG").Capturado Then
                '08/MAR/2016
                C("DNOM").Total = C("DVIG").Total
            Else
                ' With PagoVigencia "SI", DNOM is days worked minus DVAC plus SEPD. VACACIONES and
                ' INCAPACIDADES are still 0 in this branch, so subtracting them has no effect.
                If (gPARAMS02.PagoVigencia = "SI") Then
                    'No la cambien porque esta ya con el factor considerado
                    C("DNOM").Total = T.DiasTrabajados - C("DVAC").Total

                    DIAS_TOTAL_DIAS_CAP = C("DNOM").Total
                    C("DNOM").Total = DIAS_TOTAL_DIAS_CAP - (VACACIONES + INCAPACIDADES) + C("SEPD").Total
                Else

                    ' With any other setting, SEPD is added first and then DVAC + DIASC are
                    ' subtracted. For example, 15 days worked + 2.5 SEPD − 3 vacation days gives
                    ' 14.5. SEPD is read as it stands, so its value depends on whether
                    ' c_SEPD_SeptimoDia has already run.
                    DIAS_TOTAL_DIAS_CAP = T.DiasTrabajados + C("SEPD").Total

                    VACACIONES = C("DVAC").Total + C("DIASC").Total

                    DIAS_AUSENTISMOS = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total
                    C("DNOM").Total = DIAS_TOTAL_DIAS_CAP - VACACIONES
                    ' This first clamp happens before absences are subtracted, so the final clamp
                    ' after the branches is still needed.
                    If (C("DNOM").Total < 0) Then
                        C("DNOM").Total = 0
                    End If

                    'La linea de abajo calcula los dias de ausentismo y los resta de los dias de nomina
                    '18/OCT/2017

                    C("DIASF").Cap1 = C("DIASF").Total
                    ' Each absence total is copied into its Cap1, and the same eight codes are
                    ' summed into DAUS for both Cap1 and Total.
                    C("DINCAP").Cap1 = C("DINCAP").Total
                    C("DIASM").Cap1 = C("DIASM").Total
                    C("DIAST").Cap1 = C("DIAST").Total
                    C("DIASO").Cap1 = C("DIASO").Total
                    C("DIASP").Cap1 = C("DIASP").Total
                    C("DIASR").Cap1 = C("DIASR").Total
                    C("DIASS").Cap1 = C("DIASS").Total
                    C("DAUS").Cap1 = C("DINCAP").Cap1 + C("DIASM").Cap1 + C("DIAST").Cap1 + C("DIASF").Cap1 + C("DIASO").Cap1 + C("DIASP").Cap1 + C("DIASR").Cap1 + C("DIASS").Cap1


                    C("DAUS").Total = C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASF").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total

                    C("DAUS").Total = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total
                    ' Subtracting DAUS gives the final figure. Continuing the example, 14.5 − 2
                    ' absence days gives 12.5.
                    C("DNOM").Total = C("DNOM").Total - C("DAUS").Total

                End If
            End If
            ' This clamp runs for all three branches, including captured values.
            If (C("DNOM").Total < 0) Then
                C("DNOM").Total = 0
            End If


        Catch EX As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SEPD, the seventh day, as one sixth of DNOM when PagoVigencia is "NO", or of DVIG
    ''' otherwise. For example, a DNOM of 12 gives 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim D As Object
        Try
            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS
            ' DNOM's non-vigencia branch adds SEPD.Total while SEPD divides DNOM.Total, so each
            ' one sees whatever value the other holds when it runs.
            If C("SEPD").Capturado Then
                C("SEPD").Total = C("SEPD").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    D = C("DNOM").Total / 6
                Else
                    D = C("DVIG").Total / 6
                End If
                C("SEPD").Cap1 = CDbl(D)
                C("SEPD").Total = CDbl(D)
                'MODIFICADO EL 12/MAR/09
                If (P.Dias = 7) Then
                    C("SEPD").Cap1 = 0
                    C("SEPD").Total = 0
                End If

            End If


            ' Under PagoVigencia "NO", DAUS is rebuilt from the eight absence totals on every
            ' call, even when SEPD is captured.
            If (gPARAMS02.PagoVigencia = "NO") Then
                '22/ENERO/2017
                '10/OCT/2016
                C("DAUS").Total = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total
            End If

        Catch EX As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & T.Clave.Trim & "): " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes SEPVA as one sixth of DVAA, so 6 advance-vacation days give 1. DVAA must be
    ''' computed first.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS

            If C("SEPVA").Capturado Then
                C("SEPVA").Total = C("SEPVA").Cap1
            Else
                C("SEPVA").Total = C("DVAA").Total / 6
            End If

        Catch EX As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & T.Clave.Trim & "): " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds into concept 49 the Total of every perception listed in ConceptosPrevisionSocial, and
    ''' then copies the result to EX49. Concept 49's Total is added to, not reset, within this
    ''' function.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim LISTADO As String

        Try
            CONCEPTOS = mCONCEPTOS

            For Each CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas keeps one code from matching inside a longer one. For
                ' example, key 12 becomes ",12,", and the list "10, 12," becomes ",10,12,", which
                ' contains it.
                LISTADO = "," & CONCEPTO.Clave.Trim & ","
                ' The key must be a whole entry of the list (spaces stripped), so every entry in
                ' ConceptosPrevisionSocial must end with a comma, the last one included. Only
                ' perceptions of type "P" are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), LISTADO) And (CONCEPTO.TipoConcepto.Trim = "P")) Then
                    CONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total


        Catch EX As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amount of every perception with a non-zero Total, plus concept 49 whatever
    ''' its type or total, into EXEN. Each concept's Exento and concept 49 must already be set.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim EXENTA As Double

        Try
            EXENTA = 0
            For Each CONCEPTO In mCONCEPTOS
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0) Or CONCEPTO.Clave.Trim = "49" Then
                    EXENTA += CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = EXENTA


        Catch EX As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) at the FactorSubcidio percentage and the
    ''' remainder (EXNDE). For example, an EXEN of 1000 at 40 gives 400 and 600.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim FACTOR As Double
        Dim EX_DEDUCIBLE As Double
        Dim EX_NO_DEDUCIBLE As Double

        Try
            CONCEPTOS = mCONCEPTOS

            ' A FactorSubcidio of 0 counts as false, so both targets keep their previous values
            ' instead of being set to 0 and 1000.
            If (gPARAMS02.FactorSubcidio) Then
                FACTOR = gPARAMS02.FactorSubcidio / 100
                EX_DEDUCIBLE = CONCEPTOS("EXEN").Total * FACTOR
                EX_NO_DEDUCIBLE = CONCEPTOS("EXEN").Total - EX_DEDUCIBLE
                CONCEPTOS("EXDED").Total = EX_DEDUCIBLE
                CONCEPTOS("EXNDE").Total = EX_NO_DEDUCIBLE
            End If


        Catch EX As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands all the work to GENERA_PERCEPCION_GRAVADA_ and only adds the message-box error
    ''' handling.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision in PIMSP as the sum of eight components, and also
    ''' stores two of them in PROIV and PROCV. Each component is a wage times a number of days times
    ''' a percentage rate from the rate table or the worker's employer registry.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SALARIO_MINIMO_ As Double
        Dim LIMITE_DESEMPLEO_SI_ As Double
        Dim LIMITE_DESEMPLEO_NO_ As Double

        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim POR_CUOTA_FIJA_PATRONAL_ As Double
        Dim POR_CUOTA_EXCEDENTE_PATRONAL_ As Double
        Dim POR_CUOTA_PENSIONADOS_PATRONAL_ As Double
        Dim POR_CUOTA_INVALIDEZ_PATRONAL_ As Double
        Dim POR_CUOTA_RIESGOS_PATRONAL_ As Double
        Dim POR_CUOTA_GUARDERIAS_PATRONAL_ As Double
        Dim POR_FIJO_INFONAVIT_ As Double
        Dim POR_FIJO_RETIRO_ As Double
        Dim POR_FIJO_CESANTIA_VEJEZ_ As Double
        Dim POR_CUOTA_INFONAVIT_ As Double


        Dim CUOTA_FIJA_PATRONAL_ As Double
        Dim CUOTA_EXCEDENTE_PATRONAL_ As Double
        Dim CUOTA_PENSIONADOS_PATRONAL_ As Double
        Dim CUOTA_RIESGOS_PATRONAL_ As Double
        Dim CUOTA_GUARDERIAS_PATRONAL_ As Double
        Dim RESULTADO_INVALIDEZ_PATRONAL_ As Double
        Dim RESULTADO_RETIRO_PATRONAL_ As Double
        Dim RESULTADO_CESANTIA_VEJEZ_ As Double
        Dim RESULTADO_PATRONAL_ As Double
        Dim mRESULTATO_INFONAVIT As Double

        Dim DIAS_INCAPACIDAD_ As Integer
        Dim DIAS_31_SI_FIN_MES_ As Integer
        Dim DIAS_NOMINA_ As Integer

        Dim FACTOR_29_DE_FEBRERO As Integer
        Dim DIAS_MES_ As Integer

        Dim mDATAROWS As DataRow()
        Dim mDATAROW As DataRow

        Dim RIESGO_TRABAJO_ As Double


        Try
            P = mPERIODO
            C = mCONCEPTOS

            ' The base wage is UMA_Diario when PIMSP has AplicaUma "SI", and the SalarioMinimoDf
            ' minimum wage otherwise. Both limits below are multiples of this base.
            SALARIO_MINIMO_ = IIf(C("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            LIMITE_DESEMPLEO_SI_ = SALARIO_MINIMO_ * 25
            LIMITE_DESEMPLEO_NO_ = SALARIO_MINIMO_ * 3

            ' Periods whose category starts with "S" get one extra day. DIAS_MES_ and
            ' FACTOR_29_DE_FEBRERO (always 0) do not change any result here.
            DIAS_31_SI_FIN_MES_ = IIf(Mid(P.Categoria, 1, 1) = "S", 1, 0)
            DIAS_MES_ = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
            FACTOR_29_DE_FEBRERO = 0
            '21/10/11 TABLA: PORCIMMS
            mDATAROWS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            ' The first row is the latest rate row dated on or before the period end. With no such
            ' row, every rate stays 0 and so every component is 0.
            If (mDATAROWS.Length > 0) Then
                mDATAROW = mDATAROWS(0)
                POR_CUOTA_FIJA_PATRONAL_ = mDATAROW("cfp")
                POR_CUOTA_EXCEDENTE_PATRONAL_ = mDATAROW("cpp")
                POR_CUOTA_PENSIONADOS_PATRONAL_ = mDATAROW("pdp")
                POR_CUOTA_RIESGOS_PATRONAL_ = mDATAROW("crpp")
                POR_FIJO_INFONAVIT_ = mDATAROW("ivp")
                POR_CUOTA_GUARDERIAS_PATRONAL_ = mDATAROW("guard")
                POR_FIJO_RETIRO_ = mDATAROW("ivst")
                POR_FIJO_CESANTIA_VEJEZ_ = IIf(Not IsDBNull(mDATAROW("retiro")), mDATAROW("retiro"), 0)
                POR_CUOTA_INVALIDEZ_PATRONAL_ = IIf(Not IsDBNull(mDATAROW("cvp")), mDATAROW("cvp"), 0)
                POR_CUOTA_INFONAVIT_ = IIf(Not IsDBNull(mDATAROW("APINF")), mDATAROW("APINF"), 0)
            End If
            ' These Double totals are rounded into Integers with banker's rounding, so 2.5 becomes
            ' 2. DIAS_NOMINA_ holds the absences other than incapacity (DAUS − DINCAP).
            DIAS_NOMINA_ = C("DAUS").Total - C("DINCAP").Total
            DIAS_INCAPACIDAD_ = C("DINCAP").Total

            ' A worker with no row in gdtREgPATRONALES gets a RIESGO_TRABAJO rate of 0, which
            ' zeroes the component that uses it.
            mDATAROWS = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If (mDATAROWS.Length > 0) Then
                mDATAROW = mDATAROWS(0)
                RIESGO_TRABAJO_ = mDATAROW("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO_ = 0
            End If

            '<==== INICIO 02/JUL/2024

            CUOTA_FIJA_PATRONAL_ = (SALARIO_MINIMO_) * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - DIAS_INCAPACIDAD_) * (POR_CUOTA_FIJA_PATRONAL_ / 100)
            'Debe ser comparado con 3 y 7 veces el smdf según sea el caso '06/MAR/11
            If (mTRABAJADOR.SueldoIntegrado > LIMITE_DESEMPLEO_NO_) Then
                ' Only the part of the integrated wage above three base wages is charged. For
                ' example, base 100, integrated wage 400, 16 − 2 = 14 days and rate 1.1 gives 300
                ' × 14 × 0.011 = 46.2.
                CUOTA_EXCEDENTE_PATRONAL_ = (mTRABAJADOR.SueldoIntegrado - LIMITE_DESEMPLEO_NO_) * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - DIAS_INCAPACIDAD_) * (POR_CUOTA_EXCEDENTE_PATRONAL_ / 100)
            Else
                CUOTA_EXCEDENTE_PATRONAL_ = 0
            End If

            CUOTA_PENSIONADOS_PATRONAL_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - DIAS_INCAPACIDAD_) * (POR_CUOTA_PENSIONADOS_PATRONAL_ / 100)

            CUOTA_RIESGOS_PATRONAL_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - DIAS_INCAPACIDAD_) * (POR_CUOTA_RIESGOS_PATRONAL_ / 100)
            ' This component and the ones after it subtract both incapacity and other absence
            ' days, while the earlier ones subtract only incapacity.
            CUOTA_GUARDERIAS_PATRONAL_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (RIESGO_TRABAJO_ / 100)

            ' At or above 25 base wages, the wage used becomes the base times the ivst column
            ' value instead of the integrated wage. The same switch repeats for the cesantía term
            ' below.
            If (mTRABAJADOR.SueldoIntegrado >= LIMITE_DESEMPLEO_SI_) Then
                RESULTADO_INVALIDEZ_PATRONAL_ = SALARIO_MINIMO_ * POR_FIJO_RETIRO_ * (P.Dias + DIAS_31_SI_FIN_MES_ - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (POR_FIJO_INFONAVIT_ / 100)
            Else
                RESULTADO_INVALIDEZ_PATRONAL_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (POR_FIJO_INFONAVIT_ / 100)
            End If
            RESULTADO_RETIRO_PATRONAL_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (POR_CUOTA_GUARDERIAS_PATRONAL_ / 100)

            '==<

            If (mTRABAJADOR.SueldoIntegrado >= LIMITE_DESEMPLEO_SI_) Then
                RESULTADO_CESANTIA_VEJEZ_ = SALARIO_MINIMO_ * POR_FIJO_RETIRO_ * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (POR_CUOTA_INVALIDEZ_PATRONAL_ / 100)
                ' The INFONAVIT figure is based on DNOM + SEPD + DPEND rather than period days,
                ' and it is not part of RESULTADO_PATRONAL_.
                mRESULTATO_INFONAVIT = SALARIO_MINIMO_ * (C("DNOM").Total + C("SEPD").Total + C("DPEND").Total) * (POR_CUOTA_INFONAVIT_ / 100)
            Else
                RESULTADO_CESANTIA_VEJEZ_ = mTRABAJADOR.SueldoIntegrado * (P.Dias + DIAS_31_SI_FIN_MES_ + FACTOR_29_DE_FEBRERO - (DIAS_INCAPACIDAD_ + DIAS_NOMINA_)) * (POR_CUOTA_INVALIDEZ_PATRONAL_ / 100)
                mRESULTATO_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (C("DNOM").Total + C("SEPD").Total + C("DPEND").Total) * (POR_CUOTA_INFONAVIT_ / 100)
            End If

            RESULTADO_PATRONAL_ = CUOTA_FIJA_PATRONAL_ + CUOTA_EXCEDENTE_PATRONAL_ + CUOTA_PENSIONADOS_PATRONAL_ + CUOTA_RIESGOS_PATRONAL_ + CUOTA_GUARDERIAS_PATRONAL_ + RESULTADO_INVALIDEZ_PATRONAL_ + RESULTADO_RETIRO_PATRONAL_ + RESULTADO_CESANTIA_VEJEZ_


            C("PROIV").Total = RESULTADO_INVALIDEZ_PATRONAL_
            C("PROCV").Total = RESULTADO_CESANTIA_VEJEZ_

            C("PIMSP").Total = RESULTADO_PATRONAL_


        Catch EX As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes PINFP as 5% of the integrated wage times the period days, plus the month-end
    ''' adjustments, minus DAUS rounded to whole days. For example, a wage of 400 with 15 days,
    ''' FACTOR 1 and one absence gives 400 × 15 × 0.05 = 300.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_30_SI_FIN_MES_ As Integer
        Dim DIAS_MES_ As Integer
        Dim FACTOR As Integer
        Dim DIAS_AUS As Integer

        Try
            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            DIAS_30_SI_FIN_MES_ = IIf(Mid(P.Categoria, 1, 1) = "S", 1, 0)
            DIAS_MES_ = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
            FACTOR = 0
            ' The extra day applies only in a 31-day month, for a "Q" category period that closes
            ' the month, for a worker whose type starts with "C", and when PagoConfianza is on.
            If (DIAS_MES_ = 31) And (Mid(P.Categoria, 1, 1) = "Q") And (P.IsMesFin) And (Mid(T.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza) Then
                FACTOR = 1
            End If
            DIAS_AUS = C("DAUS").Total
            C("PINFP").Total = T.SueldoIntegrado * (P.Dias + DIAS_30_SI_FIN_MES_ + FACTOR - DIAS_AUS) * 0.05

        Catch EX As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the AGUI provision as the annual aguinaldo days divided by 365, times the days paid
    ''' this period, times the daily wage. It is 0 when no row for the worker type and seniority is
    ''' found in dbTIPOSINTEGRACION.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim A As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim DIAS_30_SI_FIN_MES_ As Integer
        Dim DIAS_MES_ As Integer
        Dim FACTOR As Integer
        Dim mDATAROW As DataRow()

        Dim mPROV_AGUI_ As Double
        Dim AÑOS_ As Integer


        Try
            C = mCONCEPTOS
            A = mTRABAJADOR
            P = mPERIODO
            DIAS_30_SI_FIN_MES_ = IIf(Mid(P.Categoria, 1, 1) = "S", 1, 0)
            DIAS_MES_ = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
            FACTOR = 0
            ' This uses the same 31-day quincenal month-end rule as the INFONAVIT provision,
            ' adding one paid day.
            If (DIAS_MES_ = 31) And (Mid(P.Categoria, 1, 1) = "Q") And (P.IsMesFin) And (Mid(A.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza) Then
                FACTOR = 1
            End If
            ' Completed years plus one, so someone hired in December with a period ending
            ' the next January gets 0 + 1 = 1.
            AÑOS_ = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is matched as text against the antiguedad column, together with the
            ' trimmed worker type as CLAVE_FACTOR.
            mDATAROW = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AÑOS_ & "'")

            mPROV_AGUI_ = 0
            If mDATAROW.Length > 0 Then
                ' For example, 15 aguinaldo days with DNOM 12.5 + SEPD 2.5 + DPEND 0 and a daily
                ' wage of 300 gives 15/365 × 15 × 300 ≈ 184.93. DNOM and SEPD must be computed
                ' first.
                mPROV_AGUI_ = ((CInt(mDATAROW(0)("dias_aguinaldo")) / 365) * (C("DNOM").Total + C("SEPD").Total + C("DPEND").Total + FACTOR)) * mTRABAJADOR.SueldoDiario
            End If

            C("AGUI").Total = mPROV_AGUI_
        Catch EX As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & EX.Message)
        End Try

    End Function


End Class
