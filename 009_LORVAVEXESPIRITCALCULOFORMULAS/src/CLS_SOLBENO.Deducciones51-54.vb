' Computes one worker's payroll deductions for one period: withheld income tax and its split into
' withholding or credit, tax on special items, the employee social security quota, extraordinary
' union dues and the savings fund contribution. Every function reads and writes Total values in
' the shared concept collection, keyed by code strings such as "IMP1", "CRED", "51" and "51A", and
' most also read the month-to-date AcumuladoMensual values of a second collection. A captured
' value (Capturado with Cap1 to Cap3) generally overrides what the code would compute. Call order
' matters: d_51_ISPT_ fills IMP1 and CRED before splitting them into 51 and 51A;
' d_51x_REGLAMENTO_86_ zeroes those same concepts in some special periods, so that only holds if
' it runs afterwards; d_54_FONDO_AHORRO_ copies concept 42, so 42 must already be computed. Each
' function catches its own errors and shows them in a message box, leaving the concepts partly
' updated.
#Region "Imports"
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CORE
Imports LORVAVEX.DATA.COMPONENTES.Componentes
Imports LORVAVEX.DATA
#End Region

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "ISPT"

#Region "ISPT dados por la patronal artículo 85 DE LA LEY DEL ISPT."
    ''' <summary>
    ''' Converts the period's taxable income into a 30-day monthly figure, looks up the bracket in
    ''' tables 113 and 115 by that figure, and prorates the tax (IMP1) and the credit (CRED) over
    ''' the days paid. After the first period of the month it subtracts what was already withheld or
    ''' credited this month. The net result goes to 51 when positive, or to 51A as a negative value
    ''' otherwise. The function sets no return value; its results live only in CONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim LimAli As Double
            Dim CuoFij As Double
            Dim Exce As Double
            Dim ISRDet As Double ''En Tablas Mensuales
            Dim SubEmp As Double
            Dim CreAplic As Double
            Dim PagAFavor As Double
            Dim GrabableMens As Double
            'CREDITO
            Dim DiasPagados As Double = CONCEPTOS.Item("DVIG").Total +
                                        CONCEPTOS.Item("DVAC").Total +
                                        CONCEPTOS.Item("DPEND").Total +
                                        CONCEPTOS.Item("DPXP").Total

            ' Days already paid in earlier periods of the same month; used only when the period is
            ' not the first of the month.
            Dim AcumuladoDiasPagos As Double =
                                            ANUALES.Item("DVIG").AcumuladoMensual +
                                            ANUALES.Item("DPEND").AcumuladoMensual +
                                            ANUALES.Item("DVAC").AcumuladoMensual +
                                            ANUALES.Item("DPXP").AcumuladoMensual
            ''Para cambiar el cálculo de mesual
            If PERIODO.IsMesInicio Then
                ' Guards the division below; with no paid days the monthly base is zero. Example:
                ' PGR1 4000 plus PSGR 1000 over 15 paid days gives 5000 / 15 * 30 = 10000.
                If DiasPagados > 0 Then ''OBLIGATORIO
                    GrabableMens = ((CONCEPTOS.Item("PGR1").Total +
                                    CONCEPTOS.Item("PSGR").Total) /
                                   DiasPagados * 30)
                Else
                    GrabableMens = 0
                End If

            Else
                ' Later periods of the month pool current and month-to-date taxable amounts and
                ' days before scaling to 30 days. Example: 5000 now plus 5000 accumulated over 15
                ' + 15 days gives 10000 / 30 * 30 = 10000.
                GrabableMens = CONCEPTOS.Item("PGR1").Total +
                               ANUALES.Item("PGR1").AcumuladoMensual +
                               CONCEPTOS.Item("PSGR").Total +
                               ANUALES.Item("PSGR").AcumuladoMensual
                If DiasPagados + AcumuladoDiasPagos <> 0 Then
                    GrabableMens = GrabableMens / (DiasPagados + AcumuladoDiasPagos)
                    GrabableMens = GrabableMens * 30
                Else
                    GrabableMens = 0
                End If
            End If
            ''GRABABLE
            If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                ' A nonzero PGR1 capture replaces its total, and the base is rebuilt from PGR1
                ' alone over the current days. This ignores PSGR and the month-to-date values,
                ' even in later periods of the month.
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                If DiasPagados <> 0 Then
                    GrabableMens = CONCEPTOS.Item("PGR1").Total / DiasPagados * 30
                Else
                    GrabableMens = 0
                End If
            End If

            ' All three tables are chosen by the same monthly base, so the tax and the credit come
            ' from the bracket containing GrabableMens.
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GrabableMens)
            Dim TablaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GrabableMens)
            Dim TablaCreditos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GrabableMens)
            ''TABLA 113 DE ISPT
            LimAli = TablaISPT.LimiteInferior
            CuoFij = TablaISPT.CuotaFija
            ' Excedente is held as a percentage. Example: base 10000, LimiteInferior 8000,
            ' Excedente 20 and CuotaFija 500 give (2000 * 0.20) + 500 = 900 of monthly tax.
            Exce = TablaISPT.Excedente / 100
            ISRDet = ((GrabableMens - LimAli) * Exce) + CuoFij

            If PERIODO.IsMesInicio Then
                ' First period: monthly tax per day times days paid, e.g. 900 / 30 * 15 = 450.
                CONCEPTOS.Item("IMP1").Total = (ISRDet / 30) * DiasPagados
            Else
                ' Later periods: tax owed for all days paid this month minus tax already withheld
                ' this month, e.g. 900 / 30 * 30 - 450 = 450. This can turn negative when earlier
                ' periods withheld more.
                CONCEPTOS.Item("IMP1").Total = ((ISRDet / 30) * (DiasPagados + AcumuladoDiasPagos)) -
                                               ANUALES.Item("IMP1").AcumuladoMensual
            End If

            ' A captured IMP1 replaces the computed tax but keeps the same table-based credit.
            If CONCEPTOS.Item("IMP1").Capturado Then
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
            End If
            ''TABLA 114 DE SUBSIDIO EMPLEADOS
            CONCEPTOS.Item("SUBS").Total = 0

            ''TABLA 115 PARA CREDITO AL SALARIO (EMPLEADO)
            CreAplic = TablaCreditos.CuotaFija
            Dim varca As Double
            If PERIODO.IsMesInicio Then
                ' The credit is prorated the same way as the tax: per day of a 30-day month, less
                ' the month-to-date credit in later periods.
                CONCEPTOS.Item("CRED").Total = (CreAplic / 30) * DiasPagados
            Else
                CONCEPTOS.Item("CRED").Total = ((CreAplic / 30) * (DiasPagados + AcumuladoDiasPagos)) -
                                               ANUALES.Item("CRED").AcumuladoMensual
            End If
            ' The credit override checks only for a nonzero Cap1, not the Capturado flag, so a
            ' captured zero does not replace the computed credit.
            If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            End If

            ' Net between tax and credit. A positive net becomes withholding in 51; zero or a
            ' negative net goes to 51A unchanged, so 51A holds the credit in favour as a negative
            ' amount.
            PagAFavor = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total

            If PagAFavor > 0 Then
                CONCEPTOS.Item("51").Total = PagAFavor
                CONCEPTOS.Item("51A").Total = 0
            Else
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = PagAFavor
            End If

            ' Only in the last period of the month and only with positive perceptions is a
            ' negative tax treated as a refund or cleared. DiasMes is the calendar length of the
            ' month that holds FechaInicial.
            If PERIODO.IsMesFin And CONCEPTOS.Item("PERC").Total > 0 Then
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim DiasSubsidio As Double = 0
                ' Subsidy days are the current DVIG, SEPD, DPEND and DVAC days minus absences and
                ' the absolute value of incapacity days, then the same count for the month to date
                ' is added.
                DiasSubsidio += CONCEPTOS.Item("DVIG").Total +
                                CONCEPTOS.Item("SEPD").Total +
                                CONCEPTOS.Item("DPEND").Total +
                                CONCEPTOS.Item("DVAC").Total
                DiasSubsidio = DiasSubsidio - (CONCEPTOS.Item("DAUS").Total +
                                               IIf(CONCEPTOS.Item("DINCAP").Total < 0, CONCEPTOS.Item("DINCAP").Total * -1, CONCEPTOS.Item("DINCAP").Total))
                DiasSubsidio += ANUALES.Item("DVIG").AcumuladoMensual +
                                ANUALES.Item("SEPD").AcumuladoMensual +
                                ANUALES.Item("DPEND").AcumuladoMensual +
                                ANUALES.Item("DVAC").AcumuladoMensual
                DiasSubsidio = DiasSubsidio - (ANUALES.Item("DAUS").AcumuladoMensual +
                                               IIf(ANUALES.Item("DINCAP").AcumuladoMensual < 0, ANUALES.Item("DINCAP").AcumuladoMensual * -1, ANUALES.Item("DINCAP").AcumuladoMensual))

                ' With the refund flag set, the negative tax becomes a positive amount in concept
                ' 800, and 51A becomes the credit prorated over subsidy days. Example: CRED 300,
                ' DiasMes 30, DiasSubsidio 28 gives 51A = -280.
                If TRABAJADOR.Aplica_Dev_ISR And CONCEPTOS.Item("IMP1").Total < 0 Then
                    CONCEPTOS.Item("800").Total = CONCEPTOS.Item("IMP1").Total * -1
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("CRED").Total / DiasMes * DiasSubsidio * -1
                    If CONCEPTOS.Item("PERC").Total <= 0 Then
                        CONCEPTOS.Item("IMP1").Total = 0
                        CONCEPTOS.Item("CRED").Total = 0
                        CONCEPTOS.Item("800").Total = 0
                    End If
                ElseIf Not TRABAJADOR.Aplica_Dev_ISR And CONCEPTOS.Item("IMP1").Total < 0 Then
                    ' Without the refund flag, a negative tax clears tax, credit, withholding and
                    ' credit in favour for the period.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = 0
                End If
            End If

            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3; when all three are
            ' zero, the last branch sets Total to zero. The captured value is applied after every
            ' computed adjustment above.
            If CONCEPTOS.Item("51").Capturado Then
                If CONCEPTOS.Item("51").Cap1 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                ElseIf CONCEPTOS.Item("51").Cap1 = 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                End If
            End If

            ' Same capture precedence for 51A, applied independently, so both 51 and 51A can end
            ' up nonzero when both are captured.
            If CONCEPTOS.Item("51A").Capturado Then
                If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                ElseIf CONCEPTOS.Item("51A").Cap1 = 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                End If
            End If

        Catch ex As Exception
            ' The message names the worker's key so the failing worker can be found; the concepts
            ' keep whatever was written before the error.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISPT ProyectadoMeses"
    ''' <summary>
    ''' Projects the current period's taxable income over the periods left in the month, computes
    ''' the monthly tax and credit on that projection, subtracts what has been withheld or credited
    ''' so far this month, and spreads the rest evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim GrabableMens As Double
            Dim LimAli As Double
            Dim CuoFij As Double
            Dim Exce As Double
            Dim ISRDet As Double ''En Tablas Mensuales
            Dim SubEmp As Double
            Dim CreAplic As Double
            Dim PagAFavor As Double
            Dim SecuenciaProy As Integer
            ' Periods left in the month, counting the current one. Example: 4 periods in the month
            ' at period 2 gives 3. It is kept at least 1 so the divisions below never divide by
            ' zero.
            SecuenciaProy = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If SecuenciaProy <= 0 Then SecuenciaProy = 1

            ' A captured PGR1 is treated as the whole monthly base, with neither projection nor
            ' month-to-date amounts added.
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                GrabableMens = CONCEPTOS.Item("PGR1").Total
            Else
                ' Example: PGR1 2500 projected over 3 periods plus 2500 accumulated gives a
                ' monthly base of 10000.
                GrabableMens = (CONCEPTOS.Item("PGR1").Total * SecuenciaProy) +
                               ANUALES.Item("PGR1").AcumuladoMensual
            End If
            ''GRABABLE
            If CONCEPTOS.Item("PGR1").Total > 0 Then

                Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GrabableMens)
                Dim TablaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GrabableMens)
                Dim TablaCreditos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GrabableMens)
                ''TABLA 113 DE ISPT
                If Not CONCEPTOS.Item("IMP1").Capturado Then
                    LimAli = TablaISPT.LimiteInferior
                    CuoFij = TablaISPT.CuotaFija
                    Exce = TablaISPT.Excedente / 100
                    ISRDet = ((GrabableMens - LimAli) * Exce) + CuoFij
                    ' Monthly tax on the projected base minus tax already withheld this month; the
                    ' remainder is spread in the steps below.
                    CONCEPTOS.Item("IMP1").Total = ISRDet - ANUALES.Item("IMP1").AcumuladoMensual
                Else
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                End If

                ''TABLA 115 PARA CREDITO AL SALARIO (EMPLEADO)
                If Not CONCEPTOS.Item("CRED").Capturado Then
                    CreAplic = TablaCreditos.CuotaFija
                    CONCEPTOS.Item("CRED").Total = CreAplic - ANUALES.Item("CRED").AcumuladoMensual
                Else
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                End If

                ' Both values, captured ones included, are divided by the remaining periods.
                ' Example: 900 of tax minus 225 withheld over 3 periods gives 225 per period.
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Total / SecuenciaProy
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Total / SecuenciaProy
            Else
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0 ''REF AL CALCULO
                CONCEPTOS.Item("SUBS").Total = 0 ''REF AL CALCULO
            End If

            ' Unlike d_51_ISPT_, a net of exactly zero leaves 51 and 51A as they were.
            PagAFavor = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            If PagAFavor > 0 Then
                CONCEPTOS.Item("51").Total = PagAFavor
                CONCEPTOS.Item("51A").Total = 0
            ElseIf PagAFavor < 0 Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = PagAFavor
            End If

            ' A captured 51 or 51A clears the other one. If both are captured, the 51A check runs
            ' second and wins.
            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If
            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                CONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''Agosto 2016
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All of the work, including how Operacion is used, happens in MOD_FUNCIONES; this
            ' wrapper only adds the error message.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
