' Payroll deduction formulas for one worker and period: each routine reads and writes entries
' keyed by concept code in the shared concept collection it is given. Most routines copy Cap1 into
' Total when the concept is flagged as captured, and otherwise derive it from other concepts or
' leave it unchanged. Several routines read totals that others write (51F reads 51J, 53 reads 45,
' 53D reads 53, 54 reads 42, 55 reads 52, 52A is first filled by the IMSS routine), so callers
' must run the producers first. No routine sets a return value, so results exist only as changes
' to the collection. Any exception is reported in a message box and swallowed, which can leave a
' concept partly updated.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 51J to its captured Cap1, or else to 16 percent of concept 01A's total with the
    ''' sign reversed.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Worked example: an 01A total of 1000 gives a 51J total of -160.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1

                End If
                ' Both branches clear Exento and Gravado, so this concept never adds to the exempt
                ' or taxable split.
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives concept 51F from the 51J total, so d_51J must already have run in the same pass.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' The sign flip turns a negative 51J into a positive result: -160 / 3 * 2 * -1
                    ' = 106.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1

                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 52 from the latest IMSS rate row and the worker's integrated salary, and
    ''' also fills 52A. When 52 is captured, it instead takes the first non-zero of Cap1, Cap2 or
    ''' Cap3.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cp As CLS_CONCEPTO
            Dim ptr As CLS_TRABAJADORc
            Dim per As CLS_PERIODO
            Dim coles As CLS_COLLECTION_CONCEPTOS
            Dim colan As CLS_COLLECTION_CONCEPTOS
            coles = mCONCEPTOS 'loading our collection in general collection for employee
            per = mPERIODO 'Get Current Period selected on cmbperiodo
            ptr = mTRABAJADOR ' get the worker that is beign liquidated
            colan = mANUALES
            Dim salariominimo As Double = gPARAMS02.SalarioMinimoDf
            Dim salariominimodf As Double = GetSalarioMinimo_(ptr, per)
            Dim dp As DataRow()
            Dim dr As DataRow
            Dim cpt As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer
            Dim cuota_diaria As Double
            Dim prima_riesgo As Double
            Dim invalidez_vida As Double
            Dim presivaci As Double
            Dim cesantiae As Double
            Dim dias_vigentes As Integer
            ' Calendar days in the month of the period's start date, used for monthly periods and
            ' for the 31-day adjustment below.
            Dim DaysThisMonth As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim Asistencia As Integer
            Dim Asistencia1 As Integer
            Dim DiasNominaAsistencia As Integer

            ' Monthly accumulated DAUS, minus the monthly accumulations of DINCAP, DIASM and
            ' DIAST.
            Asistencia = colan.Item("DAUS").AcumuladoMensual
            Asistencia = Asistencia - (colan.Item("DINCAP").AcumuladoMensual + colan.Item("DIASM").AcumuladoMensual + colan.Item("DIAST").AcumuladoMensual)
            Select Case Asistencia1
                Case Is >= 7
                    Asistencia = Asistencia - 7
                Case Else
                    Asistencia = 0
            End Select
            ' Current-period DAUS minus the same three concepts; for example DAUS 15 with DINCAP 2
            ' gives 13.
            Dim dias As Integer = coles.Item("DAUS").Total
            dias = dias - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total)
            DiasNominaAsistencia = Asistencia + dias
            ' A negative combined count is clamped to zero.
            DiasNominaAsistencia = IIf(DiasNominaAsistencia < 0, 0, DiasNominaAsistencia)
            'Determinar los dias vigentes para el pago de IMSS
            If Mid(mPERIODO.Categoria.Trim, 1, 1) <> "M" Then
                ' Categories not starting with "M" take their day count from the DVIG concept.
                dias_vigentes = coles.Item("DVIG").Total
            Else
                ' Monthly categories use the whole calendar month, for example 30 for a 30-day
                ' month.
                dias_vigentes = DaysThisMonth
            End If
            ' Adds one day to every day count below, but only when all of these hold: a 31-day
            ' month, a category starting with "Q", a month-end period, a worker type starting with
            ' "C", and PagoConfianza enabled.
            Dim quitadia31 As Integer = 0
            If DaysThisMonth = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(ptr.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                quitadia31 = 1
            End If

            'Obtener tablas de IMSS Patronal
            cp = mCONCEPTOS.Item("52")
            Dim punteo As Integer
            Dim EmInv_vej_ces_punteo As Integer
            Dim EmRyMaEy_MoAcu_invVida_punteo As Integer
            Dim RyMaEy_cts_invVida_punteo As Integer
            Dim Ryest_punteo As Integer
            ' The first three day counts add dias_vigentes and dias, then subtract the three
            ' absence concepts again. With dias_vigentes 15, DAUS 15 and DINCAP 2, dias is 13 and
            ' the count is 15 + 13 - 2 = 26.
            punteo = dias_vigentes + dias - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total) + quitadia31
            EmInv_vej_ces_punteo = dias_vigentes + dias - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total) + quitadia31
            EmRyMaEy_MoAcu_invVida_punteo = dias_vigentes + dias - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total) + quitadia31
            ' The last two counts use dias_vigentes minus absences only; in the same example that
            ' gives 15 - 2 = 13.
            RyMaEy_cts_invVida_punteo = dias_vigentes - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total) + quitadia31
            Ryest_punteo = dias_vigentes - (coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total) + quitadia31


            'Si ya fue capturado
            If cp.Capturado Then
                ' Under Option Strict Off, Cap2 and Cap3 are tested as Booleans, so any non-zero
                ' value counts as true. The first non-zero capture wins.
                If cp.Cap1 <> 0 Then
                    cp.Total = cp.Cap1
                    ' Only a Cap1 capture is also added into the DNOM total, so running this again
                    ' with the same capture adds it a second time.
                    coles.Item("DNOM").Total += cp.Cap1
                ElseIf cp.Cap2 Then
                    cp.Total = cp.Cap2
                ElseIf cp.Cap3 Then
                    cp.Total = cp.Cap3
                Else
                    cp.Total = 0
                End If
            Else

                ' Workers whose daily wage is below the minimum wage times 1.0452 get no concept
                ' 52. With a minimum of 100, the threshold is 104.52. 52A is not written on this
                ' path.
                If ptr.SueldoDiario < (salariominimo * 1.0452) Then
                    coles.Item("52").Total = 0
                Else
                    Dim sdc As Double
                    Dim sdi2 As Double
                    Dim sdIntegrado As Double
                    Dim sem As Double

                    sdc = (coles.Item("DVAC").Total * coles.Item("21").Total + coles.Item("30").Total) / 365.0
                    sdi2 = (coles.Item("10").Total + coles.Item("19").Total + coles.Item("18").Total + coles.Item("17").Total + coles.Item("45").Total) / dias_vigentes
                    sdIntegrado = ptr.SueldoIntegrado
                    'obtener las tablas de IMSS Patronal
                    sem = salariominimo
                    ' FECHA is compared against Now as text and sorted newest first, so dp(0) is
                    ' the most recent rate row on or before today. If no row matches, every rate
                    ' stays 0 and every component computes to 0.
                    dp = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                    If dp.Length > 0 Then
                        dr = dp(0)
                        ' Null columns become 0. cvst and ivst are Integer variables, so any
                        ' fractional cap multiple is rounded when assigned.
                        cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If

                    'Determinar Asistencia y Faltas
                    Dim Asistencia_ As Integer = coles.Item("DNOM").Total
                    Dim Faltas As Integer = coles.Item("DINCAP").Total + coles.Item("DIASM").Total + coles.Item("DIAST").Total
                    If mPERIODO.Categoria = "QUINCENAL" And Faltas >= 15 Then
                        Asistencia_ = Asistencia_ - quitadia31
                    End If
                    Dim dpv As Integer = coles.Item("DAUS").Total - Faltas
                    Asistencia_ = IIf(Asistencia_ <= 0, 0, Asistencia_)
                    Faltas = IIf(Faltas <= 0, 0, Faltas)
                    dpv = IIf(dpv <= 0, 0, dpv)
                    If Asistencia_ < (Faltas + dpv) Then
                        Faltas = 0
                    End If
                    ' Only the part of the integrated salary above three minimum wages is charged
                    ' at cpt percent per day. For example, (500 - 300) * 1.1% = 2.2 per day, times
                    ' 26 days = 57.2.
                    cuota_diaria = ((sdIntegrado - (3 * sem)) * (cpt / 100)) * punteo
                    ' A salary below three minimum wages would make the result negative, so it is
                    ' clamped to zero.
                    If cuota_diaria < 0 Then
                        cuota_diaria = 0
                    End If
                    ' Charges pdt percent of the full integrated salary per counted day.
                    prima_riesgo = (sdIntegrado * (pdt / 100)) * EmInv_vej_ces_punteo

                    invalidez_vida = (sdIntegrado * (crpt / 100)) * EmRyMaEy_MoAcu_invVida_punteo
                    ' The salary base is capped at ivst minimum wages. With ivst 25 and a minimum
                    ' of 100, a salary of 3000 is charged as 2500, using the shorter day count.
                    If ptr.SueldoIntegrado >= ivst * sem Then
                        presivaci = sem * ivst * (ivt / 100) * RyMaEy_cts_invVida_punteo
                    Else
                        presivaci = ptr.SueldoIntegrado * (ivt / 100) * RyMaEy_cts_invVida_punteo
                    End If
                    ' Applies the same cap rule with cvst and cvt.
                    If ptr.SueldoIntegrado >= cvst * sem Then
                        cesantiae = sem * cvst * (cvt / 100) * Ryest_punteo
                    Else
                        cesantiae = ptr.SueldoIntegrado * (cvt / 100) * Ryest_punteo
                    End If

                    If cuota_diaria < 0 Then
                        cuota_diaria = 0
                    End If
                    ' Concept 52 is the sum of all five components.
                    coles.Item("52").Total = cuota_diaria + prima_riesgo + invalidez_vida + presivaci + cesantiae
                    ' 52A receives only the two capped components, which d_52A keeps unless it is
                    ' captured.
                    coles.Item("52A").Total = presivaci + cesantiae                 'PARA EL SUBCONTRATO
                End If
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Leaves the 52A value written by d_52 in place unless 52A is captured, so it must run after
    ''' d_52 for the computed value to survive.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("52A").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only; otherwise the existing total stays unchanged. Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("52D").Total = .Item("52D").Cap1

                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Links concepts 53 and 45 both ways: a captured 53 is copied into 45 as well, and otherwise
    ''' 53 mirrors 45. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1

                Else
                    .Item("53").Total = .Item("45").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only, and clears Exento and Gravado.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("53A").Total = .Item("53A").Cap1


                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only; otherwise Total keeps whatever value it had.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only; otherwise Total is left as is.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the 53 total, so d_53 must run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    ' Worked example: a 53 total of 2000 gives 2.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Parameter order differs from the other routines here: mSALDOS comes before mANUALES.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARA OBTENER EL FONDO DE AHORRO

            With mCONCEPTOS

                If .Item("54").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    ' A capture with a zero Cap1 leaves both 54 and 54A unchanged.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both 54 and 54A copy concept 42, except for payroll type
                    ' 6, where both become 0.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then    ' Si es capturado sechecando los montos en cero
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's basic kardex is loaded before the pension calculation runs.
                    mTRABAJADOR.LoadKardexBasico()
                    ' Passes the totals of PERC, 51, 51A and 52, six zeros, and NOGR, so d_52 must
                    ' have run already.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave,
                                                                           mCONCEPTOS.Item("PERC").Total,
                                                                           mCONCEPTOS.Item("51").Total,
                                                                           mCONCEPTOS.Item("51A").Total,
                                                                           mCONCEPTOS.Item("52").Total,
                                                                           0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56. A capture takes the first non-zero Cap. Movement type 1 forces 0. Credit types 1
    ''' to 4 are computed. Any other credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Porcentaje As Double = 0
        Try

            Dim per As CLS_PERIODO
            Dim ptr As CLS_TRABAJADORc

            Dim dr As DataRow()
            Dim smm As Double
            Dim cns As Double
            Dim sdm As Double
            Dim cp As CLS_CONCEPTO
            Dim DaysThisMonth As Integer


            per = mPERIODO
            ptr = mTRABAJADOR
            DaysThisMonth = Date.DaysInMonth(per.FechaInicial.Year, per.FechaInicial.Month)

            cp = mCONCEPTOS.Item("56")
            Dim dias As Double
            Dim topedias As Double

            If cp.Capturado Then
                If cp.Cap1 <> 0 Then
                    cp.Total = cp.Cap1
                ElseIf cp.Cap2 Then
                    cp.Total = cp.Cap2
                ElseIf cp.Cap3 Then
                    cp.Total = cp.Cap3
                Else
                    cp.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    cp.Total = 0
                Else
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        Dim faltas As Integer
                        ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one day
                        ' per absence row of type F, O, P, R or S and per incapacity row of type
                        ' I, M or T, dated from the credit start to the period end. For example,
                        ' 30 - (2 + 1) = 27, floored at 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            dias = mTRABAJADOR.DiasCalculoInfonavit

                            ' Quotes in the worker key are doubled for DataTable.Select, and dates
                            ' are compared as dd/MM/yyyy text.
                            Dim sql As String = "(cve146='" & ptr.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(ptr.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(per.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim rw As DataRow()
                            rw = gdtFALTAS.Select(sql)
                            faltas = rw.Length

                            sql = "(CLAVE_TRABAJADOR='" & ptr.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(ptr.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(per.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rw = gdtINCAPACIDADES.Select(sql)
                            faltas = faltas + rw.Length
                            dias = dias - faltas
                            If dias <= 0 Then
                                dias = 0
                            End If
                        Else
                            ' Non-proportional mode sums the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' totals.
                            dias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                        End If
                        topedias = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 charge a percentage of integrated salary per day. Credits
                        ' granted up to the fixed cutoff look the percentage up by
                        ' salary-in-minimum-wages band and credit value. Later credits use
                        ' ValorCredito itself as the percentage. Type 2 treats ValorCredito as a
                        ' 30-day amount prorated by days.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If ptr.FechaOtorgamiento <= CDate("30/1/1998") Then
                                smm = GetSalarioMinimo_(ptr, per)
                                cns = ptr.SueldoIntegrado / smm
                                ' Finds the band whose lower bound is below cns and upper bound is
                                ' at least cns. If no band matches, Porcentaje stays 0 and the
                                ' total becomes 0.
                                dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & cns & " AND Rango_superior >= " & cns)
                                If dr.Length > 0 Then
                                    If ptr.ValorCredito = 20 Then
                                        Porcentaje = dr(0).Item("20%")
                                    ElseIf ptr.ValorCredito = 25 Then
                                        Porcentaje = dr(0).Item("25%")
                                    ElseIf ptr.ValorCredito = 30 Then
                                        Porcentaje = dr(0).Item("30%")
                                    Else
                                        ' Credit values other than 20, 25 or 30 are used directly
                                        ' as the percentage.
                                        Porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Porcentaje = mTRABAJADOR.ValorCredito
                            End If
                            ' Worked example: 20 percent, an integrated salary of 400 and 15 days
                            ' give 20 * 6000 / 100 = 1200.
                            cp.Total = Porcentaje * (mTRABAJADOR.SueldoIntegrado * dias) / 100
                            sdm = mTRABAJADOR.SueldoIntegrado
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Nuevos Tipos de Credito
                            'FACTOR DE DESCUENTO

                            cp.Total = mTRABAJADOR.ValorCredito / 30.0 * dias
                            sdm = mTRABAJADOR.ValorCredito / 30.0
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 multiplies ValorCredito by FactorSubcidio when it is
                            ' positive, else by the minimum wage, then by 2 / Dias_Bim times days.
                            ' For example, 100 * 5 * 2 / 60 * 15 = 250.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim factor As Double = gPARAMS02.FactorSubcidio
                                cp.Total = factor * mTRABAJADOR.ValorCredito * 2 / per.Dias_Bim * dias
                                sdm = factor * mTRABAJADOR.ValorCredito / 30.0
                            Else
                                Dim salariominimo As Double = gPARAMS02.SalarioMinimoDf
                                cp.Total = salariominimo * mTRABAJADOR.ValorCredito * 2 / per.Dias_Bim * dias
                                sdm = salariominimo * mTRABAJADOR.ValorCredito / 30.0
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured amount only.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then    ' Si es capturado sechecandin los montos en cero
                    .Item("56B").Total = .Item("56B").Cap1


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag and takes the first non-zero of Cap1, Cap2 or Cap3. If all three
    ''' are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
End Class
