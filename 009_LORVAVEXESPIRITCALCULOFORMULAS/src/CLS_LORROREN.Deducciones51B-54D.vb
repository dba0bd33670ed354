' Computes the deduction concepts 51B through 54D for one worker's payroll period by reading and
' writing entries of the concept collection, keyed by concept code. Most methods follow one
' capture pattern: a captured concept takes Cap1 as its Total, and several also reset Exento and
' Gravado to 0. When a concept is not captured, its Total is either left as earlier steps set it
' or derived from another concept: 51G and 51J come from 01A, 51F from 51J, 53 from 45, 53D from
' 53, and 54 and 54A from 42, so the source concept must be computed first. The IMSS method adds
' up five contribution parts, each built from the integrated salary, the UMA or minimum wage, the
' newest dbPORCIMSS rate row and a day count, and writes the result to 52 and 52A. Every method
' catches any exception, shows it in a message box named after the method, and returns no value,
' so callers rely only on the side effects on the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSTANTES

Partial Public Class CLS_LORROREN : Implements I_FORMULARIO

    '========================================================================================================
    ' COMUNES
    '========================================================================================================
    'ok
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Takes the first non-zero of Cap1, Cap2 and Cap3 as the 51E total and never looks at
        ' Capturado. For example, Cap1 0 and Cap2 150 give 150. When all three are zero, Total
        ' keeps whatever it already held, and Exento and Gravado are not touched here.
        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If


            End With

        Catch ex As Exception
            ' Any exception is only displayed. The run continues with 51E as far as it got before
            ' the failure.
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51B takes Cap1 as its Total. Whether captured or not, Exento and Gravado are
        ' forced to 0, so this deduction never carries an exempt or taxable split.
        Try

            With mCONCEPTOS
                If .Item("51B").Capturado = True Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only the captured case sets Total. An uncaptured 51C keeps the Total it arrived with,
        ' while its exempt and taxable parts are still zeroed.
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
    'ok
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture pattern for 51D: Cap1 replaces Total only when captured, and the split is
        ' cleared in every case.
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
    'ok
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Writes the same concept 51E as d_51E_ComplementoSubsidioEmpleo, so when both run, the
        ' one called later decides the Total. This one uses only Cap1, and only when captured, and
        ' it also clears Exento and Gravado, which the other method leaves alone.
        Try

            With mCONCEPTOS
                If .Item("51E").Capturado = True Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    '*****************************************************************************
    'HONOREIROS
    '*****************************************************************************
    'ok
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' A flat ten percent of the 01A total, with no capture check, so 01A must be
                ' computed before this runs. For example, 01A of 10,000 gives 51G of 1,000. Exento
                ' and Gravado are left as they are.
                .Item("51G").Total = .Item("01A").Total * 0.1
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 51H follows the capture pattern: Cap1 when captured, with the exempt and taxable parts
        ' always zeroed.
        Try

            With mCONCEPTOS
                If .Item("51H").Capturado = True Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************
    'SUBSIDIO EMPLEO
    '*****************************************************************************

    'ok
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 51I follows the same pattern. An uncaptured 51I keeps its earlier Total.
        Try

            With mCONCEPTOS
                If .Item("51I").Capturado = True Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************
    'IVA
    '*****************************************************************************

    'ok
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51J").Capturado = True Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is sixteen percent of 01A stored as a negative
                    ' amount: 01A of 10,000 gives -1,600. d_51F_IVA_RETENIDO_ reads this Total, so
                    ' this method has to run before it.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51F").Capturado = True Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign turned back to positive. For example, 51J of
                    ' -1,600 gives -1,600 / 3 * 2 * -1 = 1,066.67. If 51J was captured, its Cap1
                    ' is what feeds this figure.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************
    'IMSS
    '*****************************************************************************

    'ok
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal operacion As String)

        ' A captured 52 takes the first non-zero capture field. Otherwise five parts, each a rate
        ' times a daily base times a day count, are summed into 52, and the last two are also
        ' written to 52A. The operacion argument only affects the extra day granted in 31-day
        ' months.
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS
            Dim mCuotaFija, mExcedente, mPrestacionesDinero, mGastosMedicos, mRiesgoTrabajo As Double

            Dim mPorcenExcedente, mPorcenPrestacionesDinero As Double
            Dim mPorcenGastoMedicoPen, mPorcenGastoMedicoSubsidiado As Double
            Dim mPorcenIRVPen As Double
            Dim mPropuestaPDPen, mPropuestaPDSub As Integer

            Dim LosDiasPagar As Integer
            Dim dbUMA As Double
            ' dbUMA is the daily UMA when concept 52 has AplicaUma = "SI", and the minimum wage
            ' parameter otherwise. It sets the threshold for the first part and the two salary
            ' ceilings further down.
            dbUMA = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            mCONCEPTOS2 = mCONCEPTOS
            mANUALES2 = mANUALES
            dbUMA = IIf(mCONCEPTOS2.Item("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            mTRABAJADOR2 = mTRABAJADOR

            ' Counts the days in the calendar month in which the period starts. This is used only
            ' by the 31-day test below.
            Dim DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Starts from the absence days accumulated this month, less incapacity days and the
            ' DIASM and DIAST days, which are handled separately from plain absences.
            Dim mDiasAusentismos As Integer = mANUALES2.Item("DAUS").AcumuladoMensual
            mDiasAusentismos = mDiasAusentismos - (mANUALES2.Item("DINCAP").AcumuladoMensual + mANUALES2.Item("DIASM").AcumuladoMensual + mANUALES2.Item("DIAST").AcumuladoMensual)
            LosDiasPagar = mDiasAusentismos
            ' Only accumulated absences beyond seven are carried forward. For example, DAUS 12
            ' less 3 excluded days leaves 9, which becomes 2. A count of 6 or fewer becomes 0.
            If LosDiasPagar >= 7 Then
                mDiasAusentismos = mDiasAusentismos - 7
            Else
                mDiasAusentismos = 0
            End If

            Dim mDiasAusentismosNominaActual As Integer = mCONCEPTOS2.Item("DAUS").Total

            ' Subtracts the same three kinds of days from the current payroll's absences, e.g. 3 -
            ' 1 = 2. Adding the month's carried excess gives the total, which is floored at 0 so
            ' negative counts never add paid days.
            mDiasAusentismosNominaActual = mDiasAusentismosNominaActual - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)

            Dim TotalDiasAusentismo As Integer = mDiasAusentismos + mDiasAusentismosNominaActual
            TotalDiasAusentismo = IIf(TotalDiasAusentismo < 0, 0, TotalDiasAusentismo)

            '===============================================================================================================================
            'OPCION B
            '===============================================================================================================================

            Dim diasPendientes As Integer = mCONCEPTOS2.Item("DVIG").Total + mCONCEPTOS2.Item("DPEND").Total

            Dim mDiasVig As Integer = 0

            ' Grants one extra day only when all of these hold: a 31-day month, a period category
            ' starting with Q or M on its month-end period, CategoriaFactor "C", the PagoConfianza
            ' parameter on, and operacion "N". VB's And does not short-circuit, so every condition
            ' is evaluated.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR2.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                mDiasVig = 1
            End If

            'PRIMERO SE VERIFICA SI SE INCLUYE A MANO EN EL VECTOR DE CONCEPTOS
            mCONCEPTO = mCONCEPTOS("52")

            '*************************************************************
            'RETABULADO BASE SALARIO  DEL 11 DE FEBERO DEL 2016
            '*************************************************************
            diasPendientes += mDiasVig

            ' All five day counts start from the paid days (DVIG + DPEND plus any extra day) less
            ' incapacity, DIASM and DIAST. The first three stop there, and the last two also
            ' subtract the absence total. With 15 paid days, 1 excluded day and 4 absences, the
            ' first three are 14 and the last two are 10.
            Dim mDiasExcedenteSMBE As Integer = CInt(diasPendientes) - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)
            Dim mDiasExcedenteSMBC As Integer = CInt(diasPendientes) - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)
            Dim mDiasExcedenteGE As Integer = CInt(diasPendientes) - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)
            Dim mDiasExcedenteGElPen As Integer = CInt(diasPendientes) - TotalDiasAusentismo - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)
            Dim mDiasExcedenteGElSub As Integer = CInt(diasPendientes) - TotalDiasAusentismo - (mCONCEPTOS2.Item("DINCAP").Total + mCONCEPTOS2.Item("DIASM").Total + mCONCEPTOS2.Item("DIAST").Total)
            ' Each day count is floored at 0, so a period with more excluded days than paid days
            ' yields no negative contribution.
            mDiasExcedenteSMBE = IIf(mDiasExcedenteSMBE < 0, 0, mDiasExcedenteSMBE)
            mDiasExcedenteSMBC = IIf(mDiasExcedenteSMBC < 0, 0, mDiasExcedenteSMBC)
            mDiasExcedenteGE = IIf(mDiasExcedenteGE < 0, 0, mDiasExcedenteGE)
            mDiasExcedenteGElPen = IIf(mDiasExcedenteGElPen < 0, 0, mDiasExcedenteGElPen)
            mDiasExcedenteGElSub = IIf(mDiasExcedenteGElSub < 0, 0, mDiasExcedenteGElSub)

            ' On the captured path, the first non-zero of Cap1, Cap2 and Cap3 becomes the total,
            ' or 0 when all are zero. Only a Cap1 value is also added to the DNOM total, and 52A
            ' is not written on this path.
            If mCONCEPTO.Capturado Then          'SI LO CAPTURARON, USA EL MANUALMENTE CAPTURADO
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3

                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                '===============================================================================================================================
                'SI EL TRABAJADOR NO GANA LO MINIMO NO LE SE CALCULA IMSS
                If mTRABAJADOR2.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    ' A daily wage below the minimum wage times 1.0452 gets a zero 52, and the
                    ' function returns at once, so 52A keeps its earlier value. For example, a
                    ' minimum of 100 gives a threshold of 104.52.
                    mCONCEPTOS2.Item("52").Total = 0
                    Exit Function
                End If

                Dim dbValeDT_DVACxSD30 As Double, dbGratificacionXDia As Double

                dbValeDT_DVACxSD30 = ((mCONCEPTOS2.Item("DVAC").Total * mCONCEPTOS2.Item("21").Total) + (mCONCEPTOS2.Item("30").Total))
                dbValeDT_DVACxSD30 = dbValeDT_DVACxSD30 / 365

                dbGratificacionXDia = (mCONCEPTOS2.Item("10").Total + mCONCEPTOS2.Item("19").Total + mCONCEPTOS2.Item("18").Total + mCONCEPTOS2.Item("17").Total + mCONCEPTOS2.Item("45").Total)
                dbGratificacionXDia = dbGratificacionXDia / diasPendientes

                ' Every part below uses the integrated daily salary. SueldoDiario served only the
                ' minimum-wage test above.
                Dim dbSD As Double

                '*************************************************************
                'RETABULADO BASE SALARIO  DEL 11 DE FEBERO DEL 2016
                '*************************************************************

                dbSD = mTRABAJADOR2.SueldoIntegrado

                '********************************************************
                '* LEEMOS EL PORCENTAJE DE CALCULO                      
                '********************************************************        
                Dim rowsKIMSS As DataRow() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                ' The rates come from the newest dbPORCIMSS row dated no later than the period's end. With
                ' no such row every rate stays 0, so all five parts and the 52 total come out
                ' as 0.
                If rowsKIMSS.Length > 0 Then
                    Dim filaKIMSS As DataRow = rowsKIMSS(0)

                    ' Each column falls back to 0 when it is NULL. The rates are stored as
                    ' percentages and divided by 100 where they are applied.
                    mPorcenExcedente = IIf(Not IsDBNull(filaKIMSS("cpt")), filaKIMSS("cpt"), 0)  'EXCEDENTE 3 VECES UMA
                    mPorcenPrestacionesDinero = IIf(Not IsDBNull(filaKIMSS("pdt")), filaKIMSS("pdt"), 0) 'PRESTACIONES EN DINERO
                    mPorcenGastoMedicoPen = IIf(Not IsDBNull(filaKIMSS("crpt")), filaKIMSS("crpt"), 0)
                    mPorcenIRVPen = IIf(Not IsDBNull(filaKIMSS("ivt")), filaKIMSS("ivt"), 0)
                    mPorcenGastoMedicoSubsidiado = IIf(Not IsDBNull(filaKIMSS("cvt")), filaKIMSS("cvt"), 0)

                    ' These two values are multipliers of dbUMA that cap the base of the last two
                    ' parts. Because the variables are Integer, a fractional table value is
                    ' rounded on assignment.
                    mPropuestaPDSub = IIf(Not IsDBNull(filaKIMSS("cvst")), filaKIMSS("cvst"), 0)
                    mPropuestaPDPen = IIf(Not IsDBNull(filaKIMSS("ivst")), filaKIMSS("ivst"), 0)
                End If
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '			CUOTA FIJA1 (SOBRESUELDO) 
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                mCuotaFija = (dbSD - (dbUMA * 3)) * (mPorcenExcedente / 100) * mDiasExcedenteSMBE

                ' The first part is charged only on the integrated salary above three times dbUMA.
                ' For example, dbSD 800, dbUMA 100, a rate of 1.1 and 14 days give (800 - 300) *
                ' 0.011 * 14 = 77. A salary at or below 300 gives a negative product, which is
                ' clamped to 0.
                If mCuotaFija < 0 Then mCuotaFija = 0

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '           USA EL SUELDO INTEGRADO
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                mExcedente = dbSD * (mPorcenPrestacionesDinero / 100) * mDiasExcedenteSMBC

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '			LO CALCULA SOBRE EL SUELDO INTEGRADO
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                mPrestacionesDinero = dbSD * (mPorcenGastoMedicoPen / 100) * mDiasExcedenteGE


                ' This part applies its rate to the integrated salary capped at mPropuestaPDPen
                ' times dbUMA, over the days net of absences. For example, a multiplier of 25 with
                ' dbUMA 100 caps the base at 2,500, so a salary of 800 is used as is, and 10 days
                ' at a rate of 2 give 160.
                If mTRABAJADOR2.SueldoIntegrado >= mPropuestaPDPen * dbUMA Then
                    mGastosMedicos = (dbUMA * mPropuestaPDPen) * (mPorcenIRVPen / 100) * mDiasExcedenteGElPen
                Else
                    mGastosMedicos = mTRABAJADOR2.SueldoIntegrado * (mPorcenIRVPen / 100) * mDiasExcedenteGElPen
                End If

                ' Repeats the capped calculation with the second multiplier and rate. This part
                ' and the previous one are the two that 52A also receives.
                If mTRABAJADOR2.SueldoIntegrado >= mPropuestaPDSub * dbUMA Then
                    mRiesgoTrabajo = (dbUMA * mPropuestaPDSub) * (mPorcenGastoMedicoSubsidiado / 100) * mDiasExcedenteGElSub
                Else
                    mRiesgoTrabajo = mTRABAJADOR2.SueldoIntegrado * (mPorcenGastoMedicoSubsidiado / 100) * mDiasExcedenteGElSub
                End If
                If mCuotaFija < 0 Then
                    mCuotaFija = 0
                End If
                ' The IMSS total is the sum of the five parts, each already multiplied by its own
                ' day count.
                mCONCEPTOS2.Item("52").Total = mCuotaFija + mExcedente + mPrestacionesDinero + mGastosMedicos + mRiesgoTrabajo
                ' 52A holds only the two capped parts. d_52A_IMSS_CESENTIA_VEJEZ_ replaces this
                ' value only when 52A was captured.
                mCONCEPTOS2.Item("52A").Total = mGastosMedicos + mRiesgoTrabajo

            End If



        Catch ex As Exception
            ' A failure anywhere above leaves 52 and 52A as far as they were written before the
            ' exception.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 52A normally carries the value written by d_52_Imss. A captured 52A replaces it with
        ' Cap1, and the exempt and taxable parts are cleared either way.
        Try

            With mCONCEPTOS
                If .Item("52A").Capturado = True Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    'ok
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 52D follows the capture pattern. An uncaptured 52D keeps its earlier Total, and its
        ' split is always zeroed.
        Try

            With mCONCEPTOS
                If .Item("52D").Capturado = True Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************
    'VALES DE DESPENSA
    '*****************************************************************************

    'ok
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Links 53 and concept 45 in both directions: a captured 53 also overwrites 45 with Cap1,
        ' and otherwise 53 copies 45. Any later use of 45 therefore sees the captured figure.
        ' Exento and Gravado are not set here.
        Try

            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    'ok
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 53A follows the capture pattern, with the split always zeroed.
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

    'ok
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 53B is capture only. Unlike the deductions above, its Exento and Gravado are not reset.
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado = True Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'ok
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 53C is capture only as well, with no reset of the exempt and taxable parts.
        Try

            With mCONCEPTOS
                If .Item("53C").Capturado = True Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'ok
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured 53D takes Cap1. Otherwise, only company "002" on its month-end period with
        ' TipoFactor SPA, SNA or SMB gets one thousandth of 53; for example, 53 of 2,000 gives 2.
        ' So 53 must be computed first, and every other worker keeps the previous 53D Total.
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado = True Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '*****************************************************************************
    'FONDO DE AHORRO
    '*****************************************************************************

    'ok
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The savings fund copies concept 42 into both 54 and 54A unless 54 is captured. A
        ' captured 54 with Cap1 of 0 leaves both totals as they were, since only a non-zero Cap1
        ' is copied.
        Try

            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' On ComisionesFondoPromocion payrolls the copied amounts are reset to 0, so
                    ' no savings fund is deducted there.
                    If mPERIODO.TipoNomina = eTipoNomina.ComisionesFondoPromocion Then    'ANUAL
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    'ok
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 54D is capture only. An uncaptured 54D keeps the Total it arrived with, and its split is
        ' not touched.
        Try

            With mCONCEPTOS
                If .Item("54D").Capturado = True Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


End Class
