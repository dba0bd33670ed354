' Computes one worker's payroll concepts for a period: day counts for special leave, rest and
' incapacity, the employer provisions (IMSS, INFONAVIT, aguinaldo, vacations, vacation premium,
' SAR), a fixed allowance, and the sums of perceptions, deductions and net pay. Each function
' writes its result into the Total of entries in the concept collection and returns nothing, so
' the calls must run in order. The provisions read the DAUS, DINCAP, DNOM and DPEND totals, and
' the net-pay functions read PERC and DEDU. Rates and factors come from the shared tables
' dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and from gPARAMS02. Each function catches
' its own exceptions and shows them in a message box.
Imports System.Data.OleDb
Imports LORVAVEX.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO


#Region "c_"

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period, with both
    ''' ends included. Each matching row counts as one day, so two rows on the same date count as
    ''' two days.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim iDias As Integer

        Try


            With mTRABAJADOR
                Dim aus As DataTable = mTRABAJADOR.GetAusentismos
                If Not aus Is Nothing Then
                    ' Dates are written as MM/dd/yyyy between # signs, which is the date literal
                    ' form that DataTable.Select expressions parse.
                    Dim filtro$ = "(" & "fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#" & ") AND " & "(" & "fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#" & ") AND " & "(tipo_ausentismo IN ('PE'))"
                    iDias = aus.Select(filtro).Length
                End If
            End With


            ' Runs even when GetAusentismos returned Nothing, in which case iDias is still 0 and
            ' DPE is set to 0.
            mCONCEPTOS("DPE").Total = iDias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' Copies the worker's rest days without any period filtering.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function


    Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                ' A manual capture takes priority. If Cap1 is non-zero, or the concept is flagged
                ' Capturado, Cap1 is used even when it is 0, which forces the total to 0.
                ' Otherwise the worker's DiasIncapacidad is used.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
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
    ''' Builds the employer IMSS provision from eight parts and writes PIMSP, plus PROIV and PROCV
    ''' separately. It reads the DAUS, DINCAP, DNOM and DPEND totals, so those concepts must already
    ''' be calculated. The daily base is the UMA or the Mexico City minimum wage, depending on the
    ''' AplicaUma flag.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim p As CLS_PERIODO = mPERIODO
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            'dias base de cotizacion
            Dim sdiasbase As Double

            '******************************
            'Calculo de la provision de IMSS

            sdiasbase = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Salary cap and floor as multiples of the base. For example, a base of 100 gives
            ' imssmax 2500 and imssmin 300.
            Dim imssmax As Double = sdiasbase * 25
            Dim imssmin As Double = sdiasbase * 3

            Dim ultimodia As Integer
            ultimodia = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim aumentoper As Double

            ' dia is 0 here, so every "p.Dias + dia" below equals p.Dias.
            Dim dia As Integer = 0

            Dim dfm As DataRow() 'dfm = DataFilasMostradas
            ' Rates come from the newest row dated no later than the end of the period. With
            ' no row, every rate stays 0 and only a44 can be non-zero.
            dfm = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            Dim fila As DataRow
            Dim cfp#                'CUOTA FIJA PATRONAL
            Dim cpp#                'CUOTA PROGRESIVA PATRONAL
            Dim pdp#                'PRESTACIONES EN DINERO PATRONAL
            Dim crpp#               'RIESGO DE TRABAJO PATRONAL
            Dim ivp#                'INVALIDEZ Y VIDA PATRONAL
            Dim guard#              'GUARDERIAS PATRONAL
            Dim ivst#               'INVALIDEZ Y VIDAD SE TRABAJADOR 
            Dim retiror#
            Dim cvp#
            Dim AP_INF#

            If dfm.Length > 0 Then

                fila = dfm(0)

                cfp = fila.Item("cfp")               'CUOTA FIJA PATRONAL
                cpp = fila.Item("cpp")               'CUOTA PROGRESIVA PATRONAL
                pdp = fila.Item("pdp")               'PRESTACIONES EN DINERO PATRONAL
                crpp = fila.Item("crpp")             'RIESGO DE TRABAJO PATRONAL
                ivp = fila.Item("ivp")               'INVALIDEZ Y VIDA PATRONAL
                guard = fila.Item("guard")           'GUARDERIAS PATRONAL
                ivst = fila.Item("ivst")

                ' These three columns turn DBNull into 0, while the seven columns above are read
                ' directly, so a null in one of those raises an exception and ends the calculation
                ' in the Catch.
                retiror = IIf(Not IsDBNull(fila.Item("retiro")), fila.Item("retiro"), 0)
                cvp = IIf(Not IsDBNull(fila.Item("cvp")), fila.Item("cvp"), 0)
                AP_INF = IIf(Not IsDBNull(fila.Item("APINF")), fila.Item("APINF"), 0)


            End If

            Dim DEscAus As Integer
            Dim DIncap As Integer

            ' Absence days other than incapacity. For example, DAUS 5 and DINCAP 2 give DEscAus 3.
            ' CInt rounds any fractional totals.
            DEscAus = CInt(mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total)

            DIncap = CInt(mCONCEPTOS.Item("DINCAP").Total)

            Dim riesgo# = 0

            ' The work-risk rate comes from the first employer-registration row for the worker's
            ' key. With no row it stays 0, and a44 becomes 0.
            Dim REGPATRONAL_Df As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If REGPATRONAL_Df.Length > 0 Then

                Dim Regpatro As DataRow = REGPATRONAL_Df(0)

                riesgo# = Regpatro.Item("RIESGO_TRABAJO")

            Else

                riesgo# = 0

            End If


            'aportaciones de imss
            Dim a1 As Double = (sdiasbase * (p.Dias + dia - (DIncap))) * (cfp / 100)
            ' a1 above charges the fixed fee on the base wage. a2 charges cpp only on the part of
            ' the integrated salary above the 3-base floor. For example, salary 500, floor 300, 15
            ' days, no incapacity and cpp 1 give 200 × 15 × 0.01 = 30.
            Dim a2 As Double
            If trab.SueldoIntegrado > imssmin Then
                a2 = ((trab.SueldoIntegrado - imssmin) * (p.Dias + dia - (DIncap))) * (cpp / 100)
            Else
                a2 = 0
            End If

            ' a3 and a4 subtract only incapacity days, while a44, a5, a6 and a7 subtract all
            ' absences. With 15 days, DINCAP 2 and DEscAus 3, the first group uses 13 days and the
            ' second uses 10.
            Dim a3 As Double = (trab.SueldoIntegrado * (p.Dias + dia - (DIncap))) * (pdp / 100)
            Dim a4 As Double = (trab.SueldoIntegrado * (p.Dias + dia - (DIncap))) * (crpp / 100)
            ' a44 applies the registration's own risk rate, separately from the crpp rate in a4.
            ' Both are added to the total.
            Dim a44 As Double = (trab.SueldoIntegrado * (p.Dias + dia - (DEscAus + DIncap))) * (riesgo / 100)

            Dim a5 As Double

            ' At or above the 25-base cap, the salary in the formula is replaced by sdiasbase ×
            ' ivst instead of the integrated salary.
            If trab.SueldoIntegrado >= imssmax Then
                a5 = (sdiasbase * ivst * (p.Dias - (DEscAus + DIncap))) * (ivp / 100)

            Else
                a5 = (trab.SueldoIntegrado * (p.Dias + dia - (DEscAus + DIncap))) * (ivp / 100)
            End If


            Dim a6 As Double = (trab.SueldoIntegrado * (p.Dias + dia - (DEscAus + DIncap))) * (guard / 100)


            Dim a7 As Double
            ' The same cap rule applies to a7 and to aumentoper, which uses worked plus pending
            ' days (DNOM + DPEND) instead of period days.
            If trab.SueldoIntegrado >= imssmax Then
                a7 = (sdiasbase * ivst * (p.Dias + dia - (DEscAus + DIncap))) * (cvp / 100)
                aumentoper = (sdiasbase * ivst * (c.Item("DNOM").Total + c.Item("DPEND").Total)) * (AP_INF / 100)

            Else
                a7 = (trab.SueldoIntegrado * (p.Dias + dia - (DEscAus + DIncap))) * (cvp / 100)
                aumentoper = (trab.SueldoIntegrado * (c.Item("DNOM").Total + c.Item("DPEND").Total)) * (AP_INF / 100)

            End If

            mCONCEPTOS.Item("PROIV").Total = a5
            mCONCEPTOS.Item("PROCV").Total = a7
            ' PIMSP is the sum of all eight parts. PROIV and PROCV repeat a5 and a7 on their own.
            mCONCEPTOS.Item("PIMSP").Total = a1 + a2 + a3 + a4 + a44 + a5 + a6 + a7

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated salary times the period days plus an extra day,
    ''' minus absences. For example, salary 400, 15 days, an extra day and DAUS 2 give 400 × 14 ×
    ''' 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO

            Dim total_dias_mes As Integer = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            Dim aumento_febrero = 0
            ' The extra day applies only when all five conditions hold: the month of the start
            ' date has 31 days, the category starts with Q, the period ends the month, the worker
            ' type starts with C and PagoConfianza is on. And evaluates every operand.
            If total_dias_mes = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin = True And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aumento_febrero = 1
            End If

            ' Despite its name, DIncap holds the DAUS total here, so all absence days are
            ' subtracted.
            Dim DIncap As Integer = CInt(c.Item("DAUS").Total)

            Dim Infonavit As Double = t.SueldoIntegrado * (p.Dias + aumento_febrero - DIncap) * 0.05

            mCONCEPTOS.Item("PINFP").Total = Infonavit

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Aguinaldo provision. The yearly days come from the integration row for the worker type and
    ''' seniority year, prorated over 365 days and applied to DNOM + DPEND. For example, 15 days, 15
    ''' worked days and a daily wage of 365 give 225.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Seniority counts full years worked up to the end of the period. Hired in
            ' December with the period ending the next January gives 0 + 1 = 1.
            Dim ANT As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim FilaTINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            Dim DIAS_AGUINALDO As Integer
            Dim Aguinaldo As Double

            ' With no matching row, Aguinaldo stays 0 and PROAG is written as 0.
            If FilaTINTEGRACION.Length > 0 Then
                'variables para el calculo del aguinaldo
                DIAS_AGUINALDO = FilaTINTEGRACION(0).Item("dias_aguinaldo")
                Aguinaldo = DIAS_AGUINALDO / 365 * (mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOS.Item("PROAG").Total = Aguinaldo


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same formula as c_PROAG, but it adds the extra day and writes AGUI. With the extra day, the
    ''' example above becomes 15/365 × 16 × 365 = 240.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Aguinaldo As Double
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO

            Dim total_dias_mes As Integer = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            Dim aumento_febrero = 0
            ' Uses the same five-part extra-day rule as the INFONAVIT provision.
            If total_dias_mes = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin = True And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aumento_febrero = 1
            End If

            Dim ANT As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim FilaTINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            Dim DIAS_AGUINALDO As Integer
            If FilaTINTEGRACION.Length > 0 Then
                'variables para el calculo del aguinaldo

                DIAS_AGUINALDO = FilaTINTEGRACION(0).Item("dias_aguinaldo")

                Aguinaldo = DIAS_AGUINALDO / 365 * (mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total + aumento_febrero) * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTOS.Item("AGUI").Total = Aguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision. It uses dias_vacaciones from the same integration row and adds the extra
    ''' day. For example, 12 days, 15 worked days and a daily wage of 365 give 180.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Vacaciones As Double
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO

            Dim total_dias_mes As Integer = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            Dim aumento_febrero = 0
            If total_dias_mes = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin = True And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aumento_febrero = 1
            End If


            Dim ANT As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim FilaTINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")


            Dim Diasvac As Integer

            ' With no row for this type and seniority, Vacaciones stays 0 and PVAC is set to 0.
            If FilaTINTEGRACION.Length > 0 Then

                Diasvac = FilaTINTEGRACION(0).Item("dias_vacaciones")

                Vacaciones = Diasvac / 365 * (mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total + aumento_febrero) * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTOS.Item("PVAC").Total = Vacaciones


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Vacation premium: the prorated vacation days times the daily wage times porcentaje_prima.
    ''' There is no extra day here. For example, 12 days, 15 worked days, a daily wage of 365 and
    ''' 25% give 45.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'DIAS DE VACACIONES
            Dim ANT As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim FilaTINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            Dim PRI_VAC As Double

            If FilaTINTEGRACION.Length > 0 Then

                Dim DIAS_VAC As Integer = FilaTINTEGRACION(0).Item("dias_vacaciones")
                Dim PORCENT As Double = FilaTINTEGRACION(0).Item("porcentaje_prima")

                PRI_VAC = DIAS_VAC / 365 * (mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORCENT / 100)

            End If

            mCONCEPTOS.Item("PROPV").Total = PRI_VAC


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary times the period days plus the extra day, minus
    ''' absences. For example, salary 500, 15 days and no absences give 150.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO

            Dim total_dias_mes As Integer = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            Dim aumento_febrero = 0
            If total_dias_mes = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin = True And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aumento_febrero = 1
            End If

            ' The DAUS total is converted to Integer here, so a fractional total is rounded before
            ' it is subtracted.
            Dim DIAS_AUS As Integer = mCONCEPTOS1.Item("DAUS").Total

            Dim SAR As Double

            SAR = mTRABAJADOR.SueldoIntegrado * (p.Dias + aumento_febrero - DIAS_AUS) * 0.02

            mCONCEPTOS1.Item("SAR").Total = SAR


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type SAB in company 003, branch 043.
    ''' </summary>
    Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim t As CLS_TRABAJADORc = mTRABAJADOR

            ' In every other case AYDE is not written, so whatever Total it already held remains.
            If t.Activo = True Then
                If t.TipoTrabajador.Trim = "SAB" Then
                    If t.ClaveCompania.Trim = "003" And t.ClaveSucursal.Trim = "043" Then

                        mCONCEPTOS1.Item("AYDE").Total = 210

                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PERC and NOGR are reset first so that recalculating does not add onto the previous sums.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            Dim objConcepto As CLS_CONCEPTO

            'suma las percepciones
            For Each objConcepto In mCONCEPTOS
                ' PERC sums totalizing P concepts. NOGR sums P concepts of class AJUSTE whether or
                ' not they totalize.
                If objConcepto.TipoConcepto.Trim = "P" And objConcepto.Totaliza = True Then mCONCEPTOS.Item("PERC").Total += objConcepto.Total
                If ((objConcepto.TipoConcepto.Trim = "P") And (objConcepto.ClaseCon.Trim = "AJUSTE")) Then mCONCEPTOS("NOGR").Total += objConcepto.Total
            Next


        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Reset so that a rerun starts from 0. Only D concepts with Totaliza set are added
            ' below.
            mCONCEPTOS.Item("DEDU").Total = 0

            Dim objConcepto As CLS_CONCEPTO

            'suma las deducciones
            For Each objConcepto In mCONCEPTOS
                If objConcepto.TipoConcepto.Trim = "D" And objConcepto.Totaliza = True Then mCONCEPTOS("DEDU").Total += objConcepto.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Net pay is PERC minus DEDU, so c_PERC and c_DEDU must run first. All three payment concepts
    ''' are zeroed so that at most one holds the net.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim NETO As Double
        Try

            With mCONCEPTOS

                NETO = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The payment type is matched case-insensitively. Any other type leaves TARJ, CHEQ
                ' and TOTA at 0, and a negative net is stored as it is.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, but it also records an overdraft through
    ''' CLS_CONCEPTO.CreaSobreGiro and SGIRO.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim NETO As Double
        Dim Sobregiro As Integer
        Dim Sobreg As Double
        Try

            With mCONCEPTOS

                Dim dt As CLS_TRABAJADORc = mTRABAJADOR
                Dim p As CLS_PERIODO = mPERIODO

                NETO = .Item("PERC").Total - .Item("DEDU").Total

                ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps whatever Total it
                ' held.
                If .Item("DEDU").Total <> 0 Then
                    Sobregiro = CLS_CONCEPTO.CreaSobreGiro(dt.Clave.Trim, p.SecuenciaActual, NETO, p.Clave.Trim)

                    If NETO < 0 Then
                        ' SGIRO holds the overdraft as a positive amount. For example, NETO -150
                        ' gives 150. A net of 0 or more sets SGIRO to 0.
                        Sobreg = NETO * (-1)
                        .Item("SGIRO").Total = Sobreg
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The net is routed even when it is negative, so the payment concept can carry the
                ' same negative amount that SGIRO reports.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
