' Implements the I_FORMULARIO payroll entry points, one per run type: Nomina, Aguinaldo,
' FondoAhorro, PTU, PeriodoEspecial, Contingencia and Especial2. For a worker whose CalcularNomina
' flag is set, each entry point calls a fixed sequence of concept routines. Every routine receives
' the same worker, period and concept collection, so the call order inside each method decides
' what a later routine finds in mCONCEPTOS. Exceptions are shown in a message box and, in most
' methods, rethrown to the caller. A private helper finds the most recent anniversary of a hire
' date, measured against the system clock, with special handling for 29 February.
Imports LORVAVEX.ESPIRIT.MINETRA
Imports LORVAVEX.TOSOFT.PROCESOS.NOMINAS
Imports LORVAVEX.NOMINAS.FORMULAS
Imports System.Windows.Forms
Imports System.Globalization

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that is not after now, taken from Date.Now
    ''' rather than from any payroll period. It builds a day/month/year string for the current year
    ''' and falls back to the previous year only when that date is still ahead. A 29 February hire
    ''' date maps to 28 February in any year that has no 29 February.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim lsFecha As String
        ' lnDia holds the month and lnMes holds the day, and every check below uses them that way,
        ' so month 2 with day 29 is the 29 February case.
        Dim lnDia As Integer = FechaIngreso.Month
        Dim lnMes As Integer = FechaIngreso.Day

        Dim lnUltimoAniversario As Date

        If lnDia = 2 And lnMes = 29 Then

            If Not Date.IsLeapYear(Date.Now.Year) Then
                '//29 de Febrero pero el año en curso no es bisiesto, la fecha del ultimo Aniversario se obtiene anticipando un día
                lsFecha = CStr(lnMes - 1) & "/" & CStr(lnDia) & "/" & Date.Now.Year.ToString
            Else
                ' In a leap year 29 February exists, so the day is kept as it is.
                lsFecha = CStr(lnMes) & "/" & CStr(lnDia) & "/" & Date.Now.Year.ToString
            End If

        Else
            ' Other dates keep their day and month; for example, day 15 and month 7 give "15/7/"
            ' followed by the current year.
            lsFecha = CStr(lnMes) & "/" & CStr(lnDia) & "/" & Date.Now.Year.ToString
        End If


        ' The string is parsed as day/month/year with the invariant culture, so the result does
        ' not depend on the culture the program runs under.
        Dim lfAniversarioEsteAño As Date = Date.ParseExact(lsFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        Dim lnDias As Integer = CInt(DateDiff(DateInterval.Day, lfAniversarioEsteAño, Date.Now))

        ' An anniversary today or before counts as reached; only one still ahead falls back to
        ' last year's date.
        If lnDias >= 0 Then
            lnUltimoAniversario = lfAniversarioEsteAño
        Else

            '//Prevenir cumpleaños 29 de Febrero
            If lnDia = 2 And lnMes = 29 Then
                ' The previous year's leap status is tested separately. A 29 February hire falls
                ' back to 28 February unless last year had that day, which it cannot have when the
                ' current year is itself a leap year.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    '//29 de Febrero pero el año pasado no fue bisiesto
                    lsFecha = CStr(lnMes - 1) & "/" & CStr(lnDia) & "/" & CStr(Date.Now.Year - 1)
                Else
                    lsFecha = CStr(lnMes) & "/" & CStr(lnDia) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                ' Any other date just moves back one year with the same day and month, and is
                ' parsed with the same pattern as above.
                lsFecha = CStr(lnMes) & "/" & CStr(lnDia) & "/" & CStr(Date.Now.Year - 1)
            End If

            lnUltimoAniversario = Date.ParseExact(lsFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If

        Return lnUltimoAniversario
    End Function


    ''' <summary>
    ''' Regular payroll run for one worker. The day-count routines run first, then p_01_Sueldo, then
    ''' the c_ routines that lead to the perception, deduction and final totals. Only c_DIAS through
    ''' p_01_Sueldo receive mANUALES, mSALDOS and mHORAsEXTRAS; the rest get only the worker, the
    ''' period and the concepts.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
           Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps for this worker. It is shown and passed on to
        ' the caller.
        Try
            ' When CalcularNomina is False, none of the concept routines run; only
            ' c_NO_CALCULADO_INCAPACITADO is called.
            If mTRABAJADOR.CalcularNomina Then
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_RETA_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_GADM_GASTOS_ADMINISTRATIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SEGU_SEGURO_ASOCIADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SUBT_SUBTOTAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_IVA_IVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TFAC_TOTALFACTURACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run calls c_CHEQ_NOMINA_ELECTRONICA2_, while every other run type that
                ' reaches this step calls c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                '//trabajador incapacitado
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' MessageBox.Show is modal, so the exception reaches the caller only after the user
            ' closes the message.
            MessageBox.Show("CLS_ALDEVIA.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. mSALDOS and mHORAsEXTRAS are passed to no step, and p_30_AGUINALDO_ is the
    ''' only step given mANUALES. As in the payroll run, a failure is shown and rethrown, and a
    ''' worker with CalcularNomina False goes to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
           Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then

                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs here and again after the d_ routines, so its second
                ' call sees whatever those routines added to mCONCEPTOS.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ is called only in this run and the PTU run, and in both it
                ' comes after the cash total.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' FondoAhorro run. Only the three fund routines receive all six inputs. Unlike the payroll,
    ''' Aguinaldo and PTU runs, there is no Else branch, so a worker with CalcularNomina False is
    ''' left as is rather than passed to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
           Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then

                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Despite their indentation, these calls are still inside the If, which closes after
            ' c_TOTA_NOMINA_EN_EFECTIVO_.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' PTU run. Unlike the Aguinaldo and FondoAhorro runs, it never calls
    ''' c_PGR1_PERCEPCION_GRAVADA_. It uses d_51_ISPT_, which is given mANUALES, together with the
    ''' PTU form of the d_51x routine.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
           Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here c_PERC_PERCEPCIONES_ runs only once, after all the d_ routines.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calls only the c_ totalling routines, working on whatever concepts mCONCEPTOS already holds,
    ''' and no p_ or d_ routine. A worker with CalcularNomina False is skipped without the
    ''' c_NO_CALCULADO_INCAPACITADO call.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
           Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
        Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Here the exception is only shown and not rethrown, so the caller carries on as
            ' though the call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' As in ProcesarCalculoContingencia, a caught exception is shown but not passed on to the
    ''' caller.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
