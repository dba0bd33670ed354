
' Works out the deduction concepts coded 52 through 56B for one worker and one period by reading
' and writing totals in a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Most methods
' first check Capturado and let a captured amount replace the formula. Several methods read totals
' that other code writes: 53D reads 53, 54 reads 42, 55 reads 51 to 52, and d_52_Imss fills 52A,
' which d_52A then keeps or overwrites. The caller must therefore run them in an order where those
' inputs are already set. Every method catches its own exceptions, shows a message box and leaves
' totals as they stood; none sets a return value, so each returns Nothing.
Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Writes concept 52 as the sum of five parts, each found by multiplying a wage by a dated
    ''' percentage and a day count. It also writes 52A as the sum of the two capped parts. When
    ''' captured, the first nonzero Cap field wins. A worker earning at or below SalarioMinimoDf
    ''' gets 0, and in that case 52A is not touched.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal operacion As String) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mMAN As CLS_COLLECTION_CONCEPTOS
        Dim mRows1() As DataRow
        Dim oRow1 As DataRow
        Dim dblCPT, dblPDT, dblCRPT, dblIVT, dblCVT As Double
        Dim intMaxCV_SM, intMaxCV_GRA As Integer
        Dim UMA As Double
        Dim imss_patronal_1, imss_patronal_2, imss_patronal_2_a, imss_patronal_3, imss_patronal_3_a As Double
        Dim _diasNomina, _diasIncapacidad, _diasAusentismo As Integer

        Dim _diasdeduccionCESANTIA As Integer
        Dim _diasdeduccionCVEJEZ As Integer
        Dim _diasdeduccionCVEJEZ2 As Integer

        Dim _diasdeduccionCVEJEZ3 As Integer
        Dim _diasdeduccionCVEJEZ4 As Integer

        Try
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mMAN = mANUALES

            ' The daily base used in the thresholds and caps is UMA_Diario when concept 52 has
            ' AplicaUma "SI", and SalarioMinimoDf for any other value.
            UMA = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim uma_p3 As Double = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)



            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim dia_Ausentismo_confianza As Integer = 0
            ' Reads monthly accumulations from mANUALES, whereas the counts further down use this
            ' period's totals from mCONCEPTOS.
            _diasAusentismo = mMAN.Item("DAUS").AcumuladoMensual
            _diasAusentismo = _diasAusentismo - (mMAN.Item("DINCAP").AcumuladoMensual + mMAN.Item("DIASM").AcumuladoMensual + mMAN.Item("DIAST").AcumuladoMensual)


            If dia_Ausentismo_confianza >= 7 Then
                _diasAusentismo = _diasAusentismo - 7
            Else
                _diasAusentismo = 0
            End If

            ' Holds DAUS minus the DINCAP, DIASM and DIAST days of this period. For example, DAUS
            ' 5 with DINCAP 2, DIASM 0 and DIAST 1 gives 2. It is not clamped here, so it can be
            ' negative.
            _diasIncapacidad = mCON.Item("DAUS").Total
            _diasIncapacidad = _diasIncapacidad - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            Dim _diasdeduccion = _diasAusentismo + _diasIncapacidad
            _diasdeduccion = IIf(_diasdeduccion < 0, 0, _diasdeduccion)


            ' Base day count for the period, DVIG plus DPEND, before the possible extra day is
            ' added below.
            _diasNomina = mCON.Item("DVIG").Total + mCON.Item("DPEND").Total

            Dim diasadd_p19 As Integer = 0

            ' Adds one day only when every condition holds: the start month has 31 days, Categoria
            ' starts with Q or M, IsMesFin is set, CategoriaFactor is "C", PagoConfianza is on,
            ' and operacion is "N".
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                diasadd_p19 = 1
            End If

            mCONCEPTO = mCONCEPTOS.Item("52")

            '  CESANTIA EDAD Y AVANZADA - PRIMA VEJEZ
            _diasNomina = _diasNomina + diasadd_p19
            ' The first three counts take the nomina days minus DINCAP, DIASM and DIAST. The last
            ' two also subtract _diasIncapacidad. For example, with 15 days, DINCAP 2, DIAST 1 and
            ' _diasIncapacidad 2, the first three are 12 and the last two are 10.
            _diasdeduccionCVEJEZ = _diasNomina - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)
            _diasdeduccionCVEJEZ2 = _diasNomina - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)
            _diasdeduccionCVEJEZ3 = _diasNomina - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)
            _diasdeduccionCVEJEZ4 = _diasNomina - _diasIncapacidad - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)
            _diasdeduccionCESANTIA = _diasNomina - _diasIncapacidad - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            ' Each count is floored at zero so that a part can never turn negative through its day
            ' factor.
            _diasdeduccionCVEJEZ = IIf(_diasdeduccionCVEJEZ < 0, 0, _diasdeduccionCVEJEZ)

            _diasdeduccionCVEJEZ2 = IIf(_diasdeduccionCVEJEZ2 < 0, 0, _diasdeduccionCVEJEZ2)
            _diasdeduccionCVEJEZ3 = IIf(_diasdeduccionCVEJEZ3 < 0, 0, _diasdeduccionCVEJEZ3)
            _diasdeduccionCVEJEZ4 = IIf(_diasdeduccionCVEJEZ4 < 0, 0, _diasdeduccionCVEJEZ4)
            _diasdeduccionCESANTIA = IIf(_diasdeduccionCESANTIA < 0, 0, _diasdeduccionCESANTIA)

            ' A captured entry takes Cap1, then Cap2, then Cap3, using the first nonzero one, or 0
            ' if all are zero. For example, Cap1 0 and Cap2 150 gives 150.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    ' Only the Cap1 branch also adds the amount to the DNOM total. Cap2 and Cap3
                    ' leave DNOM unchanged.
                    mCONCEPTOS.Item("DNOM").Total += mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' SI EL TRABAJADOR GANA MENOS DEL SALARIO MINIMO
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCON.Item("52").Total = 0
                Else

                    '   PRIMA VACACIONAL
                    Dim _prima_vacacional As Double = (mCON.Item("DVAC").Total * mCON.Item("21").Total + mCON.Item("30").Total) / 365

                    Dim sdvc As Double = (mCON.Item("10").Total + mCON.Item("19").Total + mCON.Item("18").Total + mCON.Item("17").Total + mCON.Item("45").Total) / _diasNomina

                    Dim sdi As Double = mTRAB.SueldoIntegrado

                    ' The newest rate row dated up to the period's final date is used. If no
                    ' row matches, every rate and cap stays 0, so all
                    ' parts come out 0.
                    mRows1 = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRows1.Length > 0 Then
                        oRow1 = mRows1(0)
                        ' IIf evaluates both branches, and a DBNull column falls back to 0, so
                        ' that single rate or cap becomes 0 and not an error.
                        dblCPT = IIf(Not IsDBNull(oRow1("cpt")), oRow1("cpt"), 0)
                        dblPDT = IIf(Not IsDBNull(oRow1("pdt")), oRow1("pdt"), 0)
                        dblCRPT = IIf(Not IsDBNull(oRow1("crpt")), oRow1("crpt"), 0)
                        dblIVT = IIf(Not IsDBNull(oRow1("ivt")), oRow1("ivt"), 0)
                        dblCVT = IIf(Not IsDBNull(oRow1("cvt")), oRow1("cvt"), 0)
                        intMaxCV_SM = IIf(Not IsDBNull(oRow1("cvst")), oRow1("cvst"), 0)
                        intMaxCV_GRA = IIf(Not IsDBNull(oRow1("ivst")), oRow1("ivst"), 0)

                    End If

                    ' Only the wage above three times UMA is charged. For example, sdi 500, UMA
                    ' 100, rate 1.1 and 15 days give (500 - 300) * 0.011 * 15 = 33. Below the
                    ' threshold the result is negative and is set to 0.
                    imss_patronal_1 = (sdi - (UMA * 3)) * ((dblCPT / 100)) * _diasdeduccionCVEJEZ
                    If imss_patronal_1 < 0 Then imss_patronal_1 = 0

                    ' These two parts have no threshold or cap: the full SueldoIntegrado times the
                    ' rate times the day count.
                    imss_patronal_2 = (sdi * ((dblPDT / 100)) * _diasdeduccionCVEJEZ2)
                    imss_patronal_3 = (sdi * ((dblCRPT / 100)) * _diasdeduccionCVEJEZ3)

                    ' The wage is capped at UMA times the ivst multiple. For example, UMA 100 and
                    ' a multiple of 25 cap it at 2500, so an integrated wage of 3000 is charged on
                    ' 2500.
                    If mTRAB.SueldoIntegrado >= UMA * intMaxCV_GRA Then
                        imss_patronal_2_a = UMA * intMaxCV_GRA * (dblIVT / 100) * _diasdeduccionCVEJEZ4
                    Else
                        imss_patronal_2_a = mTRAB.SueldoIntegrado * (dblIVT / 100) * _diasdeduccionCVEJEZ4
                    End If

                    ' Same capping as above, but it uses the cvst multiple, the cvt rate and the
                    ' _diasdeduccionCESANTIA day count.
                    If mTRAB.SueldoIntegrado >= UMA * intMaxCV_SM Then
                        imss_patronal_3_a = UMA * intMaxCV_SM * (dblCVT / 100) * _diasdeduccionCESANTIA
                    Else
                        imss_patronal_3_a = mTRAB.SueldoIntegrado * (dblCVT / 100) * _diasdeduccionCESANTIA
                    End If

                    If imss_patronal_1 < 0 Then imss_patronal_1 = 0

                    ' Concept 52 carries all five parts, and 52A repeats just the two capped ones,
                    ' so 52A is always part of 52 and not added on top of it.
                    mCON.Item("52").Total = imss_patronal_1 + imss_patronal_2 + imss_patronal_3 + imss_patronal_2_a + imss_patronal_3_a

                    mCON.Item("52A").Total = imss_patronal_2_a + imss_patronal_3_a

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps whatever 52A total d_52_Imss left, unless 52A is captured, in which case Cap1 replaces
    ''' it. In both cases Exento and Gravado are reset to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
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
    ''' Concept 52D has no formula: only a captured Cap1 sets its total, and Exento and Gravado are
    ''' always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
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
    ''' Ties 53 and 45 together. A captured Cap1 is written to both, and otherwise 53 copies the
    ''' current 45 total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS _
                                               As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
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
    ''' Only a captured Cap1 sets 53A; otherwise its earlier total stays. Exento and Gravado are
    ''' zeroed either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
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
    ''' Only a captured Cap1 sets 53B; an uncaptured 53B keeps its existing total.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS _
                                               As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 53C; an uncaptured 53C keeps its existing total.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS _
                                               As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reads the 53 total, so it must run after d_53_VALES_DESPENSA_.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS _
                                                As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        Else
                            ' Inside the nested With blocks, .IsMesFin refers to mPERIODO, the
                            ' innermost one. When the conditions fail and 53D is not captured, its
                            ' total is left unchanged. For example, a 53 total of 1000 gives 1000
                            ' * 0.001 = 1.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And .IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or
                                                                mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                                mCONCEPTOS.Item("53D").Total = (mCONCEPTOS.Item("53").Total) * 0.001
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ' /////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO _
                                                        As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        ' A TipoNomina of 6 overrides the copy from 42 and zeroes both 54 and 54A.
                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 54D; otherwise its existing total stays.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR _
                                  As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unless captured, the pension amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It is
    ''' given the PERC total, the combined 51, 51B and 51C as taxes, 51A, 52, six zeros and NOGR, so
    ''' all of those concepts must be final before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO _
                                                        As CLS_PERIODO, ByVal mCONCEPTOS _
                                                        As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim Total_Impuestos As Double = mCONCEPTOS.Item("51").Total + _
                            mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' Loads the worker's kardex before the calculation call.
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, _
                            mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, Total_Impuestos, _
                            mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out concept 56 from the worker's credit type, ValorCredito and a day count held in
    ''' dblSDI. A captured entry takes the first nonzero Cap field. A Tipo_mov_infonavit of 1 gives
    ''' 0. A TipoCredito outside 1 to 4 leaves the total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPER As CLS_PERIODO
        Dim mTRAB As CLS_TRABAJADORc
        Dim dblSDI, dblDiasPago, dblVSM As Double
        Dim mRows() As DataRow
        Dim dblValor As Double = 0

        Try
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            ' Pay days are fixed at 30 for CategoriaFactor "C" and equal the days of the start
            ' month for everyone else. They are used only by credit type 2.
            dblDiasPago = IIf(mTRAB.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month))
            Dim diasadd_p19 As Integer = 0

            ' The extra day follows the same test as in d_52_Imss except that there is no
            ' operacion check here.
            If Date.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                diasadd_p19 = 1
            End If


            mCONCEPTO = mCONCEPTOS.Item("56")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' DESPUES DE LA OPERACION, LOS TRABAJADORES CON TIPO DE MOVIMIENTO DE INFONAVIT
                ' DIFERENTE AL DESCUENTO, SI EXISTE, NO DEBE DE APLICAR DESCUENTO DE INFONAVIT
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            Dim ausentismos As Integer

                            Dim drows() As DataRow
                            Dim miFiltro As String

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day per matching row. Those rows are the absences of types F, O, P,
                            ' R and S in gdtFALTAS and the incapacities of types I, M and T in
                            ' gdtINCAPACIDADES, dated from FechaIniciaCredito to FechaFinal. For
                            ' example, 30 days with 2 and 1 matching rows gives 27.
                            dblSDI = mTRABAJADOR.DiasCalculoInfonavit
                            miFiltro = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            drows = gdtFALTAS.Select(miFiltro)
                            ausentismos = drows.Length

                            miFiltro = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                                        & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            drows = gdtINCAPACIDADES.Select(miFiltro)
                            ausentismos += drows.Length

                            dblSDI -= ausentismos
                            ' A count at or below zero becomes 0, so the total computed below
                            ' comes out 0 and not negative.
                            If dblSDI <= 0 Then dblSDI = 0 ' verificando que no venga negativos los dias de credito
                        Else

                            ' Non-proportional mode adds the DNOM, DVAC, DIASC, DPEND and SEPD day
                            ' totals, plus the possible extra day.
                            dblSDI = (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total) + mCONCEPTOS.Item("SEPD").Total
                            dblSDI += diasadd_p19
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim dblSueldoDiario, dblSueldoDiarioIntegrado As Double

                            ' SI EL CREDITO ES PORCENTUAL
                            If (mTRAB.FechaOtorgamiento <= CDate("30/1/1998")) Then   ' --------SET LA Fecha del Gran Metodo que se hizo Regla
                                dblVSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                dblSueldoDiarioIntegrado = mTRAB.SueldoIntegrado / dblVSM


                                ' BUSCANDO EN LA TABLA DE INFONAVIT EL SUELDO DIARIO ANTERIOR, CON RESPECTO
                                ' AL SDI DEL TRABAJADOR

                                mRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblSueldoDiarioIntegrado & " AND " & "Rango_superior >= " & dblSueldoDiarioIntegrado)
                                If mRows.Length > 0 Then

                                    ' ValorCredito 20, 25 or 30 picks the matching table column,
                                    ' and any other value is used as the percentage itself. If no
                                    ' table row matches, dblValor stays 0 and the total becomes 0.
                                    If mTRAB.ValorCredito = 20 Then
                                        dblValor = mRows(0).Item("20%")
                                    ElseIf mTRAB.ValorCredito = 25 Then
                                        dblValor = mRows(0).Item("25%")
                                    ElseIf mTRAB.ValorCredito = 30 Then
                                        dblValor = mRows(0).Item("30%")
                                    Else
                                        dblValor = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                dblValor = mTRABAJADOR.ValorCredito
                            End If
                            ' Integrated wage times days times the percentage. For example, 25% on
                            ' a wage of 400 for 15 days gives 25 * 6000 / 100 = 1500.
                            mCONCEPTO.Total = dblValor * (mTRABAJADOR.SueldoIntegrado * dblSDI) / 100
                            dblSueldoDiario = mTRABAJADOR.SueldoIntegrado
                            dblVSM = dblValor / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' SI EL CREDITO ES UN SALARIO MINIMO FACTOR PATRONAL
                            mCONCEPTO.Total = (((mTRABAJADOR.ValorCredito / dblDiasPago) * dblSDI))
                            dblVSM = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' SI EL CREDITO ES UN SALARIO MINIMO DE UN INFONAVITERO
                            If gPARAMS02.FactorSubcidio > 0 Then
                                ' A positive FactorSubcidio replaces the UMA or minimum wage as
                                ' the daily base. The amount covers two months spread over
                                ' Dias_Bim and is charged for dblSDI days.
                                mCONCEPTO.Total = (gPARAMS02.FactorSubcidio * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim) * dblSDI
                                dblVSM = gPARAMS02.FactorSubcidio * mTRABAJADOR.ValorCredito / 30
                            Else
                                dblVSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' For example, base 100, ValorCredito 2, Dias_Bim 60 and 15 days
                                ' give 100 * 2 * 2 / 60 * 15 = 100.
                                mCONCEPTO.Total = dblVSM * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * dblSDI
                                dblVSM = (dblVSM * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 56B; otherwise its existing total stays.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado: the first nonzero of Cap1, Cap2 or Cap3 becomes the total, and
    ''' when all three are zero the earlier 56A total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
