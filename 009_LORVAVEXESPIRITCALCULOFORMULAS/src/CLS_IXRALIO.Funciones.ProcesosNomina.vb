' Implements the I_FORMULARIO calculation entry points for one worker and one period. Each entry
' point calls a fixed sequence of concept steps, and all of them read and write the same
' CLS_COLLECTION_CONCEPTOS, so a later step sees whatever earlier steps left in it. The regular
' payroll path runs steps named for day counts, then earnings, then totals, then a deduction
' reset, a chosen tax step, the other deductions and provisions, and finally recomputed totals and
' the net-payment step. The bonus, savings-fund, profit-sharing and special-period paths run
' shorter subsets of the same steps. Helpers here add untaxed-adjusted amounts into grouped
' concepts, prepare deduction concepts and find the last hire anniversary.
Option Strict Off
Option Explicit On
Imports Espirit_INVERT.BASE_DE_DATOS
Imports MinetraLogic
Imports System.Data.SqlClient
Imports MinetraCore.UTILERIAS.Utils

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

#Region "  M E T O D O S     P R O T E G I D O S   "

#Region " f_REGLAMENTO_IMPUESTOS "
    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, onto the running Total of PGR1,
    ''' PGR2 or PGR3, chosen by the concept's Reglamento. Example: Total 1000, Exento 200 and
    ''' Reglamento 80 add 800 to PGR1. Any Reglamento other than 80, 86 or 79 leaves all three
    ''' untouched. The grouped concept must already exist in mCONCEPTOS, or Item fails and the error
    ''' goes to the Catch below.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller continues as if the amount had
            ' been added.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region

