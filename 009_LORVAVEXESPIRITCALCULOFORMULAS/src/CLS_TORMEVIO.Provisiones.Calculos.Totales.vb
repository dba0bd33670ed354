' Computes payroll provisions, totals and net-pay splits for one worker and period; every routine
' reads and writes the Total values of the shared concepts collection, looked up by concept code.
' The aguinaldo, vacation and vacation-premium provisions look up the row in dbTIPOSINTEGRACION
' that matches the worker type and seniority. They prorate its benefit days over 365 against the
' days paid (DNOM plus DPEND) and the daily wage. The net-pay routines read PERC and DEDU, and
' c_EXEN_DEDUCIBLE_ reads EXEN, so they give meaningful amounts only after those totals are
' filled. Each routine catches its own exceptions and shows a MessageBox, keeping any totals
' already written before the failure.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    '************************************************************
    '       FORMULARIO:     c_AGUI_PROVISION_AGUINALDO_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO
            Dim ANT As Integer
            Dim AGUI As Double = 0
            Dim adicional_quincena As Integer

            ' The extra day applies only when the period starts in a 31-day month, its category
            ' starts with Q, it is a month-end period, the worker type starts with C and
            ' PagoConfianza is set; it is then added to the paid-days base.
            Dim dias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            adicional_quincena = 0
            ' VB's And does not short-circuit, so every condition is evaluated; a missing
            ' TipoTrabajador throws here even when the month has 30 days, and the Catch then
            ' reports it.
            If dias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRAB.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                adicional_quincena = 1

            End If
            ' Completed years of service, plus 1. A worker hired in December with a period
            ' ending the next January gets 0 + 1 = 1.
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The filter compares seniority as a quoted text literal, and only the first matching
            ' row is used; with no match AGUI stays 0.
            Dim dataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If dataRows.Length > 0 Then
                ' The / is floating division. Example: 15 aguinaldo days, DNOM 15, DPEND 0, no
                ' extra day, daily wage 300 gives 15/365*15*300 = 184.93. A DBNull in
                ' dias_aguinaldo makes CInt throw into the Catch.
                AGUI = (CInt(dataRows(0)("dias_aguinaldo")) / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("DPEND").Total + adicional_quincena) * mTRABAJADOR.SueldoDiario
            End If

            ' Written even when no row matched, so a previous AGUI amount is overwritten with 0.
            mCONC.Item("AGUI").Total = AGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_PVAC_PROVISION_VACACIONES_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO
            Dim ANT As Integer
            Dim PVAC As Double = 0
            Dim adicional_quincena As Integer

            Dim dias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            adicional_quincena = 0
            ' Same extra-day rule as the aguinaldo provision, and again every operand of And is
            ' evaluated.
            If dias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRAB.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                adicional_quincena = 1

            End If
            ' Seniority is counted as in the aguinaldo provision: completed years plus one.
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Same lookup key as the aguinaldo provision, so both provisions use one row of the
            ' table for a given worker type and seniority.
            Dim dataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If dataRows.Length > 0 Then
                ' Example: 6 vacation days, 15 paid days, daily wage 300 gives 6/365*15*300 =
                ' 73.97.
                PVAC = (CInt(dataRows(0)("dias_vacaciones")) / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("DPEND").Total + adicional_quincena) * mTRABAJADOR.SueldoDiario
            End If

            ' Reset to 0 when the seniority row is missing, as with AGUI.
            mCONC.Item("PVAC").Total = PVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_PROPV_PROVISION_PRIMA_VACACIONES_()
    '
    ' MODULO:         Calculos
    '************************************************************
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANT As Integer
            Dim PROPV As Double = 0

            ' No extra 31st-day term here, unlike the aguinaldo and vacation provisions; the base
            ' is only DNOM plus DPEND.
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If dataRows.Length > 0 Then
                Dim vacaciones As Integer = CType(dataRows(0)("dias_vacaciones"), Integer)
                ' porcentaje_prima is a percentage, divided by 100 below.
                Dim porcentaje As Double = CType(dataRows(0)("porcentaje_prima"), Double)

                ' Example: 6 vacation days, 15 paid days, wage 300 and a 25 percent premium gives
                ' 73.97 * 0.25 = 18.49.
                PROPV = (vacaciones / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)
            End If


            ' Written as 0 when no matching seniority row exists.
            mCONC.Item("PROPV").Total = PROPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_SAR_PROVISION_SAR_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO
            Dim SAR As Double
            Dim AUS As Integer
            Dim adicional_quincena As Integer

            Dim dias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            adicional_quincena = 0
            If dias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRAB.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                adicional_quincena = 1

            End If
            ' DAUS is filled from the worker's absence days by c_NO_CALCULADO_INCAPACITADO. CInt
            ' uses banker's rounding, so an absence total of 2.5 counts as 2.
            AUS = CInt(mCONC.Item("DAUS").Total)
            ' Uses the integrated wage and the period's own day count instead of DNOM. Example:
            ' 400 * (15 + 0 - 2) * 0.02 = 104.
            SAR = TRAB.SueldoIntegrado * (PER.Dias + adicional_quincena - AUS) * 0.02
            ' No lower bound is applied, so more absence days than period days produce a negative
            ' SAR.
            mCONC.Item("SAR").Total = SAR


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_AYDE_Deportes_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

            ' The fixed 210 applies only to active workers of type SAB in company 003 and branch
            ' 043; the other tests compare trimmed text exactly.
            If TRAB.Activo = True Then
                If TRAB.TipoTrabajador.Trim = "SAB" Then
                    If TRAB.ClaveCompania.Trim = "003" And TRAB.ClaveSucursal.Trim = "043" Then
                        ' Outside that case AYDE is not reset and keeps whatever total it already
                        ' had.
                        mCONC.Item("AYDE").Total = 210
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_PERC_PERCEPCIONES_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim CONCEPTO As CLS_CONCEPTO

            ' Both accumulators are zeroed before the loop, so running this routine twice does not
            ' double the sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' PERC adds every perception (type P) marked Totaliza.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += CONCEPTO.Total
                End If

                ' NOGR adds type P concepts of class AJUSTE whether or not they are marked
                ' Totaliza. Because And does not short-circuit, ClaseCon is trimmed for every
                ' concept.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception

            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_DEDU_DEDUCCIONES_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim CONCEPTO As CLS_CONCEPTO

            ' Zeroed first so repeated runs do not accumulate.
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' Only deductions (type D) flagged Totaliza count toward DEDU.
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += CONCEPTO.Total

                End If
            Next

        Catch ex As Exception

            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_CHEQ_NOMINA_ELECTRONICA_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim TOTAL As Double

            ' Net pay; e.g. PERC 5000 and DEDU 1200 give 3800.
            TOTAL = CONC.Item("PERC").Total - CONC.Item("DEDU").Total

            ' All three payment totals are cleared, so exactly one receives the net and a payment
            ' type matching none of the three leaves all at 0.
            CONC.Item("CHEQ").Total = 0
            CONC.Item("TOTA").Total = 0
            CONC.Item("TARJ").Total = 0

            ' The comparison ignores case and surrounding spaces, so "tarjeta " also selects TARJ.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                CONC.Item("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONC.Item("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONC.Item("TOTA").Total = TOTAL

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim TOTAL As Double

            ' Same net as c_CHEQ_NOMINA_ELECTRONICA_, before the overdraft check.
            TOTAL = CONC.Item("PERC").Total - CONC.Item("DEDU").Total

            ' The overdraft record and SGIRO are handled only when there are deductions; with DEDU
            ' at 0, SGIRO keeps its previous value.
            If CONC.Item("DEDU").Total <> 0 Then
                ' aqui pongo el sobregiro
                CLS_CONCEPTO.CreaSobreGiro(TRAB.Clave.Trim, PER.SecuenciaActual, TOTAL, PER.Clave.Trim)
                ' CreaSobreGiro is called with the net even when it is positive; only SGIRO
                ' depends on the sign. Example: net -250 gives SGIRO 250.
                If TOTAL < 0 Then
                    Dim tmpSB As Double
                    tmpSB = TOTAL * -1
                    CONC.Item("SGIRO").Total = tmpSB
                Else
                    CONC.Item("SGIRO").Total = 0
                End If
            End If

            ' The negative net still flows into the payment total below, so with a -250 net a card
            ' payment gets TARJ -250 alongside SGIRO 250.
            CONC.Item("CHEQ").Total = 0
            CONC.Item("TOTA").Total = 0
            CONC.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                CONC.Item("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONC.Item("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONC.Item("TOTA").Total = TOTAL

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_CHEQ1_MONEDA_EXTRANJERA_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            ' CHEQ1 is computed only for card or cheque payment; for other types it is left
            ' untouched, not reset.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TOTAL As Double

                ' Subtracts only concepts 51, 59, 65 and REDO rather than DEDU. Example: PERC 5000
                ' minus 300, 100, 0 and 50 gives 4550.
                TOTAL = CONC.Item("PERC").Total - (CONC.Item("51").Total + CONC.Item("59").Total + CONC.Item("65").Total + CONC.Item("REDO").Total)
                CONC.Item("CHEQ1").Total = TOTAL

            End If

        Catch ex As Exception

            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_TOTA_NOMINA_EN_EFECTIVO_()
    '
    ' MODULO:         Calculos
    '************************************************************
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            ' Only cash payment sets TOTA; other payment types keep their current TOTA value.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Same PERC minus DEDU net that the nómina electrónica routines place in TOTA for
                ' cash payment.
                CONC.Item("TOTA").Total = CONC.Item("PERC").Total - CONC.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)

        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_EXEN_EXENTOS_NOMINA_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The accumulator is declared outside the Try, but the result is only written inside it,
        ' so an error leaves EXEN unchanged.
        Dim CONCEPTO As CLS_CONCEPTO
        Dim EXEN As Double = 0.0
        Try

            For Each CONCEPTO In mCONCEPTOS

                ' Counts the exempt part of every perception with a nonzero total, plus concept 49
                ' whatever its type or total.
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0.0) Or CONCEPTO.Clave.Trim = "49" Then
                    EXEN += CONCEPTO.Exento

                End If
            Next

            ' Example: perceptions with exempt parts 500 and 200 plus concept 49 with 100 give
            ' EXEN 800.
            mCONCEPTOS.Item("EXEN").Total = EXEN


        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_EXEN_DEDUCIBLE_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim FACTOR_DED As Double
            Dim EXDED As Double
            Dim EXNDED As Double


            ' With a zero factor neither EXDED nor EXNDE is written, so both keep earlier values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                FACTOR_DED = gPARAMS02.FactorSubcidio / 100

                ' FactorSubcidio is a percentage; EXEN 1000 and factor 30 give EXDED 300 and EXNDE
                ' 700, which always sum back to EXEN.
                EXDED = CONC.Item("EXEN").Total * FACTOR_DED
                EXNDED = CONC.Item("EXEN").Total - EXDED

                CONC.Item("EXDED").Total = EXDED
                CONC.Item("EXNDE").Total = EXNDED

            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_PGR1_PERCEPCION_GRAVADA_()
    '
    ' MODULO:         Calculos
    '************************************************************
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            ' Delegates the whole computation; this wrapper only adds the error message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    '************************************************************
    '       FORMULARIO:     c_DOS_POR_CIENTO_SN_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As String

            ' The three accumulators are zeroed first, so the loop sums from scratch.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each CONCEPTO In mCONCEPTOS

                ' The trailing comma makes the key match one entry of the comma-separated
                ' Conceptos2pSn list, e.g. "01," inside "01,05,".
                CONCEPTOS = CONCEPTO.Clave.Trim & ","


                ' InStr returns a 1-based position or 0; with Option Strict Off the Booleans
                ' become -1, so the bitwise And is nonzero only when every test holds.
                If InStr(gPARAMS02.Conceptos2pSn, CONCEPTOS) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    ' The parameter is used directly as a multiplier. Example: a 1000 perception
                    ' with a rate of 0.02 adds 20 to 2%SN and 1000 to its base B2%N.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += CONCEPTO.Total

                End If

                ' The IETU base uses the key without a comma and takes concepts of any type, even
                ' with a zero total.
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                    mCONCEPTOS.Item("BIETU").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)

        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_NO_CALCULADO_INCAPACITADO()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' These copies feed later routines; c_SAR_PROVISION_SAR_ reads DAUS as its absence
            ' days.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payment both clear CHEQ; any other payment type clears TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_01A_DIVISAS_EXTRANJERAS_()
    '
    ' MODULO:         Calculos
    '************************************************************

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim PER As CLS_PERIODO = mPERIODO
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DD_MM As Integer
            Dim MONEDA_EXTRANJERA As Double

            DD_MM = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))

            Dim AUS_II As Double = CONC.Item("50").Total

            ' Runs only when at least one of the three captured values of 01A is nonzero;
            ' otherwise 01A, 61 and 50 keep their current totals.
            If Not (CONC.Item("01A").Cap1 = 0&) Or (Not CONC.Item("01A").Cap2 = 0&) Or (Not CONC.Item("01A").Cap3 = 0&) Then

                If Not (CONC.Item("01A").Cap1 = 0&) Then
                    ' Cap1 is a foreign-currency amount converted with TipoCambio, e.g. 100 * 18 =
                    ' 1800, of which half (900) is kept. Cap2 and Cap3 are taken as already converted.
                    CONC.Item("01A").Total = CONC.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    MONEDA_EXTRANJERA = CONC.Item("01A").Total / 2

                ElseIf Not (CONC.Item("01A").Cap2 = 0&) Then
                    CONC.Item("01A").Total = CONC.Item("01A").Cap2
                    MONEDA_EXTRANJERA = CONC.Item("01A").Total / 2

                ElseIf Not (CONC.Item("01A").Cap3 = 0&) Then
                    CONC.Item("01A").Total = CONC.Item("01A").Cap3
                    MONEDA_EXTRANJERA = CONC.Item("01A").Total / 2

                End If

                ' A captured value for 61 takes priority, and then the half computed above is not
                ' used.
                If Not (CONC.Item("61").Cap1 = 0&) Then
                    CONC.Item("61").Total = CONC.Item("61").Cap1

                ElseIf Not (CONC.Item("61").Cap2 = 0&) Then
                    CONC.Item("61").Total = CONC.Item("61").Cap2

                ElseIf Not (CONC.Item("61").Cap3 = 0&) Then
                    CONC.Item("61").Total = CONC.Item("61").Cap3

                Else
                    ' Example: 01A Cap2 of 2000 gives a half of 1000; with 65A at 200, 61 becomes
                    ' 800.
                    CONC.Item("61").Total = MONEDA_EXTRANJERA - CONC.Item("65A").Total
                    ' Storing the result in Cap1 and recording an incidence means a later run
                    ' takes the Cap1 branch and reuses this amount instead of recomputing it.
                    CONC.Item("61").Cap1 = CONC.Item("61").Total
                    CONC.Item("61").Capturado = True
                    CONC.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' para pagar en efectivo
                If Not (CONC.Item("50").Cap1 = 0&) Then
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    CONC.Item("50").Total = CONC.Item("50").Cap1

                    ' An incidence is recorded only for Cap1 or the computed amount, not for Cap2
                    ' or Cap3.
                    CONC.Item("50").Capturado = True
                    CONC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf Not (CONC.Item("50").Cap2 = 0&) Then
                    CONC.Item("50").Total = CONC.Item("50").Cap2

                ElseIf Not (CONC.Item("50").Cap3 = 0&) Then
                    CONC.Item("50").Total = CONC.Item("50").Cap3

                Else
                    ' Reads CHEQ, so its result depends on the cheque total already computed.
                    ' Example: 61 at 800 and CHEQ at 500 give 300 in cash.
                    CONC.Item("50").Cap1 = CONC.Item("61").Total - CONC.Item("CHEQ").Total
                    CONC.Item("50").Total = CONC.Item("50").Cap1
                    CONC.Item("50").Capturado = True
                    ' As with 61, the stored Cap1 makes later runs reuse this amount through the
                    ' first branch.
                    CONC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function


    '************************************************************
    '       FORMULARIO:     c_IETU()
    '
    ' MODULO:         Calculos
    '************************************************************
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim CONCEPTO As CLS_CONCEPTO

        Try


            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                End If

            Next

        Catch ex As Exception
            ' Errors from enumerating the collection or trimming a Clave are reported here in the
            ' same way as in the other routines.
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

End Class
