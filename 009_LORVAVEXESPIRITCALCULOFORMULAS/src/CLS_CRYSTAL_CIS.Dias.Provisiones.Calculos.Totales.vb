' Computes one worker's payroll concepts for one period: day counts (vigencia, seventh day,
' absences, special leave, rest, incapacity), employer provisions (IMSS, Infonavit, Christmas
' bonus, vacations, vacation premium, SAR), a fixed sports aid and the perceptions totals. Every
' function reads and writes the Total, and sometimes Cap1, of concepts in the shared
' CLS_COLLECTION_CONCEPTOS, keyed by short codes, so the order of calls decides the results. DVIG
' feeds SEPD; DAUS and DINCAP feed the IMSS, Infonavit and SAR provisions; DNOM and DPEND feed the
' annual-factor provisions; PERC sums whatever the others left. Settings come from gPARAMS02 and
' from the tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Results travel only through
' the collection: each function catches any exception, shows it in a MessageBox and keeps the
' totals already written.
Imports LORVAVEX.PROCNOM.MODULOS.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG.Total. A captured value in Cap1 wins over the calculation; otherwise worked days
    ''' minus vacation and incapacity-type days, floored at zero. Example: DiasTrabajados 15, DVAC
    ''' 2, DIASC 1, DPXP 0 gives 12. DVAC, DIASC, DPXP and the DIAS* absence concepts must already
    ''' hold their totals.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        'Dias de pago por vigencia
        '------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS

        Dim DiasAusentismosT As Double = 0
        Dim DiasIncapacidadT As Double = 0
        Try

            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Collection_Conceptos = mCONCEPTOS

            ' Capturado alone decides the override here, unlike DAUS and DINCAP, which also accept
            ' any nonzero Cap1.
            If Collection_Conceptos.Item("DVIG").Capturado = True Then
                Collection_Conceptos.Item("DVIG").Total = Collection_Conceptos.Item("DVIG").Cap1
            Else

                ' These three concepts reduce the paid days. The five absence concepts on the next
                ' line are only used for the fortnightly check below.
                DiasIncapacidadT = Collection_Conceptos.Item("DVAC").Total + Collection_Conceptos.Item("DIASC").Total + Collection_Conceptos.Item("DPXP").Total
                DiasAusentismosT = Collection_Conceptos.Item("DIASF").Total + Collection_Conceptos.Item("DIASO").Total + Collection_Conceptos.Item("DIASP").Total + Collection_Conceptos.Item("DIASR").Total + Collection_Conceptos.Item("DIASS").Total

                Collection_Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados - DiasIncapacidadT

                ' When vigencia days are not paid and a fortnight ("Q" category) has more absence
                ' days than worked days, DVIG reverts to the full worked days. Example: worked 15,
                ' absences 16, incapacity 3: DVIG becomes 15 instead of 12.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(Periodo.Categoria, 1, 1) = "Q" And (DiasAusentismosT > Trabajador.DiasTrabajados) Then
                        Collection_Conceptos.Item("DVIG").Total = Trabajador.DiasTrabajados
                    End If
                End If

                ' The subtraction can go below zero when incapacity days exceed worked days, so
                ' the total is clamped to 0.
                If Collection_Conceptos.Item("DVIG").Total < 0 Then
                    Collection_Conceptos.Item("DVIG").Total = 0
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets SEPD to one sixth of the days (one rest day per six): Cap1 from DNOM and Total from
    ''' DVIG. Example: DNOM 12, DVIG 9 gives Cap1 2 and Total 1.5. Weekly periods (Dias = 7) get no
    ''' seventh-day amount. This method also overwrites DAUS.Total, so its result competes with
    ''' c_DAUS_DiasAusentismos: the later call decides the value.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------
        'Calculo de septimo dia
        '---------------------------------

        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS

        Try


            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Collection_Conceptos = mCONCEPTOS

            Dim VAL_SEPD As Object
            'Salario Mensual / 6 dias.
            If gPARAMS02.PagoVigencia = "NO" Then
                VAL_SEPD = Collection_Conceptos.Item("DNOM").Total / 6
            Else
                VAL_SEPD = Collection_Conceptos.Item("DVIG").Total / 6
            End If

            ' Cap1 and Total are set the same way whatever PagoVigencia says; the zeroing below
            ' then applies to both.
            Collection_Conceptos.Item("SEPD").Cap1 = Collection_Conceptos.Item("DNOM").Total / 6
            Collection_Conceptos.Item("SEPD").Total = Collection_Conceptos.Item("DVIG").Total / 6

            If Periodo.Dias = 7 Then
                Collection_Conceptos.Item("SEPD").Cap1 = 0
                Collection_Conceptos.Item("SEPD").Total = 0
            End If

            ' With vigencia not paid, DAUS becomes the sum of eight absence and incapacity
            ' concepts; otherwise it is fixed at 7. The IMSS, Infonavit and SAR provisions read
            ' DAUS, so they see whatever this left unless DAUS is recalculated first.
            If gPARAMS02.PagoVigencia = "NO" Then
                Collection_Conceptos.Item("DAUS").Total = Collection_Conceptos.Item("DIASF").Total + Collection_Conceptos.Item("DINCAP").Total + Collection_Conceptos.Item("DIASM").Total + Collection_Conceptos.Item("DIAST").Total + Collection_Conceptos.Item("DIASO").Total + Collection_Conceptos.Item("DIASP").Total + Collection_Conceptos.Item("DIASR").Total + Collection_Conceptos.Item("DIASS").Total
            Else
                Collection_Conceptos.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS.Total from a captured value when Cap1 is nonzero or the concept is flagged as
    ''' captured; otherwise it uses the worker's own absence day count. Only the concept collection
    ''' and the worker are used; the other parameters are ignored.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''-------------------------------------------------
        ''Dias de Ausentismo
        ''-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Trabajador = mTRABAJADOR
            Collection_Conceptos = mCONCEPTOS

            With Collection_Conceptos

                ' A captured zero still counts when Capturado is True, so a user can force zero
                ' absence days.
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = Trabajador.DiasAusentismo
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's "PE" absence rows whose date falls within the period, inclusive at both
    ''' ends. Each matching row counts as one day in DPE.Total. When the worker has no absence
    ''' table, the count stays 0 and DPE is still written as 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '-------------------------------------------------
        'Dias De Permiso
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Dt_Ausentismos As DataTable
        Dim Selec As String

        Try
            Trabajador = mTRABAJADOR
            Collection_Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            Dim DiasManualC As Integer

            Dt_Ausentismos = Trabajador.GetAusentismos
            If Not Dt_Ausentismos Is Nothing Then


                ' DataTable.Select filter using #MM/dd/yyyy# date literals, so the comparison does
                ' not depend on the machine's regional date format.
                Selec = "(fecha_ausentismo>=#" & Format(Periodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                DiasManualC = Dt_Ausentismos.Select(Selec).Length

            End If

            Collection_Conceptos.Item("DPE").Total = DiasManualC
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC.Total with no override from captured values.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Dias de Descanso
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim TDescanso As CLS_CONCEPTO

        Try

            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture rule as DAUS: a nonzero Cap1 or the Capturado flag makes Cap1 the total;
    ''' otherwise the worker's incapacity days are used. DINCAP must be set before the IMSS
    ''' provision, which subtracts it.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '-------------------------------------------------
        'Dias de Incapacidad
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasIncapacidadC As Integer
        Dim Selec As String
        Try


            Collection_Conceptos = mCONCEPTOS

            With Collection_Conceptos

                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Estimates the employer's IMSS quotas for the period and stores invalidity (PROIV), old-age
    ''' (PROCV) and the sum of eight components (PIMSP). Rates are percentages from the most recent
    ''' dbPORCIMSS row; the work-risk rate comes from the worker's employer-registry row. Fixed-fee,
    ''' surplus, cash-benefit and pensioner components use period days minus incapacity; work risk,
    ''' invalidity, daycare and old-age also subtract unjustified absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision de cuotas IMSS
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim S25vmg As Double
        Dim S25mg As Double
        Dim S3mg As Double
        Dim DiasEnEsteMes As Integer
        Dim CP As Double
        Dim CE As Double
        Dim PDE As Double
        Dim CRP As Double
        Dim RT As Double
        Dim IV As Double
        Dim SG As Double
        Dim IVD As Double
        Dim ST As Double
        Dim Ret As Double
        Dim Cv As Double
        Dim Vd As Double

        Dim Selec As String
        Dim Dt_RegPat As DataRow()
        Dim FooterDt As DataRow
        Dim Dt_Porcimss As DataRow()
        Dim APINF As Double

        Try
            Periodo = mPERIODO
            Collection_Conceptos = mCONCEPTOS


            ' The base daily amount is the UMA or the minimum wage, chosen per concept by
            ' AplicaUma. The 25x amount caps the base for invalidity and old-age; the 3x amount is
            ' the threshold above which the surplus quota applies. Example: base 100 gives 2500
            ' and 300.
            S25vmg = CDbl(IIf(Collection_Conceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            S25mg = S25vmg * 25
            S3mg = S25vmg * 3
            DiasEnEsteMes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))
            Dim INCDia As Integer = 0
            Dim AUSIND31 As Integer = 0

            ' Takes rate rows dated up to now, newest first, and uses only the first. With no row,
            ' every rate stays 0 and each component comes out 0.
            Selec = "FECHA<='" & Now & "'"

            Dt_Porcimss = dbPORCIMSS.Select(Selec, "FECHA DESC")

            If Dt_Porcimss.Length > 0 Then
                FooterDt = Dt_Porcimss(0)

                CP = FooterDt("cfp")
                CE = FooterDt("cpp")
                PDE = FooterDt("pdp")
                CRP = FooterDt("crpp")
                IV = FooterDt("ivp")
                SG = FooterDt("guard")
                ST = FooterDt("ivst")
                ' Only these three columns are guarded against DBNull. A null in the other rate
                ' columns throws on conversion and ends the method in the catch.
                Ret = IIf(Not IsDBNull(FooterDt("retiro")), FooterDt("retiro"), 0)
                Cv = IIf(Not IsDBNull(FooterDt("cvp")), FooterDt("cvp"), 0)
                Vd = IIf(Not IsDBNull(FooterDt("APINF")), FooterDt("APINF"), 0)
            End If

            'ausencias injustificadas 

            'dias de ausentismo
            Dim DiasAusent As Integer
            Dim Incap As Integer
            Dim DiasdeCalculo As Integer

            With Collection_Conceptos

                ' Absences without incapacity. Example: DAUS 3 and DINCAP 1 give DiasAusent 2 and
                ' Incap 1. Both are Integer, so fractional totals are rounded on assignment.
                DiasAusent = .Item("DAUS").Total - .Item("DINCAP").Total
                Incap = .Item("DINCAP").Total

            End With


            ' Single quotes in the worker key are doubled so the filter expression stays valid. A
            ' worker with no registry row gets a work-risk rate of 0.
            Dt_RegPat = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")

            If Dt_RegPat.Length > 0 Then
                FooterDt = Dt_RegPat(0)
                RT = FooterDt("RIESGO_TRABAJO")
            Else
                RT = 0
            End If




            Dim ConCP As Double
            Dim ConCE As Double
            Dim ConPDE As Double
            Dim ConCRP As Double
            Dim ConRT As Double
            Dim ConIV As Double
            Dim ConSG As Double

            Dim [ConST] As Double
            Dim ConCv As Double
            Dim ConVd As Double


            ' AUSIND31 is never changed from 0 in this method, so the day factor is Dias - Incap.
            ' Example: Dias 15, Incap 1, base 100, fixed-fee rate 20 gives 100*14*0.20 = 280.
            ConCP = S25vmg * (Periodo.Dias + AUSIND31 - Incap) * (CP / 100)


            ' The surplus quota is charged only on the part of the integrated salary above 3x the
            ' base. Example: salary 400, threshold 300, 14 days, rate 1.1 gives 100*14*0.011 =
            ' 15.4.
            If mTRABAJADOR.SueldoIntegrado > S3mg Then
                ConCE = (mTRABAJADOR.SueldoIntegrado - S3mg) * (Periodo.Dias + AUSIND31 - Incap) * (CE / 100)
            Else
                ConCE = 0
            End If

            ConPDE = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - Incap) * (PDE / 100)
            ConCRP = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - Incap) * (CRP / 100)

            ' Work risk subtracts both incapacity and absences. Example: Dias 15, Incap 1,
            ' DiasAusent 2 gives 12 days.
            ConRT = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - (Incap + DiasAusent)) * (RT / 100)

            'Invalidez
            If mTRABAJADOR.SueldoIntegrado >= S25mg Then
                ConIV = S25vmg * ST * (Periodo.Dias - (Incap + DiasAusent)) * (IV / 100)
            Else
                ConIV = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - (Incap + DiasAusent)) * (IV / 100)
            End If

            'SG
            ConSG = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - (Incap + DiasAusent)) * (SG / 100)

            'provision cesantia y vejez
            If mTRABAJADOR.SueldoIntegrado >= S25mg Then
                ConCv = S25vmg * ST * (Periodo.Dias + AUSIND31 - (Incap + DiasAusent)) * (Cv / 100)
                IVD = Collection_Conceptos.Item("DNOM").Total * (Collection_Conceptos.Item("DPEND").Total)
                IVD = (IVD * (Vd / 100))
            Else
                ConCv = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - (Incap + DiasAusent)) * (Cv / 100)
                IVD = mTRABAJADOR.SueldoIntegrado * (Collection_Conceptos.Item("DNOM").Total + Collection_Conceptos.Item("DPEND").Total)
                IVD = (IVD * (Vd / 100))
            End If

            ' PIMSP sums the eight Con* components. The retirement rate (Ret) and the housing
            ' amount IVD do not enter any stored total.
            Collection_Conceptos.Item("PROIV").Total = ConIV
            Collection_Conceptos.Item("PROCV").Total = ConCv
            Collection_Conceptos.Item("PIMSP").Total = ConCP + ConCE + ConPDE + ConCRP + ConRT + ConIV + ConSG + ConCv

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Infonavit provision: integrated salary times (period days + AUSIND31 - DAUS) at a fixed 5%.
    ''' Example: salary 500, 15 days, AUSIND31 1, DAUS 2 gives 500*14*0.05 = 350. DAUS must already
    ''' be final, because c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos both write it.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision de cuotas Infonavit
        '-------------------------------------------------

        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS

        Dim Vproinfc As Double
        Dim S25vmg As Double
        Dim S3mg As Double
        Dim DiasEnMes As Integer
        Dim Ausentismos_menu As Double
        Dim DiasEnEsteMes, viv As Double
        Dim ConsCuerpo70 As Double
        Dim ConsRecargos60 As Double
        Dim mes As Integer
        Dim anio As Integer
        Dim Selec As String
        Dim INFPra As Double = 0.05
        Dim FooterDt As DataRow
        Dim AUSIND31 As Integer = 0
        Try

            Trabajador = mTRABAJADOR
            Collection_Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            ''''crear variable para obtener los dias que tiene el mes 
            'Deoendiendo los dias que tenga el mes y si es 31 hacer los calculos

            'Obtener dias de mes 
            Dim periodos As Integer

            Dim totalDiasMes As Integer

            totalDiasMes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))


            ' AUSIND31 adds the 31st day only for month-end fortnights of 31-day months, for
            ' workers whose type starts with "C", and only when PagoConfianza is on. VB's And
            ' evaluates every operand, so a missing TipoTrabajador raises an error even when an
            ' earlier test is False.
            If totalDiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AUSIND31 = 1
            End If

            ' DAUS.Total is a Double stored into an Integer, so fractional absence days are
            ' rounded before the subtraction.
            periodos = Collection_Conceptos.Item("DAUS").Total

            Vproinfc = Trabajador.SueldoIntegrado * (Periodo.Dias + AUSIND31 - periodos) * INFPra
            Collection_Conceptos.Item("PINFP").Total = Vproinfc

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Christmas-bonus provision: annual bonus days from dbTIPOSINTEGRACION, divided by 365, times
    ''' (DNOM + DPEND) times the daily salary. Example: 15 bonus days, 15 days, salary 200 gives
    ''' 15/365*15*200 = 123.29. With no matching row, PROAG is written as 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision Aguinaldo
        '-------------------------------------------------
        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Concepto As CLS_CONCEPTO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Ano As Integer
        Dim SueldoAnualVariable As Double
        Dim PROAG As Double
        Dim DiasAguinaldoAnuales As Double

        Try
            Collection_Conceptos = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not completed years, so
            ' this seniority can differ from the AniosCumplidos value used by AGUI, PVAC and PROPV
            ' for the same worker.
            Ano = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' antiguedad is matched as text against the seniority year. A type or year with no
            ' table row produces no provision.
            Dt_TS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Ano & "'")
            If Dt_TS.Length > 0 Then
                DiasAguinaldoAnuales = CInt(Dt_TS(0)("dias_aguinaldo")) / 365
                SueldoAnualVariable = DiasAguinaldoAnuales * (Collection_Conceptos.Item("DNOM").Total + Collection_Conceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Collection_Conceptos.Item("PROAG").Total = SueldoAnualVariable
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same bonus formula as PROAG but written to AGUI: seniority comes from AniosCumplidos, and
    ''' the 31st day (AUSIND31) is added to the day count. Example: 15 bonus days, DNOM 15, DPEND 0,
    ''' AUSIND31 1, salary 200 gives 15/365*16*200 = 131.51.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'c_AGUI_PROVISION_AGUINALDO_
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Ano As Integer
        Dim SueldoAnualVariable, DiasAguinaldoAnuales As Double

        Try

            Collection_Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO

            Dim totaldiasMes As Integer

            ''SI EL MES ES DE 31 DIAS Y EL PERIODO ES TIPO QUINCENA FIN DE MES Y EL MES TIENE 31 DIAS Y ES POSIBLE PAGAR A confianza , 
            Dim AUSIND31 As Integer = 0
            totaldiasMes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))

            If totaldiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AUSIND31 = 1
            End If

            Ano = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dt_TS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Ano & "'")
            If Dt_TS.Length > 0 Then
                ' CInt converts the table value before dividing by 365, so the factor carries its
                ' decimals. A null dias_aguinaldo throws and leaves AGUI unchanged.
                DiasAguinaldoAnuales = CInt(Dt_TS(0)("dias_aguinaldo")) / 365
                SueldoAnualVariable = DiasAguinaldoAnuales * (Collection_Conceptos.Item("DNOM").Total + Collection_Conceptos.Item("DPEND").Total + AUSIND31) * mTRABAJADOR.SueldoDiario

            End If

            Collection_Conceptos.Item("AGUI").Total = SueldoAnualVariable

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision: annual vacation days / 365 times (DNOM + DPEND + AUSIND31) times the
    ''' daily salary, written to PVAC. Example: 12 days, 16 paid days, salary 200 gives 105.21. With
    ''' no matching seniority row, PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision Vacaciones
        '-------------------------------------------------
        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Concepto As CLS_CONCEPTO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Ano As Integer
        Dim SueldoAnualVariable, DiasVacacionesAnuales As Double

        Try


            Collection_Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO


            'SI EL MES ES DE 31 DIAS Y EL PERIODO ES TIPO QUINCENA FIN DE MES Y EL MES TIENE 31 DIAS Y ES POSIBLE PAGAR A confianza , 
            Dim AUSIND31 As Integer = 0
            Dim totaldiasMes As Integer

            totaldiasMes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))

            If totaldiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AUSIND31 = 1
            End If

            Ano = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dt_TS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Ano & "'")
            If Dt_TS.Length > 0 Then
                DiasVacacionesAnuales = (CInt(Dt_TS(0)("dias_vacaciones")) / 365) * (Collection_Conceptos.Item("DNOM").Total + Collection_Conceptos.Item("DPEND").Total + AUSIND31) * mTRABAJADOR.SueldoDiario
            End If
            Collection_Conceptos.Item("PVAC").Total = DiasVacacionesAnuales
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation-premium provision: the PVAC formula without the 31st-day adjustment, times the
    ''' premium percentage from the same table row. Example: 12 days, 15 paid days, salary 200,
    ''' premium 25 gives 12/365*15*200*0.25 = 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision prima vacacional
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Ano As Integer
        Dim DiasVacacionesAnuales As Integer
        Dim PorcentajePrimaVacacional, SueldoAnualVariable As Double

        Try
            Collection_Conceptos = mCONCEPTOS

            Ano = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dt_TS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Ano & "'")
            If Dt_TS.Length > 0 Then
                ' The vacation days are held in an Integer, but the division by 365 below is
                ' floating-point division, so the fraction is kept.
                DiasVacacionesAnuales = CInt(Dt_TS(0)("dias_vacaciones"))
                PorcentajePrimaVacacional = CDbl(Dt_TS(0)("porcentaje_prima"))
                SueldoAnualVariable = DiasVacacionesAnuales / 365 * (Collection_Conceptos.Item("DNOM").Total + Collection_Conceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrimaVacacional / 100)
            End If
            Collection_Conceptos.Item("PROPV").Total = SueldoAnualVariable
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR provision: integrated salary times (period days + AUSIND31 - DAUS) at a fixed 2%.
    ''' Example: salary 500, 15 days, AUSIND31 1, DAUS 2 gives 500*14*0.02 = 140. It uses the same
    ''' day count as the Infonavit provision, so the two stay proportional (2 to 5).
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Provision sar
        '-------------------------------------------------
        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim Ano As Integer
        Dim SueldoAnualVariable, DiasVacacionesAnuales As Double

        Try
            Collection_Conceptos = mCONCEPTOS

            Trabajador = mTRABAJADOR
            Periodo = mPERIODO

            Dim AUSIND31 As Integer = 0
            Dim totaldiasMes As Integer
            'SI EL MES ES DE 31 DIAS Y EL PERIODO ES TIPO QUINCENA FIN DE MES Y EL MES TIENE 31 DIAS Y ES POSIBLE PAGAR A confianza , 
            totaldiasMes = DateTime.DaysInMonth(DateAndTime.Year(Periodo.FechaInicial), DateAndTime.Month(Periodo.FechaInicial))

            If totaldiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AUSIND31 = 1
            End If


            Dim DIASAUSIORIG As Integer

            ' Integer assignment rounds a fractional DAUS total, as in the Infonavit provision.
            DIASAUSIORIG = Collection_Conceptos.Item("DAUS").Total

            SueldoAnualVariable = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AUSIND31 - DIASAUSIORIG) * 0.02

            Collection_Conceptos.Item("SAR").Total = SueldoAnualVariable


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed sports aid of 210 in AYDE only for active workers of type "SAB" in company
    ''' "003", branch "043". For everyone else AYDE.Total is left as it was, not reset to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim TIPO_SINT As DataRow
        Dim Dt_TS As DataRow()
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Collection_Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO

        Try

            Collection_Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR

            If Trabajador.Activo = True Then
                If Trabajador.TipoTrabajador.Trim = "SAB" Then
                    If Trabajador.ClaveCompania.Trim = "003" And Trabajador.ClaveSucursal.Trim = "043" Then

                        Collection_Conceptos.Item("AYDE").Total = 210

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Totals perceptions. PERC and NOGR are reset first so repeated runs do not accumulate. PERC
    ''' then sums every "P" concept flagged Totaliza; NOGR sums every "P" concept of class AJUSTE,
    ''' whether or not it is flagged, so one concept can count in both. Run this after all
    ''' perception concepts are calculated, or their totals are missed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Total percepciones
        '-------------------------------------------------
        Dim Concepto As CLS_CONCEPTO

        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += Concepto.Total
                End If
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
