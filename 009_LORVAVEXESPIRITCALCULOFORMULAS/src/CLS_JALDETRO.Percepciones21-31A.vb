' Computes the pay concepts from 21 through 31A for one worker and period. Each method reads a
' concept's capture fields (Capturado, Cap1 to Cap3) from the shared mCONCEPTOS collection, sets
' its Total, and splits it into Exento and Gravado. Taxable parts are added to the PGR1, PGR2 or
' PGR3 totals, and for 21, 30 and 31 the exempt part is also written to an EX-prefixed companion
' concept. Exempt caps are multiples of gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen by the
' concept's Exento_UMA flag, and concepts 21 and 30 reduce the cap by the amount already
' accumulated this year. These sums use +=, so calling a method twice on the same collection adds
' its amount twice.
#Region "IMPORTACIONES"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS2.OPER_BDATOS
Imports LORVAVEX.DATOS2.SQL_SERVER
#End Region
Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO
#Region "PRIMAS VACACIONAL"
    ''' <summary>
    ''' Pays the concept 21 vacation premium only in the pay window that contains the worker's hire
    ''' anniversary. Vacation days and the premium percentage are looked up by worker type and
    ''' seniority, and the amount is split into exempt and taxable parts, using the annual EX21
    ''' accumulation when mCONCEPTOSANUALES is given.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                ' The exempt cap is 15 daily units: 15 × UMA_Diario when the concept's Exento_UMA
                ' flag is set, otherwise 15 × SalarioMinimoDf. For example, a daily value of 100
                ' gives a cap of 1500.
                Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mDIAS As Integer = 0
                Dim mPORCENTAJE As Integer = 0
                Dim mANTIGUEDAD As Double = 0
                ' An unset FechaIngreso equals the Date default (midnight of 1/1/0001), so the
                ' worker's FechaAlta is used as the start date instead.
                Dim mFECHAALTA As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' Without this shift, a February 29 start date would make New Date on the
                ' anniversary line throw when the period's year is not a leap year. The shifted
                ' date, one day earlier, is also the one used for the seniority count below.
                If Not mPERIODO.IsBisiesto And mFECHAALTA.Day.ToString = "29" And mFECHAALTA.Month.ToString = "2" Then
                    'si quiere decir que si tiene dia 29 de febrero pero el periodo no lo tiene le restamos un dia
                    mFECHAALTA = mFECHAALTA.AddDays(-1)
                End If
                ' This is the anniversary date in the period's year.
                Dim mFECHACALCULO As Date = New Date(mPERIODO.Ejercicio, mFECHAALTA.Month, mFECHAALTA.Day)
                ' mREGLAFORMULA marks that the configured frequency allows paying in this period.
                ' When Frecuencia_PrimaVac matches none of the handled codes it stays False, so
                ' the premium block is skipped and the unassigned window dates are never read.
                Dim mREGLAFORMULA As Boolean = False
                Dim mFECHAAUX As Date
                Dim mFECHAFINAUX As Date
                ' With "PA" the window is the pay period itself, so the premium is paid in
                ' whichever period contains the anniversary.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFECHAAUX = mPERIODO.FechaInicial
                    mFECHAFINAUX = mPERIODO.FechaFinal
                    mREGLAFORMULA = True
                End If
                ' With "IM" or "FM" the window is the whole accumulation month, from day 1 to
                ' Dias_Mes. The rule only fires in the period flagged as month start ("IM") or
                ' month end ("FM"), so the premium is paid in one period of that month.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFECHAAUX = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                    mFECHAFINAUX = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mREGLAFORMULA = True
                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mREGLAFORMULA = True
                End If
                ' The premium is only computed when the frequency rule fired, the hire date is
                ' before the window start, and this year's anniversary falls inside the window.
                ' If any test fails, Total keeps whatever value it already had.
                If mREGLAFORMULA = True And mFECHAALTA < mFECHAAUX And (mFECHAAUX <= mFECHACALCULO And mFECHAFINAUX >= mFECHACALCULO) Then
                    '"Este es el mes en que cumple el aniversario" 
                    '                        Validamos si el periodo de quincena termina o inicia
                    mANTIGUEDAD = DateDiff(DateInterval.Day, mFECHAALTA, DateAdd(DateInterval.Month, -2, mPERIODO.FechaInicial))

                    ' Seniority is the day count from the start date to two months before the
                    ' period start, divided by 365, truncated, plus one. Example: a start of
                    ' 2015-03-10 with a period start of 2024-03-01 counts 3219 days to 2024-01-01,
                    ' giving 8.82, truncated to 8, plus 1 = 9.
                    mANTIGUEDAD = mANTIGUEDAD / 365
                    mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD)
                    mANTIGUEDAD = mANTIGUEDAD + 1

                    ' The first row of dbTIPOSINTEGRACION that matches the worker type and this
                    ' seniority supplies the vacation days and the premium percent. With no match
                    ' both stay 0, and the premium total becomes 0.
                    Dim mROWS As System.Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & mANTIGUEDAD & "'")
                    If mROWS.Length > 0 Then
                        mDIAS = mROWS(0)("dias_vacaciones")
                        mPORCENTAJE = mROWS(0)("porcentaje_prima")
                    End If
                    ' The premium is days × daily salary × percent / 100. For example, 12 days at
                    ' 500 a day with 25 percent gives 12 × 500 × 0.25 = 1500. Cap1 records the
                    ' days used.
                    mCONCEPTOS.Item("21").Total = mDIAS * mTRABAJADOR.SueldoDiario * (mPORCENTAJE / 100)
                    mCONCEPTOS.Item("21").Cap1 = mDIAS
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim mCCP As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim mDIFERENCIA As Double
                        ' With annual data, the exempt room left this year is the cap minus what
                        ' EX21 has already accumulated. In the year's first period the full cap is
                        ' available.
                        If mPERIODO.IsAnioInicio Then
                            'Hay que ver si es el primer pago
                            mDIFERENCIA = mEXENTO
                        Else
                            'Ya no es el primer pago
                            If mEXENTO.ToString.Trim = mCCP.AcumuladoAnual.ToString.Trim Then
                                mDIFERENCIA = 0
                            Else
                                mDIFERENCIA = mEXENTO - mCCP.AcumuladoAnual
                            End If
                        End If
                        ' Negative room, which occurs when the accumulation exceeds the cap, is
                        ' clamped to 0 so the whole premium becomes taxable.
                        If mDIFERENCIA < 0 Then mDIFERENCIA = 0
                        ' Example: with room 2000 and a total of 1500, all 1500 is exempt. With
                        ' room 900, the middle branch gives Exento 900 and Gravado 600. In this
                        ' annual path nothing is added to PGR1, unlike the path without annual
                        ' data.
                        If mDIFERENCIA > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mDIFERENCIA > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mDIFERENCIA
                            mCONCEPTOS.Item("21").Exento = mDIFERENCIA
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mDIFERENCIA = 0 Then
                            mCONCEPTOS.Item("EX21").Total = 0
                            mCONCEPTOS.Item("21").Exento = 0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    Else
                        ' Without annual data, each payment is compared with the full cap on its
                        ' own, and the excess over the cap is added to PGR1 as taxable.
                        If mCONCEPTOS.Item("21").Total > mEXENTO Then
                            mCONCEPTOS.Item("EX21").Total = mEXENTO
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mEXENTO)
                            mCONCEPTOS.Item("21").Exento = mEXENTO
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End If
                End If
                ' This runs whether or not the premium was computed, so EXEN gains whatever
                ' EX21.Total holds at this point, including a value set earlier.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
            End With
        Catch ex As Exception
            ' On any error the message is shown and the method returns normally, with the function
            ' returning Nothing. Concept values written before the failure remain in place.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits an already captured concept 21 total into exempt and taxable parts, with no date or
    ''' seniority check. The total must be set before this runs, because the method never assigns
    ''' it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOA As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


                Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim mDIFERENCIA As Double
                If mCONCEPTOSA IsNot Nothing Then
                    Dim mCCP As CLS_CONCEPTO = mCONCEPTOSA.Item("EX21")
                    mDIFERENCIA = 0
                    ' The room left is the 15-day cap in the year's first period, and otherwise
                    ' the cap minus the EX21 annual accumulation, clamped at 0. Unlike the
                    ' anniversary version, there is no text-equality shortcut.
                    If mPERIODO.IsAnioInicio Then
                        mDIFERENCIA = mEXENTO
                    Else
                        mDIFERENCIA = mEXENTO - mCCP.AcumuladoAnual
                    End If
                    If mDIFERENCIA < 0 Then mDIFERENCIA = 0
                    ' When the room exceeds the total, everything is exempt and PGR1 is untouched.
                    ' Otherwise the exempt part equals the room and the rest goes to PGR1; for
                    ' example, room 400 on a total of 1000 adds 600 to PGR1.
                    If mDIFERENCIA > mCONCEPTOS.Item("21").Total Then
                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    Else
                        mCONCEPTOS.Item("EX21").Total = mDIFERENCIA
                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mDIFERENCIA)
                        mCONCEPTOS.Item("21").Exento = mDIFERENCIA
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    End If
                Else
                    ' Without annual data, the full cap applies to this payment alone.
                    If mCONCEPTOS.Item("21").Total > mEXENTO Then
                        mCONCEPTOS.Item("EX21").Total = mEXENTO
                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mEXENTO)
                        mCONCEPTOS.Item("21").Exento = mEXENTO
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    Else
                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    End If
                End If
                ' As in the anniversary version, EXEN accumulates EX21 once per call.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' The first non-zero capture field wins, in the order Cap1, Cap2, Cap3. If all are zero, Total
    ''' keeps its current value, which is still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a direct amount. Otherwise Cap2 is treated as a 30-day amount prorated by the DNOM
    ''' concept's total: Cap2 3000 with DNOM 15 gives 3000 / 30 × 15 = 1500. DNOM's total must
    ''' already be set when this runs.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured concept takes Cap1 as its total. The PGR1 addition and the taxable split run
    ''' either way, using whatever Total already holds.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Seguro de Vida
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1, Cap2, Cap3 precedence as concept 22; the whole amount is taxable and is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a number of days paid at the worker's daily salary, so 3 days at 500 gives 1500;
    ''' otherwise Cap2 is a direct amount. Everything, including the PGR1 addition, happens only for
    ''' a captured concept.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Vacaciones no disponibles
                If .Item("25").Capturado Then
                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    End If
                    'ACTUALIZAR TOTALES
                    .Item("PGR1").Total += .Item("25").Total
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount is fully exempt and, unlike most concepts here, is not added to PGR1.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Rembolso Responsabilidad
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                'ACTUALIZAR TOTALES 
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Total is reset to 0 first, so an uncaptured concept yields 0 rather than a leftover value.
    ''' The amount is fully exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'AYUDA PARA GASTOS RENTA
                .Item("27").Total = 0
                If .Item("27").Capturado Then .Item("27").Total = .Item("27").Cap1
                'ACTUALIZAR TOTALES 
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the Cap1, Cap2, Cap3 precedence of concept 22; the amount is fully taxable and is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same precedence and fully taxable treatment. When all capture fields are zero,
    ''' Total is left unchanged and is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'OTRAS PERCEPCIONES
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the captured-only pattern of concept 23A: the total comes from Cap1 when captured,
    ''' is fully taxable, and is added to PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'OTRAS PERCEPCIONES
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " + ex.Message)
        End Try
    End Function
    '/*p_30_aguinaldo*/
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' For a captured concept 30, Cap2 is a direct amount and takes precedence over Cap1,
            ' which is a number of days at the daily salary. When the concept is not captured,
            ' Cap1 × SueldoDiario is used.
            If mCONCEPTOS.Item("30").Capturado Then
                'Aguinaldo
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If


            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The cap for concept 30 is 30 daily units, reduced by EX30's annual accumulation in
            ' mANUALES, which is read here without a Nothing check. Text-equal values leave no
            ' room, and a negative result is clamped to 0.
            Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            'TOTAL DE SUELDO TOTAL
            If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO = 0
            Else
                mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
            ' Example: a cap of 3000 with 1000 already accumulated leaves 2000, so a total of 5000
            ' gives Exento 2000 and adds 3000 to PGR2. In the other branch the PGR2 addition is 0.
            If mCONCEPTOS.Item("30").Total > mEXENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
#Region "PTU"
    ''' <summary>
    ''' A captured concept takes the first non-zero of Cap1, Cap2, Cap3, or 0 if none is set. An
    ''' uncaptured concept keeps its current Total.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'PTU
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The cap here is 15 daily units applied to this payment alone, with no annual
                ' accumulation. The excess over the cap is added to PGR3, so a cap of 1500 and a
                ' total of 4000 add 2500.
                Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                'TOTAL DE SUELDO TOTAL
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap3 is a direct amount; otherwise Total is Cap1 × Cap2, for example 10 × 150
    ''' = 1500. The amount is fully taxable and is added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'COMPENSACION DE PTU
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Writes the same concept key 31A as p_31A_COMPENSACION_PTU_, but takes Cap1 as the total and
    ''' adds it to PGR1 instead of PGR2. If both ran on one collection, the later call would
    ''' overwrite Total, and 31A amounts would appear in both sums.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'GRATIFICACION ESPECIAL
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                'ACTUALIZAR TOTALES
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " + ex.Message)
        End Try
    End Function
End Class
