' Turns captured quantities (overtime hours by week, holiday and rest days worked, advances,
' bonuses, back pay, double shifts, compensations and flat amounts) into payroll totals, each
' split into an exempt part and a taxed part on the concept entries in mCONCEPTOS.
' p_10_HORAS_EXTRAS_ first merges the time records by week. It then passes each week's hours and
' days through the private SUB_ helpers, which return a Double array: index 0 is the amount, 1 the
' exempt part, 2 the taxed part and 3 the running exempt figure. That running figure is threaded
' back in through vSumaAcumEx, so the exempt cap is shared across weeks and across the
' double-hour, holiday and rest concepts. The remaining public methods each fill one concept
' directly from its Cap1 and Cap2 inputs. Every method catches its own exceptions and shows them
' in a MessageBox instead of rethrowing.
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_BAHIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Has no declared return type and no Return statement, so it yields Nothing; its results live
    ''' only in the concept entries it mutates. Nothing at all is done when mCONCEPTOSHrs is
    ''' Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTiempoExtra As CLS_TIEMPoEXTRA
            Dim oTiempoExtraAcum As CLS_TIEMPoEXTRA
            Dim oTiempoExtraColl As CLS_TIEMPoEXTRA_COLLECTION
            Dim oCONCEPTO As CLS_COLLECTION_CONCEPTOS

            'HORAS EXTRAS
            Dim oSUB10() As Double
            Dim oSUB11() As Double

            'FESTIVO
            Dim oSUBFES() As Double
            Dim oSUBDES() As Double

            ' Passed as the nExentos argument of the helpers and also scales the nine-hour split,
            ' so with the value 1 set below each week's exempt cap is five tope units.
            Dim vTOPE_L As Double
            ' Running exempt amount across all weeks and all three exempt-bearing concepts. It
            ' only grows, because each update takes the maximum of the old value and the helper's
            ' index 3.
            Dim vSumaAcumEx As Double
            ' Week number of the previous record. It decides whether the current record opens a
            ' new weekly accumulator or joins the one already in oTiempoExtraColl.
            Dim vSem As Integer
            Dim nTOPE As Integer

            If Not mCONCEPTOSHrs Is Nothing Then
                oCONCEPTO = mCONCEPTOS
                ' Only these three are zeroed here. The entries 17, 18, EX17, EX18 and EXEN are
                ' added onto whatever values they already hold, so anything a caller put there
                ' beforehand carries into the sums.
                oCONCEPTO("10").Total = 0
                oCONCEPTO("EX10").Total = 0
                oCONCEPTO("11").Total = 0


                vSumaAcumEx = 0 'Suma del Acumulado Exento
                oTiempoExtraColl = New CLS_TIEMPoEXTRA_COLLECTION

                ' Records are merged only when they sit next to each other with the same Semana. A
                ' week number that comes back after a different one opens a fresh accumulator
                ' instead of joining the earlier one.
                For Each oTiempoExtra In mCONCEPTOSHrs
                    If oTiempoExtra.Semana <> vSem Then
                        oTiempoExtraAcum = New CLS_TIEMPoEXTRA
                        ' The week number, as text, is the key used later to fetch this
                        ' accumulator from oTiempoExtraColl.
                        oTiempoExtraAcum.ClaveConcepto = oTiempoExtra.Semana.ToString 'So concatenando con numeros las semanas sera valido
                    Else
                        ' Same week as the previous record, so the accumulator added on the last
                        ' pass is fetched by its week key and keeps summing.
                        oTiempoExtraAcum = oTiempoExtraColl(oTiempoExtra.Semana.ToString)
                    End If
                    oTiempoExtraAcum.DescansoActuales += oTiempoExtra.DescansoActuales
                    oTiempoExtraAcum.DescansoAnteriores += oTiempoExtra.DescansoAnteriores
                    oTiempoExtraAcum.DescansoTotal += oTiempoExtra.DescansoTotal


                    oTiempoExtraAcum.FestivoActual += oTiempoExtra.FestivoActual
                    oTiempoExtraAcum.FestivoAnteriores += oTiempoExtra.FestivoAnteriores
                    oTiempoExtraAcum.FestivoTotal += oTiempoExtra.FestivoTotal

                    oTiempoExtraAcum.HorasExtraActuales += oTiempoExtra.HorasExtraActuales
                    oTiempoExtraAcum.HorasExtraAnteriores += oTiempoExtra.HorasExtraAnteriores
                    oTiempoExtraAcum.HorasExtraTotales += oTiempoExtra.HorasExtraTotales
                    ' A week counts as truncated if any of its records is. The whole week is then
                    ' left out of the calculation below.
                    oTiempoExtraAcum.IsSemanaTrunca = oTiempoExtraAcum.IsSemanaTrunca Or oTiempoExtra.IsSemanaTrunca

                    oTiempoExtraAcum.ClavePeriodo = oTiempoExtra.ClavePeriodo
                    oTiempoExtraAcum.Semana = oTiempoExtra.Semana

                    ' Runs on every record, including those that reuse an existing accumulator, so
                    ' the collection's handling of a repeated key decides whether the same object
                    ' is stored more than once.
                    oTiempoExtraColl.Add(oTiempoExtraAcum)
                    vSem = oTiempoExtra.Semana
                Next

                ' Each merged week is priced separately, and the exempt cap carried in vSumaAcumEx
                ' links one week to the next.
                For Each oTiempoExtra In oTiempoExtraColl
                    'HORAS EXTRAS
                    vTOPE_L = 1
                    ' Up to nine weekly hours are paid double and the rest triple. For example, 12
                    ' current hours give 9 double and 3 triple, while 7 hours give 7 double and 0
                    ' triple. Both are added onto what the week entry already holds.
                    nTOPE = 9 * vTOPE_L
                    'DOBLES
                    oTiempoExtra.HorasExtraDobles += IIf(oTiempoExtra.HorasExtraActuales >= nTOPE, nTOPE, oTiempoExtra.HorasExtraActuales)
                    'TRIPLES
                    oTiempoExtra.HorasExtraTriples += IIf(oTiempoExtra.HorasExtraActuales >= nTOPE, (oTiempoExtra.HorasExtraActuales - nTOPE), 0)
                    ' Truncated weeks contribute nothing to concepts 10, 11, 17 or 18. Their hours
                    ' are still split into double and triple above.
                    If Not oTiempoExtra.IsSemanaTrunca Then
                        ' The double-hour amount goes through the exempt-cap helper. Its index 1
                        ' feeds both the exempt field of concept 10 and the separate EX10 entry,
                        ' and Gravado is recomputed from the running totals instead of being read
                        ' from index 2.
                        oSUB10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oTiempoExtra.HorasExtraDobles, 0, vTOPE_L, vSumaAcumEx, oCONCEPTO("10").Exento_UMA)
                        oCONCEPTO("10").Cap1 += oTiempoExtra.HorasExtraDobles
                        oCONCEPTO("10").Total += oSUB10(0)
                        oCONCEPTO("EX10").Total += oSUB10(1)
                        oCONCEPTO("10").Exento += oSUB10(1)
                        oCONCEPTO("10").Gravado = oCONCEPTO("10").Total - oCONCEPTO("10").Exento
                        ' Index 3 of the result is the running exempt figure after this call,
                        ' and it becomes vSumaAcumEx.
                        vSumaAcumEx = Math.Max(vSumaAcumEx, oSUB10(3))

                        ' Triple hours have no exempt part. Only index 0 of the result is read,
                        ' and the exempt field is forced to zero below.
                        oSUB11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oTiempoExtra.HorasExtraTriples)
                        oCONCEPTO("11").Cap1 += oTiempoExtra.HorasExtraTriples
                        oCONCEPTO("11").Total += oSUB11(0)
                        oCONCEPTO("11").Exento = 0
                        oCONCEPTO("11").Gravado = oCONCEPTO("11").Total - oCONCEPTO("11").Exento

                        ' Holiday days share the same vSumaAcumEx as the double hours, so the
                        ' exempt amount already used by overtime this week shrinks what holiday
                        ' pay can still claim. The helper works out its own day-based multiplier
                        ' instead of using vTOPE_L.
                        oSUBFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oTiempoExtra.FestivoActual, 0, vTOPE_L, vSumaAcumEx, oCONCEPTO("17").AplicaUMA)
                        oCONCEPTO("17").Cap1 += oTiempoExtra.FestivoActual
                        oCONCEPTO("17").Total += oSUBFES(0)
                        oCONCEPTO("EX17").Total += oSUBFES(1)
                        oCONCEPTO("17").Exento += oSUBFES(1)
                        oCONCEPTO("17").Gravado = oCONCEPTO("17").Total - oCONCEPTO("17").Exento
                        ' The running figure taken after holidays then limits the rest-day
                        ' exemption computed next.
                        vSumaAcumEx = Math.Max(vSumaAcumEx, oSUBFES(3))

                        ' Rest days use the same cap arithmetic as double hours, with vTOPE_L (1)
                        ' as the multiplier, so the cap is five tope units.
                        oSUBDES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oTiempoExtra.DescansoActuales, 0, vTOPE_L, vSumaAcumEx, oCONCEPTO("18").AplicaUMA)
                        oCONCEPTO("18").Cap1 += oTiempoExtra.DescansoActuales
                        oCONCEPTO("18").Total += oSUBDES(0)
                        oCONCEPTO("EX18").Total += oSUBDES(1)
                        oCONCEPTO("18").Exento += oSUBDES(1)
                        oCONCEPTO("18").Gravado = oCONCEPTO("18").Total - oCONCEPTO("18").Exento
                        vSumaAcumEx = Math.Max(vSumaAcumEx, oSUBDES(3))
                    End If

                Next
                ' The overall exempt entry collects the three exempt mirrors after all weeks are
                ' done. Concept 11 has no mirror and adds nothing.
                oCONCEPTO("EXEN").Total += oCONCEPTO("EX10").Total
                oCONCEPTO("EXEN").Total += oCONCEPTO("EX17").Total
                oCONCEPTO("EXEN").Total += oCONCEPTO("EX18").Total
            End If
        Catch ex As Exception
            ' Any failure, including indexing a Nothing array returned by a helper that failed
            ' itself, ends up here. The concept totals are left as far as they had got.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple pay is a third of the daily wage per hour times three, so a wage of 400 and 2 hours
    ''' give 400/8*3*2 = 300. Index 0 holds the amount and index 2 mirrors it. Index 1 stays 0, and
    ''' zero or negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim V_SUB_(3) As Double
        With mTRABAJADOR
            Try
                '========================================================================================================================================
                ' Horas Triples
                '========================================================================================================================================
                If Horas > 0 Then
                    '========================================================================================================================================
                    'Calculamos Horas Extras Triples
                    '========================================================================================================================================
                    V_SUB_(0) = (.SueldoDiario / 8) * 3 * Horas
                    'Obtenemos la Parte Exenta del las Horas Extras Triples
                    V_SUB_(2) = V_SUB_(0)
                    'Obtenemos la Parte Gravada de las Horas Extras Triples
                    V_SUB_(2) = V_SUB_(0)
                End If
                ' If an exception occurs before this assignment the function returns Nothing, and
                ' the caller's read of index 0 then fails in its own handler.
                SUB_HORAS_EXTRAS_TRIPLES_01_ = V_SUB_

            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the five-slot result array described at the top. MontoAnterior and mPERIODO are
    ''' accepted but not read. AcumEx is the exempt amount already used by earlier weeks and
    ''' concepts.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal AcumEx As Double,
                                                ByVal AplicaUMA As String) As Double()
        ' Funcion para el Calculo de las Horas Extras Dobles Art. 66, 67, para pagos Semanales.
        '========================================================================================================================================
        'Declaracion de Variables
        '========================================================================================================================================
        Dim V_SUB_(4) As Double
        Dim vTope As Double
        Dim vExento As Double
        With mTRABAJADOR
            Try
                '========================================================================================================================================
                ' Horas Extras Dobles
                '========================================================================================================================================
                If Horas > 0 Then
                    'Obtiene el Tope de Horas Exentas
                    vTope = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is five tope units per unit of nExentos. As an example, a tope of
                    ' 100 and nExentos of 1 give vExento = 500. An nExentos of 0 gives a cap of
                    ' zero.
                    vExento = vTope * 5 * nExentos
                    '========================================================================================================================================
                    'Calculamos Horas Extras Dobles (FUERA DE JORNADA NORMAL DE TRABAJO)
                    'TODAS LAS QUE NO EXCEDAN DE 9 HRS. SEMANALES
                    '========================================================================================================================================
                    V_SUB_(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' Pay is double the hourly rate of an eight-hour day. For a worker earning no
                    ' more than the tope, the whole amount is treated as exempt and index 2 stays
                    ' 0. Otherwise half of it is exempt up to vExento. For example, a wage of 400
                    ' and 9 hours give 900, and half of that, 450, is within a cap of 500.
                    If .SueldoDiario <= vTope Then
                        V_SUB_(1) = V_SUB_(0)
                        V_SUB_(3) = V_SUB_(0)
                    Else
                        'Exento es la diferencia de las horas extras dobles 
                        If V_SUB_(0) / 2 <= vExento Then
                            V_SUB_(1) = V_SUB_(0) / 2
                            V_SUB_(2) = V_SUB_(0) / 2
                            V_SUB_(3) = V_SUB_(0) / 2
                        Else 'gravado es la cantiidad excenta maxima
                            ' Half the pay exceeds the cap, so the exempt part is the full cap and
                            ' everything above it is taxed. With a cap of 500 and pay of 1200,
                            ' that means 500 exempt and 700 taxed.
                            V_SUB_(1) = vExento
                            V_SUB_(2) = V_SUB_(0) - vExento
                            V_SUB_(3) = vExento
                        End If
                    End If

                    'VERIFICAREMOS SI NO SE PASO DEL TOPE
                    If (AcumEx + V_SUB_(3)) > vExento Then
                        ' The exemption is shared with earlier calls. With AcumEx at 450 and
                        ' another 450 exempt here, 900 exceeds 500, so only 50 stays exempt and
                        ' the running figure is pinned at 500. Index 2 is not adjusted here, and
                        ' the caller does not read it.
                        V_SUB_(1) = (vExento - AcumEx)
                        ' AcumEx may already be above this call's cap, because the holiday helper
                        ' can raise it past five units. The exempt part is then clamped to zero
                        ' rather than going negative.
                        If V_SUB_(1) < 0 Then
                            V_SUB_(1) = 0
                        End If
                        V_SUB_(3) = vExento
                    Else
                        ' Still under the cap, so the running figure becomes the prior amount plus
                        ' this call's exempt part. The caller stores it back through Math.Max.
                        V_SUB_(3) = AcumEx + V_SUB_(3)
                    End If
                End If
                ' Zero or negative hours skip all of the above and return an array of zeros, which
                ' leaves AcumEx unchanged in the caller's Math.Max.
                SUB_HORAS_EXTRAS_DOBLES_P_ = V_SUB_

            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Prices rest days with the same exempt-cap and running-total rules as
    ''' SUB_HORAS_EXTRAS_DOBLES_P_. The base amount is per day instead of per hour.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal Dias As Double,
                                    ByVal MontoAnterior As Double,
                                    ByVal nExentos As Double,
                                    ByVal AcumEx As Double,
                                    ByVal AplicaUMA As String) As Double()
        Dim V_SUB_(4) As Double
        Dim vTope As Double
        Dim vExento As Double
        With mTRABAJADOR
            Try
                '========================================================================================================================================
                '  Descansos, No Entraron a Laborar
                '========================================================================================================================================
                If Dias > 0 Then
                    'Obtiene el Tope de Horas Exentas
                    vTope = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vExento = vTope * 5 * nExentos
                    ' Each rest day worked pays two full daily wages. For example, a wage of 400
                    ' and 1.5 days give 1200.
                    V_SUB_(0) = (.SueldoDiario * 2) * Dias

                    ' The exempt logic is the same as for double hours. Up to a wage equal to the
                    ' tope, the whole amount counts as exempt; above it, half counts, up to five
                    ' tope units times nExentos.
                    If .SueldoDiario <= vTope Then
                        V_SUB_(1) = V_SUB_(0)
                        V_SUB_(3) = V_SUB_(0)
                    Else
                        'Exento es la diferencia de las horas extras dobles 
                        If V_SUB_(0) / 2 <= vExento Then
                            V_SUB_(1) = V_SUB_(0) / 2
                            V_SUB_(2) = V_SUB_(0) / 2
                            V_SUB_(3) = V_SUB_(0) / 2
                        Else 'gravado es la cantiidad excenta maxima
                            V_SUB_(1) = vExento
                            V_SUB_(2) = V_SUB_(0) - vExento
                            V_SUB_(3) = vExento
                        End If
                    End If

                    ' This clamps the exempt part against what earlier weeks and concepts already
                    ' used. The running figure in index 3 never exceeds vExento.
                    If (AcumEx + V_SUB_(3)) > vExento Then
                        V_SUB_(1) = (vExento - AcumEx)
                        If V_SUB_(1) < 0 Then
                            V_SUB_(1) = 0
                        End If
                        V_SUB_(3) = vExento
                    Else
                        V_SUB_(3) = AcumEx + V_SUB_(3)
                    End If
                End If
                ' An error returns Nothing to the caller instead of an array.
                SUB_DESCANSO_ = V_SUB_

            Catch ex As Exception
                MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Prices holiday days with the same cap rules. The passed nExentos is replaced by the number
    ''' of days rounded up, so the cap grows with the days worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double,
                                   ByVal AplicaUMA As String) As Double()
        Dim V_SUB_(4) As Double
        Dim vTope As Double
        Dim vExento As Double
        With mTRABAJADOR
            Try
                '========================================================================================================================================
                'Festivos Trabajados
                '========================================================================================================================================
                If Dias > 0 Then
                    'Obtiene el Tope de Horas Exentas
                    vTope = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    'Reglla para Determinar los 5 o 10 Salarios Minimos del Dia de Descanso en Lugar de Vacaciones
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' The day count is rounded up, so 1 day gives 1, 1.5 days give 2, and 2 days
                    ' give 2. With a tope of 100, 1.5 days therefore allow up to 1000 exempt
                    ' instead of 500.
                    vExento = vTope * 5 * nExentos

                    ' This is two daily wages per holiday day. From here on the split and the
                    ' clamp against AcumEx follow the rest-day helper.
                    V_SUB_(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= vTope Then
                        V_SUB_(1) = V_SUB_(0)
                        V_SUB_(3) = V_SUB_(0)
                    Else
                        'Exento es la diferencia de las horas extras dobles 
                        If V_SUB_(0) / 2 <= vExento Then
                            V_SUB_(1) = V_SUB_(0) / 2
                            V_SUB_(2) = V_SUB_(0) / 2
                            V_SUB_(3) = V_SUB_(0) / 2
                        Else 'gravado es la cantiidad excenta maxima
                            V_SUB_(1) = vExento
                            V_SUB_(2) = V_SUB_(0) - vExento
                            V_SUB_(3) = vExento
                        End If
                    End If

                    ' Because this cap can be larger than the five-unit cap of the other helpers,
                    ' index 3 can come back above it. Rest-day and later double-hour calls then
                    ' find AcumEx beyond their own cap and clamp their exempt part to zero.
                    If (AcumEx + V_SUB_(3)) > vExento Then
                        V_SUB_(1) = (vExento - AcumEx)
                        If V_SUB_(1) < 0 Then
                            V_SUB_(1) = 0
                        End If
                        V_SUB_(3) = vExento
                    Else
                        V_SUB_(3) = AcumEx + V_SUB_(3)
                    End If
                End If
                ' An array of zeros comes back for zero or negative days, and Nothing comes back
                ' on an error.
                SUB_FESTIVO_ = V_SUB_

            Catch ex As Exception
                MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' When the entry is marked as captured, the total is the captured amount in Cap1. Otherwise
    ''' the existing Total is kept. In both cases all of it is taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '========================================================================================================================================
        ' 10A.- Horas Dobles
        '========================================================================================================================================
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The advance is Cap1 days of daily wage plus the flat amount in Cap2. For example, 2 days at
    ''' 300 plus 100 gives 700, all taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '========================================================================================================================================
        ' 12.- Anticipo de Sueldo
        '========================================================================================================================================
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' Total is not cleared in this method. When Cap1 is zero, Cap2 is added to
                    ' whatever Total already held.
                    .Item("12").Total += .Item("12").Cap2

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same day-times-wage plus flat-amount rule as the advance, but Total is reset first, so
    ''' repeated runs do not accumulate.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("13").Total = 0
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken as the taxed part and Cap2 as the exempt part, and the total is their sum. For
    ''' example, Cap1 1000 and Cap2 200 give a total of 1200, with 200 exempt.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Exento As Double
                Dim Gravado As Double
                If .Item("14").Cap1 <> 0 Then
                    Gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exento = .Item("14").Cap2
                End If
                .Item("14").Total = Gravado + Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each double shift pays two daily wages per unit of Cap1, and Cap2 is added on top. For
    ''' example, 2 shifts at a wage of 300 plus 50 give 1250, all taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both branches give the same product, since Cap1 = 0 yields 0 either way. The
                ' Capturado flag does not change the result.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the advance: Cap1 days times the daily wage plus Cap2, all taxed. When Cap1 is
    ''' zero, Cap2 is added onto the existing Total.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured amount in Cap1 becomes the total unchanged and is fully taxed. Cap2 is ignored.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '========================================================================================================================================
        ' 16A.- EVENTOS
        '========================================================================================================================================
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is copied straight from Cap1 and fully taxed, as for 16A.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '========================================================================================================================================
        ' 16B.- PM o Mes
        '========================================================================================================================================
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay from captured days: Cap1 days times the daily wage plus Cap2. Half is exempt,
    ''' capped at five tope units below two days and ten units from two days on.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim vTope As Double
                ' The tope is the UMA daily value when the concept is flagged "SI" and the
                ' minimum-wage parameter otherwise. Unlike the SUB_ helpers, the flag is compared
                ' without trimming.
                vTope = IIf(mCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                With mCONCEPTOS
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("17").Cap2
                    .Item("17").Exento = 0
                    ' Below two days the cap is five tope units. With a tope of 100, 1 day at 400
                    ' gives a total of 400, and half of that, 200, is under 500, so 200 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > (vTope * 5) Then
                            .Item("17").Exento = vTope * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        ' From two days on the cap doubles. With a tope of 100, 3 days at 400 give
                        ' 1200, and half of that, 600, is under 1000, so 600 is exempt; a total of
                        ' 2400 would be limited to 1000.
                        If .Item("17").Total / 2 > (vTope * 10) Then
                            .Item("17").Exento = vTope * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten here, not added to. p_10_HORAS_EXTRAS_ instead adds its
                    ' weekly exempt amounts onto EX17.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as p_17_FESTIVOTRABAJADO_ for concept 18: Cap1 days times the daily wage
    ''' plus Cap2, with half exempt up to five or ten tope units.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim vTope As Double
                vTope = IIf(mCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                With mCONCEPTOS
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("18").Cap2
                    .Item("18").Exento = 0
                    ' Below two days at a wage of 400 and a tope of 100, the total is 400 and 200
                    ' is exempt. From two days on the cap rises to 1000.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (vTope * 5) Then
                            .Item("18").Exento = vTope * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (vTope * 10) Then
                            .Item("18").Exento = vTope * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten with this exempt amount, while p_10_HORAS_EXTRAS_ adds
                    ' onto the same entry.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
