' Payroll day-count and exemption formulas fill in the concept collection for one worker and one
' period, each reading and writing Total and Cap1 on keyed concepts. In most day formulas, a
' concept marked Capturado keeps its typed value. Otherwise the formula counts rows in an absence
' or vacation table within a date window, or combines totals that other formulas have already
' written. The results chain: absence and vacation counts feed DVIG and DNOM, DNOM and SEPD read
' each other's totals, and the exempt figures flow from the concepts into EX49, EXEN, EXDED and
' EXNDE, so the calling order decides what each formula sees. On any exception a formula shows the
' message box and returns, leaving whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.SECUENCIAL
Imports LORVAVEX.ESPIRIT.BASEDATOS

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    'FORMULAS.
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only the two DAUS fields are written, and only when gPARAMS02.PagoVigencia is "NO". DAUS
        ' becomes the sum of the five concepts DIASF, DIASO, DIASP, DIASR and DIASS, for example
        ' 1+0+2+0+0 = 3 days. c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia later overwrite DAUS.Total
        ' with a wider eight-concept sum that also includes DINCAP, DIASM and DIAST.
        Try
            '********************************************************************************************************************
            'PERCEPCIONES
            'ESTA FORMULA UNICAMENTE CALCULA EL TOTAL DE DIAS QUE FALTAN DESCONTAR POR FALTAS , INCAPACIDADES , PERMISOS Y SAR
            '********************************************************************************************************************
            Dim FechaFinal As Date
            Dim FechaInicial As Date
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'POR AUSENTISMOS SE DETERMINA EL  DIAS PAGADOS POR FALTAS DENTRO DEL PERIODO
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'POR AUSENTISMOS SE DETERMINA EL  DIAS PAGADOS POR FALTAS DENTRO DEL PERIODO

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                                ' other value selects its calendar dates.
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If

                            ' A last movement date that falls inside the window moves the start of
                            ' the window forward to that date.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Cap1 and Total are summed separately, so DAUS.Cap1 reflects the
                            ' captured values of its parts and DAUS.Total reflects their
                            ' calculated values.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    '*****************************************************PERCEPCIONES
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DPE is counted from the worker's own absence table rather than the shared one. It always
        ' uses the period's calendar dates and does not check PagoVigencia. Unlike the formulas
        ' that follow, it also ignores the last movement date.
        Dim i As Integer
        Dim DT_AUSENTISMOSc As DataTable
        Dim TRABAJADORc As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Dim WHERE As String
        i = 0
        Try
            TRABAJADORc = mTRABAJADOR


            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            '******************************************************************************************************************************************************************************
            'DEDUCCIONES
            '******************************************************************************************************************************************************************************
            If CONCEPTOS("DPE").Capturado = True Then
                CONCEPTOS.Item("DPE").Total = CONCEPTOS.Item("DPE").Cap1
            Else
                ' If GetAusentismos returns Nothing, i keeps its starting value of 0, so DPE.Total
                ' becomes 0 instead of raising an error.
                DT_AUSENTISMOSc = TRABAJADORc.GetAusentismos()
                If DT_AUSENTISMOSc IsNot Nothing Then
                    ' In a DataTable.Select filter, dates between # signs are read as MM/dd/yyyy
                    ' literals. This filter therefore compares true dates, with both ends
                    ' inclusive, and counts only rows whose tipo_ausentismo is 'PE'.
                    WHERE = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    i = DT_AUSENTISMOSc.Select(WHERE).Length()
                End If
                ' Each matching row counts as one day. For example, three PE rows inside the
                ' period make DPE.Total 3.
                CONCEPTOS.Item("DPE").Total = i
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DIASC counts type 'C' rows for this worker in the shared gdtAUSENTISMOSc table inside
        ' the absence window. When PagoVigencia is not "NO" and nothing is captured, DIASC.Total
        ' is left as it was.
        Try
            '******************************************************************************************************************************************************************************
            'DEDUCCIONES
            '******************************************************************************************************************************************************************************
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim WHERE As String
            Dim NUM_REGISTROS As Integer


            Dim i As Integer

            Dim FechaFinal As Date
            Dim FechaInicial As Date

            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            i = 0
            ' A captured concept keeps the value typed into Cap1, and the table is not read. The
            ' DDESC, DIASX, DVAC, DVAA, DVIG, DNOM, SEPD and SEPVA formulas follow the same rule.
            If CONCEPTOS.Item("DIASC").Capturado = True Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window choice is the same as in c_DAUS_DiasDeAusentismos. For example,
                    ' with calendar dates from the 1st to the 15th and a last movement on the
                    ' 10th, only rows from the 10th to the 15th are counted.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal
                    End If

                    If TRABAJADORc.FechaUltimoMov >= FechaInicial And TRABAJADORc.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = TRABAJADORc.FechaUltimoMov
                    End If
                    ' Here the dates are quoted strings in dd/MM/yyyy form, so the filter compares
                    ' fha194 against text rather than against # date literals as in
                    ' c_DPE_DiasPermisoEspecial. The worker key is trimmed before it is matched
                    ' against cve146.
                    WHERE = "(cve146='" & TRABAJADORc.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' Select returns the matching rows, and their count becomes the number of
                    ' days, one row per day.
                    NUM_REGISTROS = gdtAUSENTISMOSc.Select(WHERE).Length()
                    i = NUM_REGISTROS
                    '------------------------------------PERMISO------------------------------------------
                    CONCEPTOS.Item("DIASC").Total = i
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    'FORMULA   : c_DDESC_DiasDeDescanso
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DDESC uses the same window and filter as c_DIASC_DiasPermisoConSueldo, but counts rows
        ' of tipo 'D'. When PagoVigencia is not "NO" and nothing is captured, DDESC.Total is not
        ' touched.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim WHERE As String
            Dim NUM_REGISTROS As Integer


            Dim i As Integer
            Dim FechaFinal As Date
            Dim FechaInicial As Date

            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            i = 0
            '******************************************************************************************************************************************************************************
            'DEDUCCIONES
            '******************************************************************************************************************************************************************************
            '--------------------------------------------
            If CONCEPTOS.Item("DDESC").Capturado = True Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal
                    End If

                    If TRABAJADORc.FechaUltimoMov >= FechaInicial And TRABAJADORc.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = TRABAJADORc.FechaUltimoMov
                    End If

                    ' Only the tipo letter differs from the DIASC filter, so a change to the date
                    ' handling has to be repeated in every one of these formulas.
                    WHERE = "(cve146='" & TRABAJADORc.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    NUM_REGISTROS = gdtAUSENTISMOSc.Select(WHERE).Length()
                    i = NUM_REGISTROS
                    CONCEPTOS.Item("DDESC").Total = i
                End If

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function


    'FORMULA   : c_DIASX_DiasDescansoXVacaciones
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DIASX applies the same absence window and shared table as DIASC and DDESC, counting rows
        ' of tipo 'X'. It is also skipped when PagoVigencia is not "NO".
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim WHERE As String
            Dim NUM_REGISTROS As Integer


            Dim i As Integer
            Dim FechaFinal As Date
            Dim FechaInicial As Date

            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            i = 0
            '******************************************************************************************************************************************************************************
            'DEDUCCIONES
            '******************************************************************************************************************************************************************************
            '--------------------------------------------
            If CONCEPTOS.Item("DIASX").Capturado = True Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADORc.FechaUltimoMov >= FechaInicial And TRABAJADORc.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = TRABAJADORc.FechaUltimoMov
                    End If

                    ' Every 'X' row for this worker whose fha194 text falls within the window adds
                    ' one day to DIASX.
                    WHERE = "(cve146='" & TRABAJADORc.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    NUM_REGISTROS = gdtAUSENTISMOSc.Select(WHERE).Length()
                    i = NUM_REGISTROS
                    CONCEPTOS.Item("DIASX").Total = i
                End If

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function


    'FORMULA   : c_DVAC_DiasDeVacaciones
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    'DESCRIPCION: Calcula los dias de vacaciones pagados 
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DVAC counts vacation days from gdtVACACIONES. It is not gated by PagoVigencia, so it
        ' runs under both payment modes, and c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina
        ' subtract the result.
        Try
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim i As Integer
            Dim WHERE As String
            Dim FechaFinal As Date
            Dim FechaInicial As Date

            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            i = 0
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("DVAC").Capturado = True Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else
                '-----
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    ' The vacation window is chosen by TipoCorteVacaciones, separately from the
                    ' absence setting, so vacations and absences can use different cut-off rules.
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If TRABAJADORc.FechaUltimoMov >= FechaInicial And TRABAJADORc.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = TRABAJADORc.FechaUltimoMov
                End If

                ' Rows must match the trimmed worker key, have a FECHA string within the window,
                ' and carry CLAVE_AUSENTISMO 'V'.
                WHERE = "(CLAVE_TRABAJADOR='" & TRABAJADORc.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                ' For example, five matching 'V' rows make DVAC.Total 5.
                i = gdtVACACIONES.Select(WHERE).Length()
                CONCEPTOS.Item("DVAC").Total = i
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function


    'FORMULA   : c_DVAA_DiasDeVacAnticipadas
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    'DESCRIPCION: Calcula los dias de vacaciones anticipadas
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DVAA counts advance vacation days from gdtVACACIONESANTI. c_SEPVA_SepDiaVacAnticipadas
        ' later divides the result by six.
        Try
            Dim TRABAJADORc As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim i As Integer
            Dim WHERE As String
            Dim FechaFinal As Date
            Dim FechaInicial As Date

            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            i = 0
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("DVAA").Capturado = True Then
                CONCEPTOS.Item("DVAA").Total = CONCEPTOS.Item("DVAA").Cap1
            Else
                '-----
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If TRABAJADORc.FechaUltimoMov >= FechaInicial And TRABAJADORc.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = TRABAJADORc.FechaUltimoMov
                End If
                ' The filter has no date condition, so every 'V' row for the worker in
                ' gdtVACACIONESANTI is counted, whatever the period.
                WHERE = "(CLAVE_TRABAJADOR = '" & TRABAJADORc.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                i = gdtVACACIONESANTI.Select(WHERE).Length()
                ' Cap1 is written as well as Total, so the computed count also appears as the
                ' captured value of DVAA.
                CONCEPTOS.Item("DVAA").Cap1 = i
                CONCEPTOS.Item("DVAA").Total = i
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function


    'FORMULA   : c_DVIG_DiasTrabajados
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DVIG is the worker's days in force for the period. It must run after DVAC, DIASC, DPXP
        ' and the absence concepts have their totals for the period.
        Dim TRABAJADORc As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Suma_Tot As Double
        Dim Suma_Tot1 As Double
        Suma_Tot = 0
        Suma_Tot1 = 0
        Try
            TRABAJADORc = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES
            'OBTIENE EL TOTAL DE DIAS TRABAJADOS
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("DVIG").Capturado = True Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                '----------------------------
                Suma_Tot = (CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total)
                ' Suma_Tot1 adds up the same five absence concepts as c_DAUS_DiasDeAusentismos. It
                ' is used here only for the fortnightly test below.
                Suma_Tot1 = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                '----------------------------
                CONCEPTOS.Item("DVIG").Total = TRABAJADORc.DiasTrabajados - Suma_Tot

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period whose Categoria starts with "Q", absences of 15 days or more
                    ' set DVIG to 15, replacing the subtraction result. For example, with
                    ' DiasTrabajados 15, DVAC 3, DIASC 1 and DPXP 0, DVIG is first 11. If the five
                    ' absence totals add up to 15, it becomes 15.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And Suma_Tot1 >= 15 Then
                        CONCEPTOS.Item("DVIG").Total = 15
                    End If
                End If
                ' This lower bound of 0 covers the case where vacations and permissions exceed
                ' DiasTrabajados, for example 5 − 7 = −2 becoming 0.
                If CONCEPTOS.Item("DVIG").Total < 0 Then
                    CONCEPTOS.Item("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'FORMULA   : c_DNOM_DiasDeNomina
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DNOM is the number of payroll days. A captured DNOM also overwrites DVIG, and a captured
        ' DVIG is copied into DNOM. Otherwise DNOM is derived from DiasTrabajados, SEPD, vacations
        ' and absences, so SEPD.Total must already hold the value this calculation should use.
        Dim TRABAJADORc As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SUMA_AUSENTISMOS As Double
        Dim SUMATORIA_DEDUCCIONES_SDI As Double
        Dim SEPTIMO As Double


        SUMA_AUSENTISMOS = 0
        SUMATORIA_DEDUCCIONES_SDI = 0

        Try
            TRABAJADORc = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("DNOM").Capturado = True Then
                ' Capturing DNOM forces DVIG.Total to the same number, so later formulas that read
                ' DVIG see the captured payroll days.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
            ElseIf CONCEPTOS.Item("DVIG").Capturado Then
                ' This branch is reached only when DNOM itself is not captured. It copies
                ' DVIG.Total, which c_DVIG_DiasTrabajados has already set from DVIG.Cap1.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
            Else
                '******************************************************************************            
                '**** 					DETERMINACION DE DIAS DE NOMINA					  ****  
                '******************************************************************************            

                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Under PagoVigencia "SI", both accumulators are still 0 at this point. The
                    ' result is DiasTrabajados − DVAC + SEPD, for example 15 − 3 + 2.5 = 14.5.
                    CONCEPTOS.Item("DNOM").Total = (TRABAJADORc.DiasTrabajados - CONCEPTOS.Item("DVAC").Total)
                    SEPTIMO = CONCEPTOS.Item("DNOM").Total
                    CONCEPTOS.Item("DNOM").Total = (SEPTIMO - (SUMATORIA_DEDUCCIONES_SDI + SUMA_AUSENTISMOS)) + CONCEPTOS.Item("SEPD").Total
                Else
                    ' SEPTIMO here is worked days plus the seventh-day value, for example 15 + 2.5
                    ' = 17.5.
                    SEPTIMO = (TRABAJADORc.DiasTrabajados + CONCEPTOS.Item("SEPD").Total)
                    ' Vacations and paid permissions come off first. For example, 17.5 − (3 + 0) =
                    ' 14.5, which is clamped to 0 if negative before the absences are subtracted.
                    SUMATORIA_DEDUCCIONES_SDI = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                    SUMA_AUSENTISMOS = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                    CONCEPTOS.Item("DNOM").Total = SEPTIMO - SUMATORIA_DEDUCCIONES_SDI
                    If CONCEPTOS.Item("DNOM").Total < 0 Then
                        CONCEPTOS.Item("DNOM").Total = 0
                    End If

                    ' Each absence concept's Cap1 is set to its Total, so the DAUS.Cap1 sum below
                    ' adds up the calculated totals and not stale captured values.
                    CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                    CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                    CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                    CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                    CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                    CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                    CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                    CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total

                    ' DAUS collects all eight absence concepts. With DIASF 2 and the rest 0, DAUS
                    ' is 2 and DNOM goes from 14.5 to 12.5.
                    CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                    CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                    CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                    'NO PERMITIR QUE SE DESTRUYAN LAS FALTAS CAPTURADAS
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total
                End If
            End If
            ' The final lower bound of 0 applies to every branch, including captured values, so a
            ' negative DNOM never leaves this formula.
            If CONCEPTOS.Item("DNOM").Total < 0 Then
                CONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SEPD is the seventh-day proportion, one sixth of the base days. Under PagoVigencia "NO" the
    ''' base is DNOM, and otherwise it is DVIG. c_DNOM_DiasDeNomina adds SEPD back in, so each of
    ''' the two formulas reads whatever total the other left.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADORc As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADORc = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES Y DEDUCCIONES
            'OBTENER PAGO DE SEPTIMO DIA
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("SEPD").Capturado = True Then
                CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("SEPD").Cap1
            Else
                Dim SEPD As Object
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For example, DNOM 12 gives SEPD 2. SEPD is typed As Object, so it holds the
                    ' Double result of the / division.
                    SEPD = CONCEPTOS.Item("DNOM").Total / 6
                Else
                    SEPD = CONCEPTOS.Item("DVIG").Total / 6
                End If
                ' The proportion is stored in Cap1 as well as Total, so it also shows as the
                ' captured figure.
                CONCEPTOS.Item("SEPD").Cap1 = SEPD
                CONCEPTOS.Item("SEPD").Total = SEPD
                '----------------------------------------
                If PERIODO.Dias = 7 Then
                    ' A period of exactly 7 days gets no separate seventh-day value. Both fields
                    ' are reset to 0, overriding the division above.
                    CONCEPTOS.Item("SEPD").Cap1 = 0
                    CONCEPTOS.Item("SEPD").Total = 0
                End If
            End If
            ' Under PagoVigencia "NO", this step runs even when SEPD was captured. It recomputes
            ' DAUS.Total with the same eight-concept sum as c_DNOM_DiasDeNomina, so DAUS stays
            ' consistent whichever of the two runs last.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total _
                    + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'FORMULA   : c_SEPVA_SepDiaVacAnticipadas
    'PARAMETROS: mTRABAJADOR , mPERIODO , mCONCEPTOS
    'DESCRIPCION: OBTENER PAGO DE SEPTIMO DIA DE VACACIONES ANTICIPADAS
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SEPVA is the seventh-day proportion of the advance vacation days and reads DVAA.Total,
        ' so c_DVAA_DiasDeVacAnticipadas has to run first.
        Dim TRABAJADORc As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            '******************************************************************************************************************************************************************************
            'PERCEPCIONES Y DEDUCCIONES
            'OBTENER PAGO DE SEPTIMO DIA
            '******************************************************************************************************************************************************************************
            If CONCEPTOS.Item("SEPVA").Capturado = True Then
                CONCEPTOS.Item("SEPVA").Total = CONCEPTOS.Item("SEPVA").Cap1
            Else
                ' For example, 6 advance vacation days give SEPVA 1, and 3 days give 0.5.
                CONCEPTOS.Item("SEPVA").Total = CONCEPTOS.Item("DVAA").Total / 6
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49 accumulates the totals of every perception (TipoConcepto "P") whose key appears
    ''' in gPARAMS02.ConceptosPrevisionSocial, and EX49 receives the same amount as its exempt
    ''' figure. The totals are added onto whatever 49 already holds, and nothing here clears it
    ''' first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim CLAVE As String

        Try
            CONCEPTOS = mCONCEPTOS
            For Each CONCEPTO In mCONCEPTOS
                ' The commas mean the key must be preceded and followed by a comma in
                ' ConceptosPrevisionSocial, so key 4 does not match inside "49," or "14,". The last key
                ' in the list needs its own trailing comma too, or it never matches.
                CLAVE = "," & CONCEPTO.Clave.Trim & ","
                ' Spaces are removed and a comma is added in front of the list, so the first key
                ' can match as well. InStr returns a 1-based position or 0, and combined with the
                ' type test, any nonzero position counts as a match.
                If InStr(Replace("," & gPARAMS02.ConceptosPrevisionSocial, " ", ""), CLAVE) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Concept 49 is looked up through the collection's default member, which works
                    ' the same as Item("49").
                    With CONCEPTOS("49")
                        .Total += CONCEPTO.Total
                    End With
                End If
            Next
            'ESTO SOLO ES PARA CONTROLAR LAS EXENCIONES PUES YA NO ES ENTERO SE SALVO LA VIDA
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is the sum of the Exento amounts of the qualifying concepts, and c_EXEN_DEDUCIBLE_ then
    ''' splits it. Concept 49 is counted, so c_49_PREVISION_SOCIAL_ should already have run.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim INGRESOS_EXENTOS As Double

        Try
            INGRESOS_EXENTOS = 0
            '--------------------------
            For Each CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or. A concept therefore counts either when it is a
                ' perception with a nonzero Total, or when its key is "49", whatever 49's type or
                ' total.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 Or CONCEPTO.Clave.Trim = "49" Then
                    INGRESOS_EXENTOS = INGRESOS_EXENTOS + CONCEPTO.Exento
                End If
            Next
            ' EXEN.Total is overwritten, not added to, so running this formula again gives the
            ' same result.
            mCONCEPTOS.Item("EXEN").Total = INGRESOS_EXENTOS
        Catch ex As Exception

            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN.Total is split into a deductible part EXDED and a non-deductible part EXNDE, using
    ''' gPARAMS02.FactorSubcidio as a percentage.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When the factor is 0, both EXDED and EXNDE are left exactly as they were, rather
                ' than being set to 0.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Factor As Double
                    Dim DEDUCIBLE As Double
                    Dim NO_DEDUCIBLE As Double

                    ' For example, a FactorSubcidio of 53 gives a factor of 0.53. With EXEN at
                    ' 1000, EXDED becomes 530 and EXNDE becomes 470, so the two parts always add
                    ' back up to EXEN.
                    Factor = (gPARAMS02.FactorSubcidio / 100)
                    DEDUCIBLE = .Item("EXEN").Total * Factor
                    NO_DEDUCIBLE = .Item("EXEN").Total - DEDUCIBLE
                    .Item("EXDED").Total = DEDUCIBLE
                    .Item("EXNDE").Total = NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The gravada formula only forwards its three arguments unchanged to
    ''' GENERA_PERCEPCION_GRAVADA_. The only thing it adds is its own label on the error message if
    ''' that call throws.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
