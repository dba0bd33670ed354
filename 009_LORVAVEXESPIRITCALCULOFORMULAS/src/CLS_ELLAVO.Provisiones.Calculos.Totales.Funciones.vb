' Payroll formula routines that read totals of named concepts from the concept collection and
' write results back into other named concepts, using a worker, a period, lookup tables and the
' global parameters in gPARAMS02. The provision routines look up day counts and premium
' percentages in dbTIPOSINTEGRACION by worker type and seniority and prorate them over the days
' paid. The totals routines build PERC, DEDU, EXEN and the PGR sums, and the payment routines take
' PERC minus DEDU, so PERC and DEDU must be computed before CHEQ, TOTA or CHEQ1, and EXEN before
' its deductible split. Every routine catches its own exception and shows it in a message box
' instead of rethrowing, so concepts written before the failing step keep their new values and the
' caller gets no error.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADORc
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CLS_PERIODOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Aguinaldo provision: yearly aguinaldo days prorated by the days paid (DNOM plus DPEND) and
    ''' multiplied by the daily wage. Example: 15 days in the table, DNOM 14, DPEND 1 and daily wage
    ''' 300 give 15 / 365 * 15 * 300 = 184.93.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim dr As DataRow()
        Dim mVALUE As Double
        Dim mANTIGUEDAD As Integer

        Try

            mCONCEPTOSc = mCONCEPTOS

            'Calcular MI ANTIGUEDAD EN AŃOS
            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Completed years are counted, so hiring in December with a period ending the
            ' next January gives 0 + 1 = 1.
            ' Apostrophes are doubled so the worker type fits the filter expression. With no
            ' matching row the provision is written as 0.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & mANTIGUEDAD & "'")

            If dr.Length > 0 Then

                ' VB's "/" always yields a Double, so 15 / 365 is not truncated to zero. A null
                ' dias_aguinaldo makes CInt throw, which lands in the Catch and leaves AGUI
                ' unchanged.
                mVALUE = (CInt(dr(0)("dias_aguinaldo")) / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            ' mVALUE starts at 0, so with no table row AGUI is overwritten with 0 rather than
            ' keeping a previous value.
            mCONCEPTOSc("AGUI").Total = mVALUE

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision with the same proration as the aguinaldo one, using dias_vacaciones.
    ''' Example: 12 days, 15 days paid and daily wage 300 give 12 * 15 * 300 / 365 = 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim dr As DataRow()
        Dim mVALUE As Double
        Dim mANTIGUEDAD As Integer

        Try


            mCONCEPTOSc = mCONCEPTOS

            'Calcular MI ANTIGUEDAD EN AŃOS
            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & mANTIGUEDAD & "'")

            Dim nDIAS As Integer

            If dr.Length > 0 Then

                ' The Object column is converted implicitly to Integer, so a fractional value in
                ' the table is rounded to a whole number of days.
                nDIAS = dr(0)("dias_vacaciones")

                mVALUE = nDIAS / 365 * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTOSc("PVAC").Total = mVALUE

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation provision multiplied by porcentaje_prima as a
    ''' percentage. Example: 147.95 at 25 gives 147.95 * 0.25 = 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim dr As DataRow()
        Dim mVALUE As Double
        Dim mANTIGUEDAD As Integer

        Try


            mCONCEPTOSc = mCONCEPTOS

            'Calcular MI ANTIGUEDAD EN AŃOS
            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & mANTIGUEDAD & "'")

            Dim nDIAS As Integer
            Dim nPRIMA As Double

            If dr.Length > 0 Then

                nDIAS = dr(0)("dias_vacaciones")
                ' nPRIMA is a Double, so a fractional percentage from the table is kept as is.
                nPRIMA = dr(0)("porcentaje_prima")

                mVALUE = (nDIAS / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total) * mTRABAJADOR.SueldoDiario * (nPRIMA / 100)

            End If

            mCONCEPTOSc("PROPV").Total = mVALUE

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated wage over the period days less absence days taken from
    ''' DAUS. Example: integrated wage 400, 15 period days and 2 absences give 400 * 13 * 0.02 =
    ''' 104. Nothing stops the day count going below zero, in which case SAR becomes negative.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mVALOR As Double
                Dim mDAUS As Integer

                ' mDAUS is an Integer, so a fractional DAUS total is rounded before it is
                ' subtracted.
                mDAUS = .Item("DAUS").Total
                mVALOR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.02
                .Item("SAR").Total = mVALOR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites SAR with a fixed 210 for active workers of type SAB in company 003 and branch
    ''' 043, and leaves SAR unchanged for everyone else. It only has an effect if it runs after
    ''' c_SAR_PROVISION_SAR_, which would otherwise overwrite it.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Worker type, company and branch are trimmed before comparing, and the
                    ' comparison is case-sensitive.
                    If .Activo AndAlso .TipoTrabajador.Trim = "SAB" AndAlso (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then
                        mCONCEPTOS.Item("SAR").Total = 210.0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC as the sum of every concept whose trimmed type is exactly "P" and whose
    ''' Totaliza flag is set.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ' Resetting first keeps a second run from adding onto the previous sum.
            mCONCEPTOS("PERC").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU in the same way as PERC, from concepts of type "D" that have Totaliza set.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes the net pay (PERC minus DEDU) by payment type, compared trimmed and
    ''' case-insensitively. Card or check puts the net in CHEQ and zeroes TOTA; cash does the
    ''' reverse. Any other payment type leaves both concepts untouched, and a negative net is stored
    ''' as is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SOBREGIRO As Double

        Try
            With mCONCEPTOS
                SOBREGIRO = .Item("PERC").Total - .Item("DEDU").Total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = SOBREGIRO
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = SOBREGIRO
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay routing with overdraft tracking, which runs only when DEDU is nonzero. The net is
    ''' recorded through CLS_CONCEPTO.CreaSobreGiro for the worker, current sequence and period, and
    ''' SGIRO holds the size of a negative net. Example: PERC 1000 and DEDU 1200 give net -200,
    ''' SGIRO 200 and CHEQ -200 for a card worker.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SOBREGIRO As Double
        Dim SOBREGIRO_ANTERIOR As Double
        Try
            With mCONCEPTOS
                '---->Actualiza sobregiro
                SOBREGIRO = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is zero, CreaSobreGiro is not called and SGIRO keeps whatever value it
                ' already had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, SOBREGIRO, mPERIODO.Clave.Trim)
                    If SOBREGIRO < 0 Then
                        SOBREGIRO_ANTERIOR = SOBREGIRO * -1
                        .Item("SGIRO").Total = SOBREGIRO_ANTERIOR
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = SOBREGIRO
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = SOBREGIRO
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or check workers only, CHEQ1 is PERC less the totals of concepts 51, 59, 65 and
    ''' REDO rather than less DEDU. Cash workers keep their previous CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to the net pay for cash workers only. CHEQ is never touched here, and other
    ''' payment types keep their previous TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN sums the Exento amount of every concept in the collection, whatever its type or
    ''' Totaliza flag. Deductions contribute nothing when fnAplicaSaldoSyDeducciones has already
    ''' zeroed their Exento.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nEXEN As Double

        Try
            nEXEN = 0
            For Each mCONCEPTO In mCONCEPTOS
                nEXEN += mCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = nEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into a deductible part (EXDED) and the
    ''' remainder (EXNDE). Example: EXEN 1000 with factor 53 gives EXDED 530 and EXNDE 470. A zero
    ''' factor leaves both concepts untouched, and EXEN must already be computed.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nFACTOR As Double
        Dim nEXEN As Double, nPEXEN As Double
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    nFACTOR = gPARAMS02.FactorSubcidio / 100
                    'Importe Deducible
                    nPEXEN = .Item("EXEN").Total * nFACTOR
                    'Importe No Deducible
                    nEXEN = .Item("EXEN").Total - nPEXEN
                    .Item("EXDED").Total = nPEXEN
                    .Item("EXNDE").Total = nEXEN
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PGR1, PGR2 and PGR3 from scratch by summing Gravado over concepts whose Reglamento
    ''' is 80, 86 or 79 respectively. Any amounts added earlier through fnREGLAMENTO_IMPUESTOS are
    ''' replaced.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim PGR1 As Double, PGR2 As Double, PGR3 As Double

        Try
            With mCONCEPTOS
                PGR1 = 0
                PGR2 = 0
                PGR3 = 0
                For Each mCONCEPTO In mCONCEPTOS
                    Select Case mCONCEPTO.Reglamento
                        Case 80 : PGR1 += mCONCEPTO.Gravado
                        Case 86 : PGR2 += mCONCEPTO.Gravado
                        Case 79 : PGR3 += mCONCEPTO.Gravado
                    End Select
                Next
                .Item("PGR1").Total = PGR1
                .Item("PGR2").Total = PGR2
                .Item("PGR3").Total = PGR3
            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 2% payroll tax (2%SN), its base (B2%N) and the IETU base (BIETU) in one pass.
    ''' All three are zeroed first so that repeated runs do not accumulate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim sCONCEPTO As String

        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            'CALCULO PARA EL 2%
            For Each mCONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas makes the search match whole list entries only, so
                ' key "1" is not found inside an entry such as "10".
                sCONCEPTO = mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the parameter list before searching. InStr returns 0
                ' when the key is absent, so any nonzero position counts as a match, and only
                ' nonzero, totalized perceptions enter the 2% base.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & sCONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The parameter is applied as a fraction. If it held 0.02, a concept total of
                    ' 5000 would add 100 to 2%SN and 5000 to B2%N.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If

                'CALCULO ESPECIALE PARA IETU -> FUENTE UTILIDADES
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' Unlike the 2% base, the IETU base takes any listed concept regardless of
                    ' type, Totaliza flag or a zero total. Here the list also gets a trailing
                    ' comma before the search.
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a worker who is not calculated, the worker's incapacity, vacation and absence days are
    ''' copied into DINCAP, DVAC and DAUS, and the pay concept is zeroed. Card and check workers get
    ''' CHEQ zeroed; every other payment type, not only cash, gets TOTA zeroed.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Foreign currency pay routine, which acts only when 01A has a captured amount. 01A is taken
    ''' from the first nonzero capture, and half of it becomes the cash amount. Concept 61 then
    ''' takes its own capture or that cash half less 65A, and concept 50 takes its own capture or 61
    ''' less CHEQ. Example: 01A 8500 gives a cash half of 4250; with 65A 250 and CHEQ 1500, 61
    ''' becomes 4000 and 50 becomes 2500.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIAS As Integer
        Dim mFALTAS As Integer
        Dim mEFECTIVO As Double

        Try
            With mPERIODO
                With mCONCEPTOS
                    mDIAS = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    mFALTAS = .Item("50").Total
                    ' Cap1 is multiplied by the exchange rate, and Cap2 or Cap3 is taken as is.
                    ' Example: Cap1 of 500 at a rate of 17 gives 8500, and the cash half is
                    ' 4250.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            mEFECTIVO = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            mEFECTIVO = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            mEFECTIVO = .Item("01A").Total / 2
                        End If

                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' A computed 61 is stored back into Cap1 and marked as captured, and
                            ' an incidence is inserted for the worker. A later run therefore takes
                            ' the Cap1 branch and keeps this value.
                            .Item("61").Total = mEFECTIVO - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' A captured Cap1 for 50 is reduced by CHEQ, and the reduced amount is
                            ' written back into Cap1 before it becomes the total and is saved as
                            ' an incidence.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a single concept's taxable part (Total less Exento) to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento of 80, 86 or 79. It never resets these sums, so the caller must zero them
    ''' before a pass over the concepts, and c_PGR1_PERCEPCION_GRAVADA_ replaces whatever this
    ''' routine has accumulated.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento

                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Prepares deductions, meaning concepts of type "D" compared trimmed and case-insensitively. A
    ''' captured deduction takes its first nonzero capture, or 0 when all three captures are zero.
    ''' An uncaptured deduction that keeps a balance is handed to fnCALCULaSALDoCONCEPTo with
    ''' Operacion, but only when AplicaSaldos is true; other uncaptured deductions keep their Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Zeroing Exento and Gravado for every deduction keeps deductions out of the
                    ' EXEN and PGR sums computed later from these fields.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

End Class
