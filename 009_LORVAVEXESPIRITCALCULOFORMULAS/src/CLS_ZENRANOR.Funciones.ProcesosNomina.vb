' Works out a worker's most recent hire anniversary, and drives each kind of payroll run for one
' worker by calling the concept routines of the partial class CLS_ZENRANOR in a fixed order. Every
' ProcesarCalculo entry point of I_FORMULARIO first checks the worker's CalcularNomina flag. Each
' one then hands the same worker, period and concept collection to every routine it calls, so a
' routine can find whatever earlier ones left in mCONCEPTOS, and the call order is part of the
' calculation. The regular run goes through day counts, earnings, totals, tax, deductions and
' provisions, then recomputes the totals and closes the worker's result. The aguinaldo,
' savings-fund, PTU and special-period runs call shorter subsets of the same routines. The global
' gPARAMS02.ISPTProyectaPeriodo picks the tax routine in the regular and aguinaldo runs.
Imports System.Windows.Forms
Imports LORVAVEX.Data
Imports LORVAVEX


Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that DateDiff counts as already past. This is
    ''' the current year's day and month when the day count from it to Date.Now is positive,
    ''' otherwise the same day and month one year earlier. Only the month and day of FechaIngreso
    ''' are read, so its year and time never affect the result, and the returned date always has a
    ''' time of midnight. For a hire on 15/3 and a run on 10/6 of year Y, the result is 15/3/Y; on
    ''' 1/2 of year Y it is 15/3/(Y-1).
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFechaReturn As Date
        ' Holds the candidate date as text, first for the current year and then, if needed, for
        ' the previous year.
        Dim mFechString As String
        ' Month and day are the only parts of the hire date carried into the candidate dates.
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day

        ' A hire on 29 February needs its own handling, because ParseExact throws a
        ' FormatException for 29/2 in a year that has no such day.
        If mMes = 2 And mDia = 29 Then
            ' The leap test uses the current year, which is the year the first candidate is built
            ' for.
            If Not Date.IsLeapYear(Date.Now.Year()) Then
                ' mDia is always 29 in this branch, so mDia - 1 gives 28. A hire on 29/2 run in a
                ' non-leap year Y yields 28/2/Y.
                mFechString = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                ' In a leap year the real 29/2 is used.
                mFechString = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            ' The string is built day/month/year with no zero padding and parsed with that
            ' exact pattern under the invariant culture, so the machine's culture does not
            ' change the result.
            mFechString = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        ' Parsed candidate for the current year. Its time part is midnight, while Date.Now below
        ' carries the time of day.
        Dim mFechaAniversario As Date
        ' The "d/M/yyyy" pattern accepts the unpadded one- or two-digit day and month that the
        ' concatenation above produces.
        mFechaAniversario = Date.ParseExact(mFechString, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)

        ' Whole days from this year's anniversary to now, assigned from DateDiff's Long result. It
        ' is negative while the anniversary is still ahead. For hire day 15/3 and a run on 10/6,
        ' the count is 16 + 30 + 31 + 10 = 87.
        Dim mAntiguedad As Integer = DateDiff(DateInterval.Day, mFechaAniversario, Date.Now)
        ' Only a strictly positive count keeps the current year. A count of zero or less falls
        ' back to the previous year.
        If (mAntiguedad > 0) Then
            ' The anniversary has already passed this year, so it is the most recent one.
            mFechaReturn = mFechaAniversario
        Else
            ' The previous-year candidate repeats the 29 February handling, because the current
            ' year and the year before differ in leap status.
            If mMes = 2 And mDia = 29 Then
                ' Example: for a hire on 29/2, a run on 10/2 of leap year Y finds 29/2/Y still
                ' ahead. Y-1 is then not a leap year, so 28/2/(Y-1) is returned.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mFechString = (mDia - 1) & "/" & mMes & "/" & (Date.Now.Year - 1)
                Else
                    mFechString = mDia & "/" & mMes & "/" & (Date.Now.Year - 1)
                End If
            Else
                ' Any other hire date keeps its day and month and moves back one year, e.g.
                ' 15/3/(Y-1) for a run on 1/2 of year Y.
                mFechString = mDia & "/" & mMes & "/" & (Date.Now.Year - 1)
            End If
            ' Parsed with the same pattern and culture as the current-year candidate, so both
            ' branches build and read their text the same way.
            mFechaReturn = Date.ParseExact(mFechString, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
        ' The returned value is one of the two parsed candidates, never Date.Now itself.
        Return mFechaReturn

    End Function


    ''' <summary>
    ''' Regular payroll run for one worker. When CalcularNomina is True, it runs the c_ day-count
    ''' routines, then the p_ earnings routines, then c_PERC_PERCEPCIONES_, c_EXEN_EXENTOS_NOMINA_,
    ''' c_PGR1_PERCEPCION_GRAVADA_ and fnAplicaSaldoSyDeducciones. The tax routine chosen by the
    ''' period's Tabla_Ispt follows, then the d_ deduction routines and the c_ provision routines.
    ''' Earnings and deductions are then totalled again before the closing steps. When
    ''' CalcularNomina is False, only c_NO_CALCULADO_INCAPACITADO runs. All routines receive the
    ''' caller's objects directly, so whatever they leave in the collections is what the caller sees
    ''' afterwards.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                     Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps for this worker and shows a message box
        ' with ex.Message. It is then rethrown, so the caller does not see a normal return.
        Try

            'ESTOS ES LO NECESARIO PARA OBTENER INFORMACION NECESARIA PARA 
            'LOS CALUCLOS DE LOS CONCEPTOS
            If mTRABAJADOR.CalcularNomina Then

                ' The day-count routines from here through c_DDESC_DiasDeDescanso take only the
                ' worker, the period and the concept collection. All of them run before
                ' c_DIASX_DiasDescansoXVacaciones and every earnings routine.
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The paternity-leave day count runs second, between the unjustified-absence and
                ' general-illness counts. Moving it changes what the routines after it can find in
                ' mCONCEPTOS.
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Each single-cause count is a separate call. A new absence cause added here still
                ' runs before c_DAUS_DiasDeAusentismos.
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Same three arguments as its neighbours. Nothing from mSALDOS, mHORAsEXTRAS or
                ' mANUALES is passed to any day-count routine.
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Work-risk disability day count. It still precedes the leave, lateness and
                ' suspension counts.
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Solidarity-leave day count. It keeps its place among the single-cause routines
                ' that run ahead of c_DAUS_DiasDeAusentismos.
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unpaid-leave day count. It is kept separate from paid leave, which is counted
                ' only after c_DAUS_DiasDeAusentismos.
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Lateness day count. It runs before the suspension count and, like the others,
                ' before any earnings routine.
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Last of the single-cause counts that run ahead of c_DAUS_DiasDeAusentismos.
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after every single-cause routine above it, so anything those routines leave
                ' in mCONCEPTOS is already there when it runs.
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Paid leave is counted after c_DAUS_DiasDeAusentismos rather than among the
                ' causes before it, so c_DAUS_ runs before this count exists.
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Rest days are counted last in this block, after all absence and leave counts.
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'TOMANDO LOS RESULTADOS DE CALCULO ANTERIORES, PARA DEPENDIENTES
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, _
                                                     mPERIODO, _
                                                     mCONCEPTOS)

                ' Vacation days come after c_DIASX_DiasDescansoXVacaciones and before the
                ' worked-days count.
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)

                ' The worked-days count follows both vacation-related routines and every absence
                ' routine above.
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS)

                ' Payroll days are counted after worked days, as the last general day count before
                ' the seventh-day branch.
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'dias de septimo dia
                If mPERIODO.Categoria.Trim = "SEMANAL" And _
                    mPERIODO.TipoNomina.ToString.Trim <> "3" Then
                    ' Reached only when Categoria, trimmed, equals "SEMANAL" exactly (the
                    ' comparison is case-sensitive) and TipoNomina, as trimmed text, is not "3".
                    ' If Categoria or TipoNomina is Nothing, the test itself throws and the Catch
                    ' ends the run.
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS)
                End If

                'SUELDOS NORMALES
                Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '03/07/2010 02:17 p.m.
                'calculo de septimo dia para los casos que se requiere 
                If mPERIODO.Categoria.Trim = "SEMANAL" And _
                    mPERIODO.TipoNomina.ToString.Trim <> "3" Then
                    ' The test repeats, word for word, the one around c_SEPD_SeptimoDia, so the
                    ' seventh-day count and this earnings step run together or not at all. If only
                    ' one of the two conditions is changed, they stop moving together. This step
                    ' also runs after p_01_Sueldo.
                    Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If


                'FALTA INJUSTIFICADA
                Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'INCAPACIDAD POR ENFERMEDAD GENERAL
                Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'INCAPACIDADES POR MATERNIDAD
                Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'INCAPACIDAD POR RIEGOS DE TRABAJO
                Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'PERMISO SOLIDARIO SALARIO INTEGRO
                Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'PERMISO SIN SUELDO
                Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'DIAS DE RETARDO
                Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'SUSPENDIDO
                Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'PERMISO CON SUELDO
                Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'permisos de paternidad
                Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The earnings routines from here on take either all six arguments or only worker,
                ' period and concepts. Those given three receive no balances, overtime or annual
                ' data through their parameters.
                Call p_03_Comisiones(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mANUALES, _
                                     mSALDOS, _
                                     mHORAsEXTRAS)


                'CuartosExtras
                Call p_04_CuartosExtras(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS, _
                                         mANUALES, _
                                         mSALDOS, _
                                         mHORAsEXTRAS)

                'Dias Pendientes
                If mPERIODO.TipoNomina.ToString.Trim <> "3" Then
                ' Skipped whenever TipoNomina is "3", whatever the category. A SEMANAL period with
                ' TipoNomina "3" therefore skips both seventh-day calls and this one. A period of
                ' any other category with TipoNomina "3" skips only this one.
                Call p_05_DiasPendientes(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS, _
                                         mANUALES, _
                                         mSALDOS, _
                                         mHORAsEXTRAS)
                End If


                'DESTAJOS
                Call p_06_Destajos(mTRABAJADOR, _
                                   mPERIODO, _
                                   mCONCEPTOS, _
                                   mANUALES, _
                                   mSALDOS, _
                                   mHORAsEXTRAS)

                'NIVELAVION
                Call p_07_NivelacionPuesto(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                'DESCUENTO DESPENSA
                Call p_08_DescDespensa(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS, _
                                       mANUALES, _
                                       mSALDOS, _
                                       mHORAsEXTRAS)


                'HORAS EXTRAS
                Call p_10_HORAS_EXTRAS_(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS, _
                                       mHORAsEXTRAS)

                'HORAS DOBLES -. 6/13/2013 10:37:20 AM
                Call p_10A_HorasDobles(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS, _
                                       mANUALES, _
                                       mSALDOS, _
                                       mHORAsEXTRAS)


                'ANTICIPIO DE SUELDOS
                Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                '# 13 GRATIFICACIONES
                Call p_13_GRATIFICACIONES_(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS)

                '# 14 RETROACTIVO
                Call p_14_RETROACTIVO_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                '# 15 TURNOS DOBLES
                Call p_15_TURNOS_DOBLES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)


                '# 16 FJEE
                Call p_16_COMPENSACIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)


                'eventos
                Call p_16A_EVENTOS_(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS)

                'PMO DEL MES
                Call p_16B_PMOMES_(mTRABAJADOR, _
                                   mPERIODO, _
                                   mCONCEPTOS)


                '# 18 Descanso Trabajado
                Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

                '# 19 PRIMA DOMINICAL
                Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS)


                '28/06/2010 10:24 a.m.
                'VERSION 2
                '# 20 VACACIONES DISFRUTADAS
                Call p_20_VACACIONES_(mTRABAJADOR, _
                                      mPERIODO, _
                                      mCONCEPTOS)
                '20/09/2010 09:54 a.m.
                Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, _
                                      mPERIODO, _
                                      mCONCEPTOS, _
                                      mANUALES)

                'no tiene todavia , mas adelante
                Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, _
                                      mPERIODO, _
                                      mCONCEPTOS)


                '# 22 PREMIO POR PRODUCTIVIDAD
                Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)


                '# 23 COMPENSACION FIJA
                Call p_23_COMPENSACION_F_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                '# 24 FONDO FIJO
                Call p_24_FONDO_FIJO_(mTRABAJADOR, _
                                      mPERIODO, _
                                      mCONCEPTOS)

                '# 25 INCENTIVOS
                Call p_25_INCENTIVO_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS)

                '# 27 AYUDA_RENTA
                Call p_27_AYUDA_RENTA_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS)
                'AYUDA RENTA CORRECTIVO
                Call p_27B_AYUDA_RENTA_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                '		'# 29 OTRAS PERCEPCIONES
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, _
                                              mPERIODO, _
                                              mCONCEPTOS)
                ''		'# 30 AGUINALDOS
                Call p_30_AGUINALDO_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mANUALES)

                ''		'# 31 PTU
                Call p_31_PTU_PAGO_(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS)
                'compensacion PTU
                Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)

                '#32 Liq Fondo Ahorro Trab
                '13/02/2014 05:45:17 p.m.
                '32A Gratificacion retiro
                Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                '	'# 40 PREMIO POR PUNTUALIDAD
                '28/06/2010 10:24 a.m.
                Call p_40_PremioPuntualidad(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                'PREMIO ASISTENCIA
                '28/06/2010 8:48 p.m.
                Call p_41_PremioAsistencia(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                '# 42 FONDO AHORRO
                Call p_42_FondoAhorro(mTRABAJADOR, _
                                      mPERIODO, _
                                      mCONCEPTOS, _
                                      mANUALES, _
                                      mSALDOS, _
                                      mHORAsEXTRAS, _
                                      "N")


                '45 VALES DE DESPENSA
                Call p_45_ValesDespensa(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS, _
                                        mANUALES, _
                                        mSALDOS, _
                                        mHORAsEXTRAS)

                '45A COMP VALES DEPSENSA
                Call p_45A_ComplementoVales(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS, _
                                            mANUALES, _
                                            mSALDOS, _
                                            mHORAsEXTRAS)

                ''		'# 46 SUBSIDIO INCAPACIDAD
                Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, _
                                              mPERIODO, _
                                              mCONCEPTOS)

                '#50 AJUSTE DE SUELDOS
                Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)
                '10/12/2010 11:40 a.m.
                Call p_56B_RembolsoInfonavit(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                'suma de percepciones
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'EXENTOS GRAVADOS
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)


                'PERCEPCION GRAVADA
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)

                'DEDUCCION SALDOS INFONAVIT INCLUYE FONACOT
                '12/01/2010 10:15 p.m.
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS, _
                                                mANUALES, _
                                                mSALDOS, _
                                                mHORAsEXTRAS, _
                                                True, _
                                                "N")

                '#51 ISPT
                '30/07/2010 10:37 a.m.
                '5.2.4.17
                'ISPT PROPIO
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    '2/20/2014   3:14:08 PM
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        ' Reached only when the period's Tabla_Ispt, trimmed, is "99".
                        ' ISPTProyectaPeriodo is read from the global gPARAMS02 on every call. A
                        ' value other than 1, 2 or 3 matches no Case, and no d_51 tax routine runs
                        ' for this worker in that case.
                        Case 1

                            ' Option 1 passes the annual collection along with worker, period and
                            ' concepts.
                            Call d_51_ISPT_(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS, _
                                    mANUALES)
                            '08/2014
                        Case 2
                            ' Option 2 takes exactly the same four arguments as option 1. Only the
                            ' routine called differs.
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS, _
                                    mANUALES)


                        ' Option 3 is the last choice. There is no Case Else.
                        Case 3

                            ' Same four arguments as the other two options.
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS, _
                                    mANUALES)
                    End Select
                Else
                    ' Any Tabla_Ispt other than "99" comes here. Unlike the three options above,
                    ' this routine is not given mANUALES.
                    Call d_51_ISPT_SegunTabla(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)
                End If


                ' d_51x_REGLAMENTO_86_
                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)


                '30/04/2011 05:35:27 p.m.
                '51C AJUSTE AL SUBSIDIO EMPLEO
                '18/02/2021    06:58:45 p.m.
                'ruta 80
                Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, _
                        mPERIODO, _
                        mCONCEPTOS, _
                        mSALDOS)

                '11/01/2011 08:14:38 p.m.
                '51D AJUSTE ANUAL DE ISPT
                Call d_51D_AjusteAnualIspt(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                '07/11/2018 07:49:38 p.m.
                Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, _
                                                     mPERIODO, _
                                                     mCONCEPTOS, _
                                                     mANUALES, _
                                                     mSALDOS, _
                                                     mHORAsEXTRAS)

                '	'# 52 IMSS
                Call d_52_Imss(mTRABAJADOR, _
                               mPERIODO, _
                               mCONCEPTOS, _
                               mANUALES, _
                               mSALDOS, _
                               mHORAsEXTRAS)

                '	'# 53 VALE DE DESPENSA
                Call d_53_VALES_DESPENSA_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'CUOTA SINDICAL B
                Call d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)

                '53C CUOTA SINDICAL C
                '11/07/2010 01:48 p.m.
                Call d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)

                '	'# 54 FONDO AHORRO
                '28/06/2010 11:36 a.m.
                Call d_54_FONDO_AHORRO_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS, _
                                        mSALDOS, _
                                        mANUALES)

                '55 PENSION ALIMENTICIA
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, _
                                               mPERIODO, _
                                               mCONCEPTOS)

                '	'# 56 Descuento para credito Infonavit
                Call d_56_CreditoInfonavit(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS, _
                                          mANUALES, _
                                          mSALDOS, _
                                          mHORAsEXTRAS)

                'COMPLEMENTO INFONAVIT
                Call d_56C_ComplementoInfonavit(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS, _
                                          mANUALES, _
                                          mSALDOS, _
                                          mHORAsEXTRAS)


                '#58 Cuota sindical quincenal
                Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'CUOTA DE ISNCRIPCION 03/05/2010
                Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS, _
                                         mANUALES)

                'CUOTA EXTRAORDNARIA
                Call d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)


                '#59 Descuento para comedor de empleados
                Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

                '60A Seguro de vida
                Call d_60A_SEGVIDAMONT_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                '#61 Anticipio de Sueldo
                Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)


                '#65
                Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)
                ' Unlike the deduction routines around it, this one is also handed the balance
                ' collection mSALDOS.
                Call d_65A_Descuento_Tintoreria_(mTRABAJADOR, _
                                                      mPERIODO, _
                                                      mCONCEPTOS, _
                                                      mSALDOS)


                '65B RETROACTIVO CORRIMIENTO
                Call d_65B_Retroactivo_(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS)


                '65C DESCUENTO LLAMADAS
                Call d_65C_DescuentoLlamadas_(mTRABAJADOR, _
                                              mPERIODO, _
                                              mCONCEPTOS)


                '#66
                Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS,
                                           mANUALES)


                '67 vale de utilier . no se ha implementado
                ''69 descuento para nota de consumo
                Call d_69_NotasConsumo_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                'sOBREGIRO No aplica en aguinaldo
                Call d_99_SobreGiro_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS)


                '++++++++++++++++++++++++++++++++++++
                '++++                                                  ++++
                '++++++++++++++++++++++++++++++++++++

                Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, _
                                              mPERIODO, _
                                              mCONCEPTOS)
                ' The provision routines from c_PIMSP_PROVISION_IMSS_ through c_AYDE_Deportes_ run
                ' after every deduction routine. They also run before earnings and deductions are
                ' totalled again.
                Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, _
                                                  mPERIODO, _
                                                  mCONCEPTOS)

                ' Each provision routine takes only worker, period and concepts, so none of them
                ' is handed mANUALES or mSALDOS.
                Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, _
                                  mPERIODO, _
                                  mCONCEPTOS)

                '06/11/2015 06:14:48 p.m.
                Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, _
                                                  mPERIODO, _
                                                  mCONCEPTOS)

                '27/07/2016 07:07:00 p.m.
                Call c_SAR_PROVISION_SAR_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                '06/11/2015 06:14:48 p.m.
                Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, _
                                                         mPERIODO, _
                                                         mCONCEPTOS)

                '14/09/2016 08:34:58 AM
                Call c_AYDE_Deportes_(mTRABAJADOR, _
                               mPERIODO, _
                               mCONCEPTOS)

                '----
                'SUMATORIA DE PERCEPCIONES Y DEDUCCIONES PARA SUBSIDIO EMPLEO

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'sumatoria de deducciones 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                ' The regular run closes with c_CHEQ_NOMINA_ELECTRONICA2_. The aguinaldo,
                ' savings-fund, PTU and special-period runs call c_CHEQ_NOMINA_ELECTRONICA_
                ' instead. It runs after the second c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_
                ' calls.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)

                '#################################
                '01/05/2014 05:19:31 p.m.
                'aunque no sea deduccion
                'pro ahora se requiere y deberia ser permanente 
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

            Else
                ' The only step run when CalcularNomina is False. None of the day-count, earnings,
                ' tax, deduction or provision routines above run in that case.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' MessageBox.Show is modal, so a run over many workers waits here until the user
            ' closes the box.
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculo : " & ex.Message)
            ' Throw with no operand passes on the same exception with its original stack trace, so
            ' the caller can see which routine failed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run for one worker. It calls the incentive and aguinaldo earnings routines, then
    ''' the same totals and c_EXEN_/c_PGR1_ steps as the regular run. Tax is picked from the
    ''' Reglamento values of concepts "30" and "25". The annual ISPT adjustment and the alimony
    ''' deduction follow, and earnings and deductions are totalled again before the closing steps.
    ''' Day counts, balances routines and the other deduction routines of the regular run are not
    ''' called.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' As in the regular run, an exception stops the remaining steps, shows a message box
        ' and is rethrown.
        Try

            'ESTOS ES LO NECESARIO PARA OBTENER INFORMACION NECESARIA PARA 
            'LOS CALUCLOS DE LOS CONCEPTOS
            If mTRABAJADOR.CalcularNomina Then
                'INCENTIVOS
                '02/07/2010 11:33 a.m.
                Call p_25_INCENTIVO_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS)

                'AGUINALDO
                Call p_30_AGUINALDO_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mANUALES)

                'suma de percepciones
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)
                'EXENTOS GRAVADOS
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

                'PERCEPCION GRAVADA
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)


                '#51 ISPT AGUINALDO
                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' Reached only when concept "30" has Reglamento 80. It uses the same three-way
                    ' choice on gPARAMS02.ISPTProyectaPeriodo as the regular run. Any value other
                    ' than 1, 2 or 3 runs no tax routine here.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        ' Option 1, with the same four arguments used in the regular run.
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS, _
                                        mANUALES)
                            '08/2014
                        Case 2
                            ' Option 2 differs from option 1 only in the routine called.
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS, _
                                        mANUALES)


                        ' Option 3 is the last choice. There is no Case Else.
                        Case 3

                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS, _
                                        mANUALES)
                    End Select

                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    ' Reglamento 86 on concept "30" uses d_51x_REGLAMENTO_86_ instead. Any other
                    ' Reglamento on "30" runs no tax routine for the aguinaldo.
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)
                End If
                '-
                'INCENTIVOS
                If mCONCEPTOS("25").Reglamento = 86 Then
                    ' This test is independent of the one on concept "30". With Reglamento 86 on
                    ' both "30" and "25", d_51x_REGLAMENTO_86_ runs twice. With 80 on "30" and 86
                    ' on "25", both the chosen d_51 routine and d_51x_REGLAMENTO_86_ run.
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)
                End If


                '10/06/2011 08:30:08 p.m.
                '51D AJUSTE ANUAL DE ISPT
                Call d_51D_AjusteAnualIspt(mTRABAJADOR, _
                                           mPERIODO, _
                                           mCONCEPTOS, _
                                           mANUALES, _
                                           mSALDOS, _
                                           mHORAsEXTRAS)

                '55 PENSION ALIMENTICIA AGUINALDO
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, _
                                               mPERIODO, _
                                               mCONCEPTOS)


                '++++++++++++++++++++++++++++++++++++
                '++++                                                  ++++
                '++++++++++++++++++++++++++++++++++++


                'CALCULAR LAS PERECPCiones
                'AGUINALDO GRAVADO
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'sumatoria de deducciones 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                'CHEQ_NOMINA_ELECTRONICA                    
                '23/05/2014 03:11:50 p.m.
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)


                'opCCIONAL
                '01/05/2014 05:19:31 p.m.
                'aunque no sea deduccion
                'pro ahora se requiere y deberia ser permanente 
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

            Else
                ' Written without Call, which has the same effect as the Call statements used
                ' elsewhere.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An error in any step skips the rest for this worker. The error is passed on to
            ' the caller.
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Savings-fund run for one worker. It calls the interest routine and the two fund-return
    ''' routines, which take all six arguments, and then the liquidation routine. Earnings are then
    ''' totalled, split by c_EXEN_ and c_PGR1_, and totalled again. The deductions total and
    ''' c_CHEQ_NOMINA_ELECTRONICA_ close the run. No tax routine is called. With CalcularNomina
    ''' False nothing runs at all; c_NO_CALCULADO_INCAPACITADO is not called here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro


        Try

            'ESTOS ES LO NECESARIO PARA OBTENER INFORMACION NECESARIA PARA 
            'LOS CALUCLOS DE LOS CONCEPTOS
            If mTRABAJADOR.CalcularNomina Then

                '# 28 INTERESES
                Call p_28_INTERESES_(mTRABAJADOR, _
                                    mPERIODO, _
                                    mCONCEPTOS)
                ''		'# 44 DEVOLUCION FONDO DE AHORRO
                ' 05/01/2010 11:41 a.m.
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS, _
                                            mANUALES, _
                                            mSALDOS, _
                                            mHORAsEXTRAS)

                ' The company part follows the worker part. p_44Z_LIQFAEMPTRAB_ runs after both,
                ' so it can find both in mCONCEPTOS.
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS, _
                                            mANUALES, _
                                            mSALDOS, _
                                            mHORAsEXTRAS)

                '14/09/2010 04:22 p.m.
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                'SUMATORIO DE PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)
                'EXENTOS GRAVADOS
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)


                'PERCEPCION GRAVADA
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)

                'SUMA DE PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'sumatoria de deducciones 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                'CHEQ_NOMINA_ELECTRONICA
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)


            End If

        Catch ex As Exception
            ' The prefix names the class and the run, so the user can tell which run failed.
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' The exception is passed on unchanged after the message, as in the other runs that
            ' rethrow.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run for one worker. It calls the PTU payment and compensation routines, then
    ''' c_EXEN_EXENTOS_NOMINA_, then d_51x_REGLAMENTO_86_PTU_ for tax. Earnings and deductions are
    ''' totalled only after that, so no earnings total is taken before the tax routine, and
    ''' c_PGR1_PERCEPCION_GRAVADA_ is not called. mSALDOS, mHORAsEXTRAS and mANUALES are not passed
    ''' to any routine in this run.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        ' Any exception from the steps below is handled by the same show-and-rethrow pattern as
        ' the regular run.
        Try

            'ESTOS ES LO NECESARIO PARA OBTENER INFORMACION NECESARIA PARA 
            'LOS CALUCLOS DE LOS CONCEPTOS
            If mTRABAJADOR.CalcularNomina Then


                '#31 PTU
                'PTU EFECTO FISCAL
                Call p_31_PTU_PAGO_(mTRABAJADOR, _
                                mPERIODO, _
                                mCONCEPTOS)
                'COMPENSACION PTU
                Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, _
                                             mPERIODO, _
                                             mCONCEPTOS)

                'EXENTOS PTU
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

                'CALCULAR REGLAMENTO 86
                'no se ocupa el de aguinaldo
                'd_51x_REGLAMENTO_86_PTU_
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, _
                                        mPERIODO, _
                                        mCONCEPTOS)

                '+++++++++++++++++++++++++++++++
                'sumatoria de percepciones
                'calcular percepciones
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

                'sumatoria de deducciones 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                'CHEQ_NOMINA_ELECTRONICA
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                '#################################
                '01/05/2014 05:19:31 p.m.
                'aunque no sea deduccion
                'pro ahora se requiere y deberia ser permanente 
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

            Else
                ' As in the regular and aguinaldo runs, a worker with CalcularNomina False gets
                ' only this call.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The message prefix names the PTU run so the user can tell which entry point failed.
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoPTU : " & ex.Message)
            ' The same exception object goes back to the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run. No earnings or deduction routine is called here. Only totals, the
    ''' c_EXEN_/c_PGR1_ split and c_CHEQ_NOMINA_ELECTRONICA_ run, over whatever mCONCEPTOS already
    ''' holds when the method is called. There is no Else branch.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try


            ' With CalcularNomina False nothing is calculated, and the concepts are left as they
            ' came in.
            If mTRABAJADOR.CalcularNomina Then

                'suma de percepciones
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)
                'EXENTOS GRAVADOS
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

                'PERCEPCION GRAVADA
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, _
                                                mPERIODO, _
                                                mCONCEPTOS)

                'sumatoria de deducciones 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, _
                                         mPERIODO, _
                                         mCONCEPTOS)

                'CHEQ_NOMINA_ELECTRONICA
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, _
                                            mPERIODO, _
                                            mCONCEPTOS)

            End If


        Catch ex As Exception
            ' Unlike the other runs, the message prefix carries only the method name.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' Rethrown like the regular, aguinaldo, savings-fund and PTU runs.
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try


            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            ' The exception is shown but not rethrown here, so the caller returns normally after
            ' the message.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub


    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try


            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the error is only shown, and the call returns
            ' without an exception.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
