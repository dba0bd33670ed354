' Computes payroll day counts and employer provisions for one worker and period, reading and
' writing the Total and Cap1 of concepts looked up by key in the shared concept collection. When a
' concept is marked as captured, most of the day methods take its Cap1 instead of computing.
' Settings come from the global gPARAMS02, and day counts come from the worker object or from
' global DataTables filtered by worker key and a date window. Many methods read totals that other
' methods here produce: DNOM needs DVAC, SEPD and the absence concepts; SEPD needs DNOM and DVIG;
' the provisions need DNOM, DPEND, DAUS and DINCAP. Results therefore depend on the order in which
' the caller runs them. Each method catches its own errors and shows them in a message box,
' leaving any total it had not yet written unchanged.
Imports ESPIRIT_MOD_Utils.VB_CLASES
Imports System
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_PERSONAL
Imports LORVAVEX.ESPIRIT.MOD_PRESUPUESTOS


Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO




    ''' <summary>
    ''' Counts the worker's type 'X' rows in gdtAUSENTISMOSc inside a date window and stores the
    ''' count as DIASX, one day per row. A captured DIASX wins, and when PagoVigencia is not "NO"
    ''' the existing total is left as it was. The window uses the period's cut dates when
    ''' TipoCorteAusentismo is "A", and its own dates otherwise. Its start moves up to
    ''' FechaUltimoMov when that date lies inside the window, bounds included. With a window from
    ''' day 1 to day 15 and a last movement on day 5, only rows from day 5 to day 15 count.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim DIASX As Integer = 0
            If mCON("DIASX").Capturado Then
                mCON("DIASX").Total = mCON("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mSeleccionAuxiliar As String
                Dim mFECHAINI As DateTime
                Dim mFECHAFIN As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINI = mPER.FechaCorteInicial
                    mFECHAFIN = mPER.FechaCorteFinal
                Else
                    mFECHAINI = mPER.FechaInicial
                    mFECHAFIN = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= mFECHAINI And mTRAB.FechaUltimoMov <= mFECHAFIN Then
                    mFECHAINI = mTRAB.FechaUltimoMov
                End If

                mSeleccionAuxiliar = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='X')"
                DIASX = gdtAUSENTISMOSc.Select(mSeleccionAuxiliar).Length
                mCON("DIASX").Total = DIASX
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same counting scheme as c_DIASX_DiasDescansoXVacaciones, but against gdtVACACIONES
    ''' rows with CLAVE_AUSENTISMO 'V', choosing the window by TipoCorteVacaciones, and it runs
    ''' whatever PagoVigencia says. A captured DVAC is copied even when its Cap1 is zero.
    ''' c_DIAS_DiasVacaciones also writes DVAC under its own conditions, so the later of the two
    ''' decides the total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim DVAC As Integer = 0
            If mCON("DVAC").Capturado Then
                mCON("DVAC").Total = mCON("DVAC").Cap1
            Else
                Dim mSeleccionAuxiliar As String
                Dim mFECHAINI As DateTime
                Dim mFECHAFIN As DateTime

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFECHAINI = mPER.FechaCorteInicial
                    mFECHAFIN = mPER.FechaCorteFinal
                Else
                    mFECHAINI = mPER.FechaInicial
                    mFECHAFIN = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= mFECHAINI And mTRAB.FechaUltimoMov <= mFECHAFIN Then
                    mFECHAINI = mTRAB.FechaUltimoMov
                End If
                mSeleccionAuxiliar = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(mFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                DVAC = CType(gdtVACACIONES.Select(mSeleccionAuxiliar).Length, Integer)
                mCON("DVAC").Total = DVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives DNOM. A captured DNOM also sets DVIG; otherwise a captured DVIG is copied. Under
    ''' PagoVigencia "SI" the result is DiasTrabajados minus DVAC plus SEPD. Otherwise vacation
    ''' days, DIASC and eight absence concepts are taken off DiasTrabajados plus SEPD. The result
    ''' never goes below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DAus As Double = 0
        Dim DiasNomina As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            If mCON("DNOM").Capturado Then
                mCON("DNOM").Total = mCON("DNOM").Cap1
                mCON("DVIG").Total = mCON("DNOM").Cap1
                Exit Function
            End If
            If mCON("DVIG").Capturado Then
                ' This reads DVIG's Total, not its Cap1, so it matches the captured value only
                ' after c_DVIG_DiasTrabajados has run.
                mCON("DNOM").Total = mCON("DVIG").Total
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "SI" Then
                mCON("DNOM").Total = mTRAB.DiasTrabajados - mCON("DVAC").Total
                DiasNomina = mCON("DNOM").Total
                ' The local DVAC and DAus are still 0 here, so this only adds SEPD: 15 worked
                ' days, 3 vacation days and 2 seventh-day days give 15 - 3 + 2 = 14.
                mCON("DNOM").Total = DiasNomina - (DVAC + DAus) + mCON("SEPD").Total
            Else
                DiasNomina = mTRAB.DiasTrabajados + mCON("SEPD").Total
                DVAC = mCON("DVAC").Total + mCON("DIASC").Total
                DAus = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                ' The clamp here comes before absences are subtracted, and the final check clamps
                ' again. For example, 3 days with 5 vacation days become 0 here, and 0 minus 2
                ' absence days is raised back to 0 at the end.
                mCON("DNOM").Total = DiasNomina - DVAC
                If mCON("DNOM").Total < 0 Then mCON("DNOM").Total = 0
                ' Copying each absence total into its Cap1 makes Cap1 nonzero for every absence
                ' that has days. c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos treat a
                ' nonzero Cap1 as captured, so later calls of those two reuse these values instead
                ' of recomputing them.
                mCON("DIASF").Cap1 = mCON("DIASF").Total
                mCON("DINCAP").Cap1 = mCON("DINCAP").Total
                mCON("DIASM").Cap1 = mCON("DIASM").Total
                mCON("DIAST").Cap1 = mCON("DIAST").Total
                mCON("DIASO").Cap1 = mCON("DIASO").Total
                mCON("DIASP").Cap1 = mCON("DIASP").Total
                mCON("DIASR").Cap1 = mCON("DIASR").Total
                mCON("DIASS").Cap1 = mCON("DIASS").Total
                mCON("DAUS").Cap1 = mCON("DINCAP").Cap1 + mCON("DIASM").Cap1 + mCON("DIAST").Cap1 + mCON("DIASF").Cap1 + mCON("DIASO").Cap1 + mCON("DIASP").Cap1 + mCON("DIASR").Cap1 + mCON("DIASS").Cap1
                mCON("DAUS").Total = mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                mCON("DAUS").Total = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                ' DAUS holds the sum of the eight absence concepts and is then taken off. For
                ' example, 15 worked + 2.5 SEPD - (2 DVAC + 1 DIASC) = 14.5, and 3 absence days
                ' leave 11.5.
                mCON("DNOM").Total = mCON("DNOM").Total - mCON("DAUS").Total
            End If
            If mCON("DNOM").Total < 0 Then mCON("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the totals of the "P" concepts listed in ConceptosPrevisionSocial, onto
    ''' whatever 49 already holds, so each call adds again. It then caps EX49 at UMA_Diario (when
    ''' 49's AplicaUma is "SI") or SalarioMinimoDf, times DNOM plus DPEND days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double sum to an Integer rounds halves to even, so 14.5 days become 14
            ' and 15.5 become 16.
            Dim DiasPrevision As Integer = mCON("DNOM").Total + mCON("DPEND").Total
            Dim SalarioMinimo As Double = IIf(mCON("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit drops any fraction: a daily base of 103.74 over 15 days gives 1556.1,
            ' truncated to 1556, so a welfare total of 1800 yields EX49 = 1556.
            Dim limite As Double = Decimal.Truncate(CDec(SalarioMinimo * DiasPrevision))
            For Each mC As CLS_CONCEPTO In mCONCEPTOS
                ' The surrounding commas match whole keys in the comma-separated parameter list.
                ' InStr returns a position, and any nonzero position counts as true.
                Dim Cve As String = "," & mC.Clave.Trim & ","
                ' A key matches only when a comma follows it in the parameter, so the last listed
                ' key counts only if the parameter ends with a comma. Spaces are stripped first,
                ' so "A, B," matches both A and B.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Cve) And mC.TipoConcepto.Trim = "P" Then
                    mCON("49").Total += mC.Total
                End If
            Next

            ' The exempt part is the social-welfare total, capped at the limit.
            mCON("EX49").Total = Min(mCON("49").Total, limite)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes DVAC from the captured Cap1 only when that is nonzero, or from the worker's
    ''' DiasVacaciones only when that is positive. Otherwise DVAC keeps its earlier total, for
    ''' instance the one set by c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON("DVAC").Capturado Then
                If mCON("DVAC").Cap1 <> 0 Then mCON("DVAC").Total = mCON("DVAC").Cap1
            Else
                Dim pDias = mTRAB.DiasVacaciones
                ' CType to Integer rounds a fractional value to the nearest whole number, with
                ' halves going to even.
                If pDias > 0 Then mCON("DVAC").Total = CType(pDias, Integer)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG, unless it is captured, as DiasTrabajados minus DVAC, DIASC and DPXP, never
    ''' below zero. For example, 15 worked days with 2 vacation days, 0 DIASC and 1 DPXP give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DAus As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS
            If mCON("DVIG").Capturado Then
                mCON("DVIG").Total = mCON("DVIG").Cap1
            Else
                DVAC = mCON("DVAC").Total + mCON("DIASC").Total + mCON("DPXP").Total
                DAus = mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                mCON("DVIG").Total = mTRAB.DiasTrabajados - DVAC
                ' Applies for "Q" categories under PagoVigencia "NO". When DIASF, DIASO, DIASP,
                ' DIASR and DIASS together exceed the worked days, DVIG falls back to the full
                ' DiasTrabajados with nothing subtracted. DINCAP, DIASM and DIAST are not part of
                ' this sum.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(mPER.Categoria, 1, 1) = "Q" And DAus > mTRAB.DiasTrabajados) Then mCON("DVIG").Total = mTRAB.DiasTrabajados
                If mCON("DVIG").Total < 0 Then mCON("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD's Total to one sixth of DVIG and its Cap1 to one sixth of DNOM, both zero for
    ''' 7-day periods, and then overwrites DAUS. c_DNOM_DiasDeNomina adds SEPD.Total into DNOM while
    ''' this method reads DNOM, so each result depends on which of the two ran first.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDiasVig
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                mDiasVig = mCON("DNOM").Total / 6
            Else
                mDiasVig = mCON("DVIG").Total / 6
            End If
            mCON("SEPD").Cap1 = mCON("DNOM").Total / 6
            ' For example, 12 worked days give SEPD 2, and a DNOM of 14.5 gives a Cap1 of about
            ' 2.42.
            mCON("SEPD").Total = mCON("DVIG").Total / 6
            If mPER.Dias = 7 Then
                mCON("SEPD").Cap1 = 0
                mCON("SEPD").Total = 0
            End If

            ' DAUS becomes the sum of eight absence concepts under "NO", and a fixed 7 otherwise.
            ' c_PIMSP_PROVISION_IMSS_ and c_PINFP_PROVISION_INFONAVIT_ later subtract this figure
            ' as absence days.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCON("DAUS").Total = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
            Else
                mCON("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes DAUS from Cap1 when that is nonzero or captured, and from the worker's
    ''' DiasAusentismo() otherwise. c_DNOM_DiasDeNomina writes the absence sum into DAUS.Cap1, so
    ''' after it runs this method keeps that sum whenever it is nonzero.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON("DAUS").Cap1 <> 0 Or mCON("DAUS").Capturado Then
                mCON("DAUS").Total = mCON("DAUS").Cap1
                Exit Function
            Else
                mCON("DAUS").Total = mTRAB.DiasAusentismo()
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's 'PE' absence rows dated within the period's own start and end dates, not
    ''' the cut dates, one day per row. #MM/dd/yyyy# is the DataTable expression form for date
    ''' literals. With no table, pDias stays 0 and DPE is reset to 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim pDT As DataTable = mTRAB.GetAusentismos()
            Dim pSelect As String
            Dim pDias As Integer
            If pDT IsNot Nothing Then
                pSelect = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                pDias = pDT.Select(pSelect).Length
            End If
            mCON("DPE").Total = pDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' DDESC always comes from the worker's DiasDescanso(); no captured value is consulted.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso()
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as c_DAUS_DiasAusentismos: a nonzero Cap1, including one written by
    ''' c_DNOM_DiasDeNomina, or a captured flag wins over the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON("DINCAP").Cap1 <> 0 Or mCON("DINCAP").Capturado Then
                mCON("DINCAP").Total = mCON("DINCAP").Cap1
            Else
                mCON("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight contributions, each a base times a number of days times a
    ''' percentage from the newest dbPORCIMSS row. Two of these contributions are also stored in
    ''' PROIV and PROCV. The base is UMA_Diario or SalarioMinimoDf (per PIMSP's AplicaUma), or
    ''' SueldoIntegrado, or for high salaries the minimum times the ivst factor. The days are the
    ''' period length less DINCAP, or less all DAUS days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double
            SalarioMinimo = IIf(mCON("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim max25SMG As Double = SalarioMinimo * 25
            Dim maxTresSMG As Double = SalarioMinimo * 3
            Dim CantDias As Integer = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mRow As DataRow
            Dim mCFP As Double
            Dim mCPP As Double
            Dim mPDP As Double
            Dim mTRR As Double
            Dim miriesgo As Double
            Dim mIVP As Double
            Dim mGUARD As Double
            Dim mIVP_SMG As Double
            Dim mRetiro As Double
            Dim mCVP As Double
            Dim mAPINF As Double
            Dim PIMSP_CFP As Double
            Dim PIMSP_CPP As Double
            Dim PIMSP_PDP As Double
            Dim PIMSP_TRR As Double
            Dim PIMSP_IRT As Double
            Dim PIMSN_IVP As Double
            Dim PIMSP_GUARD As Double
            Dim PIMSP_RT As Double
            Dim mSM20p As Double
            Dim mCDIAS As Integer = 0
            Dim rex As DataRow()
            ' Sorting by FECHA descending makes the first row the newest rate set in effect up
            ' to the period's end. With no row, every rate stays 0 and the provision comes out 0.
            rex = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If rex.Length > 0 Then
                mRow = rex(0)
                mCFP = CType(mRow("cfp"), Double)
                mCPP = CType(mRow("cpp"), Double)
                mPDP = CType(mRow("pdp"), Double)
                mTRR = CType(mRow("crpp"), Double)
                mIVP = CType(mRow("ivp"), Double)
                mGUARD = CType(mRow("guard"), Double)
                mIVP_SMG = CType(mRow("ivst"), Double)
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A null in any of the other
                ' seven columns makes CType throw, and the catch reports it before any PIMSP total
                ' is written.
                mRetiro = CType(IIf(Not IsDBNull(mRow("retiro")), mRow("retiro"), 0), Double)
                mCVP = CType(IIf(Not IsDBNull(mRow("cvp")), mRow("cvp"), 0), Double)
                mAPINF = CType(IIf(Not IsDBNull(mRow("APINF")), mRow("APINF"), 0), Double)
            End If

            ' DiasTrabados is DAUS minus DINCAP, so for whole-day totals diasIncap + DiasTrabados
            ' equals DAUS. For example, a 15-day period with DAUS 3 and DINCAP 1 gives 14 days for
            ' CFP, CPP, PDP and TRR, and 12 days for the other four contributions.
            Dim DiasTrabados As Integer = CType(mCON("DAUS").Total - mCON("DINCAP").Total, Integer)
            Dim diasIncap As Integer = CType(mCON("DINCAP").Total, Integer)
            ' The work-risk percentage comes from the first row for the worker's key. With no row
            ' the IRT part is 0.
            rex = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rex.Length > 0 Then
                mRow = rex(0)
                miriesgo = CType(mRow("RIESGO_TRABAJO"), Double)
            Else
                miriesgo = 0
            End If
            ' mCDIAS is 0, so it adds nothing to any day count.
            PIMSP_CFP = SalarioMinimo * (mPER.Dias + mCDIAS - diasIncap) * (mCFP / 100)
            If mTRABAJADOR.SueldoIntegrado > maxTresSMG Then
                ' Only the part of SueldoIntegrado above three times the minimum is charged. For
                ' example, a minimum of 100, SueldoIntegrado 450 and 14 days at 1.1 % give (450 -
                ' 300) × 14 × 0.011 = 23.1.
                PIMSP_CPP = ((mTRABAJADOR.SueldoIntegrado - maxTresSMG) * (mPER.Dias + mCDIAS - diasIncap)) * (mCPP / 100)
            Else
                PIMSP_CPP = 0
            End If
            PIMSP_PDP = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mCDIAS - diasIncap)) * (mPDP / 100)
            PIMSP_TRR = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mCDIAS - diasIncap) * (mTRR / 100)
            PIMSP_IRT = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mCDIAS - (diasIncap + DiasTrabados))) * (miriesgo / 100)
            ' At or above 25 times the minimum, the base becomes minimum × ivst instead of
            ' SueldoIntegrado. The same switch applies to PIMSP_RT below.
            If mTRABAJADOR.SueldoIntegrado >= max25SMG Then
                PIMSN_IVP = SalarioMinimo * mIVP_SMG * (mPER.Dias - (diasIncap + DiasTrabados)) * (mIVP / 100)
            Else
                PIMSN_IVP = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mCDIAS - (diasIncap + DiasTrabados))) * (mIVP / 100)
            End If
            PIMSP_GUARD = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mCDIAS - (diasIncap + DiasTrabados)) * (mGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= max25SMG Then
                PIMSP_RT = (SalarioMinimo * mIVP_SMG) * (mPER.Dias + mCDIAS - (diasIncap + DiasTrabados)) * (mCVP / 100)
                mSM20p = mCON("DNOM").Total + mCON("DPEND").Total * (mAPINF / 100)
            Else
                PIMSP_RT = (mTRABAJADOR.SueldoIntegrado) * (mPER.Dias + mCDIAS - (diasIncap + DiasTrabados)) * (mCVP / 100)
                mSM20p = mTRABAJADOR.SueldoIntegrado * (mCON("DNOM").Total + mCON("DPEND").Total * (mAPINF / 100))
            End If
            ' PROIV and PROCV keep the IVP and retirement parts separately, while PIMSP totals all
            ' eight contributions.
            mCON("PROIV").Total = PIMSN_IVP
            mCON("PROCV").Total = PIMSP_RT
            mCON("PIMSP").Total = PIMSP_CFP + PIMSP_CPP + PIMSP_PDP + PIMSP_TRR + PIMSP_IRT + PIMSN_IVP + PIMSP_GUARD + PIMSP_RT
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions PINFP as 5 % of SueldoIntegrado over the period days less DAUS, plus one
    ''' correction day in one case. For example, SueldoIntegrado 400, 15 days, a correction of 1 and
    ''' DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mAuxDiasCorrecion As Integer
            Dim mDiasCorrecion As Integer = 0

            ' The extra day is added only when the month of FechaInicial has 31 days, the category
            ' starts with "Q", IsMesFin is true, the worker type starts with "C", and
            ' PagoConfianza is set.
            If DiasMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasCorrecion = 1
            ' Assigning DAUS to an Integer rounds fractional absence days, with halves going to
            ' even.
            mAuxDiasCorrecion = mCON("DAUS").Total
            mCON("PINFP").Total = mTRAB.SueldoIntegrado * (mPER.Dias + mDiasCorrecion - mAuxDiasCorrecion) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions PROAG as the factor row's dias_aguinaldo spread over 365 days, times DNOM plus
    ''' DPEND, times SueldoDiario. The factor row must match the worker type and year of service;
    ''' with no match the provision is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The year of service: the years completed by the period end, plus one.
            Dim pAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim pTipoFac() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & pAntiguedad & "'")
            Dim pAguinaldo As Double
            If pTipoFac.Length > 0 Then
                ' For example, 15 dias_aguinaldo, 15 days and SueldoDiario 300 give 15 / 365 × 15
                ' × 300 ≈ 184.93. The ratio keeps its fraction because / is floating-point
                ' division even on the CInt value.
                pAguinaldo = (CInt(pTipoFac(0)("dias_aguinaldo")) / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCON("PROAG").Total = pAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


End Class