#Region " fnAplicaSaldoSyDeducciones "
    ''' <summary>
    ''' Prepares every deduction concept before the deduction steps run. A captured value replaces
    ''' the total; otherwise a saldo-managed concept can get its balance applied through
    ''' fnCALCULaSALDoCONCEPTo. The exempt and taxed parts of each deduction are then reset to zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal AplicaSaldos As Boolean, _
    ByVal Operacion As String)
        Try
            Dim i As CLS_CONCEPTO
            For Each i In mCONCEPTOS
                ' Only concepts whose TipoConcepto is "D" after trimming and upper-casing are
                ' touched, so " d " matches and every other type is skipped entirely.
                If i.TipoConcepto.Trim.ToUpper = "D" Then
                    If i.Capturado Then
                        ' Under Option Strict Off each Cap value is tested as a Boolean, so the
                        ' first one that converts to True becomes the total; for a number that
                        ' means any nonzero value. If all three are false or zero, the total is
                        ' forced to 0.
                        If i.Cap1 Then
                            i.Total = i.Cap1
                        ElseIf i.Cap2 Then
                            i.Total = i.Cap2
                        ElseIf i.Cap3 Then
                            i.Total = i.Cap3
                        Else
                            i.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If i.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(i, mSALDOS, Operacion)
                        End If
                    End If
                    ' These are reset for every "D" concept, captured or not, so exempt and taxed
                    ' parts from an earlier pass cannot carry into the deduction steps.
                    i.Exento = 0
                    i.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' As in fnREGLAMENTO_IMPUESTOS, the error is shown and not rethrown, and the concepts
            ' after the failing one in the loop are left unprocessed.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region " fnULTIMO_ANIVERSARIO "

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls on or before today. Only
    ''' the hire day and month are used; the hire year is ignored.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim mFecha As DateTime
        Dim mFechaCorte As DateTime
        Dim mCadena As String
        Dim mMes As Integer
        Dim mDia As Integer

        mMes = FechaIngreso.Month
        mDia = FechaIngreso.Day

        ' A hire on 29 February has no anniversary in a common year, so 28 February is used
        ' instead, and ParseExact never sees a day that does not exist.
        If mMes = 2 And mDia = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                mCadena = (mDia - 1) & "/" & mMes & "/" & DateTime.Now.Year.ToString()
            Else
                mCadena = mDia & "/" & mMes & "/" & DateTime.Now.Year.ToString()
            End If
        Else
            mCadena = mDia & "/" & mMes & "/" & DateTime.Now.Year.ToString()
        End If

        ' The string is in day/month/year order, and it is read in that order whatever the
        ' current culture.
        mFecha = DateTime.ParseExact(mCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim dias As Integer
        ' DateDiff counts day boundaries. If the anniversary is today, dias is 0 and this year's
        ' date is returned. Example: for a hire on 15 March, a run on 10 June returns 15
        ' March of this year, and a run on 1 February returns 15 March of last year.
        dias = DateDiff(DateInterval.Day, mFecha, DateTime.Now)

        ' A negative count means this year's anniversary is still ahead, so the date falls back to
        ' the previous year.
        If dias >= 0 Then
            mFechaCorte = mFecha

        Else

            ' The leap-year test is repeated for the previous year. Example: in a common year that
            ' follows a leap year, a run in January for a 29 February hire returns 29 February of
            ' that leap year.
            If mMes = 2 And mDia = 29 Then
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    ' Arithmetic binds tighter than &, so DateTime.Now.Year - 1 is computed before
                    ' it is appended, and the string ends with last year's number.
                    mCadena = (mDia - 1) & "/" & mMes & "/" & DateTime.Now.Year - 1
                Else
                    mCadena = mDia & "/" & mMes & "/" & DateTime.Now.Year - 1
                End If
            Else
                mCadena = mDia & "/" & mMes & "/" & DateTime.Now.Year - 1
            End If
            mFechaCorte = DateTime.ParseExact(mCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

        Return mFechaCorte

    End Function

#End Region


#End Region

#Region "  I n t e r f a s e  "

#Region " Procesar Calculo IXRALIO "

    ''' <summary>
    ''' Main payroll run. The order of calls is significant, because each step changes the shared
    ''' concepts that later steps read. A worker whose CalcularNomina is false gets only
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            Implements I_FORMULARIO.ProcesarCalculoNomina

        Try
            If mTRABAJADOR.CalcularNomina Then


                ' The day-count steps come before p_01_Sueldo and the other earnings steps, so any
                ' of those steps that reads a day concept sees this period's count.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The comparison trims but is case-sensitive, so only a category that is exactly
                ' "SEMANAL" after trimming gets both seventh-day steps, here and at
                ' p_02_SeptimoDia.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' TipoNomina "3" is the only value that skips p_05_DiasPendientes. Every other
                ' value, including an empty one, runs it.
                Select Case mPERIODO.TipoNomina.ToString.Trim
                    Case "3"
                    Case Else
                        p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End Select


                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' p_10_HORAS_EXTRAS_ gets only the overtime collection and not the balances or
                ' annual concepts, and it runs just before p_10A_HorasDobles.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' The totals run only after fnAplicaPercepciones and every earnings step, so PERC,
                ' EXEN and PGR1 include all earnings but no deductions yet.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The deduction reset runs with AplicaSaldos True and comes after the earnings
                ' totals but before every d_ step. Captured deductions and balances are therefore
                ' in place before tax and other deductions are computed.
                fnAplicaSaldoSyDeducciones _
                (mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Tax table "99" picks the ISPT method from gPARAMS02.ISPTProyectaPeriodo. A value
                ' other than 1, 2 or 3 runs no ISPT step at all, and any other table runs
                ' d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then

                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' d_51x_REGLAMENTO_86_ runs for every worker after the main tax step, whichever
                ' tax method was chosen above.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The provision steps come after all deductions and before the final totals.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed a second time here, after the deductions and provisions, so
                ' c_DEDU and the net-payment step see totals that reflect every change since the
                ' first pass.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The regular payroll uses c_CHEQ_NOMINA_ELECTRONICA2_, while every other entry
                ' point calls c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception stops the remaining steps. It is shown and then rethrown, so the caller
            ' does not see a normal return with partly computed concepts.
            MessageBox.Show("CLS_IXRALIO.ProcesarCalculo : " & ex.Message)
            ' This rethrow lets the caller tell a failed worker from a finished one.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Bonus-only run. It computes concept 30, rolls up totals and taxes it, without any of the
    ''' regular earnings or deduction steps.
    ''' </summary>
    Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina Then

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step depends on concept 30's Reglamento. With 80 the ISPT method comes
                ' from ISPTProyectaPeriodo as in the regular run, with 86 the reglamento 86 step
                ' runs, and any other value runs no tax step before d_51D. Concept "30" must be
                ' present in mCONCEPTOS, or Item fails and the run is aborted.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The annual adjustment and alimony steps run whichever tax branch was taken.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed again after the tax and alimony steps, before the deduction
                ' total and the net-payment step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXRALIO.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Savings-fund run. It computes the interest, the refund and the settlement concepts, and then
    ''' only the totals and the net-payment step. No tax, alimony or c_DOS_POR_CIENTO_SN_ step runs.
    ''' </summary>
    Sub ProcesarCalculoFondoAhorro(
                             ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' There is no Else branch here, so a worker with CalcularNomina False is left
            ' untouched instead of going through c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXRALIO.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Profit-sharing run. It computes the payment and its compensation, then the totals and a
    ''' PTU-specific reglamento 86 tax step. c_PGR1_PERCEPCION_GRAVADA_ is not called on this path.
    ''' </summary>
    Sub ProcesarCalculoPTU(
                             ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax runs after PERC and EXEN so it can use this run's totals. Alimony follows
                ' tax, and the deduction total comes after both.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXRALIO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Special-period run. It calls no earnings or deduction steps and only recomputes the totals
    ''' and the net payment from whatever the concepts already hold. Like the savings-fund run, it
    ''' does nothing for a worker whose CalcularNomina is False.
    ''' </summary>
    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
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

    Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                    Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Unlike the other entry points, this Catch shows the message without rethrowing, so
            ' the caller always sees a normal return.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub


#End Region


#End Region


End Class
