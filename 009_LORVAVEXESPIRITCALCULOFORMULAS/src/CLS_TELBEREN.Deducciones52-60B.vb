' These functions work out one payroll period's deductions for one worker by writing the Total of
' entries in the concept collection, keyed by codes such as "52", "56" or "60B". Each one first
' honours captured input (the Capturado flag and/or Cap1, Cap2, Cap3 in that order of precedence).
' Otherwise it derives the amount from the worker, the period, other concept totals and shared
' globals (gPARAMS02, dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT). Several
' read totals that must already be filled, such as "45", "42", "51", "PERC", "NOGR" and the day
' counters, and d_55 reads "52", so d_52_Imss has to run before it. Every function catches any
' exception, shows it in a message box prefixed with its own name, and sets no return value, so
' results travel only through the mutated concepts.
Imports MinetraCore
Imports System.Data.OleDb
Imports System.Windows.Forms
Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO
    ''' <summary>
    ''' A captured "52" takes its first nonzero capture, and a Cap1 capture is also added to the
    ''' DVIG total, which shifts the day counts seen by later functions. An uncaptured worker whose
    ''' SueldoIntegrado is below 1.0452 times the minimum wage gets zero. Everyone else gets the sum
    ''' of five rate-based terms, with rates taken from the dated dbPORCIMSS row.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

#Region "Examen Medico"
            Dim dias_vig, dias_aus, dias_sep As Integer
            Dim mCnta_mens, mCnta_mens_acum As Double
            Dim mCnta_Bim, mCnta_bim_acum As Double
            Dim cuota_social, cuota_vitan, impor_vit As Double
            Dim mExam_Med_Imss As CLS_CONCEPTO
            Dim sm, smz As Double

            With mPERIODO
                ' sm, the global minimum wage, is the base for the exemption threshold, the
                ' three-times-sm excess base and both wage caps below.
                sm = gPARAMS02.SalarioMinimoDf
                smz = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            End With

            ' dias_vig is read before the capture branch can add Cap1 to DVIG, so it holds the
            ' count as it was on entry.
            dias_vig = mCONCEPTOS.Item("DVIG").Total
            mExam_Med_Imss = mCONCEPTOS.Item("52")
#End Region

            With mCONCEPTOS
                If mExam_Med_Imss.Capturado Then

                    ' Only the first nonzero capture is used, and only Cap1 also feeds DVIG. When
                    ' all three captures are zero the concept is forced to zero.
                    If mExam_Med_Imss.Cap1 <> 0 Then
                        mExam_Med_Imss.Total = mExam_Med_Imss.Cap1
                        .Item("DVIG").Total += mExam_Med_Imss.Cap1
                    ElseIf mExam_Med_Imss.Cap2 <> 0 Then
                        mExam_Med_Imss.Total = mExam_Med_Imss.Cap2
                    ElseIf mExam_Med_Imss.Cap3 <> 0 Then
                        mExam_Med_Imss.Total = mExam_Med_Imss.Cap3
                    Else
                        mExam_Med_Imss.Total = 0
                    End If
                ElseIf mTRABAJADOR.SueldoIntegrado < (sm * 1.0452) Then
                    .Item("52").Total = 0
                Else

                    mCnta_mens = (((mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total) + (mCONCEPTOS.Item("30").Total)) / 365)

                    mCnta_Bim = (((.Item("10").Total) + (.Item("19").Total) + (.Item("18").Total) + (.Item("17").Total) + .Item("45").Total)) / mTRABAJADOR.DiasTrabajados

                    Dim mjSueldo_Int As Double
                    Dim PORC__ As DataRow()
                    Dim With_ As DataRow

                    mjSueldo_Int = mTRABAJADOR.SueldoIntegrado

                    With mCONCEPTOS
                        Dim _dias_pen As Integer
                        Dim _cpt As Double
                        Dim _pdt As Double
                        Dim _crpt As Double
                        Dim _ivt As Double
                        Dim _cvt As Double
                        Dim _cvst As Integer
                        Dim _ivst As Integer

                        ' Picks the most recent rate row whose FECHA is not later than the
                        ' period's end. If the table has no such
                        ' row, every rate and wage cap stays zero, so the calculated
                        ' contribution is zero.
                        PORC__ = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                        If PORC__.Length > 0 Then
                            With_ = PORC__(0)

                            ' Null columns become 0. _cvst and _ivst are Integers, so the implicit
                            ' conversion rounds a fractional stored multiplier.
                            _cpt = IIf(Not IsDBNull(With_("cpt")), With_("cpt"), 0)
                            _pdt = IIf(Not IsDBNull(With_("pdt")), With_("pdt"), 0)
                            _crpt = IIf(Not IsDBNull(With_("crpt")), With_("crpt"), 0)
                            _ivt = IIf(Not IsDBNull(With_("ivt")), With_("ivt"), 0)
                            _cvt = IIf(Not IsDBNull(With_("cvt")), With_("cvt"), 0)
                            _cvst = IIf(Not IsDBNull(With_("cvst")), With_("cvst"), 0)
                            _ivst = IIf(Not IsDBNull(With_("ivst")), With_("ivst"), 0)

                        End If


                        ' The day base is dias_vig plus DPEND, DVAC and DPXP. Absent days (DAUS)
                        ' are added only to the first three terms; the two capped terms use
                        ' _dias_pen alone.
                        _dias_pen = dias_vig + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total
                        dias_aus = .Item("DAUS").Total
                        dias_sep = .Item("DINCAP").Total

                        ' This term charges only the part of the wage above three minimum wages.
                        ' Example: sm = 100, wage 450, cpt 0.4, 15 days gives (450 - 300) * 0.004
                        ' * 15 = 9. Below 300 the result turns negative and is clamped to zero.
                        mCnta_mens_acum = ((mjSueldo_Int - (sm * 3)) * (_cpt / 100) * (_dias_pen + dias_aus))

                        If mCnta_mens_acum < 0 Then mCnta_mens_acum = 0

                        ' This term and cuota_social apply their rate to the whole wage. Example:
                        ' wage 450, rate 0.25, 15 days gives 450 * 0.0025 * 15 = 16.875.
                        mCnta_bim_acum = ((mjSueldo_Int) * (_pdt / 100) * (_dias_pen + dias_aus))

                        cuota_social = ((mjSueldo_Int) * (_crpt / 100) * (_dias_pen + dias_aus))

                        ' The wage is capped at _ivst minimum wages. Example: sm = 100, _ivst =
                        ' 25, wage 3000 is at least 2500, so the base is 2500. With ivt 0.625 and
                        ' 15 days the term is 2500 * 0.00625 * 15 = 234.375.
                        If (mTRABAJADOR.SueldoIntegrado >= (_ivst * sm)) Then
                            impor_vit = (((sm * _ivst) * (_ivt / 100) * _dias_pen))
                        Else
                            impor_vit = ((mTRABAJADOR.SueldoIntegrado * (_ivt / 100) * _dias_pen))
                        End If

                        ' This is the same cap rule as above, using the _cvst multiplier and the
                        ' _cvt rate.
                        If (mTRABAJADOR.SueldoIntegrado >= (_cvst * sm)) Then
                            cuota_vitan = (((sm * _cvst) * (_cvt / 100) * _dias_pen))
                        Else
                            cuota_vitan = ((mTRABAJADOR.SueldoIntegrado * (_cvt / 100) * _dias_pen))
                        End If

                        If (mCnta_mens_acum) < 0 Then mCnta_mens_acum = 0
                        ' "52A" is zeroed only on this calculated path. Captured or exempt workers
                        ' leave it untouched.
                        .Item("52").Total = (mCnta_mens_acum + mCnta_bim_acum + cuota_social + impor_vit + cuota_vitan)
                        .Item("52A").Total = 0


                    End With

                End If
            End With

        Catch ex As Exception
            ' An exception leaves every total already written in place, so a failure part way
            ' through can leave "52" or DVIG partly updated.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 sets both "53" and "45", so later readers of "45" see the captured
    ''' amount. A captured zero Cap1 leaves both totals as they were. Uncaptured, "53" mirrors "45".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same pattern as d_53. A captured nonzero Cap1 is copied to "54" and "54A",
    ''' and uncaptured both mirror "42". A captured zero leaves them unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is taken even if it is zero.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The worker's LoadKardexBasico runs before the shared calculation.
                            ' The calculation receives the current PERC, "51", "51A", "52" and
                            ' NOGR totals plus six literal zeros, so those totals must already be
                            ' final.
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                                    mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                    (mPERIODO.TipoNomina), mPERIODO.Clave,
                                                    mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total,
                                                    (mCONCEPTOS.Item("52").Total),
                                                    0, 0, 0,
                                                    0, 0, 0,
                                                    mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captures win in Cap1, Cap2, Cap3 order. A BAJA_ENTRE_CORTES movement type zeroes the
    ''' concept. Otherwise the four listed credit types compute a day count and then an amount for
    ''' their type. Any other credit type leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


#Region "INFONAVIT"

            Dim fecha_final_per As Double
            Dim mVsmg As Double
            Dim mSalINT, mSMG, mSDI_VSM_Tot As Double
            Dim datos_() As DataRow
            Dim dias_pen As Double
            Dim dias_aus As Integer
            Dim Credito_Cof_Real, Credito_Cof_Total As Double
            Dim mPorcentaje_Des As Double

            ' The percentage starts at zero, so a pre-cutoff credit with no matching table row
            ' ends with a zero total.
            mPorcentaje_Des = 0
            With mPERIODO
                fecha_final_per = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
            End With
#End Region

            With mCONCEPTOS

                Dim mC_Info As CLS_CONCEPTO
                mC_Info = .Item("56")
                With mTRABAJADOR
                    If mC_Info.Capturado Then

                        If mC_Info.Cap1 <> 0 Then
                            mC_Info.Total = mC_Info.Cap1
                        ElseIf mC_Info.Cap2 <> 0 Then
                            mC_Info.Total = mC_Info.Cap2
                        ElseIf mC_Info.Cap3 <> 0 Then
                            mC_Info.Total = mC_Info.Cap3
                        Else
                            mC_Info.Total = 0
                        End If
                    ElseIf mTRABAJADOR.Tipo_mov_infonavit <> ATRIBUTO_TRABAJADOR_INFONAVIT.BAJA_ENTRE_CORTES Then

                        If (mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.PORCENTAJE_DE_SBC Or mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_PESOS Or mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_VSMG Or mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.VSMGDF) Then

                            If mTRABAJADOR.InfonavitProporcional Then
                                Dim _SQL_ As String

                                ' Proportional credits start from DiasCalculoInfonavit and
                                ' subtract one day per matching absence row and one per matching
                                ' incapacity row, each dated from FechaIniciaCredito through the
                                ' period end. Example: 30 days, 2 absences and 1 incapacity give
                                ' 27.
                                dias_pen = mTRABAJADOR.DiasCalculoInfonavit

                                _SQL_ = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"


                                ' Only the row count is used. Each matching row counts as one day.
                                datos_ = gdtFALTAS.Select(_SQL_)

                                dias_aus = datos_.Length

                                _SQL_ = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                datos_ = gdtINCAPACIDADES.Select(_SQL_)

                                dias_aus = dias_aus + datos_.Length

                                dias_pen = (dias_pen - dias_aus)

                                ' The proportional count is clamped at zero so absences cannot
                                ' produce a negative deduction.
                                If (dias_pen) <= 0 Then dias_pen = 0


                            Else
                                ' The non-proportional count is DVIG + DVAC + DPEND + SEPD minus
                                ' DAUS. It is not clamped, so more absences than days yields a
                                ' negative amount.
                                dias_pen = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total)

                                dias_pen = (dias_pen - mCONCEPTOS.Item("DAUS").Total)
                            End If

                            fecha_final_per = mTRABAJADOR.DiasTopeInfonavit

                            If mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.PORCENTAJE_DE_SBC Or mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.VSMGDF Then


                                ' Credits granted on or before the cutoff date look up their
                                ' percentage by wage multiple in the discount table. Later credits
                                ' use ValorCredito directly as the percentage.
                                If (mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998")) Then

                                    mVsmg = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    ' The wage is expressed as multiples of the minimum wage.
                                    ' Example: 450 / 100 = 4.5 selects the row whose range has an
                                    ' exclusive lower bound and an inclusive upper bound around
                                    ' 4.5.
                                    mSalINT = (mTRABAJADOR.SueldoIntegrado / mVsmg)
                                    datos_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSalINT & " AND Rango_superior >= " & mSalINT)

                                    If datos_.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the matching
                                        ' column of the first row. Any other value is used as the
                                        ' percentage itself.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            mPorcentaje_Des = datos_(0).Item("20%")
                                        Else
                                            If mTRABAJADOR.ValorCredito = 25 Then
                                                mPorcentaje_Des = datos_(0).Item("25%")
                                            Else
                                                If mTRABAJADOR.ValorCredito = 30 Then
                                                    mPorcentaje_Des = datos_(0).Item("30%")
                                                Else
                                                    mPorcentaje_Des = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    mPorcentaje_Des = mTRABAJADOR.ValorCredito
                                End If


                                ' Example: percentage 20, wage 450, 15 days gives 20 * 450 * 15 /
                                ' 100 = 1350.
                                mC_Info.Total = mPorcentaje_Des * (mTRABAJADOR.SueldoIntegrado * dias_pen) / 100

                                mSDI_VSM_Tot = mTRABAJADOR.SueldoIntegrado
                                Credito_Cof_Total = mPorcentaje_Des / 100

                            ElseIf (mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_PESOS) Then

                                ' A fixed peso amount is treated as a 30-day monthly figure
                                ' prorated by days. Example: 900 / 30 * 15 = 450.
                                mC_Info.Total = (((mTRABAJADOR.ValorCredito / 30) * dias_pen))

                                Credito_Cof_Real = (mTRABAJADOR.ValorCredito) / 30
                            ElseIf mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_VSMG Then

                                mSMG = gPARAMS02.SalarioMinimoDf

                                ' A fixed multiple of the minimum wage is prorated the same way.
                                ' Example: sm = 100, ValorCredito 9, 15 days gives 100 * 9 / 30 *
                                ' 15 = 450.
                                mC_Info.Total = (((mSMG * mTRABAJADOR.ValorCredito / 30) * dias_pen))

                                Credito_Cof_Real = (mSMG * mTRABAJADOR.ValorCredito) / 30

                            End If
                        End If
                    Else
                        mC_Info.Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This mirrors d_56_CreditoInfonavit with three differences. It is gated by AplicaInfonavit
    ''' instead of the credit-type list. Non-proportional days come from the period category rather
    ''' than concept totals. The table lookup uses an inclusive lower bound.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim fecha_final_per As Double
            Dim mVsmg As Double
            Dim mSalINT, mSMG, mSDI_VSM_Tot As Double
            Dim datos_() As DataRow
            Dim dias_pen As Double
            Dim dias_aus As Integer
            Dim Credito_Cof_Real, Credito_Cof_Total As Double
            Dim mPorcentaje_Des As Double

            mPorcentaje_Des = 0
            With mPERIODO
                fecha_final_per = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
            End With

            With mCONCEPTOS

                ' The With block writes straight to the "56" concept, so every .Total below is
                ' that concept's total.
                With .Item("56")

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
                    ElseIf mTRABAJADOR.Tipo_mov_infonavit <> ATRIBUTO_TRABAJADOR_INFONAVIT.BAJA_ENTRE_CORTES Then

                        If (mTRABAJADOR.AplicaInfonavit) Then


                            If mTRABAJADOR.InfonavitProporcional Then
                                Dim _SQL_ As String

                                ' Days come straight from DiasCalculoInfonavit. dias_aus stays
                                ' zero, so only the clamp below can change the count.
                                dias_pen = mTRABAJADOR.DiasCalculoInfonavit

                                _SQL_ = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"


                                gdtFALTAS.Select(_SQL_)

                                dias_aus = 0

                                _SQL_ = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                gdtINCAPACIDADES.Select(_SQL_)

                                dias_aus = 0

                                dias_pen = (dias_pen - dias_aus)

                                If (dias_pen) <= 0 Then dias_pen = 0


                            Else
                                ' A "SEMANAL" period gives 7 days and "QUINCENAL" gives 15. Any
                                ' other category uses mPERIODO.Dias, regardless of days actually
                                ' worked.
                                If mPERIODO.Categoria = "SEMANAL" Then
                                    dias_pen = 7
                                ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                                    dias_pen = 15
                                Else
                                    dias_pen = mPERIODO.Dias
                                End If
                            End If

                            If mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.PORCENTAJE_DE_SBC Or mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.VSMGDF Then


                                If (mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998")) Then

                                    mVsmg = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    mSalINT = (mTRABAJADOR.SueldoIntegrado / mVsmg)
                                    ' Both bounds are inclusive here, so a wage multiple exactly
                                    ' on a lower bound matches a row that d_56_CreditoInfonavit
                                    ' would skip.
                                    datos_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & mSalINT & " AND Rango_superior >= " & mSalINT)

                                    If datos_.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            mPorcentaje_Des = datos_(0).Item("20%")
                                        Else
                                            If mTRABAJADOR.ValorCredito = 25 Then
                                                mPorcentaje_Des = datos_(0).Item("25%")
                                            Else
                                                If mTRABAJADOR.ValorCredito = 30 Then
                                                    mPorcentaje_Des = datos_(0).Item("30%")
                                                Else
                                                    mPorcentaje_Des = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    mPorcentaje_Des = mTRABAJADOR.ValorCredito
                                End If


                                .Total = mPorcentaje_Des * (mTRABAJADOR.SueldoIntegrado * dias_pen) / 100

                                mSDI_VSM_Tot = mTRABAJADOR.SueldoIntegrado
                                Credito_Cof_Total = mPorcentaje_Des / 100

                            ElseIf (mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_PESOS) Then

                                .Total = (((mTRABAJADOR.ValorCredito / 30) * dias_pen))

                                Credito_Cof_Real = (mTRABAJADOR.ValorCredito) / 30
                            ElseIf mTRABAJADOR.TipoCredito = ATRIBUTO_TRABAJADOR_TIPO_CREDITO.CUOTA_FIJA_VSMG Then

                                mSMG = gPARAMS02.SalarioMinimoDf

                                .Total = (((mSMG * mTRABAJADOR.ValorCredito / 30) * dias_pen))

                                Credito_Cof_Real = (mSMG * mTRABAJADOR.ValorCredito) / 30

                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The Capturado flag is not checked. The first nonzero of Cap1, Cap2, Cap3 wins, and if all
    ''' are zero the existing Total stays.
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
    ''' When captured, Cap1 is copied even if it is zero. Uncaptured, the Total is left as found.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same rule as d_56B: a captured Cap1 is copied as is, and otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("56C").Capturado Then
                    .Item("56C").Total = .Item("56C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured flag alone is enough to take Cap1, so a captured concept with Cap1 zero becomes
    ''' zero even when Cap2 or Cap3 hold values.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured gives Cap1 or zero. Uncaptured, workers whose trimmed CategoriaFactor is "S" get
    ''' the configured flat amount when it is nonzero. Everyone else keeps the existing Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Captured gives Cap1 or zero. Uncaptured, the inscription amount applies only when the last
    ''' movement is "A" in any case, the trimmed worker type is SA or SB, and either that movement
    ''' falls inside the period's dates (inclusive) or DPEND is positive.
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
                ElseIf mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)) Or (.Item("DPEND").Total > 0)) Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' VSM15 is 2.4 minimum wages. Example: sm = 100 gives a threshold of 240.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    Dim dias As Integer
                    Dim VSM15 As Double
                    Dim VSM As Double = gPARAMS02.SalarioMinimoDf
                    VSM15 = VSM * 2 * 1.2
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    ElseIf (mTRABAJADOR.SueldoDiario > VSM15) Then
                        If gPARAMS02.DescuentoComedor Then
                            ' dias is an Integer, so a fractional sum of totals is rounded by the
                            ' implicit conversion.
                            dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total
                            mCONCEPTOS.Item("59").Total = (VSM * 0.2) * dias
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no capture flag check. The first nonzero of Cap1, Cap2, Cap3 becomes the Total, and
    ''' all zeros leave it unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same first-nonzero rule as d_60A. When all three captures are zero, "60B"
    ''' keeps whatever Total it already had.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

End Class
