' Computes the payroll deduction concepts 52 through 56B for one worker and period by writing
' Total, and for some concepts Exento and Gravado, on entries of the concept collection passed in,
' looked up by code. Most methods let a captured value (Capturado with Cap1, or the first nonzero
' of Cap1 to Cap3) win, and otherwise derive the total from other concepts, the worker, the
' period, gPARAMS02 and global tables. Because the collection is shared, call order matters: d_53D
' reads 53, d_55 reads 52, d_52A can overwrite the 52A that d_52 sets, and d_53 can overwrite 45.
' Each method catches its own exceptions and shows them in a message box without rethrowing, and
' none sets a return value.
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Trab As CLS_TRABAJADORc
            Dim dtTasa() As Data.DataRow
            Dim drTasa As Data.DataRow
            Dim TasaPT As Double
            Dim TasaTF As Double
            Dim TasaCreditoPT As Double
            Dim TasaIVCep As Double
            Dim TasaCVCep As Double
            Dim CSVCep As Integer
            Dim ISVCep As Integer
            Dim Indemnizacion As Double

            Conceptos = mCONCEPTOS
            Trab = mTRABAJADOR
            ' Manuales is not declared in this method, so this assignment changes state held
            ' outside it and leaves it pointing at mANUALES after the call.
            Manuales = mANUALES
            Dim UMA As Double
            ' AplicaUma on concept 52 picks the unit that the caps and fixed-fee threshold below
            ' are measured in: the daily UMA value when "SI", the SalarioMinimoDf otherwise.
            UMA = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SMG As Double
            SMG = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' Calendar days of the month the period starts in; it is used only to test for a
            ' 31-day month when deciding the extra day below.
            Dim DiasMesIMSS As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasIMSSMes As Integer
            Dim DiasIMSSConcepto As Integer
            Dim DiasIMSS As Integer
            Dim DiasIMSSGravados As Integer
            Dim AcumuladoMesesConcepto As Integer
            Dim DiasPrimaDominical As Integer

            DiasIMSSMes = Manuales("DAUS").AcumuladoMensual
            ' Monthly accumulated DAUS days less the monthly DINCAP, DIASM and DIAST days, e.g. 30
            ' - (2 + 0 + 1) = 27.
            DiasIMSSMes = DiasIMSSMes - (Manuales("DINCAP").AcumuladoMensual + Manuales("DIASM").AcumuladoMensual + Manuales("DIAST").AcumuladoMensual)
            ' The monthly count survives only when AcumuladoMesesConcepto is at least 7, and then
            ' loses 7 days; in every other case the monthly part contributes nothing.
            If AcumuladoMesesConcepto >= 7 Then
                'se le descuentan los días que cobra de prima dominical 
                DiasIMSSMes = DiasIMSSMes - 7
            Else
                DiasIMSSMes = 0
            End If

            DiasIMSSConcepto = Conceptos("DAUS").Total
            ' Same subtraction on this period's totals, e.g. DAUS 15 with DINCAP 2 and DIAST 1
            ' gives 12; DiasIMSSConcepto is also subtracted again from the CVS and IVS day counts
            ' below.
            DiasIMSSConcepto = DiasIMSSConcepto - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasIMSS = DiasIMSSMes + DiasIMSSConcepto
            ' Clamp so a period with more absence days than DAUS days counts as 0 rather than a
            ' negative number.
            DiasIMSS = IIf(DiasIMSS < 0, 0, DiasIMSS)

            DiasIMSSGravados = Conceptos("DVIG").Total + Conceptos("DPEND").Total

            DiasPrimaDominical = 0
            ' One extra taxable day is added only when all hold: a 31-day month, a period category
            ' starting with Q or M, a month-end period, CategoriaFactor "C", PagoConfianza on, and
            ' operacion "N". The same test in d_56 lacks the operacion check.
            If DiasMesIMSS = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                DiasPrimaDominical = 1
            End If

            Dim mCONCEPTODiasIMSS As CLS_CONCEPTO
            mCONCEPTODiasIMSS = mCONCEPTOS("52")

            DiasIMSSGravados = DiasIMSSGravados + DiasPrimaDominical
            ' The three day counts here are identical: taxable days less the DINCAP, DIASM and
            ' DIAST totals. They feed CuotaFija, ExcedenteLM and RT respectively.
            Dim DiasIMSSCesVej As Integer = DiasIMSSGravados - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            Dim DiasIMSSIVCP As Integer = DiasIMSSGravados - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            Dim DiasIMSSRT As Integer = DiasIMSSGravados - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            ' These two also subtract DiasIMSSConcepto; CVS feeds IVCP and IVS feeds
            ' ICesantiaVejez. Example: taxable 15, DINCAP 2, DiasIMSSConcepto 12 gives 15 - 12 - 2
            ' = 1 day, while the counts above give 13.
            Dim DiasIMSSCVS As Integer = DiasIMSSGravados - (DiasIMSSConcepto) - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            Dim DiasIMSSIVS As Integer = DiasIMSSGravados - (DiasIMSSConcepto) - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            ' Each count is clamped at 0 so no component below can come out negative from the day
            ' factor.
            DiasIMSSCesVej = IIf(DiasIMSSCesVej < 0, 0, DiasIMSSCesVej)
            DiasIMSSIVCP = IIf(DiasIMSSIVCP < 0, 0, DiasIMSSIVCP)
            DiasIMSSRT = IIf(DiasIMSSRT < 0, 0, DiasIMSSRT)
            DiasIMSSCVS = IIf(DiasIMSSCVS < 0, 0, DiasIMSSCVS)
            DiasIMSSIVS = IIf(DiasIMSSIVS < 0, 0, DiasIMSSIVS)

            Dim SalarioIMSS As Double
            Dim CuotaFija As Double
            Dim ICesantiaVejez As Double
            Dim IVCP As Double
            Dim RT As Double
            Dim ExcedenteLM As Double
            Dim EDesproporcionI As Double
            Dim EDesproporcionIS As Double
            Dim KardexBasico As CLS_TRABAJADORc

            Dim DiasIncapacidadesBase As Integer
            Dim DiasIncapacidadesGravados As Integer


            ' A captured 52 takes the first nonzero of Cap1, Cap2, Cap3 (0 if all are zero). Only
            ' a Cap1 value is also added to DNOM. The function then exits, so 52A keeps whatever
            ' it already held.
            If mCONCEPTODiasIMSS.Capturado Then
                If mCONCEPTODiasIMSS.Cap1 <> 0 Then
                    mCONCEPTODiasIMSS.Total = mCONCEPTODiasIMSS.Cap1
                    mCONCEPTOS("DNOM").Total += mCONCEPTODiasIMSS.Cap1
                ElseIf mCONCEPTODiasIMSS.Cap2 <> 0 Then
                    mCONCEPTODiasIMSS.Total = mCONCEPTODiasIMSS.Cap2
                ElseIf mCONCEPTODiasIMSS.Cap3 <> 0 Then
                    mCONCEPTODiasIMSS.Total = mCONCEPTODiasIMSS.Cap3
                Else
                    mCONCEPTODiasIMSS.Total = 0
                End If
                Exit Function
            End If

            'cuando el salario mensual es menor o igual al smg los dias nominales se los paga directamente el gobierno 
            If Trab.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                ' Exiting here leaves 52A untouched as well, so it keeps any value it held before
                ' this call.
                mCONCEPTODiasIMSS.Total = 0
                Exit Function
            End If

            KardexBasico = Trab
            Indemnizacion = (Conceptos("DVAC").Total * Conceptos("21").Total + Conceptos("30").Total) / 365
            EDesproporcionI = (Conceptos("10").Total + Conceptos("19").Total + Conceptos("18").Total + Conceptos("17").Total + Conceptos("45").Total) / DiasIMSSGravados

            SalarioIMSS = mTRABAJADOR.SueldoIntegrado
            ' Rows dated on or before the period's end come back newest first, so dtTasa(0) is the
            ' most recent rate row in force for the period.
            dtTasa = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            ' With no rate row dated up to the end of the period, every rate and cap stays 0, so
            ' 52 and 52A both end as 0.
            If dtTasa.Length > 0 Then
                drTasa = dtTasa(0)
                ' Each rate or cap column that is DBNull reads as 0. CSVCep and ISVCep are
                ' Integers, so their values are whole multiples of UMA.
                TasaPT = IIf(Not IsDBNull(drTasa("cpt")), drTasa("cpt"), 0)
                TasaTF = IIf(Not IsDBNull(drTasa("pdt")), drTasa("pdt"), 0)
                TasaCreditoPT = IIf(Not IsDBNull(drTasa("crpt")), drTasa("crpt"), 0)
                TasaIVCep = IIf(Not IsDBNull(drTasa("ivt")), drTasa("ivt"), 0)
                TasaCVCep = IIf(Not IsDBNull(drTasa("cvt")), drTasa("cvt"), 0)
                CSVCep = IIf(Not IsDBNull(drTasa("cvst")), drTasa("cvst"), 0)
                ISVCep = IIf(Not IsDBNull(drTasa("ivst")), drTasa("ivst"), 0)
            End If


            ' Calculamos....
            CuotaFija = (SalarioIMSS - (UMA * 3)) * (TasaPT / 100) * (DiasIMSSCesVej)
            If CuotaFija < 0 Then
                CuotaFija = 0
            End If
            ' ExcedenteLM and RT apply their rates to the full integrated salary with no cap, over
            ' the DiasIMSSIVCP and DiasIMSSRT day counts.
            ExcedenteLM = SalarioIMSS * (TasaTF / 100) * (DiasIMSSIVCP)
            RT = SalarioIMSS * (TasaCreditoPT / 100) * (DiasIMSSRT)

            ' The base is capped at ISVCep times UMA. Example: ISVCep 25 and UMA 100 cap it at
            ' 2500, so a 3000 salary is charged on 2500, while a 2000 salary is charged on 2000.
            If KardexBasico.SueldoIntegrado >= (ISVCep * UMA) Then
                IVCP = UMA * ISVCep * (TasaIVCep / 100) * (DiasIMSSCVS)
            Else
                IVCP = KardexBasico.SueldoIntegrado * (TasaIVCep / 100) * (DiasIMSSCVS)
            End If

            ' Same capping rule with CSVCep, rate TasaCVCep and the DiasIMSSIVS days.
            If KardexBasico.SueldoIntegrado >= (CSVCep * UMA) Then
                ICesantiaVejez = UMA * CSVCep * (TasaCVCep / 100) * (DiasIMSSIVS)
            Else
                ICesantiaVejez = KardexBasico.SueldoIntegrado * (TasaCVCep / 100) * (DiasIMSSIVS)
            End If

            If CuotaFija < 0 Then
                CuotaFija = 0
            End If

            ' 52 is the sum of all five components, and 52A holds only the two capped ones, so 52A
            ' is always part of 52. Exento and Gravado are not set here.
            Conceptos("52").Total = CuotaFija + ExcedenteLM + RT + IVCP + ICesantiaVejez
            Conceptos("52A").Total = IVCP + ICesantiaVejez

        Catch ex As Exception
            ' Totals already written before a failure stay as they are; nothing is rolled back.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If run after d_52, a captured Cap1 replaces the 52A total computed there; otherwise that
    ''' total is kept. Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    'INC-072 2709 
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, the existing 52D total is left unchanged; only the Exento and
                ' Gravado parts are always reset to 0.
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
    'FIN INC-072 2709 
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is written to 45 as well, so 45 follows the capture. Without a
                ' capture, 53 copies 45, which must already hold its value for this run.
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

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as 52D: a captured Cap1 becomes the total, and Exento and Gravado
                ' are always zeroed.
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

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture changes 53B; otherwise its Total, Exento and Gravado stay as they
                ' were.
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture changes 53C; otherwise its Total, Exento and Gravado stay as they
                ' were.
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO

            mC = mCONCEPTOS
            mT = mTRABAJADOR
            mP = mPERIODO

            ' Reads 53's total, so d_53 must run first for this period's value to be used.
            If mC("53D").Capturado Then
                mC("53D").Total = mC("53D").Cap1
            Else
                ' Without a capture, a value is set only for company "002" in a month-end period
                ' with TipoFactor SPA, SNA or SMB: one thousandth of 53, e.g. 1500 gives 1.5. Any
                ' other case leaves 53D unchanged.
                If mT.ClaveCompania.Trim = "002" And mP.IsMesFin And (mT.TipoFactor.Trim = "SPA" Or mT.TipoFactor.Trim = "SNA" Or mT.TipoFactor.Trim = "SMB") Then
                    mC("53D").Total = mC("53").Total * 0.001
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO

            mC = mCONCEPTOS
            mP = mPERIODO

            ' A capture with a zero Cap1 leaves both 54 and 54A unchanged. A nonzero Cap1 sets
            ' both.
            If mC("54").Capturado Then
                If mC("54").Cap1 <> 0 Then
                    mC("54").Total = mC("54").Cap1
                    mC("54A").Total = mC("54").Cap1
                End If
            Else
                ' Without a capture, 54 and 54A mirror 42, which must already be computed;
                ' TipoNomina 6 forces both to 0 after the copy.
                mC("54").Total = mC("42").Total
                mC("54A").Total = mC("42").Total
                If mP.TipoNomina = 6 Then
                    mC("54").Total = 0
                    mC("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture changes 54D; otherwise its total is left as it was.
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO
            Dim mBase As Double

            mT = mTRABAJADOR
            mC = mCONCEPTOS
            mP = mPERIODO

            If mC("55").Capturado Then
                mC("55").Total = mC("55").Cap1
            Else
                ' The base is the sum of 51, 51B and 51C. The 52 total is passed too, so d_52 must
                ' have run for the pension to see this period's IMSS amount.
                mBase = mC("51").Total + mC("51B").Total + mC("51C").Total
                ' LoadKardexBasico runs on the worker before the shared CalculaPensionAlimenticia
                ' call, which also receives PERC, 51A, NOGR and six zero arguments.
                mT.LoadKardexBasico()
                mC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT.ClaveCompania, mT.Clave, mP.TipoNomina, mP.Clave, mC("PERC").Total, mBase, mC("51A").Total, mC("52").Total, 0, 0, 0, 0, 0, 0, mC("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Periodos As CLS_PERIODO
            Dim Trab As CLS_TRABAJADORc
            Dim DiasDelMes As Double
            Dim DiasEfectivos As Double
            Dim INC As Double
            Dim BaseMensual As Double
            Dim SueldoIntegradoDIF As Double
            Dim drMOVSINFONAVIT() As DataRow
            Dim TasaInfonavit As Double = 0
            Dim mTasaInfonavit As Double

            Periodos = mPERIODO
            Trab = mTRABAJADOR
            ' The monthly divisor for fixed-amount credits is 30 for CategoriaFactor "C",
            ' otherwise the calendar days of the starting month.
            DiasDelMes = IIf(Trab.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(Periodos.FechaInicial.Year, Periodos.FechaInicial.Month))
            Dim PDomi As Integer = 0

            ' Same extra-day rule as in d_52 but without the operacion test; it only matters on
            ' the non-proportional day count.
            If DateTime.DaysInMonth(Periodos.FechaInicial.Year, Periodos.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                PDomi = 1
            End If

            mCONCEPTO = mCONCEPTOS("56")
            ' A captured 56 takes the first nonzero of Cap1, Cap2, Cap3, or 0 if all are zero.
            If mCONCEPTO.Capturado Then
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
                ' Tipo_mov_infonavit 1 sets the deduction to 0. A TipoCredito other than 1 to 4
                ' leaves the total unchanged.
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            Dim dtINCAPACIDADES() As DataRow
                            Dim dtFALTAS() As DataRow
                            Dim Query As String
                            Dim Rows As Integer

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day per matching absence or incapacity row between the credit start
                            ' date and the period end.
                            DiasEfectivos = mTRABAJADOR.DiasCalculoInfonavit

                            ' Faltas rows with tipo F, O, P, R or S for this worker count; each
                            ' row is one day.
                            Query = "(cve146='" & Trab.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodos.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                    "(tipo IN ('F','O','P','R','S'))"

                            dtFALTAS = gdtFALTAS.Select(Query)
                            Rows = dtFALTAS.Length


                            ' Incapacity rows with tipo I, M or T for this worker count in the
                            ' same date range; both counts are added into Rows.
                            Query = "(CLAVE_TRABAJADOR='" & Trab.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodos.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                    "(tipo in ('I','M','T'))"

                            dtINCAPACIDADES = gdtINCAPACIDADES.Select(Query)
                            Rows = Rows + dtINCAPACIDADES.Length

                            DiasEfectivos = DiasEfectivos - Rows
                            ' The result is clamped at 0, e.g. 30 base days with 35 matching rows
                            ' gives 0.
                            If DiasEfectivos <= 0 Then
                                DiasEfectivos = 0
                            End If

                        Else
                            ' Non-proportional mode adds the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' totals plus the PDomi extra day.
                            DiasEfectivos = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasEfectivos = DiasEfectivos + PDomi
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' Porcentaje
                            Dim UMA As Double
                            Dim SueldoIntegrado As Double
                            Dim PorDes As Double = 0

                            ' For credits granted on or before 30 Jan 1998, the percentage comes
                            ' from a salary band table; later grants use ValorCredito directly as
                            ' the percentage.
                            If Trab.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The salary is expressed in multiples of the unit, e.g. 450 / 100
                                ' = 4.5, and the band is chosen with Rango_inferior < 4.5 <=
                                ' Rango_superior.
                                SueldoIntegrado = mTRABAJADOR.SueldoIntegrado / UMA

                                drMOVSINFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SueldoIntegrado & " AND Rango_superior >= " & SueldoIntegrado)
                                If drMOVSINFONAVIT.Length > 0 Then
                                    ' ValorCredito of 20, 25 or 30 picks the matching column of
                                    ' the band row; any other value is used as the percentage
                                    ' itself. With no matching band row, PorDes stays 0 and the
                                    ' deduction is 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        PorDes = drMOVSINFONAVIT(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        PorDes = drMOVSINFONAVIT(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        PorDes = drMOVSINFONAVIT(0).Item("30%")
                                    Else
                                        PorDes = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                PorDes = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of the integrated salary over the effective days, e.g. 20
                            ' * (400 * 15) / 100 = 1200.
                            mCONCEPTO.Total = (PorDes * (mTRABAJADOR.SueldoIntegrado * DiasEfectivos)) / 100
                            INC = mTRABAJADOR.SueldoIntegrado
                            TasaInfonavit = PorDes / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by days, e.g. 3000 / 30 * 15 = 1500.
                            mCONCEPTO.Total = mTRABAJADOR.ValorCredito / DiasDelMes * DiasEfectivos
                            INC = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim SMG As Double
                            ' When FactorSubcidio is positive it replaces the unit value. Either
                            ' way two months of the amount are spread over Dias_Bim, e.g. 100 * 20
                            ' * 2 / 61 * 15 ≈ 983.61.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FS
                                FS = gPARAMS02.FactorSubcidio
                                mCONCEPTO.Total = (((FS * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * DiasEfectivos
                                INC = (FS * mTRABAJADOR.ValorCredito) / 30
                            Else
                                SMG = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mCONCEPTO.Total = (SMG * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim * DiasEfectivos
                                INC = (SMG * mTRABAJADOR.ValorCredito) / 30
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

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'INC-017 Modificacion de operación formla 56A AJUSTE INFONAVIT
                'se agrego en el If del calculo la variable 3(CAP3)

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