#End Region

#Region "dd_ISPT SEGUN TABLA Dic 2017"
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to MOD_FUNCIONES without the month-to-date collection, so only
            ' current-period concepts are passed.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "ISR dados por la patronal artículo 85 del ISR INDEMNIZACION REGLAMENTO 86.(51C)"
    ''' <summary>
    ''' Without a capture, the 51C total is left as it was; exempt and taxed parts are cleared
    ''' either way.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado = True Then .Item("51C").Total = .Item("51C").Cap1

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR dados por la patronal artículo 85 del ISR  AJUSTE ANUAL REGLAMENTO 86.(51D)"
    ''' <summary>
    ''' Same pattern as 51C: a captured Cap1 becomes the total, and exempt and taxed parts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado = True Then .Item("51D").Total = .Item("51D").Cap1

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Computes the tax on items 30, 21 and 29 when they are marked Reglamento 86. Each item's
    ''' amount is prorated to 30 days and added to the monthly salary. The tax increase over the
    ''' salary-only tax, divided by the prorated amount, gives a rate that is applied to the item's
    ''' whole amount. Example: daily salary 300 gives 9000 a month; a taxable 3650 prorates to 300;
    ''' if tax(9300) - tax(9000) = 60, the rate is 0.2 and the tax is 730. The three results are
    ''' summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SueldoDiario As Double
        Dim SueldoMensual As Double
        Dim Monto49Sem As Double
        Dim Monto48Mens As Double
        Dim Monto49Sem2 As Double
        Dim Monto50Sem As Double
        Dim Monto86 As Double
        Dim Monto49 As Double

        Dim ImpuestoPeriodo As Double
        Dim ImpuestoSemana1 As Double
        Dim ImpuestoSemana2 As Double
        Dim Difer As Double
        Dim Taza As Double
        Dim Monto103 As Double
        Dim Monto900 As Double
        Dim Monto21 As Double
        Dim Monto1010 As Double
        Dim Monto1009 As Double
        Dim Monto29 As Double
        Dim Impuesto1B As Double
        Dim Impuesto1E As Double
        Dim Impuesto46 As Double
        Dim impuesto30, TotalMonto30, MontoSem30, ImporteSem1 As Double
        Dim impuesto21, TotalMonto21, MontoSem21, ImporteSem2 As Double
        Dim impuesto29, TotalMonto29, MontoSem29, ImporteSem3 As Double
        Dim DiasBase As Integer

        Dim Isp As New CLS_IMPUESTOS
        Dim Isp1B As New CLS_IMPUESTOS
        Dim Isp2 As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS

            DiasBase = 30
            SueldoDiario = mTRABAJADOR.SueldoDiario
            SueldoMensual = SueldoDiario * DiasBase

            ' The salary-only tax in Isp.ISPT is the common baseline for every item's tax
            ' difference below.
            Isp.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            If CONCEPTOS.Item("30").Reglamento = 86 Then

                If CONCEPTOS.Item("51B").Capturado = True Then
                    impuesto30 = CONCEPTOS.Item("51B").Cap1
                Else
                    ' Only the taxed part of item 30, its total minus the exempt EX30, is prorated
                    ' and taxed.
                    TotalMonto30 = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                    MontoSem30 = TotalMonto30 / 365 * DiasBase
                    ImporteSem1 = SueldoMensual + MontoSem30
                    Isp1B.CalculoReglamento113SinSubsEmp_(ImporteSem1)
                    Difer = Isp1B.ISPT - Isp.ISPT
                    If MontoSem30 <> 0 Then
                        Taza = Difer / MontoSem30
                        impuesto30 = TotalMonto30 * Taza
                    Else
                        impuesto30 = 0
                    End If

                    ' A captured nonzero 890Z or 590Z (the annual adjustment concepts written by
                    ' d_51D_AjusteAnualIspt) suppresses the tax on item 30.
                    If (mCONCEPTOS.Item("890Z").Capturado Or mCONCEPTOS.Item("590Z").Capturado) And (mCONCEPTOS.Item("890Z").Cap1 <> 0 Or mCONCEPTOS.Item("590Z").Cap1 <> 0) Then
                        impuesto30 = 0
                    End If
                End If

            Else
                impuesto30 = 0
            End If

            If CONCEPTOS.Item("21").Reglamento = 86 Then
                ' Item 21 uses the same marginal-rate method on its total minus the exempt EX21.
                TotalMonto21 = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
                MontoSem21 = TotalMonto21 / 365 * DiasBase
                ImporteSem2 = SueldoMensual + MontoSem21
                Isp2.CalculoReglamento113SinSubsEmp_(ImporteSem2)
                Difer = Isp2.ISPT - Isp.ISPT
                If MontoSem21 <> 0 Then
                    Taza = Difer / MontoSem21
                    impuesto21 = TotalMonto21 * Taza
                Else
                    impuesto21 = 0
                End If

            Else
                impuesto21 = 0
            End If

            If CONCEPTOS.Item("29").Reglamento = 86 Then
                ' Item 29 is taxed on its full total with no exempt part subtracted. It reuses
                ' item 21's working variables and Isp2, but impuesto21 already holds item 21's
                ' result, so that result is unchanged.
                TotalMonto21 = CONCEPTOS.Item("29").Total
                MontoSem21 = TotalMonto21 / 365 * DiasBase
                ImporteSem2 = SueldoMensual + MontoSem21
                Isp2.CalculoReglamento113SinSubsEmp_(ImporteSem2)
                Difer = Isp2.ISPT - Isp.ISPT
                If MontoSem21 <> 0 Then
                    Taza = Difer / MontoSem21
                    impuesto29 = TotalMonto21 * Taza
                Else
                    impuesto29 = 0
                End If
            Else
                impuesto29 = 0
            End If

            ' A captured 51B wins over the computed sum. Otherwise the sum is floored at zero, so
            ' negative tax differences never create a credit.
            If CONCEPTOS.Item("51B").Capturado = True Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
            Else
                CONCEPTOS.Item("51B").Total = impuesto30 + impuesto21 + impuesto29
                If CONCEPTOS.Item("51B").Total < 0 Then CONCEPTOS.Item("51B").Total = 0
            End If

            ' Periods flagged IsEspecial but not IsEspecial2 carry no regular tax, so tax, credit,
            ' withholding and credit in favour are cleared.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                CONCEPTOS.Item("51A").Total = 0
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured 51D adjustment into two concepts: a negative Cap1 goes to 890Z as a
    ''' positive amount, and a positive Cap1 goes to 590Z. 51D is then fully reset, including its
    ''' Capturado flag, so a second call finds nothing to move. A captured zero just clears it.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * (-1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the employee social security quota (52) from the integrated daily salary, the most
    ''' recent rate row and several day counts, and stores the capped components separately in 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim Umas As Double
            Dim UmasD As Double
            Dim cpt As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer
            Dim Tipo As Integer
            Dim RowsUmas As DataRow()
            Dim dr As DataRow
            Dim RegistroPatronal(), pdte, Empresa, Salario As String
            Dim Years As Integer

            Dim AnualD1, AnualD2, AnualD3, AnualD4, AnualD5 As Double
            Dim UmasM1, UmasM2, UmasM3, UmasM4, UmasM5 As Double
            Dim PatronM1, PatronM2, PatronM3, PatronM4, PatronM5 As Double
            Dim TrabM1, TrabM2, TrabM3, TrabM4, TrabM5 As Double
            Dim M1, M2, M3, M4, M5 As Integer
            Dim ConceptoConfianza As Integer

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' Both base units use the daily UMA when concept 52 has AplicaUma "SI", and the
            ' minimum wage parameter otherwise.
            UmasD = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Umas = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasB2 As Integer = ANUALES.Item("DAUS").AcumuladoMensual

            DiasB2 = DiasB2 - (ANUALES.Item("DINCAP").AcumuladoMensual + ANUALES.Item("DIASM").AcumuladoMensual +
                                                                                     ANUALES.Item("DIAST").AcumuladoMensual)
            If Years >= 7 Then
                DiasB2 = DiasB2 - 7
            Else
                DiasB2 = 0
            End If

            ' Current absence days less incapacity, DIASM and DIAST days; this also reduces the
            ' day counts used by the capped components below.
            Dim DiasB As Integer = CONCEPTOS.Item("DAUS").Total
            DiasB = DiasB - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total +
                                                                                     CONCEPTOS.Item("DIAST").Total)
            Dim DiasD As Integer
            DiasD = DiasB2 + DiasB
            DiasD = IIf(DiasD < 0, 0, DiasD)
            ''CALCULO DE LOS DIAS INTERNOS
            Dim DiasMensIntern As Integer = CONCEPTOS.Item("DVIG").Total +
                                           CONCEPTOS.Item("DPEND").Total +
                                           CONCEPTOS.Item("DVAC").Total +
                                           CONCEPTOS.Item("SEPD").Total
            Dim DiasConfianza As Integer = 0

            ' Adds one day for "C" category workers in 31-day months, but only in the last period
            ' of a period category starting with Q or M and only when the PagoConfianza parameter
            ' is on.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
               mPERIODO.IsMesFin = True And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                DiasConfianza = 1
            End If


            CONCEPTO = mCONCEPTOS.Item("52")
            DiasMensIntern += DiasConfianza
            ' The first three day counts are the same internal days less incapacity, DIASM and
            ' DIAST; the two capped components also subtract DiasB. All five are floored at zero
            ' further below.
            Dim DiasB2In As Integer = DiasMensIntern - (CONCEPTOS.Item("DINCAP").Total +
                                                        CONCEPTOS.Item("DIASM").Total +
                                                        CONCEPTOS.Item("DIAST").Total)

            Dim DiasBCInt As Integer = DiasMensIntern - (CONCEPTOS.Item("DINCAP").Total +
                                                         CONCEPTOS.Item("DIASM").Total +
                                                         CONCEPTOS.Item("DIAST").Total)

            Dim DiasBPatIntt As Integer = DiasMensIntern - (CONCEPTOS.Item("DINCAP").Total +
                                                          CONCEPTOS.Item("DIASM").Total +
                                                          CONCEPTOS.Item("DIAST").Total)

            Dim DiasD2In As Integer = DiasMensIntern - DiasB - (CONCEPTOS.Item("DINCAP").Total +
                                                               CONCEPTOS.Item("DIASM").Total +
                                                               CONCEPTOS.Item("DIAST").Total)
            Dim DiasDPatIntt As Integer = DiasMensIntern - DiasB - (CONCEPTOS.Item("DINCAP").Total +
                                                            CONCEPTOS.Item("DIASM").Total +
                                                            CONCEPTOS.Item("DIAST").Total)

            DiasB2In = IIf(DiasB2In < 0, 0, DiasB2In)
            DiasBCInt = IIf(DiasBCInt < 0, 0, DiasBCInt)
            DiasBPatIntt = IIf(DiasBPatIntt < 0, 0, DiasBPatIntt)
            DiasD2In = IIf(DiasD2In < 0, 0, DiasD2In)
            DiasDPatIntt = IIf(DiasDPatIntt < 0, 0, DiasDPatIntt)
            ' A capture wins. Otherwise, an integrated salary below the minimum wage parameter
            ' times 1.0452 pays no quota.
            If CONCEPTO.Capturado Then
                CONCEPTO.Total = CONCEPTO.Cap1
            ElseIf TRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then ''VIGENTE
                CONCEPTOS.Item("52").Total = 0
            Else
                Dim PrimaAnual As Double = ((CONCEPTOS.Item("DVAC").Total * CONCEPTOS.Item("21").Total) + CONCEPTOS.Item("30").Total) / 365 ''VIGENTE

                Dim MontoPrimas As Double = (CONCEPTOS.Item("10").Total +
                                     CONCEPTOS.Item("19").Total +
                                     CONCEPTOS.Item("18").Total +
                                     CONCEPTOS.Item("17").Total +
                                     CONCEPTOS.Item("45").Total) / DiasMensIntern

                Dim SDI As Double = TRABAJADOR.SueldoIntegrado
                ' Takes the latest rate row dated no later than now. With no row, every rate stays
                ' 0 and the computed quota is 0.
                RowsUmas = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If RowsUmas.Length > 0 Then
                    dr = RowsUmas(0)
                    cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                    pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                    crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                    ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                    cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                    cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                    ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                End If
                ''ENFERMEDAD GENERAL
                AnualD1 = (SDI - (Umas * 3)) * (cpt / 100) * DiasB2In
                If AnualD1 < 0 Then AnualD1 = 0

                AnualD2 = SDI * (pdt / 100) * DiasBCInt
                AnualD3 = SDI * (crpt / 100) * DiasBPatIntt
                ' The base for ivt is the integrated salary capped at ivst base units; cvt below
                ' uses the same capping with cvst.
                If TRABAJADOR.SueldoIntegrado >= (ivst * Umas) Then
                    UmasM4 = (Umas * ivst)
                    AnualD4 = UmasM4 * (ivt / 100) * DiasD2In
                Else
                    PatronM4 = TRABAJADOR.SueldoIntegrado
                    AnualD4 = PatronM4 * (ivt / 100) * DiasD2In
                End If

                If TRABAJADOR.SueldoIntegrado >= (cvst * Umas) Then
                    UmasM5 = (Umas * cvst)
                    AnualD5 = UmasM5 * (cvt / 100) * DiasDPatIntt
                Else
                    TrabM5 = TRABAJADOR.SueldoIntegrado
                    AnualD5 = TrabM5 * (cvt / 100) * DiasDPatIntt
                End If

                If AnualD1 < 0 Then AnualD1 = 0
                ' 52 is the sum of all five components; 52A keeps only the two salary-capped
                ' components.
                CONCEPTOS.Item("52").Total = AnualD1 + AnualD2 + AnualD3 + AnualD4 + AnualD5
                CONCEPTOS.Item("52A").Total = AnualD4 + AnualD5
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

#Region "CUOTA SINDICAL EXTRAORDINARIA (53A)"
    ''' <summary>
    ''' Same pattern as 51C: a captured Cap1 becomes the total, and exempt and taxed parts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado = True Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Aportación al fondo de ahorro voluntario  (54)"
    ''' <summary>
    ''' Sets both 54 and 54A to the same amount: the captured Cap1 if there is one, otherwise the
    ''' current total of concept 42. Balances are copied from the balance collection only in the
    ''' uncaptured case, and only for entries that exist there.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mSALDOS.Item("54") IsNot Nothing Then .Item("54").Saldo = mSALDOS.Item("54").Saldo
                    If mSALDOS.Item("54A") IsNot Nothing Then .Item("54A").Saldo = mSALDOS.Item("54A").Saldo
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
