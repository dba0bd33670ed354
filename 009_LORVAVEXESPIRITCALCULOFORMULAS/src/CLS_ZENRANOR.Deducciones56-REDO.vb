' Computes the deduction concepts for one worker in one payroll period. Each method writes its
' result into the Total of a concept in the collection it is given and returns nothing useful.
' Most methods first honour captured values (Cap1 to Cap3 and the Capturado flag). Otherwise they
' derive an amount from worker fields, the global parameters in MOD_GLOBAL.gPARAMS02 and the
' lookup tables in MOD_TABLAS. Several methods read totals set elsewhere: 66 reads 56, 58 reads
' 01, 59 reads PERC and the day concepts, and REDO reads TOTA and adds to DEDU, so the caller must
' run them in dependency order.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

#Region " FORMULAS "

    ''' <summary>
    ''' Sets the Total of concept 56 either from a captured value or from the worker's credit type,
    ''' the day count and the credit value. Types 1 and 4 apply a percentage of SueldoIntegrado,
    ''' type 2 applies a monthly amount prorated over 30 days, and type 3 applies a multiple of the
    ''' minimum wage parameter. Any exception is shown in a MessageBox, and Total keeps the value it
    ''' had at the point of failure.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Starting at zero matters: if the discount table lookup finds no row, DIASCREDITO stays 0
        ' and the percentage formula yields a Total of 0.
        Dim DIASCREDITO As Double = 0
        Dim SM As Double
        Dim DiasTope As Double
        Try



            Dim Percepcion As Double

            Dim vf As CLS_CONCEPTO
            Dim p As CLS_PERIODO
            Dim t As CLS_TRABAJADORc

            Dim Dias, DiasMes As Double
            Dim dr() As DataRow
            Dim drSM() As DataRow

            Dim SMRep As Double

            Dim CREDITO As Double

            Dim DiasAtraso As Double = 0


            p = mPERIODO
            t = mTRABAJADOR

            DiasMes = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)

            vf = mCONCEPTOS("56")

            ' For a captured concept the first nonzero of Cap1, Cap2 and Cap3 wins, and all three
            ' being zero gives a Total of 0.
            If vf.Capturado Then

                If vf.Cap1 <> 0 Then
                    vf.Total = vf.Cap1
                ElseIf vf.Cap2 <> 0 Then
                    vf.Total = vf.Cap2
                ElseIf vf.Cap3 <> 0 Then
                    vf.Total = vf.Cap3
                Else
                    vf.Total = 0
                End If
            Else

                ' A movement type of 1 forces Total to 0. A credit type outside 1 to 4 leaves
                ' Total unassigned, so it keeps its prior value.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' In proportional mode the day count starts from DiasCalculoInfonavit, and
                        ' each absence or disability row for the worker reduces it by one day.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            Dias = mTRABAJADOR.DiasCalculoInfonavit

                            Dim strQuery As String
                            ' The filter keeps rows from the credit start date through the period
                            ' end date, both inclusive, with the dates written as dd/MM/yyyy text.
                            ' Each matching row counts as one day, so duplicate rows count twice.
                            strQuery = "(cve146='" + t.Clave.Trim + "') and (fha194>='" & Format(t.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(p.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dr = MOD_TABLAS.gdtFALTAS.Select(strQuery)

                            DiasAtraso = dr.Length
                            'FALTAS INJUSTIFICADAS

                            strQuery = "(CLAVE_TRABAJADOR='" + t.Clave.Trim + "') and (FECHA>='" & Format(t.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(p.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dr = MOD_TABLAS.gdtINCAPACIDADES.Select(strQuery)

                            DiasAtraso = DiasAtraso + dr.Length
                            Dias = Dias - DiasAtraso
                            ' Clamped so that more absences than days cannot produce a negative
                            ' deduction.
                            If Dias <= 0 Then
                                Dias = 0
                            End If
                        Else
                            ' In non-proportional mode the days are the sum of five day concepts
                            ' minus DAUS. This result is not clamped, so a large DAUS can make
                            ' Dias and the Total negative.
                            Dias = mCONCEPTOS("DVIG").Total + _
                                    mCONCEPTOS("DVAC").Total + _
                                    mCONCEPTOS("DIASC").Total + _
                                    mCONCEPTOS("DPEND").Total + _
                                             mCONCEPTOS("SEPD").Total
                            Dias = Dias - mCONCEPTOS("DAUS").Total
                        End If


                        DiasTope = mTRABAJADOR.DiasTopeInfonavit

                        ' The percentage branch resolves the rate into DIASCREDITO. Credits
                        ' granted on or before the fixed cutoff date take the rate from a table
                        ' keyed by salary multiple, and later credits use ValorCredito directly.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' PORCENTAJE

                            If t.FechaOtorgamiento <= New DateTime(1998, 1, 30) Then

                                SM = MOD_FUNCIONES.GetSalarioMinimo_(t, p)

                                ' SMRep expresses the integrated salary as a multiple of SM. For
                                ' example, a SueldoIntegrado of 600 with an SM of 200 gives 3.
                                SMRep = t.SueldoIntegrado / SM

                                ' The range test excludes the lower bound and includes the upper
                                ' one, so a SMRep of exactly 3 matches a row with bounds 2 and 3,
                                ' not a row with bounds 3 and 4. Only the first matching row is
                                ' used.
                                drSM = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SMRep & " AND Rango_superior >= " & SMRep)

                                If drSM.Length > 0 Then


                                    ' Values of 20, 25 and 30 select the table column with that
                                    ' heading. Any other ValorCredito is used as the rate itself.
                                    If t.ValorCredito = 20 Then
                                        DIASCREDITO = drSM(0).Item("20%")

                                    ElseIf t.ValorCredito = 25 Then
                                        DIASCREDITO = drSM(0).Item("25%")

                                    ElseIf t.ValorCredito = 30 Then
                                        DIASCREDITO = drSM(0).Item("30%")

                                    Else
                                        DIASCREDITO = mTRABAJADOR.ValorCredito
                                    End If


                                End If
                            Else
                                DIASCREDITO = mTRABAJADOR.ValorCredito

                            End If

                            ' Example: a rate of 20, a SueldoIntegrado of 400 and 15 days give 20
                            ' × 400 × 15 / 100 = 1200.
                            vf.Total = DIASCREDITO * (mTRABAJADOR.SueldoIntegrado * Dias) / 100

                            CREDITO = mTRABAJADOR.SueldoIntegrado
                            Percepcion = DIASCREDITO / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' SUELDO
                            vf.Total = (mTRABAJADOR.ValorCredito / 30 * Dias)

                            ' For type 2, ValorCredito is prorated over a 30-day month. For
                            ' example, 3000 / 30 × 15 days = 1500, regardless of the actual month
                            ' length.
                            CREDITO = (mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' SALARIO MINIMO

                            SM = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                            ' For type 3, ValorCredito is a count of minimum wages per 30 days.
                            ' For example, an SM of 200 with a ValorCredito of 3 and 10 days gives
                            ' 200 × 3 / 30 × 10 = 200.
                            vf.Total = (SM * mTRABAJADOR.ValorCredito / 30 * Dias)

                            CREDITO = (SM * mTRABAJADOR.ValorCredito / 30)

                        End If

                    End If

                Else
                    vf.Total = 0
                End If
            End If

        Catch ex As Exception
            ' Errors are reported to the user rather than rethrown, so the calling sequence
            ' continues with the next concept.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into Total without checking Capturado. When
    ''' all three are zero, Total is left unchanged rather than reset.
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

    ''' <summary>
    ''' Uses the same first-nonzero rule as 56A on concept 56C. Total is left as it was when no
    ''' capture value is nonzero.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union fee in concept 58. A captured Cap1 is used when present. Otherwise, only
    ''' workers with CategoriaFactor "S" and a positive concept 01 are charged, and the amount
    ''' depends on their company and branch keys.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MesfinPer As CLS_PERIODO = mPERIODO

                ' A captured concept returns before any derived rule, so a captured Cap1 of zero
                ' yields a Total of 0 even for a worker who would otherwise be charged.
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                    Return Nothing
                End If

                ' A worker who fails this test is never assigned a Total here, so concept 58 keeps
                ' its prior value.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                    If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.ClaveSucursal.Trim = "041") Or
                        (mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "042") Or
                        (mTRABAJADOR.ClaveCompania.Trim = "005" And (mTRABAJADOR.ClaveSucursal.Trim = "036" Or mTRABAJADOR.ClaveSucursal.Trim = "039")) Then

                        ' The listed company and branch pairs are charged half of
                        ' SalarioMinimoZona every period.
                        .Item("58").Total = MOD_GLOBAL.gPARAMS02.SalarioMinimoZona / 2
                    ElseIf (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.ClaveSucursal.Trim = "025") Then
                        .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                    ElseIf MesfinPer.IsMesFin Then
                        ' All remaining eligible workers are charged the fixed fee only in a
                        ' period where IsMesFin is true, and in no other period.
                        .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the union registration fee in 58A once per year. The fee applies when the worker has
    ''' category "S" and the annual PERC accumulation is still zero, or when a captured Cap1 is
    ''' given.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                    Return Nothing
                End If
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    .Item("58A").Total = MOD_GLOBAL.gPARAMS02.InscripcionSindical
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so concept 58B carries an amount only when it is captured with a
    ''' nonzero Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the canteen deduction in concept 59. A captured Cap1 is taken as an amount, and a
    ''' captured Cap2 is taken as a count multiplied by the Alimentos parameter. Otherwise, the
    ''' deduction is charged per eligible day when the canteen discount applies to this worker.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim SMDF = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                Dim Diasdesc As Double

                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Example: a Cap2 of 5 with an Alimentos of 20 gives a Total of 100.
                        .Item("59").Total = .Item("59").Cap2 * MOD_GLOBAL.gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                    Return Nothing
                End If

                Dim usoComedor As String = ""
                Dim dr() As DataRow
                ' Two days are always subtracted from the eligible days before charging.
                Dim descuentoFechaInicial As Integer = 2
                'APOYO DE TABLA DE DATOS EXTRAS PARA DETERMINAR EL USO DEL COMEDOR (POR EMPLEADO)
                Dim DiasdelMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                dr = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                If dr.Length > 0 Then
                    ' Only the first extra-data row for the worker is read. A missing row or a
                    ' DBNull value leaves usoComedor empty, and an empty value still passes the
                    ' "N" test below.
                    usoComedor = IIf(Not IsDBNull(dr(0).Item("uso_comedor")), dr(0).Item("uso_comedor"), "")
                End If

                ' All three conditions are required: the global discount flag, a positive PERC
                ' total, and a canteen flag whose first letter is not "N".
                If MOD_GLOBAL.gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(usoComedor.Trim.ToUpper, 1, 1) <> "N" Then

                    'Dias descontados por vacaciones,incapacidad, etc

                    Diasdesc = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    Diasdesc = Diasdesc - .Item("DAUS").Total


                    'ERM1310 CONCEPTO DE COMEDOR ALGUNOS TRABAJADRORES NO DESCUENTAN LOS 100.-
                    'PORQUE SI LABORARON ALGUN DIA POR ENDE SE LE CONSIDERA EL USO DEL COMEDOR.

                    Diasdesc = IIf(Diasdesc < 0, 0, Diasdesc)
                    ' Example: DVIG 10 + DPEND 0 + SEPD 0 − DAUS 1 = 9, and 9 − 2 = 7 days, so
                    ' Total = Alimentos × 7. A value of 1 becomes −1, and the Total is then 0.
                    Diasdesc = Diasdesc - descuentoFechaInicial
                    ' Cap3 records the net day count even when it is zero or negative, while the
                    ' IIf below keeps the charged Total at zero or above.
                    .Item("59").Cap3 = Diasdesc

                    .Item("59").Total = IIf(Diasdesc > 0, MOD_GLOBAL.gPARAMS02.Alimentos * Diasdesc, 0)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets 60A to 0 and then uses a captured nonzero Cap1 as the amount. Any other case leaves
    ''' the Total at 0.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured 61, a nonzero Cap1 is read as days of SueldoDiario. For example, 2 × 300 =
    ''' 600. Otherwise Cap2 is taken as the amount. An uncaptured 61 keeps its prior Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado Then
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1
                        Else
                            .Item("61").Total = .Item("61").Cap2
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero rule across Cap1, Cap2 and Cap3 without checking Capturado. When
    ''' all three are zero, the prior Total is kept.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 65A is touched: a nonzero Cap1 becomes the Total, and any other capture
    ''' gives 0.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both capture fields are always combined, as days of SueldoDiario plus an amount. For
    ''' example, Cap1 2 × 300 + Cap2 50 = 650.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total unconditionally. Concepts 65E, 69, 73, 85 and 86 below follow the
    ''' same rule.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance in concept 66 only while concept 56 has a nonzero Total, so
    ''' d_56_CreditoInfonavit must run first. A nonzero 56 with a captured 66 takes the first
    ''' nonzero capture field, falling back to Cap1.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Inside this innermost With, every unqualified .Item refers to mANUALES.
                    ' AcumuladoBimestral is therefore read from the annual collection, while
                    ' results are written through mCONCEPTOS.
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then

                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' The charge tops the accumulation up to the policy amount. For
                                ' example, a policy of 30 with 10 already accumulated charges 20.
                                ' When the accumulation has reached the policy amount, the Total
                                ' is 0.
                                If .Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        ' At the start of a bimester the full policy amount is
                                        ' charged, and the accumulation is ignored.
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is overwritten with the value fetched by worker key, current sequence and period key,
    ''' so any manually captured value for 99 is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For workers paid in cash, rounds the net total TOTA to a whole unit and moves the difference
    ''' into REDO and DEDU. TOTA must therefore already be final when this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the even integer. Example: a TOTA
                    ' of 1234.56 gives an Ent of 1235 and a Red of −0.44, and a TOTA of 1234.5
                    ' gives 1234.
                    Dim Ent As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim Red As Double = .Item("TOTA").Total - Ent
                    Red = Math.Round(Red, 2)
                    'REQ NA 4689

                    .Item("REDO").Total = Red
                    .Item("TOTA").Total = Ent

                    ' DEDU absorbs the signed adjustment. A negative Red lowers deductions and a
                    ' positive Red raises them, consistent with the rounded TOTA.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
