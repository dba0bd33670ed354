' Each method sets the Total of one concept in the mCONCEPTOS collection, which is keyed by short
' codes. Many methods come in pairs, and the _R_ variant does mostly the same work on the
' R-suffixed key. Many methods honour a captured value first: when Capturado is set, Total is
' taken from Cap1, or from the first non-zero of Cap1 to Cap3. Otherwise Total is computed from
' the employee, the period, the global gPARAMS02 settings or the gdtDATOsEXTRAS table. Several
' methods read totals of other concepts such as PERC, DEDU, DVIG, 51 or 56, so those must already
' be filled in the same collection before these run. Every method catches any exception, shows it
' in a MessageBox and returns normally, so Total keeps whatever value it held when the error
' occurred.
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Total is not cleared on entry, so when the concept is not captured and the condition below
    ''' fails, 58AR keeps whatever Total it already had.
    ''' </summary>
    Public Function d_58A_R_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, both branches leave Total equal to Cap1, including zero.
                If .Item("58AR").Capturado Then
                    If .Item("58AR").Cap1 <> 0 Then
                        .Item("58AR").Total = .Item("58AR").Cap1
                    Else
                        .Item("58AR").Total = 0
                    End If
                Else

                    ' The charge applies only when the trimmed category is "S" and the yearly
                    ' accumulated PERCR in mANUALES is still zero. Any earlier PERCR in the year
                    ' blocks it.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERCR").AcumuladoAnual = 0 Then
                        .Item("58AR").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured 58B always ends at zero. A captured one ends
    ''' at Cap1.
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
    ''' Mirrors d_58B_CUOTA_EXTRAORDINARIA_ on the 58BR key. Without a capture the result is zero.
    ''' </summary>
    Public Function d_58B_R_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("58BR").Total = 0

                If .Item("58BR").Capturado Then
                    If .Item("58BR").Cap1 <> 0 Then
                        .Item("58BR").Total = .Item("58BR").Cap1
                    Else
                        .Item("58BR").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_R_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins outright. A captured Cap2 is treated as a count multiplied by
    ''' gPARAMS02.Alimentos. An uncaptured concept is derived from the days in DVIG, DPEND and SEPD.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim smdia As Double = gPARAMS02.SalarioMinimoDf

                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' When DescuentoComedor is on, this branch assigns nothing, so a Cap2
                        ' entry leaves Total at the zero set above.
                        If gPARAMS02.DescuentoComedor = True Then
                        Else
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        End If
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    Dim vigentes As Double
                    Dim uso_comedor As String = ""

                    ' The first matching row of gdtDATOsEXTRAS supplies the worker's uso_comedor
                    ' flag. Single quotes in the key are doubled so the filter expression stays
                    ' valid.
                    Dim drConceptos() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If drConceptos.Length > 0 Then
                        ' A DBNull flag becomes an empty string. A missing row also leaves it
                        ' empty.
                        uso_comedor = IIf(Not IsDBNull(drConceptos(0).Item("uso_comedor")), drConceptos(0).Item("uso_comedor"), "")
                    End If

                    ' An empty flag yields an empty Mid result, which is not "N". Workers with no
                    ' row or no flag are therefore charged, and only a value starting with N (any
                    ' case) is exempt. PERC must already be computed and positive.
                    If gPARAMS02.DescuentoComedor = True And .Item("PERC").Total > 0 And Mid(uso_comedor.Trim.ToUpper, 1, 1) <> "N" Then
                        ' Example: DVIG 14, DPEND 1, SEPD 0 and Alimentos 30 give 15 days, so
                        ' Total is 450. A negative sum is clamped to zero, giving zero.
                        vigentes = (.Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total)
                        vigentes = IIf(vigentes < 0, 0, vigentes)
                        .Item("59").Total = IIf(vigentes > 0, gPARAMS02.Alimentos * vigentes, 0)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as d_59_COMEDOREMPLEADOS_ on the R keys. The derived day count additionally
    ''' subtracts DAUSR and then a fixed number of days that depends on the period's TipoNomina.
    ''' </summary>
    Public Function d_59_R_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim smdia As Double = gPARAMS02.SalarioMinimoDf

                .Item("59R").Total = 0

                If .Item("59R").Capturado Then
                    If .Item("59R").Cap1 <> 0 Then
                        .Item("59R").Total = .Item("59R").Cap1
                    ElseIf .Item("59R").Cap2 <> 0 Then
                        If gPARAMS02.DescuentoComedor = True Then
                        Else
                            .Item("59R").Total = .Item("59R").Cap2 * gPARAMS02.Alimentos
                        End If
                    Else
                        .Item("59R").Total = 0
                    End If
                Else
                    Dim vigentes As Double
                    Dim uso_comedor As String = ""

                    Dim drConceptos() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If drConceptos.Length > 0 Then
                        uso_comedor = IIf(Not IsDBNull(drConceptos(0).Item("uso_comedor")), drConceptos(0).Item("uso_comedor"), "")
                    End If

                    ' The gate uses PERCR instead of PERC, so PERCR must be computed before this
                    ' method runs.
                    If gPARAMS02.DescuentoComedor = True And .Item("PERCR").Total > 0 And Mid(uso_comedor.Trim.ToUpper, 1, 1) <> "N" Then

                        ' The day count is clamped at zero after subtracting DAUSR but before the
                        ' TipoNomina adjustment, so the adjustment can push it negative again.
                        vigentes = (.Item("DVIGR").Total + .Item("DPENDR").Total + .Item("SEPDR").Total)
                        vigentes = vigentes - .Item("DAUSR").Total
                        vigentes = IIf(vigentes < 0, 0, vigentes)

                        ' TipoNomina 1 removes one day and TipoNomina 2 removes two. Any other
                        ' value removes nothing.
                        If mPER.TipoNomina = 1 Then
                            vigentes = vigentes - 1
                        End If

                        If mPER.TipoNomina = 2 Then
                            vigentes = vigentes - 2
                        End If

                        ' Example: DVIGR 15, DAUSR 2, TipoNomina 2 and Alimentos 30 give 15 − 2 −
                        ' 2 = 11 days, so Total is 330. With DVIGR 1 and TipoNomina 2 the count
                        ' falls to −1 and Total is 0.
                        .Item("59R").Total = IIf(vigentes > 0, gPARAMS02.Alimentos * vigentes, 0)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_R_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset and then rebuilt, so repeated calls do not accumulate. The uncaptured branch
    ''' needs 51, 51A, 51B, 52, PINFP, PIMSP, 2%SN and SAR computed first.
    ''' </summary>
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60").Total = 0

                If .Item("60").Capturado Then
                    ' A captured 60 takes Cap1 as it is, even when it is zero.
                    .Item("60").Total = .Item("60").Cap1
                Else
                    '// el menos es para que el valor de '51A' no se reste cuando se esta sumando.. ya que todo lo que se resta en este concepto tiene que estar en negativo
                    '// .Item("51A").Total se vuelve negativo
                    .Item("60").Total += .Item("51").Total
                    ' Example: 51 = 100, 51A = 20 and every other term 0 give 100 + (−20) = 80, so
                    ' 51A reduces the total while the other terms add to it.
                    .Item("60").Total += .Item("51A").Total * -1
                    .Item("60").Total += .Item("51B").Total
                    .Item("60").Total += .Item("52").Total
                    .Item("60").Total += .Item("PINFP").Total
                    .Item("60").Total += .Item("PIMSP").Total
                    .Item("60").Total += .Item("2%SN").Total
                    .Item("60").Total += .Item("SAR").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset to zero, then set to Cap1 only when captured. Uncaptured 60A is always zero.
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
    ''' Mirrors d_60A_SEGVIDAMONT_ on the 60AR key.
    ''' </summary>
    Public Function d_60A_R_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60AR").Total = 0

                If .Item("60AR").Capturado Then
                    If .Item("60AR").Cap1 <> 0 Then
                        .Item("60AR").Total = .Item("60AR").Cap1
                    Else
                        .Item("60AR").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_R_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputed, whether captured or not: Cap1 counts days of SueldoDiario and Cap2 adds a
    ''' fixed amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Example: SueldoDiario 250, Cap1 2 and Cap2 50 give 250 × 2 + 50 = 550.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same days-times-SueldoDiario-plus-Cap2 formula as d_61_ANTICIPO_SUELDO_, applied to 61R.
    ''' </summary>
    Public Function d_61_R_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61R").Total = mTRABAJADOR.SueldoDiario * .Item("61R").Cap1 + .Item("61R").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_R_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 64 is touched. Otherwise Total keeps its previous value.
    ''' </summary>
    Public Function d_64_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("64").Capturado Then
                    .Item("64").Total = .Item("64").Cap1

                    ' The captured amount is capped at 300 with no lower bound. A Cap1 of 450
                    ' becomes 300, while 0 or a negative Cap1 passes through unchanged.
                    If .Item("64").Total > 300 Then
                        .Item("64").Total = 300
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured 65 is derived from PERC, DEDU and the REMA concept. This method also fills REMA,
    ''' so PERC, DEDU, DVIG and DAUS must be computed before it runs.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                Else
                    ' A captured REMA keeps Cap1. Otherwise REMA is looked up and written into
                    ' both Cap1 and Total.
                    If .Item("REMA").Capturado Then
                        .Item("REMA").Total = .Item("REMA").Cap1
                    Else
                        Dim dtCalcula As DataTable
                        Dim dblRema As Double
                        ' Only REMANENTE in the first returned row is used. A Nothing result or an
                        ' empty table leaves dblRema at zero, so REMA becomes zero.
                        dtCalcula = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "T")
                        If dtCalcula IsNot Nothing Then
                            If dtCalcula.Rows.Count > 0 Then
                                dblRema = dtCalcula.Rows(0).Item("REMANENTE")
                            End If
                        End If
                        .Item("REMA").Cap1 = dblRema
                        .Item("REMA").Total = .Item("REMA").Cap1
                    End If

                    ' When the net of PERC minus DEDU does not exceed REMA, including equality, 65
                    ' is zero rather than negative.
                    If .Item("PERC").Total - .Item("DEDU").Total > .Item("REMA").Total Then

                        ' Example: PERC 5000, DEDU 1200, REMA 300 gives 65 = 3500. The guard above
                        ' compares PERC less DEDU with REMA.
                        Dim remanente As Double = .Item("PERC").Total - .Item("DEDU").Total
                        .Item("65").Total = remanente - .Item("REMA").Total

                    Else
                        .Item("65").Total = 0
                    End If

                    ' Regardless of the amount above, 65 is forced to zero when DVIG minus DAUS is
                    ' zero or less. For example, DVIG 15 and DAUS 15 give 0.
                    If .Item("DVIG").Total - .Item("DAUS").Total <= 0 Then
                        .Item("65").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check is made. Total takes the first non-zero of Cap1, Cap2 and Cap3, and when
    ''' all three are zero Total is left unchanged.
    ''' </summary>
    Public Function d_65_R_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65R").Cap1 <> 0 Then
                    .Item("65R").Total = .Item("65R").Cap1
                ElseIf .Item("65R").Cap2 <> 0 Then
                    .Item("65R").Total = .Item("65R").Cap2
                ElseIf .Item("65R").Cap3 <> 0 Then
                    .Item("65R").Total = .Item("65R").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_R_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 65A is assigned, and Total ends equal to Cap1. An uncaptured 65A keeps its
    ''' prior Total because there is no reset.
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
    ''' Mirrors d_65A_Descuento_Tintoreria_ on the 65AR key. The saldos collection is not read.
    ''' </summary>
    Public Function d_65A_R_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65AR").Capturado Then
                    If .Item("65AR").Cap1 <> 0 Then
                        .Item("65AR").Total = .Item("65AR").Cap1
                    Else
                        .Item("65AR").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_R_Descuento_Tintoreria_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputed unconditionally as Cap1 days of SueldoDiario plus Cap2. For example, Cap1 3,
    ''' SueldoDiario 200 and Cap2 0 give 600.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_Retroactivo_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as d_65B_Retroactivo_, on the 65BR key.
    ''' </summary>
    Public Function d_65B_R_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65BR").Total = (.Item("65BR").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65BR").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_R_Retroactivo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total on every call, captured or not.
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

    ''' <summary>
    ''' Copies Cap1 of 65CR into Total on every call.
    ''' </summary>
    Public Function d_65C_R_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65CR").Total = .Item("65CR").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_R_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns only when captured. An uncaptured 65FR keeps its previous Total.
    ''' </summary>
    Public Function d_65F_R_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65FR").Capturado Then
                    .Item("65FR").Total = .Item("65FR").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_R_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 of 65E into Total on every call, without checking Capturado.
    ''' </summary>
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
    ''' Concept 56 must already be computed. A zero 56 forces 66 to zero whatever was captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' When 56 is non-zero, a captured 66 takes the first non-zero of Cap1, Cap2 and
                ' Cap3.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' All three captured values are zero here, so this assigns zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Uncaptured, the gPARAMS02.PolizaSeguroInfonavit amount is charged only
                        ' in a period flagged IsBimestreInicio. In other periods Total keeps its
                        ' previous value.
                        If mPER.IsBimestreInicio Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as d_66_SEGURO_VIVIENDA_, gated on 56R and writing 66R.
    ''' </summary>
    Public Function d_66_R_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("56R").Total <> 0 Then
                    If .Item("66R").Capturado Then
                        If .Item("66R").Cap1 <> 0 Then
                            .Item("66R").Total = .Item("66R").Cap1
                        ElseIf .Item("66R").Cap2 <> 0 Then
                            .Item("66R").Total = .Item("66R").Cap2
                        ElseIf .Item("66R").Cap3 <> 0 Then
                            .Item("66R").Total = .Item("66R").Cap3
                        Else
                            .Item("66R").Total = .Item("66R").Cap1
                        End If
                    Else
                        If mPER.IsBimestreInicio Then
                            .Item("66R").Total = gPARAMS02.PolizaSeguroInfonavit
                        End If
                    End If
                Else
                    .Item("66R").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_R_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns Cap1 only when captured. Otherwise 68R keeps its previous Total.
    ''' </summary>
    Public Function d_68_R_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68R").Capturado Then
                    .Item("68R").Total = .Item("68R").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_R_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 of 69 into Total on every call, captured or not.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 of 69R into Total on every call.
    ''' </summary>
    Public Function d_69_R_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69R").Total = .Item("69R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_R_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 of 73 into Total on every call, without checking Capturado.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
