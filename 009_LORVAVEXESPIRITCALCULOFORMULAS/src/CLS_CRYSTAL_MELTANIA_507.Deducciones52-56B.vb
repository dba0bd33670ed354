' Computes a group of payroll deduction concepts by reading and writing totals in a concept
' collection keyed by string codes. Each function works the same way: when the concept is marked
' as captured, a captured amount becomes its Total; otherwise the amount is derived from other
' concepts' totals, the worker, the period, the global parameters in MOD_GLOBAL.gPARAMS02 and
' lookup tables in MOD_TABLAS. Several functions read totals that other calculations write: 53
' reads 45, 54 reads 42, and 55 reads 51, 51A, 51B, 51C, 52, PERC and NOGR. The caller must
' therefore run them after those concepts, and must run d_52_Imss before
' d_52A_IMSS_CESENTIA_VEJEZ_, because d_52_Imss writes 52A. No function sets a return value, so
' each one is called only for its effect on the collection; any exception is shown in a message
' box and then swallowed.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports CONSOFT_CORE.MATEMATICOS

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Concept 52 is the sum of five parts. Each part is a rate taken from the newest applicable
    ''' dbPORCIMSS row, times a salary base, times a day count. The function also writes 52A as the
    ''' sum of the last two parts. The operacion argument only takes part in deciding whether one
    ''' extra day is added to the vigentes days.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim C52 As CLS_CONCEPTO
            Dim cTrabajador As CLS_TRABAJADORc
            Dim mCSal As CLS_COLLECTION_CONCEPTOS
            Dim mCMan As CLS_COLLECTION_CONCEPTOS
            Dim rTablaDias() As DataRow
            Dim rDiasImss As DataRow

            Dim SBCBimestre As Double
            Dim AncDesde As Double
            Dim AncHasta As Double
            Dim PorcExRepDes As Double
            Dim PorcEnfPadDes As Double
            Dim PorcInvVidDes As Double
            Dim UMA As Double
            Dim SalarioBase As Double

            Dim exR_p As Integer '49.
            Dim exc7 As Integer

            Dim Total7 As Double '49.
            Dim Total8 As Double '46.
            Dim Total82 As Double '47.
            Dim Total83 As Double '48.
            Dim Total84 As Double


            Dim Dias As Double
            Dim DiasMes As Integer
            Dim DiasPag As Double
            Dim DiasBim As Integer
            Dim C52Pagados As Integer
            Dim diasVigentes As Integer
            Dim DVACIMSS As Integer

            cTrabajador = mTRABAJADOR
            mCSal = mCONCEPTOS
            mCMan = mANUALES

            ' UMA and SalarioBase get the same value: UMA_Diario when concept 52 has AplicaUma set
            ' to "SI", otherwise SalarioMinimoDf.
            UMA = IIf(mCSal("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            SalarioBase = IIf(mCSal("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            'b214.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'ANUALES
            DVACIMSS = mANUALES("DAUS").AcumuladoMensual
            ' DVACIMSS starts from the annual DAUS accumulation, less the annual DINCAP, DIASM and
            ' DIAST accumulations.
            DVACIMSS -= (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)


            If DiasBim >= 7 Then
                DVACIMSS -= 7
            Else
                DVACIMSS = 0
            End If

            'MENSUALES
            C52Pagados = mCONCEPTOS("DAUS").Total
            ' C52Pagados is this period's DAUS total less this period's DINCAP, DIASM and DIAST
            ' totals; dias_83 and dias_84 later subtract it.
            C52Pagados -= (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            'suma de dias 
            Dim diasPagados As Integer = DVACIMSS + C52Pagados
            diasPagados = IIf(diasPagados < 0, 0, diasPagados)

            ' b220.
            diasVigentes = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total)


            Dim dias_7 As Integer
            Dim dias_8 As Integer
            Dim dias_82 As Integer
            Dim dias_83 As Integer
            Dim dias_84 As Integer

            Dim vacaciones_Pagadas As Integer
            vacaciones_Pagadas = 0

            'b
            'En el caso de que el periodo dure 30, 28 o 29 dias y la fecha 
            'FINAL sea 30 de 30, 28 o 29 respectivamente se multiplica * 1 asi
            '-- no se toman en cuenta los dias de vacaciones ya que la nomina ya 
            '-- esta determinada a 30 dias

            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And cTrabajador.CategoriaFactor = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza = True And operacion = "N" Then
                ' One extra day is added only when all of these hold: a 31-day month, a period
                ' category starting with Q or M that ends the month, a worker whose
                ' CategoriaFactor is "C", PagoConfianza switched on, and operacion "N". For
                ' example, DVIG 15 plus DPEND 0 then gives 16 vigentes days.
                vacaciones_Pagadas = 1
            End If

            C52 = mCONCEPTOS("52")

            diasVigentes = diasVigentes + vacaciones_Pagadas

            ' The first three day counts are the vigentes days less the three absence concepts,
            ' and the last two also subtract C52Pagados. For example, 16 vigentes days, 2 absence
            ' days and C52Pagados of 3 give 14 for dias_7, dias_8 and dias_82, and 11 for dias_83
            ' and dias_84.
            dias_7 = ((diasVigentes) - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
            dias_8 = ((diasVigentes) - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
            dias_82 = ((diasVigentes) - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
            dias_83 = ((diasVigentes) - C52Pagados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
            dias_84 = ((diasVigentes) - C52Pagados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))


            ' Negative day counts are raised to zero, so no part can turn into a credit when
            ' absences exceed the vigentes days.
            dias_7 = IIf(dias_7 < 0, 0, dias_7)
            dias_8 = IIf(dias_8 < 0, 0, dias_8)
            dias_82 = IIf(dias_82 < 0, 0, dias_82)
            dias_83 = IIf(dias_83 < 0, 0, dias_83)
            dias_84 = IIf(dias_84 < 0, 0, dias_84)

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
            ' Only a Cap1 amount is also added to the DNOM total. 52A is not written on this path.
            If C52.Capturado Then
                If C52.Cap1 <> 0 Then
                    C52.Total = C52.Cap1
                    mCONCEPTOS("DNOM").Total += C52.Cap1
                ElseIf C52.Cap2 <> 0 Then
                    C52.Total = C52.Cap2
                ElseIf C52.Cap3 <> 0 Then
                    C52.Total = C52.Cap3
                Else
                    C52.Total = 0
                End If
            Else

                ' A worker whose daily salary is at or below SalarioMinimoDf gets a 52 total of
                ' zero, and 52A keeps whatever value it had before.
                If cTrabajador.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS("52").Total = 0
                Else

                    Dias = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                    DiasPag = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / diasVigentes

                    ' Every part uses the worker's SueldoIntegrado as its base; Total83 and
                    ' Total84 also cap that base.
                    SBCBimestre = cTrabajador.SueldoIntegrado

                    ' Now is concatenated into the filter as text in the current culture's date
                    ' format. Sorting by FECHA descending makes row 0 the latest row not after
                    ' today. If no row matches, every rate stays 0, so every part is 0.
                    rTablaDias = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If (rTablaDias.Length > 0) Then
                        rDiasImss = rTablaDias(0)
                        ' Column to variable mapping: cpt goes to AncDesde, pdt to AncHasta, crpt
                        ' to PorcExRepDes, ivt to PorcEnfPadDes and cvt to PorcInvVidDes. A DBNull
                        ' value becomes 0.
                        AncDesde = IIf(Not IsDBNull(rDiasImss("cpt")), rDiasImss("cpt"), 0) ' Vigencia anterior !!! TAMBIEN PRESTACIONES
                        AncHasta = IIf(Not IsDBNull(rDiasImss("pdt")), rDiasImss("pdt"), 0)
                        PorcExRepDes = IIf(Not IsDBNull(rDiasImss("crpt")), rDiasImss("crpt"), 0)
                        PorcEnfPadDes = IIf(Not IsDBNull(rDiasImss("ivt")), rDiasImss("ivt"), 0)
                        PorcInvVidDes = IIf(Not IsDBNull(rDiasImss("cvt")), rDiasImss("cvt"), 0)
                        ' exR_p and exc7 are Integer, so the cvst and ivst values are converted to
                        ' whole numbers. They act as multiples of UMA that cap the base of Total84
                        ' and Total83.
                        exR_p = IIf(Not IsDBNull(rDiasImss("cvst")), rDiasImss("cvst"), 0)
                        exc7 = IIf(Not IsDBNull(rDiasImss("ivst")), rDiasImss("ivst"), 0)
                    End If

                    '49.

                    Total7 = (SBCBimestre - (UMA * 3)) * (AncDesde / 100) * dias_7


                    ' Total7 charges the cpt rate only on the salary above three times UMA, so a
                    ' lower salary makes it negative and it is zeroed here. For example, salary
                    ' 500, UMA 100, rate 1.1 and 14 days give (500−300)×0.011×14 = 30.8.
                    If Total7 < 0 Then
                        Total7 = 0
                    End If

                    '46.
                    Total8 = (SBCBimestre * (AncHasta / 100)) * dias_8
                    '47.
                    Total82 = (SBCBimestre * (PorcExRepDes / 100)) * dias_82
                    '49.
                    If cTrabajador.SueldoIntegrado >= (exc7 * UMA) Then
                        ' The base is capped at exc7 times UMA. With exc7 25 and UMA 100 the cap
                        ' is 2500, so a salary of 3000 is charged on 2500 while a salary of 500 is
                        ' charged on 500.
                        Total83 = ((UMA * exc7) * (PorcEnfPadDes / 100)) * dias_83
                    Else
                        Total83 = (cTrabajador.SueldoIntegrado * (PorcEnfPadDes / 100)) * dias_83
                    End If

                    '48.
                    If cTrabajador.SueldoIntegrado >= (exR_p * UMA) Then
                        ' The base is capped the same way at exR_p times UMA, but with the cvt
                        ' rate and dias_84.
                        Total84 = ((UMA * exR_p) * (PorcInvVidDes / 100)) * dias_84
                    Else
                        Total84 = (cTrabajador.SueldoIntegrado * (PorcInvVidDes / 100)) * dias_84
                    End If


                    If Total7 < 0 Then
                        Total7 = 0
                    End If

                    ' 52A gets only Total83 plus Total84, so it is a portion already included in
                    ' 52, not an additional amount.
                    mCONCEPTOS("52").Total = Total7 + Total8 + Total82 + Total83 + Total84
                    mCONCEPTOS("52A").Total = Total83 + Total84


                End If
            End If
        Catch ex As Exception
            ' Totals assigned before the exception keep their values; the error is only displayed.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    'd52A
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'SE CALCULA EN EL d_52_IMSS_
            With mCONCEPTOS
                ' Only a captured Cap1 overwrites 52A. Otherwise it keeps the value d_52_Imss
                ' wrote. Exento and Gravado are zeroed in both cases.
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


    'd52D 
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' When 52D is not captured, its Total is left untouched; Exento and Gravado are
                ' zeroed either way.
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
    'd53
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured amount is written to both 53 and 45 so the two stay equal. Without a
                ' capture, 53 copies 45, so 45 must already be computed.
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
    'd53A
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Same captured-only pattern as 52D: Total changes only on capture, and Exento and
                ' Gravado are always zeroed.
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
    'd53B
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture sets 53B. Unlike 53A, Exento and Gravado are not reset here.
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    'd53C
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture sets 53C; otherwise the Total is left as it was.
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53D is either captured or derived from the 53 total. It depends on
    ''' d_53_VALES_DESPENSA_ having run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    'a diferencia de las calculadoras de efectivo , se hace abajo en 
                    '-- habilitako  pues ahi salen bien los calculos
                    '-- si se dejara en las formulas de efectivo , registra bien
                    '-- pero no en modo tabla porque no tiene el filtro 
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                        ' For company "002" at month-end with TipoFactor SPA, SNA or SMB, 53D is
                        ' one thousandth of 53; a 53 total of 1000 gives 1. Any other case leaves
                        ' 53D unchanged.
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    'd54

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured 54 with Cap1 set copies it into both 54 and 54A. A captured 54 with
                ' Cap1 zero leaves both untouched.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else

                    ' Without a capture, 54 and 54A mirror concept 42, and both are zeroed when
                    ' the period's TipoNomina is 6.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' No se pagan toma 6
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

    'd54D
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 54D is set only from a capture; otherwise its Total is not changed.
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    'd55
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' TIMSS adds 51, 51B and 51C. It is passed with the PERC, 51A, 52 and NOGR
                    ' totals, so all of these must be computed before 55.
                    Dim TIMSS As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' LoadKardexBasico is called on the worker before CalculaPensionAlimenticia
                    ' receives the worker's company, key and period data.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, TIMSS, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    'INFONAVIT 

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' B= (Sueldo integrado Trabajador/UMA)*%Valor del Credito*dias pagados


        Dim cDIAS As CLS_CONCEPTO
        ' Concept 56 is either taken from a capture or computed from the credit type. Types 1 and
        ' 4 use a percentage of the integrated salary, type 2 a fixed monthly amount, and type 3 a
        ' factor spread over the bimester. Each result is multiplied by a day count.
        Dim cPeriodo As CLS_PERIODO
        Dim CTrabajador As CLS_TRABAJADORc

        Dim rTablaDias() As DataRow

        Dim UMA As Double
        Dim DiasMes As Double
        Dim SBC As Double
        Dim SalMin As Double
        Dim ValorCredito As Double
        Dim CalculaVU As Double
        Dim ValorCreditoD As Double = 0
        Dim Dias As Double

        Try
            cPeriodo = mPERIODO
            CTrabajador = mTRABAJADOR

            'b
            DiasMes = IIf(CTrabajador.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(cPeriodo.FechaInicial.Year, cPeriodo.FechaInicial.Month))
            'b

            Dim vacaciones_Pagadas As Integer
            vacaciones_Pagadas = 0

            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And CTrabajador.CategoriaFactor = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                vacaciones_Pagadas = 1
            End If
            cDIAS = mCONCEPTOS("56")


            'EFECTIVO 

            If cDIAS.Capturado Then
                ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all
                ' three are zero.
                If cDIAS.Cap1 <> 0 Then
                    cDIAS.Total = cDIAS.Cap1
                ElseIf cDIAS.Cap2 <> 0 Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf cDIAS.Cap3 <> 0 Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else

                'MODALIDAD
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one day
                        ' per faltas row of type F, O, P, R or S and one per incapacidades row of
                        ' type I, M or T, dated from the credit start to the period end. For
                        ' example, 15 days, 2 faltas and 1 incapacidad give 12.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            'PROPORCIONAL SI DESCUENTA FALTAS
                            Dim DiasFaltas As Integer
                            Dim sFiltro As String

                            'b168.
                            Dias = mTRABAJADOR.DiasCalculoInfonavit
                            ' Dates are written into the filter as dd/MM/yyyy text. Each matching
                            ' row counts as exactly one day.
                            sFiltro = "(cve146='" & CTrabajador.Clave.Trim & "') and (fha194>='" & Format(CTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(cPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rTablaDias = MOD_TABLAS.gdtFALTAS.Select(sFiltro)
                            DiasFaltas = rTablaDias.Length

                            sFiltro = "(CLAVE_TRABAJADOR='" & CTrabajador.Clave.Trim & "') and (FECHA>='" & Format(CTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(cPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rTablaDias = MOD_TABLAS.gdtINCAPACIDADES.Select(sFiltro)
                            DiasFaltas = DiasFaltas + rTablaDias.Length

                            Dias -= DiasFaltas
                            If Dias <= 0 Then
                                Dias = 0
                            End If
                        Else
                            'PROPORCIONAL NO DESCUENTA FALTAS 
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias = Dias + vacaciones_Pagadas
                        End If
                        '/***Si el credito es de cuota fija porcentual ***/
                        '/*** Descuento = %_Monto * Sueldo_integrado_bimestral ***/
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For credits granted on or before that date, salary divided by UMA
                            ' (or by the minimum wage) selects the gdtDESCUENTOsINFONAVIT row
                            ' where Rango_inferior < ratio ≤ Rango_superior. ValorCredito 20, 25
                            ' or 30 then reads the matching column. If no row matches,
                            ' ValorCreditoD stays 0 and the deduction is 0.
                            If CTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                                CalculaVU = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                Dim dbsubcuenta_1_V As Double = CTrabajador.SueldoIntegrado / CalculaVU 'b174
                                Dim valorRegistro_1_V() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dbsubcuenta_1_V & " AND Rango_superior >= " & dbsubcuenta_1_V)
                                If valorRegistro_1_V.Length > 0 Then
                                    If CTrabajador.ValorCredito = 20 Then
                                        ValorCreditoD = valorRegistro_1_V(0).Item("20%")
                                    ElseIf CTrabajador.ValorCredito = 25 Then
                                        ValorCreditoD = valorRegistro_1_V(0).Item("25%")
                                    ElseIf CTrabajador.ValorCredito = 30 Then
                                        ValorCreditoD = valorRegistro_1_V(0).Item("30%")
                                    Else
                                        ValorCreditoD = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorCreditoD = mTRABAJADOR.ValorCredito
                            End If
                            ' The rate is a percentage of the salary over the days. Rate 20,
                            ' salary 400 and 12 days give 20×(400×12)/100 = 960.
                            cDIAS.Total = ValorCreditoD * (mTRABAJADOR.SueldoIntegrado * Dias) / 100

                            SBC = mTRABAJADOR.SueldoIntegrado '2BO
                            ValorCredito = ValorCreditoD / 100

                            'b172
                            ' Cuota Fija Porcentual (bo172)

                            '/***Si el credito es de cuota fija o VSM ***/
                            '/*** Descuento = UMA(VSM ) * bo172 ***/
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' A type 2 credit is a monthly amount prorated by DiasMes; 3000 over
                            ' 30 days with 15 days gives 1500.
                            cDIAS.Total = (mTRABAJADOR.ValorCredito / DiasMes) * Dias
                            SalMin = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' With FactorSubcidio above zero, the total is factor × ValorCredito ×
                            ' 2 ÷ Dias_Bim × Dias. Factor 0.5, credit 100, Dias_Bim 60 and 15 days
                            ' give 25.
                            If MOD_GLOBAL.gPARAMS02.FactorSubcidio > 0 Then
                                'Subsidio al empleo .... 
                                'b184 (Descuento)=0.5*b79*b165/b111*b168
                                Dim cTemp As Object
                                cTemp = MOD_GLOBAL.gPARAMS02.FactorSubcidio
                                cDIAS.Total = ((cTemp * mTRABAJADOR.ValorCredito * 2) / cPeriodo.Dias_Bim) * Dias
                                SalMin = CDbl(cTemp * mTRABAJADOR.ValorCredito) / 30
                            Else
                                'Cuota Fija (bo172)
                                'Descuento=UMA*FOVI*FACTOR DE 0.50*b168
                                'b175*b174*b183*b168
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                ' Without the factor, UMA takes its place. UMA 100, credit 2,
                                ' Dias_Bim 60 and 15 days give 100×2×2/60×15 = 100.
                                cDIAS.Total = UMA * mTRABAJADOR.ValorCredito * 2 / cPeriodo.Dias_Bim * Dias
                                SalMin = (UMA * mTRABAJADOR.ValorCredito) / 30 'bo173
                            End If

                        End If

                    End If '--? MtrabajadorTipoCredito

                Else
                    cDIAS.Total = 0
                End If '--? MtrabajadorTipoModalidad

            End If '--?CAPTURADO
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'd56B

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 56B changes only when captured, and then takes Cap1.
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
                ' 56A does not check Capturado. It takes the first nonzero of Cap1 to Cap3, and
                ' when all are zero its Total is left as it was rather than set to 0.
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

#End Region

End Class
