' Computes one worker's payroll concept totals for one period. Each function reads and writes
' entries of a shared concept collection keyed by short codes, so results pass between functions
' through that collection rather than through return values. The aguinaldo, vacation and
' vacation-premium provisions look up days and a premium percentage in dbTIPOSINTEGRACION by
' worker type and seniority, while SAR uses the integrated salary and absence days. The totalizers
' sum perceptions and deductions, and the payment routines then split the net by payment type, so
' PERC and DEDU must be filled before the net-pay routines run, and EXEN before c_EXEN_DEDUCIBLE_.
' Each function catches its own exception and shows a message box, leaving in place any totals
' already written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_REPORTE_PDF
Imports LORVAVEX.ESPIRIT.MOD_CLASE_PDF
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ESPIRIT.CLS_FORMULARIO
Imports LORVAVEX.ESPIRIT.MOD_IMPRESION_GLOBAL
Imports System.Net.Mail
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_IXRALIO

    ''' <summary>
    ''' PROVISION DE AGUINALDO
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hROWS As DataRow()
        Dim hANTIGUEDAD As Integer
        Dim hDiasAguinaldo As Double
        Try
            hCONCEPTOS = mCONCEPTOS
            ' Completed years of service plus 1: hired in December with the period ending the
            ' next January gives 0 + 1 = 1.
            hANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The worker type is trimmed and its single quotes are doubled so the DataTable filter
            ' expression stays valid. Seniority is compared as a quoted string, and only the first
            ' matching row is used.
            hROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CStr(hANTIGUEDAD) & "'")
            hDiasAguinaldo = 0
            If hROWS.Length > 0 Then
                ' The "/" operator divides as floating point. Example: dias_aguinaldo 15, DNOM
                ' plus DPEND 14 days and a daily salary of 300 give 15 / 365 * 14 * 300 ≈ 172.60.
                hDiasAguinaldo = (CInt(hROWS(0).Item("dias_aguinaldo")) / 365) * (hCONCEPTOS("DNOM").Total + hCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' AGUI is always overwritten, with 0 when no row matches the worker type and
            ' seniority.
            hCONCEPTOS("AGUI").Total = hDiasAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION DE VACACIONES
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hROWS As DataRow()
        Dim hANTIGUEDAD As Integer
        Dim hDiasVacaciones As Double
        Try
            hCONCEPTOS = mCONCEPTOS
            ' Seniority is computed as in the aguinaldo provision, completed years plus one, so
            ' both provisions read the same row of the table.
            hANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            hROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CStr(hANTIGUEDAD) & "'")
            hDiasVacaciones = 0
            If hROWS.Length > 0 Then
                ' Example: dias_vacaciones 12, 14 period days and a daily salary of 300 give 12 /
                ' 365 * 14 * 300 ≈ 138.08.
                hDiasVacaciones = (CInt(hROWS(0).Item("dias_vacaciones")) / 365) * (hCONCEPTOS("DNOM").Total + hCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' PVAC is replaced on every call and becomes 0 when no matching row exists.
            hCONCEPTOS("PVAC").Total = hDiasVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION DE PRIMA VACACIONAL
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hROWS As DataRow()
        Dim hANTIGUEDAD As Integer
        Dim hDiasVacaciones As Integer
        Dim hPorcenprimavacaciones As Double
        Dim hProvisionPrimaVacaciones As Double
        Try
            hCONCEPTOS = mCONCEPTOS
            hANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            hROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CStr(hANTIGUEDAD) & "'")
            hProvisionPrimaVacaciones = 0
            If hROWS.Length > 0 Then
                hDiasVacaciones = CInt(hROWS(0).Item("dias_vacaciones"))
                hPorcenprimavacaciones = CDbl(hROWS(0).Item("porcentaje_prima"))
                ' This is the vacation provision scaled by the premium percentage, which is stored
                ' as a whole percent. Example: 12 days, 14 period days, a salary of 300 and
                ' porcentaje_prima 25 give about 138.08 * 0.25 ≈ 34.52.
                hProvisionPrimaVacaciones = ((hDiasVacaciones / 365) * (hCONCEPTOS("DNOM").Total + hCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (hPorcenprimavacaciones / 100)
            End If
            ' PROPV becomes 0 when the type and seniority lookup finds no row.
            hCONCEPTOS("PROPV").Total = hProvisionPrimaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION DE SAR
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hSAR As Double
        Dim hDIAS_AUSEN As Integer
        Try
            hCONCEPTOS = mCONCEPTOS
            ' The absence total is converted implicitly into an Integer, so a fractional DAUS
            ' value is rounded before use.
            hDIAS_AUSEN = hCONCEPTOS("DAUS").Total
            ' The rate is two percent of integrated salary over the days actually worked. Example:
            ' SueldoIntegrado 350, a 15-day period and 2 absences give 350 * 13 * 0.02 = 91.
            hSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - hDIAS_AUSEN) * 0.02
            ' A zero or negative result, such as when absences exceed the period days, is stored
            ' as 0.
            hSAR = IIf(hSAR <= 0, 0, hSAR)
            hCONCEPTOS("SAR").Total = hSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DESCUENTO FIJO DE SAR PARA UNA SUCURSAL
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            hCONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                ' This sets SAR to a fixed 210 only for an active "SAB" worker of company "003"
                ' and branch "043". If c_SAR_PROVISION_SAR_ runs after this function, it
                ' overwrites the fixed value.
                If .Activo AndAlso _
                    .TipoTrabajador.Trim = "SAB" AndAlso (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then
                    hCONCEPTOS("SAR").Total = 210
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO

        Try
            ' Both accumulators are reset first, so a repeated call on the same collection does
            ' not add onto the previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' A type "P" concept of class "AJUSTE" that also has Totaliza set is counted
                    ' in both PERC and NOGR. NOGR ignores Totaliza.
                    If .TipoConcepto.Trim = "P" And .Totaliza Then mCONCEPTOS("PERC").Total += .Total()
                    If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += .Total()
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Try
            ' DEDU is reset before summing so recalculation does not accumulate. Only type "D"
            ' concepts with Totaliza set contribute.
            mCONCEPTOS("DEDU").Total = 0
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    If .TipoConcepto.Trim = "D" And .Totaliza Then mCONCEPTOS("DEDU").Total += .Total()
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hPERCE_DEDUC As Double
        Try
            hCONCEPTOS = mCONCEPTOS
            ' The net is perceptions minus deductions. It is only meaningful after
            ' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ have filled PERC and DEDU.
            hPERCE_DEDUC = hCONCEPTOS("PERC").Total - hCONCEPTOS("DEDU").Total
            hCONCEPTOS("CHEQ").Total = 0
            hCONCEPTOS("TOTA").Total = 0
            hCONCEPTOS("TARJ").Total = 0
            ' The comparison is case-insensitive after trimming, and at most one of TARJ, CHEQ or
            ' TOTA receives the net. Any other payment type leaves all three at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                hCONCEPTOS("TARJ").Total = hPERCE_DEDUC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                hCONCEPTOS("CHEQ").Total = hPERCE_DEDUC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                hCONCEPTOS("TOTA").Total = hPERCE_DEDUC
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hPERCE_DEDUC As Double
        Try
            hCONCEPTOS = mCONCEPTOS
            hPERCE_DEDUC = hCONCEPTOS("PERC").Total - hCONCEPTOS("DEDU").Total


            ' The overdraft record is created only when deductions are nonzero, and it receives
            ' the signed net even when the net is positive. When DEDU is 0, SGIRO is left
            ' untouched.
            If hCONCEPTOS("DEDU").Total <> 0 Then

                CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, hPERCE_DEDUC, mPERIODO.Clave.Trim)

                ' SGIRO holds the size of a negative net. Example: PERC 1000 and DEDU 1200 give a
                ' net of -200, so SGIRO becomes 200.
                If hPERCE_DEDUC < 0 Then

                    Dim tempNum = hPERCE_DEDUC * -1

                    hCONCEPTOS("SGIRO").Total = tempNum
                Else
                    hCONCEPTOS("SGIRO").Total = 0
                End If

            End If

            hCONCEPTOS("CHEQ").Total = 0
            hCONCEPTOS("TOTA").Total = 0
            hCONCEPTOS("TARJ").Total = 0
            ' The net is still routed to the payment concept when it is negative, so TARJ, CHEQ or
            ' TOTA can hold a negative amount alongside SGIRO.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                hCONCEPTOS("TARJ").Total = hPERCE_DEDUC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                hCONCEPTOS("CHEQ").Total = hPERCE_DEDUC
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                hCONCEPTOS("TOTA").Total = hPERCE_DEDUC
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card or cheque payers get CHEQ1. For other payment types CHEQ1 keeps whatever
            ' value it already had.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Instead of the full DEDU total, only concepts 51, 59, 65 and REDO are
                    ' subtracted. Example: PERC 5000 with those four totalling 800 gives CHEQ1
                    ' 4200.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For cash payers TOTA is the full net. For other payment types TOTA is left as it was
            ' rather than reset.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim hEXENTO As Double
        Try
            hEXENTO = 0
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' A perception with a nonzero total adds its exempt amount. Concept "49" adds
                    ' its exempt amount whatever its type or total.
                    If (.TipoConcepto.Trim = "P" And .Total() <> 0) Or _
                        (.Clave.Trim = "49") Then
                        hEXENTO += .Exento
                    End If
                End With
            Next
            ' EXEN is replaced rather than accumulated, so the function gives the same result when
            ' called repeatedly.
            mCONCEPTOS("EXEN").Total = hEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hFACTOR As Double
        Dim hVALOR As Double
        Dim hEXEN As Double
        Try

            hCONCEPTOS = mCONCEPTOS
            ' FactorSubcidio is a whole percent. When it is 0, EXDED and EXNDE keep their previous
            ' values. Example: EXEN 1000 and a factor of 30 give EXDED 300 and EXNDE 700.
            If gPARAMS02.FactorSubcidio <> 0 Then
                hFACTOR = gPARAMS02.FactorSubcidio / 100
                hVALOR = (hCONCEPTOS("EXEN").Total) * hFACTOR
                hEXEN = hCONCEPTOS("EXEN").Total - hVALOR
                hCONCEPTOS("EXDED").Total = hVALOR
                hCONCEPTOS("EXNDE").Total = hEXEN
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim hGRAVADO As Double
        Dim hGRAVADO2 As Double
        Dim hGRAVADO3 As Double
        Try

            hGRAVADO = 0
            hGRAVADO2 = 0
            hGRAVADO3 = 0
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' Taxable amounts are grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and
                    ' 79 to PGR3. Concepts with any other value are ignored.
                    Select Case .Reglamento
                        Case 80
                            hGRAVADO += .Gravado
                        Case 86
                            hGRAVADO2 += .Gravado
                        Case 79
                            hGRAVADO3 += .Gravado
                    End Select
                End With
            Next
            ' All three totals are overwritten, so a group with no matching concepts becomes 0.
            mCONCEPTOS("PGR1").Total = hGRAVADO
            mCONCEPTOS("PGR2").Total = hGRAVADO2
            mCONCEPTOS("PGR3").Total = hGRAVADO3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim hCADENA As String
        Try
            ' The three accumulators are zeroed before the loop so each run rebuilds them from the
            ' current concept totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' The key matches only a whole entry between commas of the list, spaces
                    ' ignored.
                    hCADENA = .Clave.Trim & ","
                    ' InStr returns a position, and any nonzero position counts as True in this
                    ' And chain. Example: a list of "01, 02" becomes ",01,02,", which matches key
                    ' "01" but not key "1".
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & hCADENA) And _
                       .TipoConcepto.Trim = "P" And _
                       .Total() <> 0 And _
                       .Totaliza Then
                        ' The rate parameter multiplies the total directly, with no division by
                        ' 100, unlike FactorSubcidio. Example: a total of 5000 with a rate of 0.02
                        ' adds 100 to 2%SN and 5000 to B2%N.
                        mCONCEPTOS("2%SN").Total += (.Total * gPARAMS02._2PorcientoSobreNomina)
                        mCONCEPTOS("B2%N").Total += .Total
                    End If

                    ' The key must match a whole entry between commas, spaces ignored. This test
                    ' ignores type, total and Totaliza.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & .Clave.Trim & ",") Then
                        mCONCEPTOS("BIETU").Total += .Total
                    End If

                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The worker's incapacity, vacation and absence day counts are copied into their day
            ' concepts.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque payers get CHEQ zeroed. Every other payment type, including blank,
            ' gets TOTA zeroed instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim hPERIODO As CLS_PERIODO
        Dim hCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim hDIVISAS As Double
        Dim hDiasDeEstePeriodo As Integer
        Dim hSueldo50 As Double
        Try
            hPERIODO = mPERIODO
            hCONCEPTOS = mCONCEPTOS

            hDiasDeEstePeriodo = Date.DaysInMonth(Year(hPERIODO.FechaInicial), Month(hPERIODO.FechaInicial))
            hSueldo50 = hCONCEPTOS("50").Total

            ' The whole block is skipped unless 01A has a captured value. If only Cap2 is set,
            ' neither branch below assigns hDIVISAS, so it stays 0.
            If (hCONCEPTOS("01A").Cap1 <> 0) Or (hCONCEPTOS("01A").Cap2 <> 0) Or (hCONCEPTOS("01A").Cap3 <> 0) Then

                ' Cap1 is treated as an amount converted by gPARAMS02.TipoCambio, while Cap3 is
                ' used as is. Half of the result feeds concept 61. Example: Cap1 100 at a rate of
                ' 18 gives 01A 1800 and hDIVISAS 900.
                If hCONCEPTOS("01A").Cap1 <> 0 Then
                    hCONCEPTOS("01A").Total = hCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    hDIVISAS = hCONCEPTOS("01A").Total / 2
                ElseIf hCONCEPTOS("01A").Cap3 <> 0 Then
                    hCONCEPTOS("01A").Total = hCONCEPTOS("01A").Cap3
                    hDIVISAS = hCONCEPTOS("01A").Total / 2
                End If

                ' The first nonzero capture wins. Otherwise 61 is derived as half of 01A minus
                ' 65A, written back as Cap1, flagged as captured and recorded through
                ' InsertIncidencia. Example: 900 - 100 = 800.
                If hCONCEPTOS("61").Cap1 <> 0 Then
                    hCONCEPTOS("61").Total = hCONCEPTOS("61").Cap1
                ElseIf hCONCEPTOS("61").Cap2 <> 0 Then
                    hCONCEPTOS("61").Total = hCONCEPTOS("61").Cap2
                ElseIf hCONCEPTOS("61").Cap3 <> 0 Then
                    hCONCEPTOS("61").Total = hCONCEPTOS("61").Cap3
                Else
                    hCONCEPTOS("61").Total = hDIVISAS - hCONCEPTOS("65A").Total
                    hCONCEPTOS("61").Cap1 = hCONCEPTOS("61").Total
                    hCONCEPTOS("61").Capturado = True
                    hCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' A nonzero Cap1 is rewritten as itself minus CHEQ and then recorded again.
                ' Example: Cap1 800 and CHEQ 300 leave Cap1 and Total at 500.
                If hCONCEPTOS("50").Cap1 <> 0 Then
                    hCONCEPTOS("50").Cap1 = hCONCEPTOS("50").Cap1 - hCONCEPTOS("CHEQ").Total
                    hCONCEPTOS("50").Total = hCONCEPTOS("50").Cap1
                    hCONCEPTOS("50").Capturado = True
                    hCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf hCONCEPTOS("50").Cap2 <> 0 Then
                    hCONCEPTOS("50").Total = hCONCEPTOS("50").Cap2
                ElseIf hCONCEPTOS("50").Cap3 <> 0 Then
                    hCONCEPTOS("50").Total = hCONCEPTOS("50").Cap3
                Else
                    ' With nothing captured, 50 becomes 61 minus CHEQ. This value is stored as
                    ' Cap1 and recorded, so the next run goes through the Cap1 branch above.
                    hCONCEPTOS("50").Cap1 = hCONCEPTOS("61").Total - hCONCEPTOS("CHEQ").Total
                    hCONCEPTOS("50").Total = hCONCEPTOS("50").Cap1
                    hCONCEPTOS("50").Capturado = True
                    hCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim hIETU As Boolean
        Try
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' Each key is tested by a raw substring search of ConceptosIETU, with no comma
                    ' delimiting, and the flag is overwritten on each pass of the loop.
                    hIETU = InStr(gPARAMS02.ConceptosIETU, .Clave.Trim, CompareMethod.Binary)
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)
        Dim cCONCEPTO As CLS_CONCEPTO
        Try
            'PERCEPCIONES QUE NO TIENEN CALCULO
            For Each cCONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' Only perceptions still at 0 are touched here, so values computed earlier by
                    ' the formula functions are kept.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total() = 0 Then
                        'PERCEPCIONES CAPTURADAS
                        If .Capturado Then
                            ' The first nonzero capture in the order Cap1, Cap2, Cap3 becomes the
                            ' total. Uncaptured concepts stay at 0.
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                        'OBTENER SI ES EXENTO O GRAVADO--------------------------------------
                        .Exento = 0
                        ' Exento is cleared and Gravado equals the total only when ClaseCon is
                        ' exactly "NORMAL", a comparison that is untrimmed and case-sensitive.
                        ' Every other class, and every uncaptured concept, gets Gravado 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total(), 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

End Class
