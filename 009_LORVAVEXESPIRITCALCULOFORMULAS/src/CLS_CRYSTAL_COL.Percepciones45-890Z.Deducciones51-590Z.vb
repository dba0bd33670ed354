' Computes payroll perception and deduction concepts for one worker and one period. Each routine
' reads and writes entries in a concept collection keyed by code, and may also read year-to-date
' accumulations from a second collection and global parameters from gPARAMS02. Perception routines
' fill Total, Exento and Gravado for their own code, and some add their taxable amount into the
' aggregates PGR1 or PSGR, which the income tax routines read as their base. The tax routines turn
' that base into IMP1, CRED, 51 and 51A using bracket tables, either settling at month end from
' accumulated amounts or projecting the current period to a month. Because later routines read
' totals written by earlier ones, perceptions must run before the tax deductions, and each routine
' catches its own exceptions, reports them in a message box and keeps whatever values it had
' already written.
#Region "Imports"
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region
Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 45 from a captured amount or from worked days by worker category, caps it at a
    ''' daily reference times 15 plus the DPEND days, and splits it into an exempt part limited by a
    ''' monthly cap net of the exemption already used this year.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim mDias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With
            With mCONCEPTOS
                Dim DT As Double

                ' Worked days for the period are the sum of the DVIG, DVAC, SEPD and DPEND totals.
                Dim DiasTrab As Double = .Item("DVIG").Total + _
                                         .Item("DVAC").Total + _
                                         .Item("SEPD").Total + _
                                         .Item("DPEND").Total


                ' Subtracting the difference removes DAUS days while adding DIASO back; e.g. 30
                ' days with 2 DAUS and 1 DIASO give 30 - (2 - 1) = 29.
                DiasTrab -= .Item("DAUS").Total - .Item("DIASO").Total

                Dim DiasTrabAcum As Double = mANUALES.Item("DVIG").AcumuladoMensual + _
                                             mANUALES.Item("DVAC").AcumuladoMensual + _
                                             mANUALES.Item("SEPD").AcumuladoMensual + _
                                             mANUALES.Item("DPEND").AcumuladoMensual

                DiasTrabAcum -= mANUALES.Item("DAUS").AcumuladoMensual - _
                                mANUALES.Item("DIASO").AcumuladoMensual

                ' IIf evaluates both branches and returns Object, so the chosen parameter is
                ' converted to Double on assignment; the cap reference switches only when
                ' AplicaUma is exactly "SI".
                Dim VSM As Double = IIf(.Item("45").AplicaUma = "SI", _
                                        gPARAMS02.UMA_Diario, _
                                        gPARAMS02.SalarioMinimoDf)

                ' The exemption reference is chosen separately from the cap reference, by the
                ' Exento_UMA flag.
                Dim MEX As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, _
                                        gPARAMS02.UMA_Diario, _
                                        gPARAMS02.SalarioMinimoDf)

                '------ VSM por 15 y por dias trabajados
                Dim Limite_VSM As Double = VSM * (15 + .Item("DPEND").Total)


                ' The monthly exemption cap is 30 days of the reference; e.g. a reference of 100
                ' gives 3000.
                Dim Limite_Mex As Double = MEX * 30

                ' Exemption already granted through EX49 this year is removed, so with 1200
                ' accumulated the cap drops to 1800; the next line floors it at zero so an
                ' exhausted cap yields no exemption rather than a negative one.
                Limite_Mex -= mANUALES.Item("EX49").AcumuladoMensual

                Limite_Mex = IIf(Limite_Mex <= 0, 0, Limite_Mex)

                Dim mCalculo As Double = 0
                Dim mExento As Double

                ' A captured amount bypasses the category formula and the Limite_VSM cap, and only
                ' the exemption cap applies to it.
                If .Item("45").Capturado Then

                    If .Item("45").Cap1 <> 0 Then
                        mCalculo = .Item("45").Cap1
                    Else
                        mCalculo = 0
                    End If

                    If mCalculo > Limite_Mex Then
                        mExento = Limite_Mex
                    Else
                        mExento = mCalculo
                    End If
                Else

                    ' Category "C" pays a fraction of salary: daily salary 500, 29 days and
                    ' ValesDespensaCp 0.1 give 1450. Category "S" prorates a fixed monthly amount:
                    ' ValesDespensaSc 900 over 29 days gives 870. Any other category leaves
                    ' mCalculo at 0.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        DT = gPARAMS02.ValesDespensaCp
                        mCalculo = mTRABAJADOR.SueldoDiario * DiasTrab * DT
                    End If

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        DT = gPARAMS02.ValesDespensaSc
                        mCalculo = (DT / 30) * DiasTrab
                    End If

                    ' e.g. a reference of 100 and DPEND 2 give a cap of 1700, so a computed 2000
                    ' is cut to 1700 before the exemption split.
                    If mCalculo > Limite_VSM Then
                        mCalculo = Limite_VSM
                    End If


                    If mCalculo > Limite_Mex Then
                        mExento = Limite_Mex
                    Else
                        mExento = mCalculo
                    End If
                End If

                ' Nothing is written when the amount is zero or negative, so concepts 45, 49, EX49
                ' and PSGR keep their prior values in that case.
                If mCalculo > 0 Then
                    .Item("45").Total = mCalculo
                    .Item("45").Exento = mExento
                    ' The exempt amount is mirrored into 49 and EX49, and EX49 is what later runs
                    ' read back as the annual accumulation when the exemption cap is reduced.
                    .Item("49").Total = mExento
                    .Item("EX49").Total = mExento

                    ' Only the taxable excess goes into PSGR, which d_51_ISPT_ adds to its tax
                    ' base; e.g. a total of 1700 with 1200 exempt adds 500.
                    .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                End If

            End With
        Catch ex As Exception
            ' Errors are reported with the worker key and swallowed, so the payroll run continues
            ' with whatever was assigned before the failure.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 45A to a captured amount or, for periods whose category starts with "M", 10
    ''' percent of daily salary per worked day, then caps it at a daily reference times worked days
    ''' and marks it fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Resetting first means a non-captured run in a period whose category does not
                ' start with "M" ends with 45A at zero.
                .Item("45A").Total = 0


                Dim MontoTrabajador As Double

                mTRABAJADOR.LoadKardexBasico()


                With mPERIODO
                    Dim mDias As Double = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With

                Dim DiasTrab As Double = .Item("DVIG").Total + _
                                        .Item("DVAC").Total + _
                                        .Item("SEPD").Total + _
                                        .Item("DPEND").Total

                ' Here DAUS and DIASO are both subtracted: 30 days with 2 DAUS and 1 DIASO give
                ' 27.
                DiasTrab -= .Item("DAUS").Total - .Item("DIASO").Total

                Dim DiasTrabAcum As Double = mANUALES.Item("DVIG").AcumuladoMensual + _
                                             mANUALES.Item("DVAC").AcumuladoMensual + _
                                             mANUALES.Item("SEPD").AcumuladoMensual + _
                                             mANUALES.Item("DPEND").AcumuladoMensual

                DiasTrabAcum -= mANUALES.Item("DAUS").AcumuladoMensual + _
                                mANUALES.Item("DIASO").AcumuladoMensual

                ' The cap is per worked day: a reference of 100 and 27 days give 2700.
                Dim Limite_Mex As Double = IIf(.Item("45A").AplicaUma = "SI", _
                                               gPARAMS02.UMA_Diario, _
                                               gPARAMS02.SalarioMinimoDf) * DiasTrab


                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else

                    ' e.g. daily salary 500 over 27 days gives 1350, below the 2700 cap.
                    If Mid(mPERIODO.Categoria, 1, 1) = "M" Then
                        .Item("45A").Total = mTRABAJADOR.SueldoDiario * DiasTrab * 0.1
                    End If
                End If

                ' The cap also applies to captured amounts.
                If .Item("45A").Total > Limite_Mex Then
                    .Item("45A").Total = Limite_Mex
                End If


                ' With no exemption the whole amount is Gravado; unlike concept 45, nothing is
                ' added to PSGR or PGR1 here.
                .Item("45A").Exento = 0

                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 46 from the first nonzero capture field, then classifies it as taxable or
    ''' exempt according to gPARAMS02.Subsidio_Incap; a zero parameter skips the concept entirely.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 is days paid at 40 percent of salary (500 × 0.4 × 3 = 600), Cap2 is
                    ' days at full salary (500 × 3 = 1500) and Cap3 is a fixed amount; with all
                    ' three at zero, Total keeps its prior value.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' A value of 1 makes it all taxable and 2 all exempt; any other nonzero value
                    ' leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes concept 50 from the first nonzero capture field and adds it to the taxable aggregate
    ''' PGR1 as a fully taxable amount.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Whatever Total holds is added, including a prior value when no capture field is
                ' set, so this runs once per calculation before the tax routines read PGR1.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as concept 50, for concept 56B: the first nonzero capture wins, the
    ''' amount is added to PGR1 and it is treated as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when the concept is flagged as captured; otherwise the existing
    ''' Total is left alone.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_890Z_AJUSTE_ for the deduction concept 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 51B as the tax attributable to concepts 08A, 31 and 31A when they are
    ''' flagged with Reglamento 86. It compares the tax on a monthly salary with and without a
    ''' monthly equivalent of each amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim ISRtotal, ISRtotal_x_Dia, ISRMes, ISRTrab, ISRTrabPtu, ISRDif, ISRTrabDia As Double
        Dim ISRCal As New CLS_IMPUESTOS
        Dim ISRPtu As New CLS_IMPUESTOS
        Dim ISRCalc As New CLS_IMPUESTOS
        Dim ISR31 As Double
        Dim Col As Integer
        Try
            With mPERIODO
                Dim Dias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With


            With mTRABAJADOR
                ' The monthly salary is approximated as 30 days of the daily salary.
                ISRTrab = .SueldoDiario * 30
            End With

            With mCONCEPTOS
                mCONCEPTOSx = mCONCEPTOS
                ISR31 = 0
                ISRTrabDia = 0
                ISRtotal = 0

                ' ISRCal holds the tax on salary alone, and each concept below is compared against
                ' this baseline.
                ISRCal.CalculoReglamento113SinSubsEmp_(ISRTrab)
                ' A captured 51B replaces the whole computation.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                        ISRMes = .Item("08A").Total
                        ' The amount becomes a monthly equivalent by dividing by 365 and
                        ' multiplying by 30.4, so 36500 gives 3040.
                        ISRTrabDia = ISRMes / 365 * 30.4
                        ISRTrabPtu = ISRTrab + ISRTrabDia
                        ISRPtu.CalculoReglamento113SinSubsEmp_(ISRTrabPtu)
                        ' The extra tax per unit of monthly equivalent is an effective rate
                        ' applied to the full amount: a difference of 304 over 3040 is 0.1, so
                        ' 36500 yields 3650. The zero check avoids dividing by zero when the
                        ' amount is zero.
                        ISRDif = ISRPtu.ISPT - ISRCal.ISPT
                        If ISRTrabDia <> 0 Then
                            ISRtotal_x_Dia = ISRDif / ISRTrabDia
                            ISRtotal = ISRMes * ISRtotal_x_Dia
                        Else
                            ISRtotal = 0
                        End If
                    Else
                        ISRtotal = 0
                    End If

                    ' Results for 31 and 31A accumulate into ISR31, while the 08A result is held
                    ' separately in ISRtotal.
                    If mCONCEPTOS.Item("31").Reglamento = 86 Then
                        ' For 31, only the taxable part (Total minus EX31) enters the calculation.
                        ISRMes = .Item("31").Total - .Item("EX31").Total
                        ISRTrabDia = ISRMes / 365 * 30.4
                        ISRTrabPtu = ISRTrab + ISRTrabDia
                        ISRPtu.CalculoReglamento113SinSubsEmp_(ISRTrabPtu)
                        ISRDif = ISRPtu.ISPT - ISRCal.ISPT
                        If ISRTrabDia <> 0 Then
                            ISRtotal_x_Dia = ISRDif / ISRTrabDia
                            ISR31 = ISR31 + ISRMes * ISRtotal_x_Dia
                        Else
                            ISR31 = ISR31 + 0
                        End If
                    Else
                        ISR31 = ISR31 + 0
                    End If

                    ' 31A uses its full total, with no exempt part removed.
                    If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                        ISRMes = .Item("31A").Total
                        ISRTrabDia = ISRMes / 365 * 30.4
                        ISRTrabPtu = ISRTrab + ISRTrabDia
                        ISRPtu.CalculoReglamento113SinSubsEmp_(ISRTrabPtu)
                        ISRDif = ISRPtu.ISPT - ISRCal.ISPT
                        If ISRTrabDia <> 0 Then
                            ISRtotal_x_Dia = ISRDif / ISRTrabDia
                            ISR31 = ISR31 + ISRMes * ISRtotal_x_Dia
                        Else
                            ISR31 = ISR31 + 0
                        End If
                    Else
                        ISR31 = ISR31 + 0
                    End If

                    ' The sum is floored at zero, so a negative tax difference never produces a
                    ' refund through 51B.
                    .Item("51B").Total = ISR31 + ISRtotal
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the tax calculation to CalculaISRNominaSegunTabla and adds only error reporting.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes income tax IMP1 and employment credit CRED from the PGR1 and PSGR aggregates using
    ''' tables 113 and 115, then nets them into deduction 51 or credit 51A. At month end it settles
    ''' against accumulated amounts; otherwise it projects the period to DiasProyecta days and
    ''' prorates back.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            Dim mDiasProyeccion As Double = gPARAMS02.DiasProyecta
                            Dim LI, CF, EXC, ISR, SUB2, CRE, BASEIMP1, BASEIMP2, BASEDispersion, ISRCorregido As Double
                            Dim TI113, TI114, TI115 As CLS_TABLAS_IMPUESTOS

                            ' Unlike the perception routines, this count includes DIASC and does
                            ' not consider DIASO.
                            Dim DiasTrabajados = .Item("DVIG").Total + _
                                                 .Item("SEPD").Total + _
                                                 .Item("DPEND").Total + _
                                                 .Item("DVAC").Total + _
                                                 .Item("DIASC").Total

                            DiasTrabajados = DiasTrabajados - .Item("DAUS").Total

                            Dim DiasTrabajadosAcum = mANUALES.Item("DVIG").AcumuladoMensual + _
                                               mANUALES.Item("SEPD").AcumuladoMensual + _
                                               mANUALES.Item("DPEND").AcumuladoMensual + _
                                               mANUALES.Item("DVAC").AcumuladoMensual + _
                                               mANUALES.Item("DIASC").AcumuladoMensual

                            DiasTrabajadosAcum = DiasTrabajadosAcum - mANUALES.Item("DAUS").AcumuladoMensual


                            ' With no taxable income, IMP1, SUBS and CRED are zeroed in the Else
                            ' branch.
                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                ' At month end the base is the actual month: accumulated PGR1 and
                                ' PSGR plus this period's amounts.
                                If mPERIODO.IsMesFin Then
                                    BASEIMP1 = IIf(DiasTrabajados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + _
                                                                        .Item("PGR1").Total + _
                                                                        mANUALES.Item("PSGR").AcumuladoMensual + _
                                                                        .Item("PSGR").Total), 0)
                                Else
                                    ' Otherwise the month-to-date income is scaled to DiasProyecta
                                    ' days: 7000 over 7 days with 30.4 projection days gives a
                                    ' base of 30400. Zero worked days give a zero base and avoid
                                    ' dividing by zero.
                                    BASEIMP1 = IIf(DiasTrabajados > 0, (mANUALES.Item("PGR1").AcumuladoMensual + _
                                                                        .Item("PGR1").Total + _
                                                                        mANUALES.Item("PSGR").AcumuladoMensual + _
                                                                        .Item("PSGR").Total) / DiasTrabajados * mDiasProyeccion, 0) ' operando por dias, para proyectar
                                End If

                                ' A captured PGR1 overrides both its Total and the base, ignoring
                                ' accumulations and projection.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    BASEIMP1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    BASEIMP1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    BASEIMP1 = .Item("PGR1").Total
                                End If

                                TI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASEIMP1)
                                TI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASEIMP1)
                                TI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASEIMP1)

                                LI = TI113.LimiteInferior
                                CF = TI113.CuotaFija
                                EXC = TI113.Excedente / 100

                                ' Bracket formula: a base of 10000 with lower limit 8000, rate 20
                                ' and fixed fee 500 gives (2000 × 0.2) + 500 = 900.
                                ISR = ((BASEIMP1 - LI) * EXC) + CF

                                ' Month end subtracts the tax already recorded this month;
                                ' otherwise the projected monthly tax is prorated to the days
                                ' worked, e.g. 900 / 30.4 × 7 ≈ 207.24.
                                If mPERIODO.IsMesFin Then
                                    ISR = ISR - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    ISR = (ISR / mDiasProyeccion) * DiasTrabajados
                                End If

                                .Item("IMP1").Total = ISR

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                .Item("SUBS").Total = 0

                                ' The credit is the fixed amount from table 115 for the same base.
                                CRE = TI115.CuotaFija

                                If mPERIODO.IsMesFin Then
                                    ' At month end the credit is first netted against credit
                                    ' already given, then prorated by DiasTrabajados over
                                    ' mPERIODO.Dias.
                                    CRE = CRE - mANUALES.Item("CRED").AcumuladoMensual
                                    CRE = (CRE / mPERIODO.Dias) * DiasTrabajados
                                Else
                                    CRE = (CRE / mDiasProyeccion) * DiasTrabajados
                                End If

                                .Item("CRED").Total = CRE

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If

                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            ' A positive net becomes deduction 51, and a negative net goes to 51A
                            ' as a negative amount; exactly zero leaves both as they were.
                            ISRCorregido = .Item("IMP1").Total - .Item("CRED").Total

                            If ISRCorregido > 0 Then
                                .Item("51").Total = ISRCorregido
                                .Item("51A").Total = 0
                            ElseIf ISRCorregido < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISRCorregido
                            End If

                            ' The month-end adjustment applies only when there are perceptions in
                            ' the period.
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                                Dim Dias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                                'En Base al Numero de Dias Trabajados en el periodo
                                Dim DIV As Double = 0

                                ' DIV counts this period's and the accumulated worked days, less
                                ' absences and incapacity days; incapacity is taken as an absolute
                                ' value, so either sign reduces DIV.
                                DIV += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                DIV = DIV - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                                DIV += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                DIV = DIV - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                ' With refunds enabled and a negative tax, the negative IMP1 is
                                ' paid back through 800 as a positive amount, and 51A becomes the
                                ' credit prorated to DIV days over the calendar month and made
                                ' negative; e.g. a credit of 300 with 31 days and DIV 31 gives
                                ' -300.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then ' ISR en NEGATIVO

                                    .Item("800").Total = .Item("IMP1").Total * -1 ' ABONO' Por que el IMP1 YA TRAE ;a resta del SUBS

                                    .Item("51").Total = 0 ' rectificacion

                                    .Item("51A").Total = .Item("CRED").Total / Dias * DIV * -1 ' ISN Base en Numero de dias habituales por 30

                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If


                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                    ' Without refunds a negative tax is discarded, and IMP1, CRED,
                                    ' 51 and 51A all become zero.
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0

                                End If

                            End If

                            ' Captured values override everything computed above. 51A is checked
                            ' last, so when both are captured 51A wins and 51 is zeroed.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If

                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("51A").Cap1
                            End If

                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects tax across the pay periods of a month. The current PGR1 is multiplied by the
    ''' periods remaining and added to the accumulated month, that total is taxed with tables 113
    ''' and 115, and the tax and credit still owed are divided evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            Dim LI, CF, EXC, ISR, SUB2, CRE, BASEIMP1, BASEIMP2, BASEDispersion, ISRCorregido As Double
                            Dim TI113, TI114, TI115 As CLS_TABLAS_IMPUESTOS
                            ' Counts the remaining periods including the current one; with 4
                            ' periods in the month and current sequence 2, this gives 3.
                            Dim Semana_Actual As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                            ' Clamped to 1 so the later divisions never divide by zero or by a
                            ' negative count.
                            If Semana_Actual <= 0 Then
                                Semana_Actual = 1
                            End If

                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                BASEIMP1 = .Item("PGR1").Total
                            Else
                                ' e.g. a current 2000, 3 remaining periods and 2000 accumulated
                                ' give a projected month of 8000.
                                BASEIMP1 = (.Item("PGR1").Total * Semana_Actual) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If


                            ' This is checked after any captured override, so a captured PGR1 of
                            ' zero or less zeroes IMP1, CRED and SUBS.
                            If .Item("PGR1").Total > 0 Then

                                TI113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASEIMP1)
                                TI114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASEIMP1)
                                TI115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASEIMP1)

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    LI = TI113.LimiteInferior
                                    CF = TI113.CuotaFija
                                    EXC = TI113.Excedente / 100

                                    ISR = ((BASEIMP1 - LI) * EXC) + CF

                                    ' Subtracting the tax already recorded this month leaves the
                                    ' amount still owed for the month.
                                    .Item("IMP1").Total = ISR - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    CRE = TI115.CuotaFija

                                    .Item("CRED").Total = CRE - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' The division also applies to captured IMP1 and CRED, so a
                                ' captured 600 with 3 periods left becomes 200.
                                .Item("IMP1").Total = .Item("IMP1").Total / Semana_Actual
                                .Item("CRED").Total = .Item("CRED").Total / Semana_Actual

                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0
                            End If

                            ' Uses the same netting as d_51_ISPT_: positive goes to 51, negative
                            ' to 51A, and zero leaves both unchanged.
                            ISRCorregido = .Item("IMP1").Total - .Item("CRED").Total

                            If ISRCorregido > 0 Then

                                .Item("51").Total = ISRCorregido
                                .Item("51A").Total = 0
                            ElseIf ISRCorregido < 0 Then

                                .Item("51").Total = 0
                                .Item("51A").Total = ISRCorregido
                            End If

                            ' A captured 51 or 51A takes the first nonzero capture field. If all
                            ' capture fields are zero, Total stays as computed but the other
                            ' concept is still zeroed, and because 51A is checked second it wins
                            ' when both are captured.
                            If .Item("51").Capturado Then

                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If

                                .Item("51A").Total = 0
                            End If

                            If .Item("51A").Capturado Then
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0
                            End If


                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged and adding
    ''' only error reporting.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

End Class
