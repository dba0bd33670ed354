' Computes payroll perceptions for concepts 27B through 40B for one worker and period, and writes
' every result into entries of the concept collection keyed by concept code rather than returning
' it. Each method takes its amount either from the captured fields (Cap1, then Cap2 or Cap3 where
' checked) or derives it from salary, day counts and global parameters, and then splits Total into
' Exento and Gravado. Most methods also add onto the shared PGR1 or PGR2 accumulators, so running
' a method twice in one pass counts its amount twice. The aguinaldo methods read the annual EX30
' accumulation and write EX30, and PTU writes EX31. Each method catches its own errors and shows
' them in a message box, leaving any entries already written in place.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports LORVAVEX.MINETRA

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    ''----------------------------------------------------------------------------------------------------------------------------------------------
    ''| PERCEPCIONES NCM
    ''----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is not cleared first here, so an uncaptured 27B keeps whatever Total it
                ' already held, and that value is still added to PGR1 below.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The full amount counts toward PGR1 because the exempt part is forced to zero
                ' just after.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total
                .Item("27B").Exento = 0 'Quitamos el exento
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as 27B, except that Total is cleared first, so an uncaptured concept adds zero to
    ''' PGR1 and ends with Exento and Gravado of zero.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total

                .Item("27D").Exento = 0 'Quitamos el exento
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears, takes Cap1 when captured, and adds the whole amount to PGR1 as fully taxable, as 27D
    ''' does.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total

                .Item("27E").Exento = 0 'Quitamos el exento
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears, takes Cap1 when captured, and adds the whole amount to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0 'Quitamos el exento
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbors, this method adds nothing to PGR1 or PGR2; it only sets concept 29's
    ''' own fully taxable split.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0 'Quitamos el exento
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Clears, takes Cap1 when captured, and adds the whole amount to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total
                .Item("29B").Exento = 0 'Quitamos el exento
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes the same concept 29 as p_29_BONO_, but ignores Capturado and tries Cap1, Cap2 and
    ''' Cap3 in order, keeping the first non-zero value: Cap1 0, Cap2 250, Cap3 400 gives 250. When
    ''' all three are zero, Total is not touched and its prior value flows into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0 'Quitamos el exento
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the aguinaldo and splits it against an annual exemption cap; the exempt part goes
    ''' to EX30 and the taxable remainder is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Cap1 is taken as a number of days and multiplied by the daily salary,
                        ' while Cap2 is used as a direct amount; when both are zero the total is
                        ' zero.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'CALCULO OPTIMO--------------------------------------------------------------------------------------------------------
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ''----------------------------------------------------------------------------------------------------------------------
                End If
                '-----------------------------------    
                Dim mNeto As Double
                ' The cap is 30 days of either UMA_Diario or SalarioMinimoDf, chosen by the
                ' concept's Exento_UMA flag.
                mNeto = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Whatever exemption was already used this year (EX30's annual accumulation) is
                ' subtracted, and a negative result is clamped to zero. With a daily rate of 100
                ' the cap is 3000; after 1000 already accumulated, 2000 remains.
                If mNeto = mANUALES.Item("EX30").AcumuladoAnual Then
                    mNeto = 0
                Else
                    mNeto = mNeto - mANUALES.Item("EX30").AcumuladoAnual
                End If
                mNeto = IIf(mNeto <= 0, 0, mNeto)
                '-----------------------------------
                If .Item("30").Total > mNeto Then
                    .Item("EX30").Total = mNeto
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mNeto
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the aguinaldo proportionally for the current payroll period and records the exempt
    ''' part in EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mNeto As Double
                ' This cap is reduced by the annual accumulated exempt, and no taxable part is
                ' added to PGR2.
                mNeto = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                mNeto = IIf(mNeto <= 0, 0, mNeto)

                Dim mDiasMes As Integer
                ' The number of days in the month of the period's start date; it is used only to
                ' decide whether the 31st day is added.
                mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' When captured, Cap1 is taken as the amount itself, not as days as in
                ' p_30_AGUINALDO_.
                If .Item("30").Capturado Then

                    .Item("30").Total = .Item("30").Cap1

                    ' When mNeto equals Total, the Else branch still gives Exento equal to Total
                    ' and Gravado zero, so both branches agree at the boundary.
                    If mNeto > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mNeto
                        .Item("30").Gravado = .Item("30").Total - mNeto
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else

                    '------------------------------
                    'CALCULO AGUINALDO NOMINAL
                    '------------------------------

                    'AGREGAR FORMULA DEL 31 DE DICIEMBRE

                    Dim mDias31 As Integer
                    mDias31 = 0

                    ' One extra day is paid only when all five conditions hold: the month has 31
                    ' days, the period category starts with "Q", the period closes the month, the
                    ' worker type starts with "C", and the PagoConfianza parameter is set.
                    If mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mDias31 = 1
                    End If

                    Dim mAntiguedad As Integer
                    Dim aDatos() As DataRow
                    Dim m_Integracion As Double
                    ' Completed years of service + 1; a year counts once its anniversary has
                    ' been reached.
                    mAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the aguinaldo days for the worker's type and seniority in the
                    ' integration table; seniority is compared as a quoted string.
                    aDatos = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")
                    If aDatos.Length > 0 Then
                        ' When no row matches, m_Integracion stays zero, so Total and both Exento
                        ' and Gravado come out zero.
                        m_Integracion = CInt(aDatos(0)("dias_aguinaldo")) / 365
                    End If
                    '------------------------------------------------------------------------------------------
                    .Item("30").Cap1 = m_Integracion
                    ' Worked example: 15 aguinaldo days gives 15/365 ≈ 0.041096; with DNOM 15,
                    ' DPEND 0 and the extra 31st day, that is 16 days, and at a daily salary of
                    ' 500 the Total is about 328.77.
                    .Item("30").Total = m_Integracion * (.Item("DNOM").Total + .Item("DPEND").Total + mDias31) * mTRABAJADOR.SueldoDiario

                    If mNeto > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mNeto
                        .Item("30").Gravado = .Item("30").Total - mNeto
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the profit-sharing payment (PTU) and splits it against a fixed 15-day cap, writing
    ''' the exempt part to EX31 and the taxable rest to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The first non-zero of Cap1, Cap2 or Cap3 is used. When the concept is not
                ' captured, Total is left as it was.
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

                '-----------------------------------    
                Dim mNeto As Double
                '-----------------------------------
                mNeto = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' The 15-day cap is not reduced by any annual accumulation, unlike the aguinaldo.
                ' With a daily rate of 100 the cap is 1500, so a Total of 2000 gives Exento 1500
                ' and adds 500 to PGR2.
                If .Item("31").Total > mNeto Then
                    .Item("EX31").Total = mNeto
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mNeto
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 when captured, without clearing Total first, and adds the whole amount to PGR1 as
    ''' fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total

                .Item("31A").Exento = 0 'Quitamos el exento
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1, or Cap2 when Cap1 is zero. Total is kept as it was when the concept is not
    ''' captured.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' Unlike the other fully taxable concepts here, the whole amount is added to PGR2
                ' rather than PGR1.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0 'Quitamos el exento
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''----------------------------------------------------------------------------------------------------------------------------------------------
    ''| PUNTUALIDAD Y ASISTENCIA
    ''----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the punctuality bonus (concept 40), which is either captured or derived from
        ' per-day parameters, with a ceiling on the derived amount; the result is fully taxable
        ' and is not added to PGR1 or PGR2.
        Try
            Dim mValorUmaDia As Double
            Dim mValorUmaMen As Double
            ' The daily rate is UMA_Diario only when AplicaUma is exactly "SI"; any other value
            ' selects SalarioMinimoDf.
            mValorUmaDia = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mValorUmaMen = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            Dim mSDI As Double
            Dim mTopePremioUma As Double

            ' mSDI holds the DNOM day count, not a salary, so the ceiling is the daily rate times
            ' those days.
            mSDI = mCONCEPTOS.Item("DNOM").Total


            ' Example: a rate of 100 and a DNOM of 15 give a ceiling of 1500.
            mTopePremioUma = mValorUmaDia * mSDI

            With mCONCEPTOS.Item("40")
                ' A captured value takes the first non-zero of Cap1, Cap2 or Cap3 and skips the
                ' ceiling.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Category "C" uses the Cp parameter as a multiple of the daily rate per paid
                    ' day, or else the fixed Cc amount. Other categories use Sp per day, or else
                    ' Sc spread over 15 days. When both parameters for the category are zero,
                    ' Total is not assigned.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Paid days are DVIG minus DAUS plus DPEND; for example, a rate of
                            ' 100, Cp 0.1, and 15 − 1 + 0 days give 140.
                            .Total = mValorUmaDia * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mValorUmaDia * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as a 15-day amount: an Sc of 300 with 14 paid days
                            ' gives 300 / 15 × 14 = 280.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If

                    ' The ceiling applies only to derived amounts. A Total equal to the ceiling is
                    ' reassigned to the same value.
                    If .Total >= mTopePremioUma Then
                        .Total = mTopePremioUma
                    End If

                End If
                .Exento = 0 'Quitamos el exento
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''----------------------------------------------------------------------------------------------------------------------------------------------
    ''| PUNTUALIDAD Y ASISTENCIA ----> iNCENTIVOS DE PRODUCTIVIDAD (ppc)
    ''----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Assigns a fixed punctuality bonus by company, position-code prefix and branch, unless
        ' the bonus is captured, and then adds it to PGR1 as fully taxable.
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    With mTRABAJADOR
                        ' Absence days not covered by DIAST, clamped at zero; only a positive
                        ' remainder cancels the bonus below.
                        Dim mSumAusetismo As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mSumAusetismo = IIf(mSumAusetismo < 0, 0, mSumAusetismo)
                        ' These checks run in order and later assignments win. Company "001" gets
                        ' 300 for positions starting "188", and 200 for positions starting "187"
                        ' or "32". When no rule matches, Total is left unchanged.
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        'NO SE DE EL PREMIO SI TIENE FALTAS
                        If .ClaveCompania.Trim() = "001" And _
                           (Mid(.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(.ClavePuesto.Trim(), 1, 3) = "187") AndAlso _
                           mSumAusetismo > 0 Then
                            ' Zeroes the company "001" amounts set above whenever any uncovered
                            ' absence remains, for example DAUS 2 and DIAST 1.
                            mCONCEPTOS.Item("40B").Total = 0.0
                        End If
                        ' Runs after the absence check, so this company "005", branch "012" amount
                        ' of 100 is paid regardless of absences.
                        If .ClaveCompania.Trim() = "005" And (.ClaveSucursal.Trim() = "012" And Mid(.ClavePuesto.Trim(), 1, 3) = "188") Then  'TOLUCA 100 a EMPLEADOS OPERATIVOS
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End With

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total

                .Item("40B").Exento = 0 'Quitamos el exento
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
End Class
