' Computes payroll concept totals for one worker and period, writing each result into the shared
' CLS_COLLECTION_CONCEPTOS. Every method first checks the concept's Capturado flag and, when set,
' copies Cap1 into Total, so a manually entered value always overrides the calculation. The
' day-count methods pick a date window from mPERIODO, then count matching rows in a global
' DataTable (gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES) and store the count in both Cap1 and
' Total. The 51B and 51C methods derive tax amounts from CLS_IMPUESTOS results. Each method
' catches its own exceptions and shows them in a message box, so a failure in one concept does not
' stop the caller from running the next.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_PM_NF 
    Implements I_FORMULARIO

    ''' <summary>
    ''' When concept "84" is flagged Capturado, its Total is taken directly from Cap1. Otherwise
    ''' nothing is written, so Total keeps whatever value it already held. mTRABAJADOR and mPERIODO
    ''' are part of the common signature but are not read here.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                Else
                    'SE CAPTURA EN CAP1
                End If
            End With
        Catch ex As Exception
            ' Any exception from the lookups or assignment is shown with the method name as a
            ' prefix and is not rethrown, so control returns normally to the caller with Total
            ' possibly unchanged.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Applies the same captured-value rule as d_84_DUPLICADO_GAFETE_, but to concept "85". With no
    ''' capture, Total is left untouched.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                Else
                    'SE CAPTURA EN CAP1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Applies the same captured-value rule to concept "86". With no capture, Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                Else
                    'SE CAPTURA EN CAP1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets concept "51B" to a tax amount for up to three income concepts ("08A", "31" net of
    ''' "EX31", and "31A"). Each one counts only when its Reglamento equals 86. For each, it takes
    ''' the tax on the base pay plus a monthly share of the amount, subtracts the tax on the base
    ''' pay alone, and turns that difference into a rate per unit of the share. The rate is then
    ''' applied to the whole amount, and the three results are summed.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' cAuuIMPUESTOS holds the tax on base pay alone and serves as the fixed baseline.
        ' cAuuIMPUESTOSCON is reused for each "base plus share" calculation, and its ISPT is read
        ' right after each call. cAuuIMPUESTOSIN is declared but not called here.
        Dim cAuuIMPUESTOS As New CLS_IMPUESTOS
        Dim cAuuIMPUESTOSIN As New CLS_IMPUESTOS
        Dim cAuuIMPUESTOSCON As New CLS_IMPUESTOS
        Dim miConceptos As CLS_COLLECTION_CONCEPTOS
        ' DIASP here is a local Double that holds a monthly share of an amount. It is unrelated to
        ' the "DIASP" concept computed further down in this class.
        Dim SUELDO_DIARIO, TOTALP1, TOTALP2, TOTALP3, DIASP, TOTALTOTAL, PROMEDIO, imp1, imp2, imp3, isptot As Double
        Dim DIASDELMES As Integer
        Try

            ' miConceptos is the same collection object the caller passed in, so the Total written
            ' to "51B" is seen by the caller.
            miConceptos = mCONCEPTOS

            DIASDELMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The base is the daily wage times a flat 30, not the calendar days of the period's
            ' month. For example, a daily wage of 200 gives a base of 6000.
            SUELDO_DIARIO = mTRABAJADOR.SueldoDiario * 30
            TOTALP2 = 0.0
            TOTALP3 = 0.0
            ' The baseline tax is computed once, before the Capturado check. Every branch below
            ' subtracts this same ISPT, so it must stay ahead of them.
            cAuuIMPUESTOS.CalculoReglamento113SinSubsEmp_(SUELDO_DIARIO)
            ' A captured value replaces the whole calculation, and no clamping to zero is applied
            ' to it.
            If miConceptos("51B").Capturado = True Then
                miConceptos("51B").Total = miConceptos("51B").Cap1
            Else
                '-------------------------------
                'REGLAMENTO ACTUAL P3 PTUU
                If miConceptos("08A").Reglamento = 86 Then

                    ' TOTALP1 is reused as the current amount by each of the three branches. Each
                    ' branch overwrites it before use.
                    TOTALP1 = miConceptos("08A").Total

                    ' Converts the full amount to a monthly share using 30.4 days per month over a
                    ' 365-day year. For example, 3650 / 365 * 30.4 = 304.
                    DIASP = TOTALP1 / 365 * 30.4


                    TOTALTOTAL = SUELDO_DIARIO + DIASP
                    cAuuIMPUESTOSCON.CalculoReglamento113SinSubsEmp_(TOTALTOTAL)

                    ' isptot is the extra tax caused by adding the share to the base. If the base
                    ' plus 304 produces 30.4 more ISPT than the base alone, isptot is 30.4.
                    isptot = cAuuIMPUESTOSCON.ISPT - cAuuIMPUESTOS.ISPT

                    ' Guards the division. A zero amount gives a zero share and therefore zero tax
                    ' for this source, instead of a division by zero.
                    If DIASP <> 0 Then
                        PROMEDIO = isptot / DIASP
                        ' The rate per unit of share is applied to the full amount, not to the
                        ' share. Continuing the example, PROMEDIO = 30.4 / 304 = 0.1, so imp3 =
                        ' 3650 * 0.1 = 365.
                        imp3 = TOTALP1 * PROMEDIO

                    Else
                        imp3 = 0.0
                    End If

                Else
                    ' imp3 is assigned on every path of this block, so the final sum never reads a
                    ' leftover value from an earlier call.
                    imp3 = 0.0
                End If

                'REGLAMENTO ACTUAL P1
                If miConceptos("31").Reglamento = 86 Then

                    ' Only the part of "31" not covered by "EX31" is taxed. If EX31 exceeds 31,
                    ' the amount is negative, and so is the share and possibly the result. The
                    ' final clamp absorbs that.
                    TOTALP1 = miConceptos("31").Total - miConceptos("EX31").Total

                    DIASP = TOTALP1 / 365 * 30.4

                    TOTALTOTAL = SUELDO_DIARIO + DIASP
                    cAuuIMPUESTOSCON.CalculoReglamento113SinSubsEmp_(TOTALTOTAL)

                    isptot = cAuuIMPUESTOSCON.ISPT - cAuuIMPUESTOS.ISPT

                    If DIASP <> 0 Then
                        PROMEDIO = isptot / DIASP
                        imp1 = TOTALP1 * PROMEDIO
                        ' TOTALP2 starts at 0 and accumulates the results of the "31" and "31A"
                        ' branches. imp3 from "08A" is kept separate and added at the end.
                        TOTALP2 = TOTALP2 + imp1
                    Else
                        TOTALP2 = TOTALP2 + 0.0
                    End If
                Else
                    TOTALP2 = TOTALP2 + 0.0
                End If


                'REGLAMENTO ACTUAL P2
                If miConceptos("31A").Reglamento = 86 Then

                    ' The "31A" branch follows the same share, extra-tax and rate steps as the
                    ' "31" branch, but uses the concept's full Total with no exemption subtracted.
                    TOTALP1 = miConceptos("31A").Total

                    DIASP = TOTALP1 / 365 * 30.4

                    TOTALTOTAL = SUELDO_DIARIO + DIASP
                    cAuuIMPUESTOSCON.CalculoReglamento113SinSubsEmp_(TOTALTOTAL)

                    isptot = cAuuIMPUESTOSCON.ISPT - cAuuIMPUESTOS.ISPT

                    If DIASP <> 0 Then
                        PROMEDIO = isptot / DIASP
                        imp2 = TOTALP1 * PROMEDIO
                        TOTALP2 = TOTALP2 + imp2
                    Else
                        TOTALP2 = TOTALP2 + 0.0
                    End If
                Else
                    TOTALP2 = TOTALP2 + 0.0
                End If


                ' The final total is the sum of the up to three per-source tax amounts.
                miConceptos("51B").Total = TOTALP2 + imp3

                ' A negative sum, for example from an "EX31" larger than "31", is clamped to 0 so
                ' "51B" is never negative when calculated.
                If miConceptos("51B").Total < 0 Then
                    miConceptos("51B").Total = 0.0
                End If

            End If



        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept "51C" to the amount of "PGR3" multiplied by the effective tax rate of one
    ''' month's pay. mSALDOS is accepted but not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim cAuocla79 As CLS_CONCEPTO
        Dim I_DIAS_MES As Integer
        Dim salnom As Double = 0.0
        Dim ISRP3 As Double = 0.0
        Dim cAuuIMPUESTOS As New CLS_IMPUESTOS
        Dim importe_facapital As Double
        Try
            ' cAuocla79 refers to the collection's "51C" item, so assigning its Total updates the
            ' collection directly.
            cAuocla79 = mCONCEPTOS("51C")

            If cAuocla79.Capturado = True Then
                cAuocla79.Total = cAuocla79.Cap1
            Else
                I_DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly pay here uses the actual number of days in the month of FechaInicial,
                ' unlike the flat 30 used for "51B". A daily wage of 200 in a 31-day month gives
                ' 6200.
                salnom = mTRABAJADOR.SueldoDiario * I_DIAS_MES
                ' This uses CalculoReglamento113_, a different CLS_IMPUESTOS method from the
                ' SinSubsEmp variant used for "51B".
                cAuuIMPUESTOS.CalculoReglamento113_(salnom)
                ' ISRP3 is an average rate: the tax divided by the pay it was computed on. For
                ' example, an ISPT of 620 on 6200 gives 0.1.
                ISRP3 = cAuuIMPUESTOS.ISPT / salnom

                ' The rate is applied to the current Total of "PGR3", so "PGR3" must already be
                ' computed when this runs. With a "PGR3" total of 5000 and a rate of 0.1, "51C"
                ' becomes 500.
                importe_facapital = mCONCEPTOS("PGR3").Total * ISRP3
                cAuocla79.Total = importe_facapital
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "DAGU" is never calculated here. Only a captured Cap1 is copied into Total, and
    ''' otherwise Total is left as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                Else
                    'SE CAPTURA EN CAP1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept "DPTU" follows the same rule: only a captured Cap1 is copied into Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                Else
                    'SE CAPTURA EN CAP1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Counts the worker's rows of type 'F' in gdtFALTAS that fall inside the period window, and
    ''' stores the count in both Cap1 and Total of "DIASF". A captured Cap1 takes precedence. No
    ''' count is made unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012

        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' The outer With blocks for mTRABAJADOR and mCONCEPTOS are shadowed by the
                        ' innermost With, so every dot-prefixed member below belongs to mPERIODO.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Reached only when PagoVigencia is "NO". In the other case
                                ' nothing is written, so Cap1 and Total keep their prior values.
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates, and
                                ' any other value selects its regular start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    ' If the worker's last movement date lies inside the window,
                                    ' counting starts from that date. For example, with a window
                                    ' from day 1 to day 15 and a movement on day 10, only rows
                                    ' dated 10 to 15 count. A movement date outside the window
                                    ' leaves the window unchanged.
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Single quotes in the worker key are doubled so the key stays a
                                ' valid string literal in the DataTable filter expression. Both
                                ' date bounds are inclusive, and the dates are written in
                                ' day/month/year form.
                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                       "(fha194>='" & Format(tI, "dd/MM/yyyy") & "' and fha194<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                       "(tipo ='F')"

                                ' Select returns the matching DataRow array, so its Length is the
                                ' number of rows. Each matching row counts as one day, and no
                                ' match gives 0.
                                lRow = gdtFALTAS.Select(sSql).Length
                                ' For periods whose Categoria starts with "S", the count is capped
                                ' at 7. For example, 9 matching rows become 7.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7
                                mCONCEPTOS.Item("DIASF").Cap1 = lRow
                                ' The count goes into Cap1 as well as Total, so the stored capture
                                ' field reflects the calculated value after this method runs.
                                mCONCEPTOS.Item("DIASF").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts type 'PP' rows in gdtAUSENTISMOSc for "DPXP". Unlike the other day counts here, it
    ''' does not check PagoVigencia and applies no category cap, so any uncaptured "DPXP" is always
    ''' recomputed.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TRANSFERIDO DE SIC A CALCULO EN enero 03/2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' The window follows TipoCorteAusentismo, the same setting used for
                            ' the gdtFALTAS counts.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                tI = .FechaCorteInicial
                                tF = .FechaCorteFinal
                            Else
                                tI = .FechaInicial
                                tF = .FechaFinal
                            End If

                            'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                            If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                ' The window is narrowed to the last movement date when that date
                                ' falls inside it, as in the other counts.
                                tI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This table is filtered on the same cve146, fha194 and tipo columns
                            ' as gdtFALTAS, with tipo 'PP'.
                            sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                   "(fha194>='" & Format(tI, "dd/MM/yyyy") & "' and fha194<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='PP')"
                            lRow = gdtAUSENTISMOSc.Select(sSql).Length
                            '-------------------------------

                            mCONCEPTOS.Item("DPXP").Cap1 = lRow
                            ' Because there is no cap, Total equals the raw number of matching
                            ' rows.
                            mCONCEPTOS.Item("DPXP").Total = lRow
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' for "DINCAP". The count
    ''' is capped at 7 for "S" periods and at 15 in the "Q" case described below.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The incapacity counts use TipoCorteIncapacidades rather than
                                ' TipoCorteAusentismo, so their window can differ from the absence
                                ' counts in the same period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table uses the CLAVE_TRABAJADOR and FECHA columns instead
                                ' of cve146 and fha194. The quote doubling and inclusive date
                                ' bounds are the same as in the other filters.
                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                       "(FECHA>='" & Format(tI, "dd/MM/yyyy") & "' and FECHA<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                       "(tipo ='I') and " & _
                                       "(clasificacion = 'E')"

                                lRow = gdtINCAPACIDADES.Select(sSql).Length
                                ' The 7-day cap for "S" periods is applied first. Both caps can
                                ' never apply together, because the first letter of Categoria
                                ' cannot be both "S" and "Q".
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7
                                'PARA QUE LOS OFICIALES ADMINISTRATIVOS 
                                'NO SE EXCEDA DE MAS DE 15 DIAS
                                'POR ENFERMEDAD GENERAL
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                    mTRABAJADOR.CategoriaFactor = "C" And _
                                    gPARAMS02.PagoConfianza = True Then
                                    ' The 15-day cap needs all three conditions: a "Q" period, a
                                    ' CategoriaFactor of "C", and PagoConfianza true. For example,
                                    ' 18 rows become 15, while a "Q" worker with any other factor
                                    ' keeps 18.
                                    If lRow > 15 Then lRow = 15
                                End If
                                '-------------------------------

                                mCONCEPTOS.Item("DINCAP").Cap1 = lRow
                                mCONCEPTOS.Item("DINCAP").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts incapacity rows with clasificacion 'M' for "DIASM". It uses the same window, table
    ''' and caps as c_DINCAP_DiasIncapacidadEG.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The window again follows TipoCorteIncapacidades.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If
                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                                       "(FECHA>='" & Format(tI, "dd/MM/yyyy") & "' and FECHA<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                                       "(tipo ='I') and " & _
                                                       "(clasificacion = 'M')"
                                ' Only the clasificacion value differs from the 'E' count, so a
                                ' row is counted by at most one of these incapacity methods.
                                lRow = gdtINCAPACIDADES.Select(sSql).Length

                                ' The cap order matches the 'E' count: 7 for "S" periods, then 15
                                ' for the qualifying "Q" case.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7

                                'PARA QUE LOS OFICIALES ADMINISTRATIVOS 
                                'NO SE EXCEDA DE MAS DE 15 DIAS
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                    mTRABAJADOR.CategoriaFactor = "C" And _
                                    gPARAMS02.PagoConfianza = True Then
                                    If lRow > 15 Then lRow = 15
                                End If
                                '-------------------------------
                                mCONCEPTOS.Item("DIASM").Cap1 = lRow
                                ' The capped count is written to both Cap1 and Total of "DIASM".
                                mCONCEPTOS.Item("DIASM").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts incapacity rows with clasificacion 'T' for "DIAST", using the same window and caps as
    ''' the other two incapacity counts.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The cut-off choice comes from TipoCorteIncapacidades.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter selects tipo 'I' with clasificacion 'T' for this
                                ' worker within the inclusive date range.
                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                                        "(FECHA>='" & Format(tI, "dd/MM/yyyy") & "' and FECHA<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                                        "(tipo ='I') and " & _
                                                        "(clasificacion = 'T')"

                                lRow = gdtINCAPACIDADES.Select(sSql).Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7
                                'PARA QUE LOS OFICIALES ADMINISTRATIVOS 
                                'NO SE EXCEDA DE MAS DE 15 DIAS
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                                    mTRABAJADOR.CategoriaFactor = "C" And _
                                    gPARAMS02.PagoConfianza = True Then
                                    ' The 15-day limit applies only in the "Q" case with factor
                                    ' "C" and PagoConfianza true.
                                    If lRow > 15 Then lRow = 15
                                End If
                                '-------------------------------
                                mCONCEPTOS.Item("DIAST").Cap1 = lRow
                                mCONCEPTOS.Item("DIAST").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS for "DIASO", following the same window, gate and 7-day "S"
    ''' cap as c_DIASF_DiasFaltaInjustificada.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The window is chosen by TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the tipo value 'O' distinguishes this count from the other
                                ' gdtFALTAS counts.
                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                    "(fha194>='" & Format(tI, "dd/MM/yyyy") & "' and fha194<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                    "(tipo ='O')"
                                '-------------------------------
                                lRow = gdtFALTAS.Select(sSql).Length
                                ' There is no 15-day "Q" rule here. Only the 7-day cap for "S"
                                ' periods applies.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7
                                mCONCEPTOS.Item("DIASO").Cap1 = lRow
                                mCONCEPTOS.Item("DIASO").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS for "DIASP", with the same window, PagoVigencia gate and
    ''' 7-day "S" cap.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The window is chosen by TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' tipo 'P' is distinct from the 'PP' rows counted from
                                ' gdtAUSENTISMOSc, and this query runs against gdtFALTAS.
                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                       "(fha194>='" & Format(tI, "dd/MM/yyyy") & "' and fha194<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                       "(tipo ='P')"
                                '-------------------------------
                                lRow = gdtFALTAS.Select(sSql).Length
                                ' A count above 7 in an "S" period is reduced to 7 before it is
                                ' stored.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And lRow > 7 Then lRow = 7
                                mCONCEPTOS.Item("DIASP").Cap1 = lRow
                                mCONCEPTOS.Item("DIASP").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS for "DIASR". Its cap depends on the worker's payroll type
    ''' rather than on the period category.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'TRANSFERIDO DE SIC A CALCULO EN enero 03/ 2012
        Dim sSql As String
        Dim tF, tI As Date
        Dim lRow As Integer = 0
        'LEYENDA PARAMETROS
        'mTRABAJADOR = TRABAJADOR ACTIVO
        'mCONCEPTOS = OBJETO QUE CONTIENE LA COLECCION DE CONCEPTOS (ENTRADAS Y NO INFLUYENTES )
        'mPERIODO = DATOS DEL PERIODO CONTIENE LAS FECHAS DEL PERIODO
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            'AÒADIDO PARA LA FECHA DE ULTIMO MOVIMIENTO
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The window is chosen by TipoCorteAusentismo, and is narrowed to
                                ' the last movement date below.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    tI = .FechaCorteInicial
                                    tF = .FechaCorteFinal
                                Else
                                    tI = .FechaInicial
                                    tF = .FechaFinal
                                End If

                                'valida si fue movimiento aplicado o aldia en fecha ult movimiento
                                If mTRABAJADOR.FechaUltimoMov >= tI And mTRABAJADOR.FechaUltimoMov <= tF Then
                                    tI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter selects this worker's rows with tipo 'R' within the
                                ' inclusive dates.
                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                       "(fha194>='" & Format(tI, "dd/MM/yyyy") & "' and fha194<='" & Format(tF, "dd/MM/yyyy") & "') and " & _
                                       "(tipo ='R')"
                                '-------------------------------
                                lRow = gdtFALTAS.Select(sSql).Length

                                ' The cap is 6 and applies only when the trimmed ClaveTipoNomina
                                ' equals "1". For example, 8 rows become 6 for that payroll type,
                                ' while any other type keeps 8. The period's Categoria is not
                                ' checked.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lRow > 6 Then lRow = 6

                                mCONCEPTOS.Item("DIASR").Cap1 = lRow
                                ' The stored count replaces any earlier Cap1 and Total for
                                ' "DIASR".
                                mCONCEPTOS.Item("DIASR").Total = lRow
                            Else 'TRABAJADOR ACTIVO
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            ' Exceptions are shown and not rethrown, so whatever values "DIASR" had before the
            ' failure remain in place.
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try

    End Function


End Class
