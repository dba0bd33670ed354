' Computes payroll provisions and totals for one worker and one period by reading and writing the
' Total of concepts, looked up by clave, in the collection passed in. The provision methods for
' aguinaldo, vacaciones, prima and SAR take day counts from the TIPOSINTEGRACION table by worker
' type and years of service. Several of them add one extra day in 31-day month-end periods whose
' category starts with Q, for worker types starting with C. PERC and DEDU sum flagged perceptions
' and deductions, and the payment methods split their difference into TARJ, CHEQ or TOTA by
' TipoPago, so those sums must be current first. Every method catches its own exceptions and shows
' a message box, and any concept not yet written keeps its previous Total.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ' ****************************************************************************************************************************************************************
    '     LANRANIA
    ' ****************************************************************************************************************************************************************

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Declared without a return type and never assigning one, the function returns
            ' Nothing. Its only result is AGUI's Total in the concept collection. If the table
            ' lookup finds no row, AGUI is set to 0.
            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VP_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim VP_PERIODO As CLS_PERIODO = mPERIODO
            Dim dRESULTA As Double
            Dim iAntiguedad As Integer
            ' Days in the calendar month where the period starts; only 31 qualifies for the extra
            ' day below.
            Dim DIASMES As Integer = DateTime.DaysInMonth(Year(VP_PERIODO.FechaInicial), Month(VP_PERIODO.FechaInicial))
            Dim smeq As Integer = 0

            ' smeq adds one paid day only when all five tests hold: a 31-day month, a category
            ' starting with Q, a month-end period, a worker type starting with C and PagoConfianza
            ' on. VB's And evaluates every operand, so TipoTrabajador.Trim runs even when the
            ' month test fails.
            If DIASMES = 31 And Mid(VP_PERIODO.Categoria, 1, 1) = "Q" And VP_PERIODO.IsMesFin = True And Mid(VP_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                smeq = 1
            End If


            ' Completed years of service by FechaFinal: hired in December with the period ending
            ' the next January gives 0. The +1 makes the first year match antiguedad 1.
            iAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the integration row for the trimmed worker type and the seniority.
            ' Apostrophes are doubled so the DataTable filter stays well formed, and antiguedad is
            ' compared as a quoted literal. Only the first matching row is used.
            Dim rows() As Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & iAntiguedad & "'")
            If rows.Length > 0 Then

                ' Daily pay times the yearly share of bonus days, over the paid days. Example:
                ' dias_aguinaldo 15, DNOM 15, DPEND 0, smeq 1 and SueldoDiario 300 give 15/365 ×
                ' 16 × 300 ≈ 197.26. DNOM and DPEND are read as they stand, so they must hold this
                ' period's days before the call.
                dRESULTA = (CInt(rows(0)("dias_aguinaldo")) / 365) * (VP_CONCEPTOS("DNOM").Total + VP_CONCEPTOS("DPEND").Total + smeq) * mTRABAJADOR.SueldoDiario
            End If

            VP_CONCEPTOS("AGUI").Total = dRESULTA


        Catch ex As Exception
            ' On a failure, for example a DBNull dias_aguinaldo rejected by CInt, the message
            ' names the method and AGUI keeps its previous Total.
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as the aguinaldo provision, including the smeq day, but with dias_vacaciones from
    ''' the table, writing PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VP_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim VP_PERIODO As CLS_PERIODO = mPERIODO
            Dim dRESULTA As Double
            Dim iAntiguedad As Integer
            Dim DIASMES As Integer = DateTime.DaysInMonth(Year(VP_PERIODO.FechaInicial), Month(VP_PERIODO.FechaInicial))

            Dim smeq As Integer = 0

            If DIASMES = 31 And Mid(VP_PERIODO.Categoria, 1, 1) = "Q" And VP_PERIODO.IsMesFin = True And Mid(VP_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                smeq = 1
            End If

            iAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rows() As Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & iAntiguedad & "'")
            If rows.Length > 0 Then
                ' Example: dias_vacaciones 12, DNOM 15, DPEND 0, smeq 0 and SueldoDiario 300 give
                ' 12/365 × 15 × 300 ≈ 147.95. With no table row dRESULTA stays 0 and PVAC is
                ' cleared.
                dRESULTA = (CInt(rows(0)("dias_vacaciones")) / 365) * (VP_CONCEPTOS("DNOM").Total + VP_CONCEPTOS("DPEND").Total + smeq) * mTRABAJADOR.SueldoDiario
            End If

            VP_CONCEPTOS("PVAC").Total = dRESULTA


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The vacation premium is the vacation provision scaled by porcentaje_prima, but without the
    ''' smeq day, so in a qualifying 31-day month-end period its day base is one short of PVAC's.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iAntiguedad As Integer
            Dim dRESULTA As Double

            iAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rows() As Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & iAntiguedad & "'")
            If rows.Length > 0 Then

                Dim iDiasVacaciones As Integer = CInt(rows(0)("dias_vacaciones"))
                Dim dPorcentajePrima As Double = CDbl(rows(0)("porcentaje_prima"))
                ' The percentage is divided by 100, so 25 means 25%. Continuing the PVAC example
                ' with porcentaje_prima 25: 147.95 × 25/100 ≈ 36.99.
                dRESULTA = ((iDiasVacaciones / 365) * (VP_CONCEPTOS("DNOM").Total + VP_CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (dPorcentajePrima / 100)

            End If

            VP_CONCEPTOS("PROPV").Total = dRESULTA

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Takes 2% of the integrated daily salary times the worked days: the period's days plus smeq,
    ''' minus the absence days held in DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VP_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim VP_PERIODO As CLS_PERIODO = mPERIODO
            Dim dRESULTA As Double
            Dim iDIAS As Integer

            Dim DIASMES As Integer = DateTime.DaysInMonth(Year(VP_PERIODO.FechaInicial), Month(VP_PERIODO.FechaInicial))
            Dim smeq As Integer = 0

            If DIASMES = 31 And Mid(VP_PERIODO.Categoria, 1, 1) = "Q" And VP_PERIODO.IsMesFin = True And Mid(VP_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                smeq = 1
            End If

            ' DAUS is read as already set, for example by c_NO_CALCULADO_INCAPACITADO. CInt rounds
            ' a tie to the even integer, so 2.5 absence days become 2.
            iDIAS = CInt(VP_CONCEPTOS("DAUS").Total)

            ' Example: SueldoIntegrado 400, Dias 15, smeq 1 and DAUS 2 give 400 × 14 × 0.02 = 112.
            ' More absence days than paid days make the result negative.
            dRESULTA = mTRABAJADOR.SueldoIntegrado * ((VP_PERIODO.Dias + smeq) - iDIAS) * 0.02

            VP_CONCEPTOS("SAR").Total = dRESULTA

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VP_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' A fixed 210 goes to AYDE only for an active SAB worker at compania 003, sucursal
            ' 043. In every other case AYDE is not touched, so any Total it already holds stays.
            If VP_TRABAJADOR.Activo = True Then
                If VP_TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If VP_TRABAJADOR.ClaveCompania.Trim = "003" And VP_TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        VP_CONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

        End Try

    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VRSLT As CLS_CONCEPTO

            ' Both sums are zeroed first, so calling the method again recomputes them rather than
            ' adding to old values.
            VP_CONCEPTOS("PERC").Total = 0
            VP_CONCEPTOS("NOGR").Total = 0

            ' Scans every concept in the collection, so the concepts that feed PERC and NOGR must
            ' have their Totals set before this runs.
            For Each VRSLT In VP_CONCEPTOS
                If VRSLT.TipoConcepto.Trim = "P" And VRSLT.Totaliza = True Then
                    VP_CONCEPTOS("PERC").Total += VRSLT.Total
                End If

                ' NOGR takes perceptions of class AJUSTE whether or not they are flagged Totaliza,
                ' so one concept can feed both PERC and NOGR.
                If VRSLT.TipoConcepto.Trim = "P" And VRSLT.ClaseCon.Trim = "AJUSTE" Then
                    VP_CONCEPTOS("NOGR").Total += VRSLT.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VRSLT As CLS_CONCEPTO
            ' DEDU is reset and then summed from every deduction (type D) flagged Totaliza. The
            ' payment methods read it, so it must be current before they run.
            VP_CONCEPTOS("DEDU").Total = 0

            For Each VRSLT In VP_CONCEPTOS

                If VRSLT.TipoConcepto.Trim = "D" And VRSLT.Totaliza = True Then
                    VP_CONCEPTOS("DEDU").Total += VRSLT.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '/// **
            '/// ** DEFINICION DE VARIABLES
            '/// **
            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Net pay is taken from PERC and DEDU as they stand, so c_PERC_PERCEPCIONES_ and
            ' c_DEDU_DEDUCCIONES_ need to run first for a current figure. Example: PERC 5000 and
            ' DEDU 1200 give 3800.
            Dim VP_DIFERENCIA As Double = VP_CONCEPTOS("PERC").Total - VP_CONCEPTOS("DEDU").Total

            ' All three payment concepts are cleared so only the one chosen below carries the net.
            ' A TipoPago other than TARJETA, CHEQUE or EFECTIVO leaves all three at 0.
            VP_CONCEPTOS("CHEQ").Total = 0
            VP_CONCEPTOS("TOTA").Total = 0
            VP_CONCEPTOS("TARJ").Total = 0

            ' TipoPago is trimmed and upper-cased before the test, so 'tarjeta ' matches too.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                VP_CONCEPTOS("TARJ").Total = VP_DIFERENCIA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                VP_CONCEPTOS("CHEQ").Total = VP_DIFERENCIA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                VP_CONCEPTOS("TOTA").Total = VP_DIFERENCIA
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ' *******************************************************************************************************
    '   COPIA DE LA FORMULA DE CHEQ PERO INCLUYE CALCULO DE SOBRE_GIROS()
    ' *******************************************************************************************************
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            '/// **
            '/// ** DEFINICION DE VARIABLES
            '/// **
            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VP_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim VP_PERIODO As CLS_PERIODO = mPERIODO
            Dim VP_DIFERENCIA As Double = VP_CONCEPTOS("PERC").Total - VP_CONCEPTOS("DEDU").Total

            ' The overdraft step runs only when there are deductions. With DEDU at 0, SGIRO stays
            ' at 0.
            VP_CONCEPTOS("SGIRO").Total = 0
            If VP_CONCEPTOS("DEDU").Total <> 0 Then
                ' CreaSobreGiro receives the worker key, the period's current sequence, the signed
                ' net and the period key whenever DEDU is nonzero, including when the net is
                ' positive.
                CLS_CONCEPTO.CreaSobreGiro(VP_TRABAJADOR.Clave.Trim, _
                                   VP_PERIODO.SecuenciaActual, _
                                   VP_DIFERENCIA, _
                                   VP_PERIODO.Clave.Trim)

                ' SGIRO holds the shortfall as a positive amount: a net of -300 stores 300.
                If VP_DIFERENCIA < 0 Then
                    Dim dcantidad As Double = VP_DIFERENCIA * -1
                    VP_CONCEPTOS("SGIRO").Total = dcantidad
                Else
                    VP_CONCEPTOS("SGIRO").Total = 0
                End If

            End If

            VP_CONCEPTOS("CHEQ").Total = 0
            VP_CONCEPTOS("TOTA").Total = 0
            VP_CONCEPTOS("TARJ").Total = 0

            ' The payment concept still gets the signed net, so with a -300 net TARJ, CHEQ or TOTA
            ' holds -300 while SGIRO shows 300.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                VP_CONCEPTOS("TARJ").Total = VP_DIFERENCIA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                VP_CONCEPTOS("CHEQ").Total = VP_DIFERENCIA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                VP_CONCEPTOS("TOTA").Total = VP_DIFERENCIA
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' CHEQ1 is written only for card or cheque payment. For any other TipoPago it keeps
            ' its previous Total.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Subtracts four named concepts rather than DEDU. Example: PERC 5000, concept 51
                ' at 400, 59 at 100, 65 at 0 and REDO at 0.5 give 4499.5.
                VP_CONCEPTOS("CHEQ1").Total = VP_CONCEPTOS("PERC").Total - (VP_CONCEPTOS("51").Total + _
                                                                            VP_CONCEPTOS("59").Total + _
                                                                            VP_CONCEPTOS("65").Total + _
                                                                            VP_CONCEPTOS("REDO").Total)

            End If

        Catch ex As Exception

            MessageBox.Show("c_CHEQ1_ : " & ex.Message)

        End Try


    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '' ///******************************************************************
        '' /// OJO CUANDO EL TRABAJADOR EL TIPO DE PAGO SEA EFECTIVO.-
        '' ///******************************************************************

        Try

            ' For EFECTIVO this gives TOTA the same PERC minus DEDU that the CHEQ methods compute.
            ' For other payment types TOTA is left as it is.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                VP_CONCEPTOS("TOTA").Total = VP_CONCEPTOS("PERC").Total - VP_CONCEPTOS("DEDU").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VRSLT As CLS_CONCEPTO
            Dim dexento As Double = 0

            ' VB's And binds tighter than Or, so a concept qualifies when it is a perception with
            ' a nonzero Total, or when its clave is 49 whatever its type or Total.
            For Each VRSLT In mCONCEPTOS
                If VRSLT.TipoConcepto.Trim = "P" And VRSLT.Total <> 0 Or VRSLT.Clave.Trim = "49" Then
                    ' The Exento amount is summed, not Total. Example: perceptions with Exento 200
                    ' and 50, plus clave 49 with Exento 30, give EXEN 280.
                    dexento += VRSLT.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = dexento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '/// **
            '/// ** IMPORTE EXENTO DEDUCIBLE
            '/// **
            VP_CONCEPTOS("EXDED").Total = 0
            ' EXDED and EXNDE are set to 0 here, and nothing else in this method changes them.
            VP_CONCEPTOS("EXNDE").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The whole computation is in MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_, which gets the
            ' same worker, period and concepts. Its exceptions are reported under this method's
            ' name.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/// **
        '/// ** IMPUESTO SOBRE NOMINA
        '/// **
        Try

            Dim mcto As CLS_CONCEPTO
            Dim Conc As String

            ' All three totals are reset so each call sums from zero.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mcto In mCONCEPTOS
                Conc = (mcto.Clave.Trim & ",")
                ' InStr returns a position, so any nonzero value counts as True. Spaces are
                ' stripped from the parameter list and the clave is set between commas, so clave 1
                ' does not match 10. Example: with a rate of 0.02, a Totaliza perception of 1000
                ' adds 20 to 2%SN and 1000 to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Conc) And mcto.TipoConcepto.Trim = "P" And mcto.Total <> 0 And mcto.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += mcto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mcto.Total
                End If

                ' This test has no type or Totaliza filter, so any concept whose clave is listed
                ' in ConceptosIETU is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mcto.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mcto.Total
                End If

            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Copies the worker's incapacity and absence days into DINCAP and DAUS;
            ' c_SAR_PROVISION_SAR_ later reads DAUS.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' For card or cheque payment CHEQ is zeroed. Any other TipoPago, including EFECTIVO or
            ' an empty value, zeroes TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function


    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim _50 As Double
            Dim VP_PERIODO As CLS_PERIODO = mPERIODO
            Dim VP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASMES As Integer = DateTime.DaysInMonth(Year(VP_PERIODO.FechaInicial), Month(VP_PERIODO.FechaInicial))

            '0-01A-Ingresos En Dólares
            '1-01B-DEL 16 AL 31
            '2-03A-Recibido en Cheque
            '0-61-Depositado en Cta.
            '0-61H-Deposito HSBC
            '0-71R-Recibido en efectivo
            '0-7WH-Det de Efectivo

            Select Case mCONCEPTOS("50").Total
                ' With only Case Else, this branch runs for every value of concept 50.
                Case Else

                    ' Nothing is derived unless 01A has an amount in at least one capture column.
                    ' Otherwise 01A, 61 and 50 keep their Totals.
                    If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or _
                        mCONCEPTOS("01A").Cap3 <> 0 Then
                        ' 01A capturada en la primera columna
                        ' 01A captura
                        If mCONCEPTOS("01A").Cap1 <> 0 Then
                            ' Cap1 is converted with TipoCambio and Cap2 or Cap3 is taken as-is. Cap1 100
                            ' at rate 20 gives 2000 and _50 = 1000.
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                            _50 = mCONCEPTOS("01A").Total / 2
                        ElseIf mCONCEPTOS("01A").Cap2 <> 0 Then
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap2
                            _50 = mCONCEPTOS("01A").Total / 2
                        ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                            _50 = mCONCEPTOS("01A").Total / 2
                        End If

                        ' 61
                        If mCONCEPTOS("61").Cap1 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                        ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                        ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                        Else
                            ' With no captured 61, it becomes half of 01A minus 65A. The result is
                            ' stored in Cap1, marked Capturado and recorded as an incidence for
                            ' the worker, so on a later run Cap1 is nonzero and the stored amount
                            ' is taken as captured instead of being derived again. Example: 01A
                            ' 2000 and 65A 200 give 61 = 800.
                            mCONCEPTOS("61").Total = _50 - mCONCEPTOS("65A").Total
                            mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                            mCONCEPTOS("61").Capturado = True
                            mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' 50
                        If mCONCEPTOS("50").Cap1 <> 0 Then
                            ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                            mCONCEPTOS("50").Capturado = True
                            mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                        ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                        Else
                            ' Derived 50 is 61 less CHEQ, so CHEQ must already be computed.
                            ' Continuing the example, CHEQ 300 gives 50 = 500. Like 61, it is
                            ' saved to Cap1 and becomes a captured value on later runs.
                            mCONCEPTOS("50").Cap1 = (mCONCEPTOS("61").Total) - mCONCEPTOS("CHEQ").Total
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                            mCONCEPTOS("50").Capturado = True
                            mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If

            End Select

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mcto As CLS_CONCEPTO
            Dim Concpts As Boolean

            For Each mcto In mCONCEPTOS
                Concpts = InStr(gPARAMS02.ConceptosIETU, mcto.Clave.Trim)
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function


End Class
