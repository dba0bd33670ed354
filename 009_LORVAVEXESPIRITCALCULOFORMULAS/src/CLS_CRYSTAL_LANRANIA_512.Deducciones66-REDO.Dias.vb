' Payroll formulas in this part of the class fill in deduction concepts, plus two day-count
' concepts, in a collection keyed by concept code. Each method reads the worker, the period and
' the collection, then writes the Total of its own concept. Most of them copy the first captured
' amount, Cap1, into Total only when the concept is flagged Capturado, and otherwise leave Total
' as it was. A few compute values from other concepts, from the annual accumulations or from
' global parameters. Those dependencies require concept 56 and DNOM to be calculated before 66 and
' 77, and TOTA and DEDU before REDO. Every method catches its own exception and shows it in a
' message box, so the caller goes on with the next concept.
Imports Espirit_INVERT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports System.Windows.Forms
Imports LORVAVEX.Data
Imports Microsoft.VisualBasic

Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO
#Region "Descuentos"


    ''' <summary>
    ''' Concept 66 is charged only while concept 56 has a non-zero Total. A captured 66 takes the
    ''' first non-zero value among Cap1, Cap2 and Cap3. Otherwise the premium
    ''' gPARAMS02.PolizaSeguroInfonavit is spread over the periods of the bimonthly span, using the
    ''' AcumuladoBimestral of the annual collection mANUALES. Once that accumulation reaches the
    ''' premium, nothing more is charged.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' When concept 56 totals zero, concept 66 is forced to zero further down, even
                    ' if an amount was captured for it.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' All three captures are zero on this branch, so Total ends up
                                ' zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Inside this block a leading dot refers to the annual collection, so
                            ' current-period concepts have to be written through mCONCEPTOS
                            ' explicitly; dropping that prefix would write into the annual figures
                            ' instead.
                            With mANUALES
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                    ' The closing period of the bimonthly span charges whatever is
                                    ' still missing from the premium, which absorbs rounding and
                                    ' any skipped period. Example: premium 300 with 225 already
                                    ' accumulated gives 75.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else

                                        ' Periods before the close each charge an equal share.
                                        ' Example: premium 300 with PeriodosBimestre = 4 gives 75
                                        ' per period.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre ' para demas periodos del bimestre
                                    End If
                                Else
                                    ' The premium has already been covered for this span, so
                                    ' nothing more is deducted.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End With
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            ' Assignments made before the exception stay in place, and the method returns normally
            ' after the dialog closes.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-amount pattern: when Capturado is false, Total is not reset, so it keeps whatever
    ''' value it held before this call.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-amount pattern as the previous method, for concept 68.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 71D follows the captured-amount pattern; its key is the string "71D", not the number
    ''' 71.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-amount pattern, for concept 74.
    ''' </summary>
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount always wins. Otherwise the dues apply only to workers whose TipoTrabajador
    ''' starts with "SM". Companies "001" and "002" charge 5% of the daily salary times the DNOM
    ''' Total, and "004" charges a fixed 284. Any other worker type or company leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Within this block a leading dot refers to the worker, which is why every concept
                ' access names mCONCEPTOS in full.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' If TipoTrabajador is Nothing, Trim throws, and the Catch below reports
                        ' it instead of assigning anything.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Example: SueldoDiario 400 with a DNOM Total of 15 gives 400 *
                                ' 0.05 * 15 = 300. DNOM must already hold its value for this
                                ' period.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Separate If rather than ElseIf; the company codes cannot overlap, so
                            ' at most one of the two assignments runs.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-amount pattern, for concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same key "69" as d_69_DESCUENTO_TIENDA_ with the same rule, so either method
    ''' yields the same Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same key "73" as d_73_CUOTA_REPOSICION_EQ_ with an identical rule.
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes key "77", like d_77_CUOTA_SINDICAL_MUSICOS_, but with different rules. Whichever
    ''' of the two runs last decides the Total of concept 77.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first, so an uncaptured concept ends at zero here, unlike the
                    ' captured-amount pattern used elsewhere.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then

                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as a number of hours, priced at one eighth of the daily
                            ' salary. Example: SueldoDiario 400 and Cap1 = 3 give 400 / 8 * 3 =
                            ' 150.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' Checked after Cap1, so a non-zero Cap2 replaces the hour-based figure
                        ' with a fixed amount.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ReposicionTarjetas"


    ''' <summary>
    ''' Same captured-amount pattern, for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-amount pattern, for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-amount pattern, for concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCIONES ANTICIPOS"
    ''' <summary>
    ''' Same captured-amount pattern, for concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-amount pattern, for concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "ESPECIALES"

    ''' <summary>
    ''' Unlike the other deductions, this one ignores Capturado. It always overwrites Cap1 with the
    ''' amount returned by CLS_CONCEPTO.GetSobreGiro, so a hand-captured value is lost.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, .SecuenciaActual and .Clave belong to the
                        ' period, while the worker key is qualified explicitly and trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when the trimmed TipoPago equals "EFECTIVO", compared case-insensitively. The
    ''' net total TOTA is rounded to a whole amount, and the difference is booked in REDO and added
    ''' to the deduction total DEDU. TOTA and DEDU must be final before this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the even neighbour. Example:
                    ' 1234.50 becomes 1234, while 1235.50 becomes 1236.
                    Dim mRedondeado As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference has to be taken before TOTA is overwritten. Example: TOTA
                    ' 1234.56 rounds to 1235 and gives -0.44, while TOTA 1234.40 rounds to 1234
                    ' and gives 0.40.
                    Dim mResult As Double = (.Item("TOTA").Total - mRedondeado)
                    ' Rounding to two decimals removes binary floating-point residue from the
                    ' subtraction.
                    mResult = Math.Round(mResult, 2)
                    .Item("REDO").Total = mResult
                    .Item("TOTA").Total = mRedondeado
                    ' A positive remainder raises DEDU and a negative one lowers it, matching the
                    ' amount cut from or added to TOTA. A second call sees a whole TOTA, so it
                    ' sets REDO to zero and adds nothing.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Captured-amount pattern for DAGU: when nothing is captured, Total is left as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-amount pattern, for DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


End Class
