' Computes payroll deduction concepts 56 through 64A for one worker in one period by writing the
' Total (and, for 63, the Saldo) of entries in the concept collection passed in, keyed by concept
' code. Most methods share one pattern: a captured amount (Cap1, then Cap2, then Cap3) overrides
' the rule, and otherwise a rule uses the worker type, credit type, period flags, the global
' parameters in gPARAMS02 and global DataTables for absences, incapacities and discount bands.
' Some results depend on values set beforehand: 56B reads 56's Total, so 56 must run first, and
' 56, 58A and 59 read the day counters DVIG, DPEND, DVAC and DPXP, which must already be filled.
' Each method catches any exception and shows it in a MessageBox prefixed with its name, and gives
' no return value, so results exist only in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

#Region "   FOVISSSTE"

#End Region

#Region "   Creditos"
    '   Creditos 
#Region "   Infonavit"

    ''' <summary>
    ''' Fills concept 56, the housing-credit deduction. A captured amount wins, Tipo_mov_infonavit =
    ''' 1 forces zero, and otherwise TipoCredito picks the formula: a percentage of integrated
    ''' salary for SMDF/Udi, a bimonthly amount prorated per day for FactorVSM and FactorSM, or days
    ''' from the credit start for any other type. Some paths assign nothing, and then Total keeps
    ''' the value it held before the call.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mMULT As Double
            Dim mPORC As Double = 0
            Dim mDIASMES As Double
            Dim mFALTAS_NOMINA As Integer = 0
            Dim mINCAPACIDADES_NOMINA As Integer = 0
            Dim mFILTRO As String

            'valor
            Dim mDVIG As Double
            Dim sfafta
            With mTRABAJADOR
                With mCONCEPTOS
                    'Dias del mes
                    mDIASMES = mPERIODO.Dias
                    mDIASMES = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    Dim mDAPLIC As Double = 0
                    Dim mDpendientes As Double = 0
                    Dim mFAC_SUBSIDIO As Double
                    mDAPLIC = 0

                    ' Math.Round uses to-even rounding by default, so a DVIG of 14.5 gives 14 and
                    ' 15.5 gives 16. The rounded mDV is the valid-day count the percentage and
                    ' factor formulas multiply.
                    mDVIG = Math.Round(.Item("DVIG").Total, 0)
                    mDpendientes = .Item("DVIG").Total
                    Dim mDV = CInt(mDVIG)

                    ' This sets mDAPLIC to the days from the credit start to the period end,
                    ' counting both ends. A start on the 10th in a period ending on the 15th gives
                    ' 5 + 1 = 6. The branches below that use mDAPLIC recompute it.
                    If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then
                        mDAPLIC = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1
                    End If
                    ' A captured concept takes Cap1 as-is, including zero, and skips every rule
                    ' below.
                    If .Item("56").Capturado Then
                        .Item("56").Total = .Item("56").Cap1

                    ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        'FALTAS:
                        mFILTRO = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        ' This counts the absence rows of types F, S, P or X for this worker
                        ' between the cutoff dates. The dates go into the Select filter as
                        ' dd/MM/yyyy text.
                        mFALTAS_NOMINA = gdtFALTAS.Select(mFILTRO).Length

                        'INCAPACIDADES:

                        mFILTRO = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        ' This counts the incapacity rows for the same worker within the same
                        ' cutoff range.
                        mINCAPACIDADES_NOMINA = gdtINCAPACIDADES.Select(mFILTRO).Length
                        ' sfafta is True when the last movement is A or R and is dated inside the
                        ' period.
                        sfafta = (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)


                        ' Both credit types here are percentage-based, with the percent coming
                        ' either from the band table or from ValorCredito.
                        If mTRABAJADOR.TipoCredito = eTipoCredito.SMDF Or mTRABAJADOR.TipoCredito = eTipoCredito.Udi Then   'porcentaje 1-> SMDF 4->UDI

                            ' Grants on or before this date take their percent from the
                            ' salary-band table. Later grants use ValorCredito itself as the
                            ' percent.
                            If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then

                                ' The daily base is the UMA when the concept's AplicaUma flag is
                                ' exactly "SI", and the minimum wage otherwise.
                                mMULT = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' This expresses the integrated salary as a multiple of the daily
                                ' base. For example, 300 / 100 gives 3.
                                Dim flPF As Double = mTRABAJADOR.SueldoIntegrado / mMULT
                                ' The matching band has Rango_inferior < flPF ≤ Rango_superior. If
                                ' no band matches, mPORC stays 0 and the deduction computed below
                                ' is 0.
                                Dim s As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & flPF & " AND Rango_superior >= " & flPF)
                                If s.Length > 0 Then
                                    ' ValorCredito of 20, 25 or 30 selects that band column. Any
                                    ' other value is taken directly as the percent.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        mPORC = s(0).Item("20%")

                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        mPORC = s(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        mPORC = s(0).Item("30%")
                                    Else
                                        mPORC = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                                ' Percent × integrated salary × (valid + pending + vacation + DPXP
                                ' days) / 100. For example, 20 × 300 × (14 + 0 + 1 + 0) / 100 =
                                ' 900.
                                .Item("56").Total = mPORC * (mTRABAJADOR.SueldoIntegrado * (mDV + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total)) / 100
                            Else
                                ' Later grants apply ValorCredito as the percent in the same
                                ' day-based formula.
                                .Item("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mDV + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total)) / 100
                            End If
                        ElseIf mTRABAJADOR.TipoCredito = eTipoCredito.FactorVSM Then
                            ' ValorCredito × 2 / Dias_Bim turns the bimonthly amount into a daily
                            ' one. A grant dated after the period end matches neither branch, so
                            ' Total is left unchanged.
                            If mTRABAJADOR.FechaOtorgamiento < mPERIODO.FechaInicial Then

                                ' For example, ValorCredito 1000 with Dias_Bim 61 gives 2000 / 61
                                ' ≈ 32.79 per day, and over 15 days that is about 491.80.
                                .Item("56").Total = (mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDV + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))

                            ElseIf mTRABAJADOR.FechaOtorgamiento >= mPERIODO.FechaInicial And mTRABAJADOR.FechaOtorgamiento <= mPERIODO.FechaFinal Then

                                ' A grant inside the period charges only from the grant date to
                                ' the period end. The absences and incapacities are recounted from
                                ' the grant date, replacing the counts taken from the period
                                ' cutoffs above.
                                mDAPLIC = DateDiff(DateInterval.Day, mTRABAJADOR.FechaOtorgamiento, mPERIODO.FechaFinal) + 1
                                mFALTAS_NOMINA = 0 : mINCAPACIDADES_NOMINA = 0
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mTRABAJADOR.FechaOtorgamiento, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                mFALTAS_NOMINA = gdtFALTAS.Select(mFILTRO).Length

                                mFILTRO = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mTRABAJADOR.FechaOtorgamiento, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                mINCAPACIDADES_NOMINA = gdtINCAPACIDADES.Select(mFILTRO).Length


                                ' Kept at zero when absences exceed the days from the grant
                                ' date, so the deduction never goes negative.
                                mDAPLIC -= (mINCAPACIDADES_NOMINA + mFALTAS_NOMINA)
                                If mDAPLIC < 0 Then mDAPLIC = 0


                                ' This is the daily amount, which is then multiplied by days.
                                Dim mValorCredito As Double = (mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim)


                                ' This path adds pending and vacation days to the net applicable
                                ' days but not DPXP. For example, 6 net days at 32.79 gives about
                                ' 196.72.
                                .Item("56").Total = mValorCredito * (mDAPLIC + .Item("DPEND").Total + .Item("DVAC").Total)
                            End If
                        ElseIf mTRABAJADOR.TipoCredito = eTipoCredito.FactorSM Then

                            'Factura 21/12/2017
                            If gPARAMS02.FactorSubcidio > 0 Then
                                ' A positive FactorSubcidio replaces the UMA/minimum-wage
                                ' multiplier. For example, factor 100, ValorCredito 30 and
                                ' Dias_Bim 60 give 100 × 30 × 2 / 60 = 100 per day, which is then
                                ' multiplied by the valid, pending, vacation and DPXP days.
                                mFAC_SUBSIDIO = gPARAMS02.FactorSubcidio
                                Dim mValorCredito As Double = (mFAC_SUBSIDIO * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim)
                                .Item("56").Total = mValorCredito * (mDV + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                            Else
                                ' Without a factor, the multiplier falls back to the UMA or the
                                ' minimum wage through AplicaUma, as in the percentage branch.
                                mMULT = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Item("56").Total = mMULT * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDV + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                            End If


                        Else
                            'si el trabajador entro al credito despues de la fecha de 
                            'inicio del periodo debemos obtener los dias que se 
                            'le deben de pagar, asi como las faltas o incapacidades 
                            If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then

                                ' Other credit types are charged only when the credit starts
                                ' inside the period. Otherwise Total is not assigned here.
                                mDAPLIC = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1

                                mFALTAS_NOMINA = 0 : mINCAPACIDADES_NOMINA = 0
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                mFALTAS_NOMINA = gdtFALTAS.Select(mFILTRO).Length

                                mFILTRO = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                mINCAPACIDADES_NOMINA = gdtINCAPACIDADES.Select(mFILTRO).Length


                                ' Absences and incapacities reduce the charged days, and the floor
                                ' at zero on the next line keeps the amount from going negative.
                                mDAPLIC -= (mINCAPACIDADES_NOMINA + mFALTAS_NOMINA)
                                If mDAPLIC < 0 Then mDAPLIC = 0


                                Dim mValorCredito As Double = (mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim)


                                ' Only the net days from the credit start are charged here, with
                                ' no pending, vacation or DPXP days added.
                                .Item("56").Total = mValorCredito * (mDAPLIC)

                            End If
                        End If

                    Else

                        ' A Tipo_mov_infonavit of 1 suppresses the deduction entirely.
                        .Item("56").Total = 0

                    End If

                End With
            End With
        Catch ex As Exception
            ' An error after some assignments can leave 56's Total partly updated. That value is
            ' then what 56B reads.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 56A's Total. When all three are zero,
    ''' Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then : .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then : .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then : .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 56B only when concept 56 has a nonzero Total, so 56 must be computed first. A captured
    ''' entry uses its first nonzero Cap. Otherwise the charge tops up the amount accumulated in the
    ''' bimester to the PolizaSeguroInfonavit parameter.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES

                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("56B").Capturado Then
                                If mCONCEPTOS.Item("56B").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                                ElseIf mCONCEPTOS.Item("56B").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap2
                                ElseIf mCONCEPTOS.Item("56B").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap3

                                Else
                                    ' All three captures are zero here, so this writes 0.
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                                End If
                            Else
                                ' The charge is the shortfall against the policy amount. For
                                ' example, a policy of 15 with 5 accumulated charges 10 at
                                ' bimester end or mid-bimester. At bimester start the full 15 is
                                ' charged regardless of what has accumulated.
                                If mANUALES.Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then

                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then

                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                                    End If
                                Else
                                    ' Once the accumulated amount reaches the policy amount,
                                    ' nothing more is charged.
                                    mCONCEPTOS.Item("56B").Total = 0
                                End If
                            End If

                        Else
                            ' A worker with no credit deduction this period gets no insurance
                            ' charge.
                            mCONCEPTOS.Item("56B").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "   Vales/Prestamos"
    ''' <summary>
    ''' Cap1 wins when it is nonzero or when the concept is captured, so a captured zero yields 0
    ''' even if Cap2 is set. Otherwise Cap2 or Cap3 is used, and with all three zero and nothing
    ''' captured, Total is left unchanged.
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
#End Region

#Region "   otras deducciones"
    '   otras deducciones
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry gives Cap1 or 0. Otherwise only worker types SA or SB, after trimming,
        ' get the fixed CuotaSindicalMonto, and the other types keep their prior Total. This
        ' method is Overridable, so a subclass can replace the rule.
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then : .Item("58").Total = .Item("58").Cap1

                    Else : .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills 58A with the registration fee InscripcionSindical when the concept is not captured and
    ''' the worker qualifies. Captured entries take Cap1 or 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then : .Item("58A").Total = .Item("58A").Cap1

                    Else : .Item("58A").Total = 0
                    End If
                Else
                    ' Inside the last group, And binds tighter than Or, so the condition reads as
                    ' (movement dated within the period) Or (DPEND > 0). A Nothing
                    ' UltimoMovimiento is short-circuited and fails the test. Because of ToUpper,
                    ' "a" counts as "A".
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or _
                    .Item("DPEND").Total > 0) Then

                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 58B, which is Overridable. A captured entry takes Cap1 or 0.
    ''' </summary>
    Public Overridable Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then : .Item("58B").Total = .Item("58B").Cap1
                    Else : .Item("58B").Total = 0
                    End If
                Else


                    ' Any worker type starting with "S" gets a fixed 2.5. Mid on an empty string
                    ' returns "", so an empty type is not charged, and other types keep their
                    ' prior Total.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        .Item("58B").Total = 2.5
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 59 with a daily charge for the paid days plus pending days. It applies only to
    ''' non-captured workers outside types SB and CE whose daily salary exceeds a limit derived from
    ''' the UMA or minimum wage, and only when the DescuentoComedor parameter is on.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim miDPEND As Double
                Dim miDPAGAR As Double
                Dim mTotalFaltas As Double = 0
                Dim flSMDF As Double
                Dim flLimite As Double

                With mTRABAJADOR
                    If mCONCEPTOS.Item("50").Capturado Then
                        ' When concept 50 is captured, the paid days come from DiasTrabajados less
                        ' vacation and DPXP days. Otherwise they equal DVIG.
                        miDPAGAR = .DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                    Else
                        miDPAGAR = mCONCEPTOS.Item("DVIG").Total
                    End If

                    ' This asks a helper for the worker's absences between the cutoff dates.
                    mTotalFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                    flSMDF = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    flLimite = (flSMDF * 0.2) / 8.33 * 100 ' Diario * % / 8.33hrs * 100%
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then : mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else : mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        ' Types SB and CE are exempt and keep their prior Total.
                        If (.TipoTrabajador.Trim <> "SB") And (.TipoTrabajador.Trim <> "CE") Then
                            ' For example, a base of 100 gives a limit of 20 / 8.33 × 100 ≈
                            ' 240.10, so only a daily salary above that is charged.
                            If .SueldoDiario > flLimite Then

                                If gPARAMS02.DescuentoComedor Then
                                    miDPEND = miDPAGAR + mCONCEPTOS.Item("DPEND").Total
                                    ' 20 % of the daily base for each day. For example, a base of
                                    ' 100 with 14 paid days and 1 pending day gives 20 × 15 = 300.
                                    mCONCEPTOS.Item("59").Total = flSMDF * 0.2 * miDPEND
                                End If
                            End If

                        End If
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "   0. Seguro de Vida"
    ''' <summary>
    ''' Fills concept 60, which is Overridable. A captured entry takes its first nonzero Cap.
    ''' Otherwise types SA or SB get SeguroVidaSindicato and every other type is explicitly set to
    ''' 0.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then : .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then : .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then : .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    Else : .Item("60").Total = 0
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the first nonzero Cap into 60A's Total. If all three are zero, Total is unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then : .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then : .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then : .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule for 60B, with no computed fallback.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then : .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then : .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then : .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try

    End Function


#End Region

#Region "   Fovissste Chapultepec "

#End Region

#Region "   Pago por Cheque"
    ''' <summary>
    ''' Same first-nonzero capture rule for 61. Total is left as it was when no capture is set.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then : .Item("61").Total = .Item("61").Cap1

                ElseIf .Item("61").Cap2 <> 0 Then : .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then : .Item("61").Total = .Item("61").Cap3

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "   Fondo Ahorro / Caja Ahorro "
    ''' <summary>
    ''' 62 takes Cap1 when it is nonzero and otherwise 0. The balances passed in are not consulted
    ''' here.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("62").Cap1 <> 0 Then : .Item("62").Total = .Item("62").Cap1
                Else : .Item("62").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Fills concept 63. A captured entry gives Cap1 or 0. Otherwise the method sums the
    ''' installments of every balance row with concept "63" and stores the outstanding remainder in
    ''' Saldo.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                'prestamo caja de ahorro
                If .Item("63").Capturado Then
                    If .Item("63").Cap1 <> 0 Then : .Item("63").Total = .Item("63").Cap1
                    Else : .Item("63").Total = 0
                    End If
                Else
                    ' Total is reset before the balance loop so that the sums start from zero.
                    .Item("63").Total = 0
                    Dim e As Double
                    ' With no balances, Total stays 0 but Saldo keeps its previous value, because
                    ' it is reset only after this check.
                    If mSALDOS Is Nothing Then Exit Function
                    .Item("63").Saldo = 0
                    For Each s As CLS_SALDOS In mSALDOS
                        If s.ClaveConcepto = "63" Then
                            ' e is what remains after this installment. For example, Saldo 500
                            ' with Descuento 200 charges 200 and leaves 300. Saldo 150 with
                            ' Descuento 200 gives e = −50, so the remaining 150 is charged and 0
                            ' is left.
                            e = s.Saldo - s.Descuento
                            .Item("63").Total += IIf(e > 0, s.Descuento, s.Saldo)
                            ' Saldo adds the remainder of every matching row.
                            .Item("63").Saldo += IIf(e > 0, e, 0)
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry sets 64, to Cap1 or 0. When it is not captured, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("64").Capturado Then
                    If .Item("64").Cap1 <> 0 Then : .Item("64").Total = .Item("64").Cap1
                    Else : .Item("64").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule for 64A: a captured entry gives Cap1 or 0, and otherwise Total is left untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then : .Item("64A").Total = .Item("64A").Cap1
                    Else : .Item("64A").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function


#Region "   ISR"

#End Region

#Region "   Subsidio"

#End Region

#Region "   SUBSIDIO  /  ISR"

#End Region
#Region "   Compensacion Periodo Anterior"
#End Region

#Region "   Otras Percepciones"
#End Region

End Class
