' Computes a run of payroll perceptions for one worker, and each public function handles one
' concept code by reading and writing entries of the shared concept collection. Most follow the
' same shape: a captured amount (Capturado with Cap1, Cap2 or Cap3) overrides the automatic rule,
' then Total, Exento and Gravado are set and the amount is added into a running total such as PGR1
' or PSGR with +=. Several functions write into other concepts (40B, 53E, 13) or zero them (44,
' 44A, 28), so the caller's order of calls matters, and each function should run once per
' calculation. Errors are caught, shown in a message box and swallowed. No function assigns a
' return value, so results travel only through the collections.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured amount wins, with Cap2 taking precedence over Cap1 when Cap2 is nonzero. When the
    ''' concept is not captured, Total keeps whatever value it already held on entry. With Exento
    ''' fixed at zero, Gravado always equals Total.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = CDbl(.Item("41A").Cap2)
                    Else
                        .Item("41A").Total = CDbl(.Item("41A").Cap1)
                    End If
                End If
                ' This month-end bonus applies to company 012 only, on top of a captured or prior
                ' Total. Mid is 1-based, so characters 5 to 7 of the trimmed puesto key are
                ' compared; for example, a key "ABCD610X" yields "610" and adds 150. The three
                ' code groups do not overlap, so at most one bonus applies. A key shorter than
                ' five characters yields an empty string and gets no bonus.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is assigned rather than added to, so repeated runs do not compound it. PGR1
                ' is added to, so it would count 41A twice if this function ran twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount. Otherwise, company 005 with branch 005 takes the captured
    ''' Cap1 of 40B, not its Total, so the 40B Total written by p_41C_PREMIO_ASISTENCIA_CC_ has no
    ''' effect here. Any other worker keeps the Total already present.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = CDbl(.Item("41B").Cap1)
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = CDbl(.Item("40B").Cap1)
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' A captured Cap1 is a count of days paid at SueldoDiario; for example, Cap1 = 2 with
    ''' SueldoDiario 300 gives 600. In either branch, the resulting 41C is mirrored into 40B,
    ''' overwriting its Total, Exento and Gravado. Workers who match neither branch leave both
    ''' concepts untouched except for the PGR1 sum.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = CDbl(.Item("41C").Cap1) * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And _
                (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") Then
                    ' The automatic award is one day's salary for departments 304 or 1022. It is
                    ' cancelled when DAUS differs from DIASO or when DIASR is nonzero; for
                    ' example, DAUS 1 with DIASO 0 gives zero.
                    If mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022" Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        If CDbl(.Item("DAUS").Total) - CDbl(.Item("DIASO").Total) <> 0 Or _
                            CDbl(.Item("DIASR").Total) <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-or-keep pattern as p_41E_PRODUCTIVIDAD_VENTAS_ and
    ''' p_43_ValesGasolina_. Cap1 replaces Total only when the concept is captured, and the amount,
    ''' fully taxable, is added to PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = CDbl(.Item("41D").Cap1)
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical to p_41D_PREMIO_PRODUCTIVIDAD_ except for the concept code; a second call would
    ''' add 41E to PGR1 again.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = CDbl(.Item("41E").Cap1)
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42, its exempt part EX42 and the taxable remainder added to PSGR.
    ''' MOD_CALCULO "F" drops vacation days from the caps and wipes concept 42 unless it is marked
    ''' IsFiniquito. Two caps apply. mBase limits Total in proportion to the days covered. mBased
    ''' limits Exento to what remains of a monthly allowance after the EX42 already accumulated this
    ''' month.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Dim mFondoAhorro2 As Double
        Dim mDVAC As Double
        Dim mBase As Double
        Dim mBased As Double
        Dim mExentoUMA As Double
        Dim mBaseUMA As Double
        Dim pfap As Double
        Dim ValorCalculo As Double
        Dim ValorCalculo2 As Double = 0
        Dim mDiasAusencia As Double = 0

        Try
            With mCONCEPTOS
                ' AplicaUma is compared with the text "SI", while Exento_UMA is used as a Boolean.
                ' Each independently picks gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, so
                ' the total cap and the exempt cap may rest on different daily bases.
                mBaseUMA = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                mExentoUMA = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                mDVAC = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then
                    mDVAC = 0
                End If

                'MODIFICACION DE FONDO DE AHORRO PARA CALCULO DE FINiQUitoS
                ' Calculando los Topes de Fondo de Ahorro   
                ' Tope del Fondo de Ahorro--->   
                mBase = (mBaseUMA * 30 * 10 * 0.13)
                ' 30 * 10 * 0.13 equals 39 daily bases, a monthly figure that is then prorated at
                ' 1.3 bases per day over the DNOM, vacation, SEPD, DPEND and DIASO days. Example:
                ' a base of 100 and 15 days gives 3900 / 30 * 15 = 1950.
                mBase = (mBase / 30) * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                '--->   En caso de que el trabajador tenga vales exentos, deben restarse del Tope del fondo de ahorro
                ' Determinando el Tope Total del Fondo de Ahorro
                mBased = (mExentoUMA * 30 * 10 * 0.13)
                ' The exempt cap is the same 39-base monthly figure with no proration, less the
                ' exempt amount already accumulated this month. For example, 3900 - 3000 leaves
                ' 900, and an accumulation above 3900 floors the cap at 0.
                mBased = mBased - CDbl(mANUALES.Item("EX42").AcumuladoMensual)
                If mBased <= 0 Then mBased = 0

                ' Calculando los dias del Fondo de Ahorro 
                Dim mContDias As Integer
                mContDias = CInt(mPERIODO.Dias)
                'MODIFICACION FINIQUITO  25/01/2006 
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = CDbl(mCONCEPTOS.Item("42").Cap1)
                        mFondoAhorro2 = mCONCEPTOS.Item("42").Total
                    Else
                        mFondoAhorro2 = 0
                        mCONCEPTOS.Item("42").Total = mFondoAhorro2
                    End If
                    ' In finiquito mode, a concept not flagged IsFiniquito is wiped, including its
                    ' Cap fields and the Capturado flag, so the capture is discarded from the
                    ' concept object itself and not only from this result.
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        mFondoAhorro2 = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Cap2 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Cap3 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Total = mFondoAhorro2
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = mFondoAhorro2
                Else
                    ' The parameter lists are comma-delimited, and wrapping the key in commas
                    ' keeps "30" from matching "304". This also means a list needs leading and
                    ' trailing commas for its first and last keys to match. Exit Function leaves
                    ' concept 42, EX42 and PSGR exactly as they were.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    ValorCalculo = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                    ValorCalculo2 = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    mDiasAusencia = .Item("DAUS").Total - .Item("DIASO").Total
                    ' The effective days are DVIG plus vacation, DIASC, DPEND and SEPD days, minus
                    ' net absences (DAUS minus DIASO), floored at zero.
                    ValorCalculo = .Item("DVIG").Total + ValorCalculo2 - mDiasAusencia
                    If ValorCalculo <= 0 Then ValorCalculo = 0
                    ' pfap is a rate chosen by the first letter of the worker type. Example:
                    ' SueldoDiario 400, 15 days and a rate of 0.13 give 780, and Cap1 records the
                    ' 15 days used.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        pfap = gPARAMS02.FondoAhorroSp
                    Else
                        pfap = gPARAMS02.FondoAhorroCp
                    End If
                    mFondoAhorro2 = mTRABAJADOR.SueldoDiario * ValorCalculo * pfap

                    .Item("42").Cap1 = ValorCalculo
                    .Item("42").Total = mFondoAhorro2
                    'MODIFICACION FINIQUITO  25/01/2006
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        mFondoAhorro2 = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Cap2 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Cap3 = mFondoAhorro2
                        mCONCEPTOS.Item("42").Total = mFondoAhorro2
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    'Asignando los Topes al Fondo de Ahorro
                    If mFondoAhorro2 > mBase Then mFondoAhorro2 = mBase
                    ' Continuing the earlier figures, 780 stays under an mBase of 1950. With
                    ' mBased at 900 the whole 780 is exempt, while an mBased of 500 would leave
                    ' 280 taxable.
                    If mFondoAhorro2 > mBased Then
                        .Item("42").Exento = mBased
                    Else
                        .Item("42").Exento = mFondoAhorro2
                    End If

                End If

                ' This stores the capped amount over the uncapped Total set earlier. In the
                ' captured path and after a finiquito wipe, it rewrites the same value.
                .Item("42").Total = mFondoAhorro2
                .Item("EX42").Total = .Item("42").Exento
                ' PSGR gets only the taxable part (Total minus the exempt amount) through +=, so
                ' this formula must run once per calculation. The TipoNomina 6 block below runs
                ' after this and takes the amount back out of PSGR.
                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                ' Payroll type 6 reverses the PSGR addition and zeroes every amount of concepts 42
                ' and EX42. For that type, the lasting effects are only the changes to the Cap
                ' fields and to Capturado.
                If mPERIODO.TipoNomina = 6 Then

                    .Item("PSGR").Total -= (.Item("42").Total - .Item("EX42").Total)
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0

                End If

                'MODIFICACION PARA QUE SE VALIDE EL CONCEPTO EN DATOS EXTRAORDINARIO
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    ' This applies to company 001 only. Single quotes in the worker key are
                    ' doubled to fit the DataTable Select filter syntax. Only the first matching
                    ' row is read, and a DBNull COMP_EJECUTIVA counts as False.
                    Dim drDatosExtras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim b As Boolean = False

                    If drDatosExtras.Length > 0 Then
                        b = CBool(IIf(Not IsDBNull(drDatosExtras(0)("COMP_EJECUTIVA")), drDatosExtras(0)("COMP_EJECUTIVA"), False))
                    End If

                    'Si el trabajador lleva la compensacion ejecutiva
                    'y se le paga FONDO DE AHORRO
                    'se le deducira a ese importe si venia para COMPENSACION EJECUTIVA
                    If b = True AndAlso .Item("13").Total > 0 Then
                        .Item("13").Total -= .Item("42").Total
                        .Item("13").Exento = 0
                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                    End If
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    '<summary>
    '/*******************************************************************************************************

    '                              DEVUELVE LOS INTERESES CAPTURADOS POR EL TRABAJADOR

    'De acuerdo al articulo 3o de la ley del impuesto sobre la renta, fraccion XXIII,
    'son los prestamos personales sin pago de intereses o con interse inferiores
    'a los que este pais tiene obligacion de pagar, si que la tasa de interes
    'sean mayor al 20% anual.

    '********************************************************************************************************
    '</summary>
    '<returns></returns>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The first nonzero of Cap1, Cap2 and Cap3 becomes Total, and all zeros give 0; an
        ' uncaptured concept keeps its Total. Exento and Gravado are both zeroed, and nothing is
        ' added to PGR1 or PSGR, so this amount stays out of the running totals built here.
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0


            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes only three arguments, unlike most formulas here. It writes concept 43, the same entry
    ''' p_43_LiquidacionFondoAhorroTrabajador sets, so whichever runs later decides 43's Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = CDbl(.Item("43").Cap1)
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function


    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Captured values follow the Cap1, Cap2, Cap3 precedence. Otherwise, the balance stored
        ' under key 54 in mSALDOS becomes Total when that entry exists; when it does not, Total
        ' keeps its prior value. The amount is neither exempt nor taxable and feeds
        ' p_44Z_LIQFAEMPTRAB_, which later zeroes it.
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = CDbl(mSALDOS.Item("54").Saldo)
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, drawing on the 54A balance
        ' instead.
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = CDbl(mSALDOS.Item("54A").Saldo)
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Shares concept 43 with p_43_ValesGasolina_ but sets only Total, leaving Exento,
            ' Gravado and PGR1 untouched.
            With mCONCEPTOS.Item("43")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, 43 becomes the annual accumulation of 54 minus half of
                    ' 71's Total; for example, 10000 - 800 / 2 = 9600. The result is kept even
                    ' when negative, which happens if 71 exceeds twice the accumulation.
                    .Total = CDbl(mCONCEPTOS.Item("54").AcumuladoAnual) - (CDbl(mCONCEPTOS.Item("71").Total) / 2)
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = CDbl(.Cap1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = CDbl(.Cap2)
                    ElseIf .Cap3 <> 0 Then
                        .Total = CDbl(.Cap3)
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uses the same fallback as p_43_LiquidacionFondoAhorroTrabajador, so 43 and
                    ' 43A receive the same value unless one of them is captured.
                    .Total = CDbl(mCONCEPTOS.Item("54").AcumuladoAnual) - (CDbl(mCONCEPTOS.Item("71").Total) / 2)
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Consolidates 44, 44A and 28 into 44Z. It must run after the formulas that set those
        ' three, because it zeroes them afterwards whether or not 44Z was captured. A second
        ' uncaptured run would therefore yield 0.
        Try
            With mCONCEPTOS
                ' Unlike the other captured handlers, all-zero captures leave the prior 44Z Total
                ' in place rather than forcing 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap1)
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap2)
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap3)
                    End If
                Else
                    ' Example: 44 at 5000, 44A at 5000 and 28 at 300 give 10300.
                    .Item("44Z").Total = CDbl(.Item("44").Total) + CDbl(.Item("44A").Total) + CDbl(.Item("28").Total)
                End If
                ' Zeroing the sources keeps the same amounts from appearing both in them and in
                ' 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

End Class
