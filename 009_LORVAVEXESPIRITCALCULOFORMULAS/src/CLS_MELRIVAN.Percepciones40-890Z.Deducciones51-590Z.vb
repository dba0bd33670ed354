' Computes payroll perception and deduction concepts for one worker and one period, with each
' function reading and writing entries of a shared concept collection keyed by code strings such
' as "40", "42", "PGR1" or "51". A function looks up its concept and, when the concept is marked
' Capturado, takes a manual amount from the first non-zero of Cap1, Cap2 and Cap3 (some multiply
' it by days); otherwise it derives the amount from the worker's salary, the period's days and
' rates or limits in gPARAMS02. Results land in Total, Exento and Gravado, and several functions
' also feed accumulator concepts (PSGR, PGR1, EX42, 49, EX49) that other code reads. d_51_ISPT_
' reads PGR1 and SUBS, so they must be filled before it runs. Month-to-date accumulations from
' mANUALES cap exempt amounts and turn a period's tax into the difference still owed for the
' month. Each function catches its own errors and shows them in a message box instead of
' rethrowing them.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports System.Math
Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO
    ''' <summary>
    ''' Punctuality bonus (concept 40). A captured daily amount is paid per worked day, less one
    ''' day's amount per unexcused absence in the period. Without a capture, the bonus is a
    ''' percentage of concepts 01 plus 02, and the rate depends on whether the worker type starts
    ''' with "C". Example of the captured path: Cap1 50, DVIG.Cap1 15, DVAC.Total 0 and 2 absences
    ''' give 50*15 - 2*50 = 650. The whole amount is taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mMONTO As Double

        Dim mPER As CLS_PERIODO
        Dim mDTX As DataTable
        Dim mSTR As String
        ' Stays 0 when the worker has no absence table, so nothing is subtracted.
        Dim mFALTAS As Integer

        Try
            mPER = mPERIODO

            mDTX = mTRABAJADOR.GetAusentismos
            If Not mDTX Is Nothing Then
                ' Both dates are inclusive and written as month/day/year literals inside #
                ' delimiters, the form that DataTable.Select expressions read. Only rows of type
                ' 'R' count.
                mSTR = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#)" & " AND " &
                       "(fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#)" & " AND " &
                       "(tipo_ausentismo IN ('R'))" 'FALTA
                mFALTAS = mDTX.Select(mSTR).Length
            End If


            mCONCEPTO = mCONCEPTOS.Item("40")
            If mCONCEPTO.Capturado Then
                ' Equivalent to Cap1 * (days - absences). When Cap1 is 0 this is 0, and the
                ' branches below then choose a fixed amount instead.
                mCONCEPTO.Total = (mCONCEPTO.Cap1 * (mCONCEPTOS.Item("DVIG").Cap1 + mCONCEPTOS.Item("DVAC").Total)) - (mFALTAS * mCONCEPTO.Cap1)
                If mCONCEPTO.Cap1 <> 0 Then
                    ' Concept 79's total is subtracted only when 79 has a capture in Cap1 or Cap2,
                    ' and only on the per-day path.
                    If mCONCEPTOS.Item("79").Cap1 <> 0 Or
                           mCONCEPTOS.Item("79").Cap2 <> 0 Then
                        mCONCEPTO.Total -= mCONCEPTOS.Item("79").Total
                    End If
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mMONTO = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total)
                ' Only the first character of the trimmed worker type decides the rate. Any value
                ' other than "C", including an empty type, uses the Sp rate.
                Select Case Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)
                    Case "C"
                        mCONCEPTO.Total = mMONTO * gPARAMS02.PremioPuntualidadCp
                    Case Else
                        mCONCEPTO.Total = mMONTO * gPARAMS02.PremioPuntualidadSp
                End Select
            End If

            ' Fully taxable: Gravado always ends up equal to Total.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus (concept 41), built like p_40_PremioPuntualidad but without counting
    ''' absences. A captured Cap1 is paid per day of DVIG.Cap1 plus DVAC.Total. Without a capture,
    ''' it is a rate on concepts 01 plus 02 chosen by worker type, and the result is fully taxable.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mMONTO As Double


            mCONCEPTO = mCONCEPTOS.Item("41")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1 * (mCONCEPTOS.Item("DVIG").Cap1 + mCONCEPTOS.Item("DVAC").Total)
                If mCONCEPTO.Cap1 <> 0 Then
                    ' Here the concept 79 deduction is triggered by its Cap2 or Cap3, not by Cap1
                    ' or Cap2 as in the punctuality bonus.
                    If mCONCEPTOS.Item("79").Cap2 <> 0 Or
                           mCONCEPTOS.Item("79").Cap3 <> 0 Then
                        mCONCEPTO.Total -= mCONCEPTOS.Item("79").Total
                    End If
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mMONTO = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total)
                Select Case Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)
                    Case "C"
                        mCONCEPTO.Total = mMONTO * gPARAMS02.PremioAsistenciaCp
                    Case Else
                        mCONCEPTO.Total = mMONTO * gPARAMS02.PremioAsistenciaSp
                End Select
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund contribution (concept 42). It computes the amount, caps it at half of 13% of
    ''' ten months of the chosen daily minimum, and splits it into an exempt part and a taxable
    ''' part. The exempt part is limited by the yearly room left after this month's earlier EX42
    ''' exemptions. The exempt part is copied to EX42 and the taxable part is added to PSGR.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJ As CLS_TRABAJADORc
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim mPERIOD As CLS_PERIODO
            Dim mMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mPER01 As Integer
            Dim mPER02 As Integer
            Dim mSALARIO_DIARIO As Double
            Dim mTASA As Double
            Dim mMONTO_TOPE As Double
            Dim mUMA As Double
            Dim mUMA_Tope As Double
            Dim mAcumMonto As Double

            mPERIOD = mPERIODO
            mTRABAJ = mTRABAJADOR
            mCONC = mCONCEPTOS
            mMANUALES = mANUALES

            If mCONCEPTOS.Item("42").Capturado Then
                ' On the captured path Cap1 is the contribution itself, not a daily salary. No
                ' yearly accumulation is checked here.
                mSALARIO_DIARIO = mCONCEPTOS.Item("42").Cap1
                mUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: a daily base of 100 gives 100*30*10*0.13/2 = 1950 as the most that can
                ' be exempt in one run.
                mMONTO_TOPE = mUMA * 30 * 10 * 0.13 / 2

                If mSALARIO_DIARIO > mMONTO_TOPE Then
                    mCONC.Item("42").Exento = mMONTO_TOPE
                Else
                    mCONC.Item("42").Exento = mSALARIO_DIARIO
                End If
            Else
                'SOBRE EL SUELDO DIARIO, PUEDE SER UMA O SALARIO MINIMO
                mUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'sobre el monto de la UMA,
                mUMA_Tope = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'ESTE ES EL MONTO TOPE EXENTO
                mMONTO_TOPE = mUMA * 30 * 10 * 0.13
                mMONTO_TOPE /= 2 'se cubre la mitad
                mAcumMonto = mUMA_Tope * 30 * 10 * 0.13

                ' Subtracts what has already been exempted this month under EX42 and floors the
                ' result at 0. Example: a ceiling of 3900 with 3500 used leaves 400.
                mAcumMonto -= mANUALES.Item("EX42").AcumuladoMensual
                mAcumMonto = IIf(mAcumMonto <= 0, 0, mAcumMonto)

                ' The contribution is based on the full calendar days of the period, not on worked
                ' days.
                mPER01 = mPERIOD.Dias
                mPER02 = (mCONC.Item("DVIG").Total + mCONC.Item("DVAC").Total + mCONC.Item("02").Total)
                Select Case Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)
                    ' Worker types starting with "S" use the Sp rate, and every other type uses
                    ' the Cp rate.
                    Case "S"
                        mTASA = gPARAMS02.FondoAhorroSp
                    Case Else
                        mTASA = gPARAMS02.FondoAhorroCp
                End Select

                ' Example: sueldo 500, 15 days and rate 0.13 give 975. This is below the 1950 cap,
                ' so it stays 975, and with 400 of room left the exempt part becomes 400.
                mSALARIO_DIARIO = mTRABAJ.SueldoDiario * mPER01 * mTASA
                If mSALARIO_DIARIO > mMONTO_TOPE Then
                    mSALARIO_DIARIO = mMONTO_TOPE
                End If
                'ESTE ES EL EXENTO
                If mSALARIO_DIARIO > mAcumMonto Then
                    mCONC.Item("42").Exento = mAcumMonto
                Else
                    mCONC.Item("42").Exento = mSALARIO_DIARIO
                End If
            End If

            ' On both paths Total is the capped amount (or Cap1 when captured), and Exento is
            ' already limited to it.
            mCONC.Item("42").Total = mSALARIO_DIARIO

            mCONC.Item("EX42").Total = mCONC.Item("42").Exento
            ' Adds rather than assigns, so PSGR collects the taxable parts of every concept that
            ' feeds it, and running this twice for one period adds the same part twice. In the
            ' example, 975 - 400 = 575 is added.
            mCONC.Item("PSGR").Total += (mCONC.Item("42").Total - mCONC.Item("EX42").Total)


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings fund (concept 42A). Only a captured value is used, taken from the
    ''' first non-zero of Cap1, Cap2 and Cap3; otherwise Total is left untouched. Exento and Gravado
    ''' are always zeroed, so the amount counts as neither exempt nor taxable here.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("42A")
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
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Refund of the worker's savings fund (concept 44). Total comes only from a capture, with the
    ''' same Cap1, Cap2, Cap3 precedence. Exento and Gravado are reset to 0 every time, even when
    ''' nothing was captured.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("44")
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
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the company's savings fund (concept 44A). Total comes only from a capture, with
    ''' the same Cap1, Cap2, Cap3 precedence, and Exento and Gravado are left as they are.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPER As CLS_PERIODO

        Try
            mPER = mPERIODO
            mCONC = mCONCEPTOS

            mCONCEPTO = mCONCEPTOS.Item("44A")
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
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidation of the worker's savings fund (concept 43). A capture wins. Otherwise Total is
    ''' concept 54's yearly accumulation minus half of concept 71's total in this run. Example:
    ''' 10000 accumulated and 800 in 71 give 10000 - 400 = 9600. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("43")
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
                ' Concept 54's yearly figure is read from the current collection, not from
                ' mANUALES.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidation of the company's savings fund (concept 43A). It uses exactly the same fallback
    ''' formula as concept 43, so without captures both concepts get the same Total.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("43A")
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
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers (concept 45). The amount comes from a captured daily value times days, or
    ''' from salary times days times a type-based rate capped at 15.2 daily minimums. The exempt
    ''' part is at most the monthly room left under EX49, and only when vouchers are paid by payment
    ''' forms 1 or 2; otherwise the whole amount is taxable. The exempt part is mirrored into
    ''' concepts 49 and EX49.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJ As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mMANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mSALARIO_DIARIO As Double
        Dim mTASA As Double
        Dim mDIAS As Double
        Dim mMONTO_TOPE As Double
        Dim mTOPE1 As Double
        Dim mTOPE2 As Double
        Dim mTOPE3 As Double
        Dim mMONTO As Double
        Dim mLIM_UMA As Double
        Dim mSUMA As Double
        Dim mUMA_TRAB As Double
        Dim mMONTO_RESTANTE As Double
        Dim mEXENTO As Double


        Try

            mTRABAJ = mTRABAJADOR
            mPER = mPERIODO
            mCONC = mCONCEPTOS
            mMANUALES = mANUALES

            ' Worked days: vigentes from the DVIG capture plus vacation days from DVAC's total.
            mDIAS = (mCONC.Item("DVIG").Cap1 + mCONC.Item("DVAC").Total)

            mUMA_TRAB = IIf(mTRABAJ.Aplica_Uma = "SI",
                        gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mLIM_UMA = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI",
                           gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Exento_UMA chooses the base for the monthly exempt ceiling, separately from
            ' AplicaUma, which sets the maximum voucher amount.
            mSUMA = IIf(mCONCEPTOS.Item("45").Exento_UMA,
                           gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'OJO REVISAR EL DIVISOR DE LA UMA  15.2 O 10
            mTOPE3 = (mLIM_UMA * 15.2)
            mTOPE3 = Redondea(mTOPE3)
            ' Monthly exempt room is 30 days of the chosen base minus what EX49 already exempted
            ' this month, floored at 0. Example: base 100 and 2000 used leave 3000 - 2000 = 1000.
            mTOPE1 = (mSUMA * 30)
            mTOPE1 -= mANUALES.Item("EX49").AcumuladoMensual
            mTOPE1 = IIf(mTOPE1 <= 0, 0, mTOPE1)
            mTOPE1 = Redondea(mTOPE1)

            If mCONC.Item("45").Capturado Then
                ' Only Cap1 is honored on the captured path; a capture held in Cap2 or Cap3 yields
                ' 0. The captured amount is not capped by mTOPE3.
                If mCONC.Item("45").Cap1 <> 0 Then
                    mMONTO = mCONC.Item("45").Cap1 * mDIAS
                Else
                    mMONTO = 0
                End If
                mEXENTO = 0

                ' For any other payment form the exempt part stays 0 and the whole amount is
                ' taxable.
                If gPARAMS02.ValesFormaPago = 1 Or gPARAMS02.ValesFormaPago = 2 Then 'CHEQUES O CREDITO
                    If mMONTO > mTOPE1 Then
                        mEXENTO = mTOPE1
                    Else
                        mEXENTO = mMONTO
                    End If
                End If

            Else
                ' Worker types starting with "S" use the Sp rate and all others use the Cp rate.
                ' Example: sueldo 400, 15 days and rate 0.10 give 600. That is under a 1520 cap
                ' (base 100 * 15.2), so with 1000 of room the whole 600 is exempt.
                Select Case Mid(mTRABAJ.TipoTrabajador.Trim, 1, 1)
                    Case "S"
                        mTASA = gPARAMS02.ValesDespensaSp
                        mMONTO = mTRABAJ.SueldoDiario * mDIAS * mTASA
                    Case Else
                        mTASA = gPARAMS02.ValesDespensaCp
                        mMONTO = mTRABAJ.SueldoDiario * mDIAS * mTASA
                End Select

                mMONTO = Redondea(mMONTO)

                If mMONTO > mTOPE3 Then ' Limite maximo que maneja el SAT
                    mMONTO = mTOPE3
                End If

                mEXENTO = 0

                If gPARAMS02.ValesFormaPago = 1 Or gPARAMS02.ValesFormaPago = 2 Then 'CHEQUES O CREDITO
                    If mMONTO > mTOPE1 Then
                        mEXENTO = mTOPE1
                    Else
                        mEXENTO = mMONTO
                    End If
                End If

            End If

            ' Nothing is written when the amount is 0 or negative, so concepts 45, 49 and EX49
            ' keep whatever values they had before.
            If mMONTO > 0 Then
                mCONC.Item("45").Total = mMONTO
                mCONC.Item("45").Exento = mEXENTO
                mCONC.Item("45").Gravado = mMONTO - mEXENTO

                ' Concept 49 carries only the exempt voucher amount, and its Gravado is not
                ' touched.
                mCONC.Item("49").Total = mEXENTO
                mCONC.Item("49").Exento = mEXENTO

                'OJO: Refleja el ejercicio proporcional
                mCONC.Item("EX49").Total = mEXENTO
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJ.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Disability subsidy (concept 46), evaluated only when gPARAMS02.Subsidio_Incap is non-zero
    ''' and without checking Capturado. Cap1 counts days paid at 40% of the daily salary (sueldo 500
    ''' for 3 days gives 600). Cap2 multiplies the full daily salary, and Cap3 is a fixed amount.
    ''' The parameter then makes the total fully taxable (1) or fully exempt (2); any other non-zero
    ''' value leaves both splits unchanged.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc

            mCONC = mCONCEPTOS
            mTRABAJ = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If mCONC.Item("46").Cap1 <> 0 Then 'dias
                    mCONC.Item("46").Total = mTRABAJ.SueldoDiario * 0.4 * mCONC.Item("46").Cap1
                ElseIf mCONC.Item("46").Cap2 <> 0 Then 'nett
                    mCONC.Item("46").Total = mTRABAJ.SueldoDiario * mCONC.Item("46").Cap2
                ElseIf mCONC.Item("46").Cap3 <> 0 Then 'especificos
                    mCONC.Item("46").Total = mCONC.Item("46").Cap3
                End If

                If gPARAMS02.Subsidio_Incap = 1 Then 'GRAVABLE
                    mCONC.Item("46").Exento = 0.0
                    mCONC.Item("46").Gravado = mCONC.Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then 'EXENTO
                    mCONC.Item("46").Exento = mCONC.Item("46").Total
                    mCONC.Item("46").Gravado = 0.0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net salary adjustment (concept 50). The first non-zero capture sets Total; when all three
    ''' are 0, Total keeps its previous value. The result is then added to PGR1, the taxable base
    ''' that d_51_ISPT_ reads, so this must run before the tax calculation. It is fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS

            mCONC = mCONCEPTOS


            If mCONC.Item("50").Cap1 <> 0 Then
                mCONC.Item("50").Total = mCONC.Item("50").Cap1
            ElseIf mCONC.Item("50").Cap2 <> 0 Then
                mCONC.Item("50").Total = mCONC.Item("50").Cap2
            ElseIf mCONC.Item("50").Cap3 <> 0 Then
                mCONC.Item("50").Total = mCONC.Item("50").Cap3
            End If

            ' Accumulates into PGR1, so repeated calls add the adjustment again.
            mCONC.Item("PGR1").Total += mCONC.Item("50").Total

            mCONC.Item("50").Exento = 0
            mCONC.Item("50").Gravado = mCONC.Item("50").Total - mCONC.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Perception adjustment 890Z: a captured Cap1 becomes the Total; otherwise Total is left
    ''' unchanged. Exempt and taxable splits are not set.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS

            mCONC = mCONCEPTOS

            If mCONC.Item("890Z").Capturado Then
                mCONC.Item("890Z").Total = mCONC.Item("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction adjustment 590Z: a captured Cap1 becomes the Total; otherwise Total is left
    ''' unchanged.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS

            mCONC = mCONCEPTOS

            If mCONC.Item("590Z").Capturado Then
                mCONC.Item("590Z").Total = mCONC.Item("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra withholding for profit sharing (concept 31) when its Reglamento is 86. The taxable
    ''' profit sharing is spread over a month, and the tax on salary plus that monthly share is
    ''' compared with the tax on salary alone. The ratio of that tax increase to the monthly share
    ''' is the effective rate, and it is applied to the whole taxable profit sharing. The result
    ''' goes to 51B, and 51B is 0 in every other case.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mImpuesto_09 As New CLS_IMPUESTOS
        Dim mImpuesto_010 As New CLS_IMPUESTOS
        Dim mImpuesto_011 As New CLS_IMPUESTOS

        Try
            Dim mDIAS As Integer
            Dim mSalarioImp As Double
            Dim mISPT_1 As Double
            Dim mISPT_2 As Double
            Dim mISPT_3 As Double
            Dim mPTU03 As Double
            Dim mPTU04 As Double
            Dim mPTU05 As Double
            Dim mPTU06 As Double
            Dim mAjusteISR_PTU As Double

            Dim mCONC As CLS_COLLECTION_CONCEPTOS

            mCONC = mCONCEPTOS

            ' Uses the calendar length of the month containing the period's start date (28 to 31),
            ' not the period's own days.
            mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSalarioImp = mTRABAJADOR.SueldoDiario * mDIAS

            ' mImpuesto_09 holds the tax on salary alone, and it is the baseline subtracted later.
            mImpuesto_09.CalculoReglamento113SinSubsEmp_(mSalarioImp)

            If mCONC.Item("31").Reglamento = 86 Then
                mPTU03 = mCONC.Item("31").Total - mCONC.Item("EX31").Total
                ' Spreads the yearly amount over a 30.4-day month. Example: 7300 taxable gives
                ' 7300/365*30.4 = 608.
                mPTU04 = mPTU03 / 365 * 30.4
                mPTU05 = mSalarioImp + mPTU04
                mImpuesto_010.CalculoReglamento113SinSubsEmp_(mPTU05)

                mPTU06 = mImpuesto_010.ISPT - (mImpuesto_09.ISPT)
                If mPTU04 <> 0 Then
                    ' Example: if salary 9000 plus 608 raises the tax by 60.8, the rate is 0.1,
                    ' and 7300 * 0.1 = 730 goes to 51B. The check above avoids dividing by 0 when
                    ' there is no taxable profit sharing.
                    mISPT_2 = mPTU06 / mPTU04
                    mAjusteISR_PTU = mPTU03 * mISPT_2
                Else
                    mAjusteISR_PTU = 0.0
                End If
            Else
                mAjusteISR_PTU = 0.0
            End If

            mCONC.Item("51B").Total = mAjusteISR_PTU

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax for the period (concepts IMP1, CRED, 51 and 51A). Taxable income PGR1 is
    ''' annualized to a 30.4166-day month using worked days, the monthly tax and credit are read
    ''' from tables, and both are prorated back to days. Outside the month's first period, the
    ''' prorating covers the days accumulated this month, and the amounts already withheld this
    ''' month are subtracted. The net, tax minus SUBS and CRED, goes to 51 when positive and to 51A
    ''' otherwise. Captures on PGR1, IMP1, CRED, 51 and 51A override the computed values at each
    ''' stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJ As CLS_TRABAJADORc
        Dim mTAB_ISPT As CLS_TABLAS_IMPUESTOS
        Dim mTAB_CRED As CLS_TABLAS_IMPUESTOS
        Dim LI As Double
        Dim CF As Double
        Dim EXCED As Double
        Dim BASE As Double
        Dim BASE1 As Double
        Dim BASE2 As Double
        Dim BASE3 As Double
        Dim TOTAL_DED As Double
        Dim TOTAL_DED02 As Double
        Dim TOTAL_ING As Double
        Dim TOTAL_ING02 As Double
        Dim TOTAL_DIAS As Double
        Dim IMPUESTO As Double
        Dim SUBSIDIO As Double
        Dim CUOTA As Double

        Try
            mTRABAJ = mTRABAJADOR


            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim mMANUALES As CLS_COLLECTION_CONCEPTOS

            Dim mPER As CLS_PERIODO

            mCONC = mCONCEPTOS

            mPER = mPERIODO

            mMANUALES = mANUALES


            ' Days of this period: vigentes, vacation and pending days. TOTAL_DED02 holds the same
            ' days already processed earlier in the month.
            TOTAL_DED = mCONC.Item("DVIG").Total + mCONC.Item("DVAC").Total + mCONC.Item("DPEND").Total
            TOTAL_DED02 = mMANUALES.Item("DVIG").AcumuladoMensual +
                          mMANUALES.Item("DVAC").AcumuladoMensual +
                          mMANUALES.Item("DPEND").AcumuladoMensual

            If mPER.IsMesInicio Then
                If TOTAL_DED > 0 Then
                    ' First period of the month: this period's income per day times 30.4166. A
                    ' period with no days yields 0 income.
                    TOTAL_ING = (((mCONC.Item("PGR1").Total / (TOTAL_DED))) * 30.4166)
                Else
                    TOTAL_ING = 0.0
                End If
            Else
                ' Later periods use month-to-date income over month-to-date days. Example: 7500
                ' now plus 7500 before, over 15 + 15 days, gives 500 * 30.4166 = 15208.3.
                TOTAL_ING = (mCONC.Item("PGR1").Total + mMANUALES.Item("PGR1").AcumuladoMensual)
                If TOTAL_DED + TOTAL_DED02 <> 0 Then
                    TOTAL_ING = (TOTAL_ING / (TOTAL_DED + TOTAL_DED02))
                    TOTAL_ING = TOTAL_ING * 30.4166
                Else
                    TOTAL_ING = 0.0
                End If
            End If

            'CHANTAJE
            If mCONC.Item("PGR1").Cap1 <> 0 Then
                mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap1
                TOTAL_ING = If(TOTAL_DED > 0, mCONC.Item("PGR1").Total / TOTAL_DED * 30.4166, 0.0)
            ElseIf mCONC.Item("PGR1").Cap2 <> 0 Then
                mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap2
                TOTAL_ING = If(TOTAL_DED > 0, mCONC.Item("PGR1").Total / TOTAL_DED * 30.4166, 0.0)
            ElseIf mCONC.Item("PGR1").Cap3 <> 0 Then
                mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap3
                TOTAL_ING = If(TOTAL_DED > 0, mCONC.Item("PGR1").Total / TOTAL_DED * 30.4166, 0.0)
            End If

            ' The 113 table row gives the lower limit, fixed fee and marginal percentage for the
            ' monthly income. The 115 row supplies the credit, and the result of the 114 call is
            ' not kept.
            mTAB_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TOTAL_ING)
            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TOTAL_ING)
            mTAB_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TOTAL_ING)
            LI = mTAB_ISPT.LimiteInferior
            CF = mTAB_ISPT.CuotaFija
            EXCED = mTAB_ISPT.Excedente / 100
            ' Monthly tax = (income - lower limit) * percentage / 100 + fixed fee.
            BASE = (TOTAL_ING - LI)
            BASE1 = (BASE * EXCED)
            BASE2 = BASE1 + CF

            If mPER.IsMesInicio Then
                mCONC.Item("IMP1").Total = BASE2 / 30.4166 * TOTAL_DED
            Else
                ' Prorates the monthly tax over the month-to-date days and subtracts IMP1 already
                ' withheld this month, so the period pays only the difference. Example: 2000
                ' monthly over 30 days gives 1972.6; with 986.3 withheld earlier, 986.3 remains.
                mCONC.Item("IMP1").Total = BASE2 / 30.4166 * (TOTAL_DED + TOTAL_DED02) - mMANUALES.Item("IMP1").AcumuladoMensual
            End If

            'CHANTAJE
            If mCONC.Item("IMP1").Capturado Then
                If mCONC.Item("IMP1").Cap1 <> 0 Then
                    mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap1
                ElseIf mCONC.Item("IMP1").Cap2 <> 0 Then
                    mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap2
                ElseIf mCONC.Item("IMP1").Cap3 <> 0 Then
                    mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap3
                End If
            End If

            ' The credit comes from the fixed fee of the 115 table row for the same income.
            BASE3 = mTAB_CRED.CuotaFija

            If mPER.IsMesInicio Then
                mCONC.Item("CRED").Total = BASE3 / 30.4166 * TOTAL_DED
            Else
                ' Like IMP1, the credit is prorated over month-to-date days minus the credit
                ' already given this month.
                mCONC.Item("CRED").Total = BASE3 / 30.4166 * (TOTAL_DED + TOTAL_DED02) - mMANUALES.Item("CRED").AcumuladoMensual
            End If

            'CHANTAJE
            If mCONC.Item("CRED").Cap1 <> 0 Then
                mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap1
            ElseIf mCONC.Item("CRED").Cap2 <> 0 Then
                mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap2
            ElseIf mCONC.Item("CRED").Cap3 <> 0 Then
                mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap3
            End If


            IMPUESTO = mCONC.Item("IMP1").Total
            ' SUBS is not computed here; whatever another calculation left in it is subtracted as
            ' is.
            SUBSIDIO = mCONC.Item("SUBS").Total
            CUOTA = mCONC.Item("CRED").Total


            TOTAL_DIAS = IMPUESTO - (SUBSIDIO + CUOTA)


            ' A positive net is withheld in 51. Zero or a negative net goes to 51A as a negative
            ' value, and 51 is set to 0.
            If TOTAL_DIAS > 0 Then
                mCONC.Item("51").Total = TOTAL_DIAS
                mCONC.Item("51A").Total = 0.0
            Else
                mCONC.Item("51").Total = 0.0
                mCONC.Item("51A").Total = TOTAL_DIAS
            End If

            'CHANTAJE
            If mCONC.Item("51").Capturado Then
                If mCONC.Item("51").Cap1 <> 0 Then
                    mCONC.Item("51").Total = mCONC.Item("51").Cap1
                ElseIf mCONC.Item("51").Cap2 <> 0 Then
                    mCONC.Item("51").Total = mCONC.Item("51").Cap2
                ElseIf mCONC.Item("51").Cap3 <> 0 Then
                    mCONC.Item("51").Total = mCONC.Item("51").Cap3
                End If
            End If

            ' The 51A override does not require Capturado, unlike the one for 51 above.
            If mCONC.Item("51A").Cap1 <> 0 Then
                mCONC.Item("51A").Total = mCONC.Item("51A").Cap1
            ElseIf mCONC.Item("51A").Cap2 <> 0 Then
                mCONC.Item("51A").Total = mCONC.Item("51A").Cap2
            ElseIf mCONC.Item("51A").Cap3 <> 0 Then
                mCONC.Item("51A").Total = mCONC.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJ.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
