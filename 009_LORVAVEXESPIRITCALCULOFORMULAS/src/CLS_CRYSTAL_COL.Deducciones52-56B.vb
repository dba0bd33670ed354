' Calculates the payroll deduction concepts from 52 to 56B for one worker in one period, writing
' each result into the Total, and sometimes Exento and Gravado, of entries in the concept
' collection, which is keyed by concept code. Most methods use a captured value when the concept
' is flagged Capturado and otherwise derive the amount from other concepts, worker data, global
' rate tables and gPARAMS02. Several read totals that other methods write: 52A reads what
' d_52_Imss stores, 53 reads 45, 53D reads 53, 54 reads 42, and 55 reads 51, 51A, 51B, 51C, 52 and
' PERC. The caller must therefore run the producers first. Errors are caught and shown in a
' message box, and any totals set before the error are kept.
Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO


#Region "TRABAJADORES <> COMPAÑIA"

    ''' <summary> d_52_Imss_() </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              operacion As String)

        ' Every concept is reached by its code through the collection's default indexer, so a code
        ' missing from mCONCEPTOS or mANUALES ends in the Catch below with nothing more
        ' calculated.
        Try
            Dim mC52 As CLS_CONCEPTO
            Dim m As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mMANUALES_ As CLS_COLLECTION_CONCEPTOS
            Dim xUMA As Double
            Dim xrows() As DataRow
            Dim xrow As DataRow
            Dim cpt As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim exce_cvst As Integer
            Dim exce_ivst As Integer

            mCONCEPTOS_ = mCONCEPTOS
            m = mTRABAJADOR
            mMANUALES_ = mANUALES
            ' The base unit for the floor and the caps below is the daily UMA when concept 52 is
            ' marked AplicaUma = "SI", and the DF minimum wage otherwise.
            xUMA = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            xUMA = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' Number of calendar days in the month where the period starts, for example 31 for a
            ' period starting in January; it is used only to decide the 31-day adjustment.
            Dim Dias_m As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim dauss As Integer
            Dim moth As Integer

            ' Starts from the month-to-date DAUS accumulated in the annual collection, minus the
            ' month-to-date incapacity and absence concepts (DINCAP, DIASM, DIAST).
            dauss = mMANUALES_("DAUS").AcumuladoMensual
            dauss = dauss - (mMANUALES_("DINCAP").AcumuladoMensual + mMANUALES_("DIASM").AcumuladoMensual + mMANUALES_("DIAST").AcumuladoMensual)
            If moth >= 7 Then
                dauss = dauss - 7
            Else
                dauss = 0
            End If

            ' Days counted in this period: the DAUS total minus this period's DINCAP, DIASM and
            ' DIAST totals.
            Dim diasM As Integer = mCONCEPTOS_("DAUS").Total
            diasM = diasM - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            Dim Daus As Integer = dauss + diasM
            ' A negative combined day count is clamped to 0, because more absences than counted
            ' days must not produce negative days.
            Daus = IIf(Daus < 0, 0, Daus)


            ' Days in force for the period are the DVIG total plus the pending days in DPEND, for
            ' example 15 + 0 = 15 on a semimonthly run.
            Dim mDIAS_VIGENTES As Integer = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total

            Dim DiasAjuste As Integer = 0
            ' Adds one day only when every condition holds: the month has 31 days, the period
            ' category starts with "Q" or "M", the period closes the month, the worker's category
            ' factor is "C", PagoConfianza is enabled and the operation is "N". In that case, for
            ' example, 15 days in force become 16.
            If Dias_m = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And m.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                DiasAjuste = 1
            End If

            mC52 = mCONCEPTOS("52")
            ' The adjustment is added before the day counts below are derived, so it reaches every
            ' IMSS branch.
            mDIAS_VIGENTES = mDIAS_VIGENTES + DiasAjuste
            'AQUI NO SE TENIAN CONSIDERADO LAS INCAPACIDADES
            Dim mDiasCotizados As Integer = mDIAS_VIGENTES - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            ' The quoted, benefit and nursery day counts are all the days in force minus the
            ' incapacity and absence days. For example, 15 - (2 + 0 + 1) gives 12.
            Dim mDiasProp As Integer = mDIAS_VIGENTES - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            Dim mDiasGuarderia As Integer = mDIAS_VIGENTES - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            ' The invalidity and retirement day counts also subtract diasM. For example, 15 - 12 -
            ' 3 gives 0.
            Dim mDiasExec As Integer = mDIAS_VIGENTES - diasM - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            Dim mDiasProp_Exce As Integer = mDIAS_VIGENTES - diasM - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

            ' Each day count is clamped at 0, so heavy absences can only drop a branch to zero and
            ' never credit the worker.
            mDiasCotizados = IIf(mDiasCotizados < 0, 0, mDiasCotizados)
            mDiasProp = IIf(mDiasProp < 0, 0, mDiasProp)
            mDiasGuarderia = IIf(mDiasGuarderia < 0, 0, mDiasGuarderia)
            mDiasExec = IIf(mDiasExec < 0, 0, mDiasExec)
            mDiasProp_Exce = IIf(mDiasProp_Exce < 0, 0, mDiasProp_Exce)

            ' A captured amount takes priority, using the first non-zero of Cap1, Cap2 and Cap3,
            ' or 0 when all three are zero.
            If mC52.Capturado Then
                If mC52.Cap1 <> 0 Then
                    mC52.Total = mC52.Cap1
                    ' Only a Cap1 capture is also added to the DNOM total; captures through Cap2
                    ' or Cap3 leave DNOM as it is.
                    mCONCEPTOS("DNOM").Total += mC52.Cap1

                ElseIf mC52.Cap2 <> 0 Then
                    mC52.Total = mC52.Cap2
                ElseIf mC52.Cap3 <> 0 Then
                    mC52.Total = mC52.Cap3
                Else
                    mC52.Total = 0
                End If
            Else
                ' Workers whose daily salary is below the DF minimum wage times 1.0452 get no IMSS
                ' deduction. For example, with a minimum wage of 200 the cutoff is 209.04, so a
                ' daily salary of 209 yields 0.
                If m.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then


                    mCONCEPTOS_("52").Total = 0
                Else


                    Dim salvac As Double = (mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total + mCONCEPTOS_("30").Total) / 365
                    Dim incnoace As Double = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / mDIAS_VIGENTES

                    Dim sbcImss As Double = m.SueldoIntegrado

                    '************************ APLICA TARIFA NORMAL O DIRECT ME ************************
                    xrows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    ' The preceding Select keeps the rate rows dated up to now, newest first, so
                    ' row 0 is the rate set currently in force. When the table has no such row,
                    ' every rate stays 0 and the computed deduction is 0.
                    If xrows.Length > 0 Then
                        xrow = xrows(0)
                        ' A DBNull column falls back to 0, which zeroes only that branch of the
                        ' sum.
                        cpt = IIf(Not IsDBNull(xrow("cpt")), xrow("cpt"), 0) 'CUOTA PATRONAL TRABAJO 
                        pdt = IIf(Not IsDBNull(xrow("pdt")), xrow("pdt"), 0) 'PRESTACIONES EN DINERO TRABAJO
                        crpt = IIf(Not IsDBNull(xrow("crpt")), xrow("crpt"), 0) 'CUOTA RIESGO PATRON TRABAJO
                        ivt = IIf(Not IsDBNull(xrow("ivt")), xrow("ivt"), 0) 'INVALIDEZ Y VIDA TRABAJO
                        cvt = IIf(Not IsDBNull(xrow("cvt")), xrow("cvt"), 0) 'CESANTIA Y VEJEZ TRABAJO
                        ' The two cap multipliers are stored in Integer variables, so the column
                        ' values are converted to whole numbers of base units.
                        exce_cvst = IIf(Not IsDBNull(xrow("cvst")), xrow("cvst"), 0) 'CESANTIA Y VEJEZ PATRONAL INCREMENTAL
                        exce_ivst = IIf(Not IsDBNull(xrow("ivst")), xrow("ivst"), 0) 'PRESTAISCION EN DINERO PATRONAL INCREMENTAL
                    End If

                    'CALCULO PROPORCIONAL
                    Dim ImssPropo As Double = (sbcImss - (xUMA * 3)) * (cpt / 100) * mDiasCotizados 'CPUOTA PATRONAL          (cccccccccccccccccccccccc)
                    ' Only the part of the integrated salary above three base units is charged.
                    ' For example, SBC 500, base 100, cpt 0.40 and 12 days give (500 - 300) ×
                    ' 0.004 × 12 = 9.6. A salary under three units gives a negative product, which
                    ' is reset to 0 here.
                    If ImssPropo < 0 Then
                        ImssPropo = 0
                    End If

                    ' The money-benefit branch applies pdt to the full integrated salary over
                    ' mDiasProp days; the risk branch below does the same with crpt over
                    ' mDiasGuarderia days.
                    Dim pro_Gmss As Double = sbcImss * (pdt / 100) * mDiasProp 'PRESTACION PATRONAL           (ppppppppppppppppppppppppp)
                    Dim pro_Riesgo As Double = sbcImss * (crpt / 100) * mDiasGuarderia 'RIESGO DE TRABAJO          (rrrrrrrrrrrrrrrrrr)
                    Dim pro_Invalidez As Double
                    'SI EL SALARIO INTEGRADO ES MAYOR AL TECHO SECTORIAL, DEBE APLICARSE EL TECHO SECTORIAL, SIN IMPORTAR LO QUE
                    'TENGA SEGURO DE DEFUNCION DE DESCUENTO.
                    If m.SueldoIntegrado >= (exce_ivst * xUMA) Then
                        ' When the integrated salary reaches exce_ivst base units, the base is
                        ' capped at that ceiling. For example, base 100 and exce_ivst 25 cap an
                        ' SBC of 3000 at 2500. Below the ceiling the SBC itself is used; either
                        ' way the base is multiplied by ivt and mDiasExec.
                        pro_Invalidez = (xUMA * exce_ivst) * (ivt / 100) * mDiasExec 'INVALIDEZ Y VIDA PATRONAL INCREMENTAL (iiiiiiiiiiiiiiiiiiiii)
                    Else
                        pro_Invalidez = (m.SueldoIntegrado) * (ivt / 100) * mDiasExec 'INVALIDEZ Y VIDA PATRONAL INCREMENTAL (iiiiiiiiiiiiiiiiiiiii)
                    End If

                    Dim pro_Vejez As Double
                    ' Same capping rule as invalidity, using exce_cvst as the ceiling multiplier
                    ' with the cvt rate over mDiasProp_Exce days.
                    If m.SueldoIntegrado >= (exce_cvst * xUMA) Then
                        pro_Vejez = (xUMA * exce_cvst) * (cvt / 100) * mDiasProp_Exce 'cesantia EXCEDENTE (cccccccccccccccccccccccc)
                    Else
                        pro_Vejez = (m.SueldoIntegrado) * (cvt / 100) * mDiasProp_Exce 'cesantia EXCEDENTE (cccccccccccccccccccccccc)
                    End If
                    If ImssPropo < 0 Then
                        ImssPropo = 0
                    End If

                    ' Concept 52 is the sum of the five branches.
                    mCONCEPTOS_("52").Total = ImssPropo + pro_Gmss + pro_Riesgo + pro_Invalidez + pro_Vejez
                    ' The invalidity plus retirement part is also stored in 52A, where
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ keeps it unless 52A is captured, so that method
                    ' must run after this one.
                    mCONCEPTOS_("52A").Total = +pro_Invalidez + pro_Vejez

                End If
            End If
        Catch ex As Exception
            ' The function returns no value; callers read the results from the concept collection.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_52A_IMSS_CESENTIA_VEJEZ_() </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS


            ' When 52A is not captured, its Total keeps whatever d_52_Imss stored.
            If mCONCEPTOS_("52A").Capturado Then
                mCONCEPTOS_("52A").Total = mCONCEPTOS_("52A").Cap1
            End If
            ' Exempt and taxable parts are reset to 0 on every call, whether or not the concept is
            ' captured.
            mCONCEPTOS_("52A").Exento = 0
            mCONCEPTOS_("52A").Gravado = 0
            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_52D_DEVOLUCION_IMSS_() </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS


            ' A captured 52D takes Cap1; otherwise its Total is left as it is and only the exempt
            ' and taxable parts are zeroed.
            If mCONCEPTOS_("52D").Capturado Then
                mCONCEPTOS_("52D").Total = mCONCEPTOS_("52D").Cap1
            End If
            mCONCEPTOS_("52D").Exento = 0
            mCONCEPTOS_("52D").Gravado = 0
            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary> d_53_VALES_DESPENSA_() ref 45 </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS


            ' A captured amount is written both to 53 and back to 45, keeping the two concepts
            ' equal.
            If mCONCEPTOS_("53").Capturado Then
                mCONCEPTOS_("53").Total = mCONCEPTOS_("53").Cap1
                mCONCEPTOS_("45").Total = mCONCEPTOS_("53").Cap1
            Else
                ' Without a capture, 53 mirrors the 45 total, so 45 must already be computed.
                mCONCEPTOS_("53").Total = mCONCEPTOS_("45").Total
            End If

            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_53A_CUOTA_SIND_EXTRAORD_() </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS


            ' Same pattern as 52A: a captured Cap1 replaces the Total, otherwise the Total is
            ' kept, and Exento and Gravado are cleared below.
            If mCONCEPTOS_("53A").Capturado Then
                mCONCEPTOS_("53A").Total = mCONCEPTOS_("53A").Cap1
            End If
            mCONCEPTOS_("53A").Exento = 0
            mCONCEPTOS_("53A").Gravado = 0
            '**********************************************************************

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_53B_CUOTA_SINDICAL_DEFUNCION_() </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Ejemplo:
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS
            '/Aqui ponemos las validaciones que necesitemos..

            If mCONCEPTOS_("53B").Capturado Then
                ' Only a captured Cap1 sets this Total; with no capture, the value already in the
                ' collection stays.
                mCONCEPTOS_("53B").Total = mCONCEPTOS_("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_53C_SEGURO_DEFUNCION_() </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS
            '/Aqui ponemos las validaciones que necesitemos..

            If mCONCEPTOS_("53C").Capturado Then
                ' Only a captured Cap1 sets this Total; with no capture, the value already in the
                ' collection stays.
                mCONCEPTOS_("53C").Total = mCONCEPTOS_("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_53D_VALES_DESPENSA_() </summary>
    Public Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS


            ' A captured Cap1 wins; otherwise the amount is 0.1% of concept 53. For example, 1000
            ' in 53 gives 1.00, so 53 must be computed first.
            If mCONCEPTOS_("53D").Capturado Then
                mCONCEPTOS_("53D").Total = mCONCEPTOS_("53D").Cap1
            Else
                mCONCEPTOS_("53D").Total = mCONCEPTOS_("53").Total * 0.001
            End If
            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_54_FONDO_AHORRO_() ref 42 </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO

            'AQUI

            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO


            ' A capture applies only when Cap1 is non-zero. A captured concept with Cap1 = 0
            ' leaves both 54 and 54A untouched.
            If mCONCEPTOS_("54").Capturado Then
                If mCONCEPTOS_("54").Cap1 <> 0 Then
                    mCONCEPTOS_("54").Total = mCONCEPTOS_("54").Cap1
                    mCONCEPTOS_("54A").Total = mCONCEPTOS_("54").Cap1
                End If
            Else
                ' Without a capture, 54 and 54A both mirror the 42 total.
                mCONCEPTOS_("54").Total = mCONCEPTOS_("42").Total
                mCONCEPTOS_("54A").Total = mCONCEPTOS_("42").Total

                ' Payroll type 6 overrides the mirrored amounts with 0 for both concepts.
                If mPERIODO_.TipoNomina = 6 Then
                    mCONCEPTOS_("54").Total = 0
                    mCONCEPTOS_("54A").Total = 0
                End If


            End If
            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_54D_ANTICIPO_FONDO_AHORRO_() </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Ejemplo:
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS
            '/Aqui ponemos las validaciones que necesitemos..

            If mCONCEPTOS_("54D").Capturado Then
                ' Only a captured Cap1 sets this Total; with no capture, the value already in the
                ' collection stays.
                mCONCEPTOS_("54D").Total = mCONCEPTOS_("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_55_PENSION_ALIMENTICIA_() ref 55A,51A </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim m As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim DEDUCCIONES As Double = 0
            Dim DPAT As Double = 0
            Dim IMPSS As Double = 0

            m = mTRABAJADOR

            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            ' A captured amount replaces the calculation; the worker's kardex is loaded only on
            ' the calculated path.
            If mCONCEPTOS_("55").Capturado Then
                mCONCEPTOS_("55").Total = mCONCEPTOS_("55").Cap1
            Else


                ' Deductions 51, 51B and 51C are added into one figure passed to the calculation,
                ' while 51A and 52 go in as separate arguments.
                DEDUCCIONES = mCONCEPTOS_("51").Total +
                              mCONCEPTOS_("51B").Total +
                              mCONCEPTOS_("51C").Total


                '33/************************* PENSION ALIMENTICIA UMAS ***********************************************************************************************
                m.LoadKardexBasico()
                ' The call receives PERC, the summed deductions, 51A, 52 and NOGR totals, with
                ' DPAT, IMPSS and four further arguments all set to 0. Those concepts must be
                ' final before this runs.
                mCONCEPTOS_("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(m.ClaveCompania, m.Clave, mPERIODO_.TipoNomina, mPERIODO_.Clave, mCONCEPTOS("PERC").Total, DEDUCCIONES, mCONCEPTOS_("51A").Total, mCONCEPTOS_("52").Total, DPAT, IMPSS, 0, 0, 0, 0, mCONCEPTOS_("NOGR").Total)
                '/***************************************************************************************************************************************************
            End If
            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary> d_56_CreditoInfonavit() ref 56B </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim c As CLS_CONCEPTO
            Dim m As CLS_TRABAJADORc
            Dim xDIAS_DESC_INFONAVIT As Double
            Dim mDIAS_MES_ As Double
            Dim mPERIODO_ As CLS_PERIODO
            Dim mAJUSTE_ As Integer
            Dim xsbc As Double = 0

            mPERIODO_ = mPERIODO
            m = mTRABAJADOR
            ' Month length for prorating: 30 for category factor "C" after trimming, otherwise the
            ' calendar days of the period's starting month.
            mDIAS_MES_ = IIf(m.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month))

            mAJUSTE_ = 0
            Dim xrows() As DataRow
            Dim mFALTAS As Integer
            Dim xwhere As String
            ' Same extra-day rule as in d_52_Imss, except that the operation type is not checked.
            If mDIAS_MES_ = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And m.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                mAJUSTE_ = 1
            End If


            c = mCONCEPTOS("56")
            ' A captured amount uses the first non-zero of Cap1, Cap2 and Cap3, or 0.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If

            Else
                'Aplica Tipo de Movimiento INFONAVIT
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' Credit types 1 to 4 are handled. For any other type that is not movement
                    ' type 1, the Total already in the collection is left unchanged.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional credits start from the worker's own Infonavit day count and
                        ' subtract the absences and incapacities dated between the credit start
                        ' date and the period end.
                        If mTRABAJADOR.InfonavitProporcional Then
                            xDIAS_DESC_INFONAVIT = mTRABAJADOR.DiasCalculoInfonavit
                            'Se valida los dias de infonavit
                            'comparando el dia de inicio de dispersion y la fecha de otorgamiento del credito.
                            xwhere = "(cve146='" & m.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(m.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ' Each matching absence row of type F, O, P, R or S counts as one day.
                            xrows = gdtFALTAS.Select(xwhere)
                            mFALTAS = xrows.Length

                            'SE TOMAN EN CUENTA TODAS LAS INCAPACIDADES DENTRO DEL PERIODO DE LA NOMINA.
                            xwhere = "(CLAVE_TRABAJADOR='" & m.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(m.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            ' Incapacity rows of type I, M or T are added to the same count.
                            xrows = gdtINCAPACIDADES.Select(xwhere)
                            mFALTAS = mFALTAS + xrows.Length
                            xDIAS_DESC_INFONAVIT = xDIAS_DESC_INFONAVIT - mFALTAS
                            'si las incapacidades son superiores al descuento pendiente, se pone el dia de descuento en 0.
                            If xDIAS_DESC_INFONAVIT <= 0 Then
                                ' For example, 10 credit days against 12 matching rows give -2,
                                ' which is reset to 0.
                                xDIAS_DESC_INFONAVIT = 0
                            End If
                        Else
                            ' Non-proportional credits use paid days: DNOM, DVAC, DIASC, DPEND and
                            ' SEPD, plus the 31-day adjustment.
                            xDIAS_DESC_INFONAVIT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            xDIAS_DESC_INFONAVIT += mAJUSTE_
                        End If

                        ' Types 1 and 4 charge a percentage of the integrated salary for each
                        ' discount day.
                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                            Dim SalarioMinimo As Double
                            Dim porcentaje As Double = 0
                            ' For credits granted on or before the date literal, the percentage
                            ' comes from the range table, looked up by how many base units the
                            ' integrated salary is worth.
                            If m.FechaOtorgamiento <= "30/1/1998" Then
                                SalarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' For example, an SBC of 450 over a base of 100 gives 4.5 units,
                                ' which matches the row where the lower bound is below 4.5 and the
                                ' upper bound is 4.5 or more.
                                Dim tmpSalariominimos As Double = m.SueldoIntegrado / SalarioMinimo

                                Dim dt_rangos_infonavit As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & tmpSalariominimos & " AND Rango_superior >= " & tmpSalariominimos)
                                If dt_rangos_infonavit.Length > 0 Then
                                    ' Credit values 20, 25 and 30 pick the matching table column;
                                    ' any other value is used as the percentage itself. If no
                                    ' range row matches, the percentage stays 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentaje = dt_rangos_infonavit(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentaje = dt_rangos_infonavit(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentaje = dt_rangos_infonavit(0)("30%")
                                    Else
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Later credits use the credit value directly as the percentage.
                                porcentaje = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, 20% of an SBC of 400 over 15 days gives 20 × 6000 / 100
                            ' = 1200.
                            c.Total = porcentaje * (mTRABAJADOR.SueldoIntegrado * xDIAS_DESC_INFONAVIT) / 100
                            xsbc = (m.SueldoIntegrado * porcentaje) / 100


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then           ' FACTOR AL DESCUENTO
                            ' Type 2 prorates a fixed monthly amount. For example, 3000 / 30 × 15
                            ' days gives 1500.
                            c.Total = mTRABAJADOR.ValorCredito / mDIAS_MES_ * xDIAS_DESC_INFONAVIT

                            xsbc = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then           ' SUBSIDIO .50%

                            ' Type 3 uses the configured factor when it is positive, and the base
                            ' unit otherwise. The credit value is doubled, spread over the
                            ' bimester's days and multiplied by the discount days.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim valFactorInfonavit As Object = gPARAMS02.FactorSubcidio
                                c.Total = ((valFactorInfonavit * mTRABAJADOR.ValorCredito) * 2 / mPERIODO_.Dias_Bim) * xDIAS_DESC_INFONAVIT
                                xsbc = ((valFactorInfonavit * mTRABAJADOR.ValorCredito) / 30)
                            Else
                                ' For example, base 200, credit 30, 61 bimester days and 15 days
                                ' give 200 × 30 × 2 / 61 × 15 ≈ 2950.82.
                                Dim SalarioMinimo As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                c.Total = (SalarioMinimo * mTRABAJADOR.ValorCredito * 2 / mPERIODO_.Dias_Bim) * xDIAS_DESC_INFONAVIT
                                xsbc = (SalarioMinimo * mTRABAJADOR.ValorCredito / 30)
                            End If
                        End If
                    End If
                Else
                    ' Movement type 1 sets the credit deduction to 0.
                    c.Total = 0
                End If
            End If

            '************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_56B_REEMBOLSO_INFONAVIT_() </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS
            '/Aqui ponemos las validaciones que necesitemos..

            If mCONCEPTOS_("56B").Capturado Then
                ' Only a captured Cap1 sets this Total; with no capture, the value already in the
                ' collection stays.
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try


    End Function
    ''' <summary> d_56A_AJUSTE_INFONAVIT_() </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS
            '*****************************

            'Ajuste de Infonavit
            If mCONCEPTOS_("56A").Cap1 <> 0 Then
                ' The adjustment does not check Capturado; the first non-zero of Cap1, Cap2 and
                ' Cap3 becomes the Total, and when all three are zero the existing Total stays.
                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap1

            ElseIf mCONCEPTOS_("56A").Cap2 <> 0 Then

                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap2

            ElseIf mCONCEPTOS_("56A").Cap3 <> 0 Then

                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap3
            End If
            '******************************
        Catch ex As Exception
            ' The error is shown and the function ends without a return value; totals already
            ' written stay in the collection.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try


    End Function

#End Region


End Class
