' Computes payroll concept amounts for one worker and period by writing Total, Exento and Gravado
' into entries of a shared concept collection keyed by short codes, rather than by returning
' values. A concept marked Capturado takes its figure from the captured fields; where several are
' checked, the order is Cap1, Cap2, Cap3 and the first nonzero one wins. Otherwise the amount
' comes from day counters held in other entries (DVIG, SEPD, DIASF and similar) times the worker's
' SueldoDiario, or from a query for extra rooms. The income concepts 01, 01A, 01B, 03 and 04 add
' their Total into PGR1 with +=, so each should run once per calculation, and p_01_Sueldo and
' p_02_SeptimoDia both write DNOM, so their order matters. Option Strict Off lets the Object
' values from IIf and DataRow convert to numbers implicitly.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.PROC
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.Procesos.PROC.CORE


Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region "METODOS"

    ' ----------------------------------------------------------------------------------
    ' SUELDOS
    ' ----------------------------------------------------------------------------------
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            , ByVal modo As String)
        ' Any exception is shown in a message box and not rethrown, so the caller gets no error
        ' signal and the concept keeps whatever values were written before the failure.
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Ajuste sueldos proporcinales cuando se captura sólo un día
            If C("01").Capturado = True Then
                ' With Cap1 captured, Cap1 is a day count: it replaces DNOM's Total and the pay is
                ' days times SueldoDiario, e.g. Cap1 = 3 and SueldoDiario = 250 gives Total 750.
                If C("01").Cap1 <> 0 Then
                    C("DNOM").Total = C("01").Cap1
                    C("01").Total = T.SueldoDiario * C("01").Cap1
                ElseIf C("01").Cap2 <> 0 Then
                    ' Cap2 is taken as a ready amount, with no day count and no change to DNOM.
                    C("01").Total = C("01").Cap2
                Else
                    ' Captured with both Cap1 and Cap2 at zero yields no salary for the period.
                    C("01").Total = 0
                End If
            Else
                ' When 01 is not captured, DVIG's Total is the day count whether or not DVIG
                ' itself was captured. Cap1 is overwritten so the days used stay visible on the
                ' concept.
                If C("DVIG").Capturado = True Then
                    C("01").Cap1 = C("DVIG").Total
                    C("01").Total = T.SueldoDiario * C("01").Cap1
                Else
                    C("01").Cap1 = C("DVIG").Total
                    C("01").Total = T.SueldoDiario * C("01").Cap1
                End If
            End If

            ' Nothing is exempt, so Gravado always equals Total here.
            C("01").Exento = 0
            C("01").Gravado = C("01").Total - C("01").Exento


            ' Adds rather than assigns, so PGR1 keeps a running sum across the income concepts; a
            ' second call for the same worker would count the salary twice.
            C("PGR1").Total += C("01").Total

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' HONORARIOS
    ' ----------------------------------------------------------------------------------
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Results go into the 01A entry and into PGR1; the function itself returns no value.
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR

            ' A captured Cap1 is an amount, not days; without capture the full SueldoMensual is
            ' paid with no proration by days.
            If C("01A").Capturado = True Then
                C("01A").Total = C("01A").Cap1
            Else
                C("01A").Total = T.SueldoMensual
            End If

            ' PGR1 is updated before Exento and Gravado are set, which is harmless because Total
            ' is already final at this point.
            C("PGR1").Total += C("01A").Total

            C("01A").Exento = 0
            C("01A").Gravado = C("01A").Total - C("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' HONORARIOS ASIMILABLES
    ' ----------------------------------------------------------------------------------
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same error handling as the other concepts: the message names the method and execution
        ' does not continue past the Catch.
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When 01B is not captured, its Total is left as it was on entry and that existing
            ' value is still added to PGR1 below.
            If C("01B").Capturado = True Then
                C("01B").Total = C("01B").Cap1
            End If

            C("PGR1").Total += C("01B").Total

            C("01B").Exento = 0
            C("01B").Gravado = C("01B").Total - C("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' SEPTIMO DIA
    ' ----------------------------------------------------------------------------------
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Unlike the income concepts, 02 does not add into PGR1.
        Try
            ' C refers to the 02 entry itself, so assignments to C change the collection; the
            ' later lines reach the same entry again through mCONCEPTOS("02").
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 is a day count: e.g. 1 day at SueldoDiario 250 gives 250. The
                    ' days are added to DNOM with +=, whereas p_01_Sueldo assigns DNOM, so running
                    ' that method later with a captured Cap1 would discard these days.
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DNOM").Total += C.Cap1
                    mCONCEPTOS("SEPD").Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    ' Cap2 and then Cap3 are used as direct amounts when Cap1 is zero.
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' The string comparison is exact and case sensitive, so only "NO" picks SEPD's
                ' Cap1; any other value, including an empty one, picks SEPD's Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    C.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    C.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                ' Total is the chosen day count times SueldoDiario, e.g. 1 day at 250 gives 250.
                C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
            End If


            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' FALTAS INJUSTIFICADAS
    ' ----------------------------------------------------------------------------------
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Each absence concept here follows one pattern: captured days are written into a counter
        ' entry and charged negative, otherwise the counter's Total drives the charge.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02A")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASF's Total so other calculations reading DIASF see the
                    ' same days; the amount is negated so it subtracts, e.g. 2 days at 250 gives
                    ' -500.
                    mCONCEPTOS("DIASF").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are stored as entered, not negated, so a deduction captured
                    ' there must already carry its sign.
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASF's Total is copied into Cap1 and both sides of the 15-day
                ' test give days times SueldoDiario negated; e.g. 15 days at 250 gives -3750 and 3
                ' days gives -750.
                C.Cap1 = mCONCEPTOS("DIASF").Total
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    C.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    C.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If

            ' Exento is zero, so Gravado carries the same negative amount as Total.
            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' INCAPACIDAD ENFERMEDAD GENERAL
    ' ----------------------------------------------------------------------------------
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DINCAP as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02B")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 becomes DINCAP's Total and is charged at full SueldoDiario,
                    ' negated, e.g. 4 days at 300 gives -1200.
                    mCONCEPTOS("DINCAP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    ' Captured Cap2 or Cap3 amounts are kept as entered, without the sign change
                    ' applied to days.
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, the days come from DINCAP's Total and are mirrored into Cap1.
                C.Cap1 = mCONCEPTOS("DINCAP").Total
                C.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' INCAPACIDAD POR MATERNIDAD
    ' ----------------------------------------------------------------------------------
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASM as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02C")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASM's Total and the deduction is days times
                    ' SueldoDiario, negated.
                    mCONCEPTOS("DIASM").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASM's Total drives both Cap1 and the negative amount; zero
                ' days give Total 0.
                C.Cap1 = mCONCEPTOS("DIASM").Total
                C.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' 2.12 p_02D_IncapRT
    ' ----------------------------------------------------------------------------------
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIAST as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02D")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIAST's Total, and the amount is those days at
                    ' SueldoDiario, negated.
                    mCONCEPTOS("DIAST").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIAST's Total is used as the day count and copied into Cap1.
                C.Cap1 = mCONCEPTOS("DIAST").Total
                C.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' 2.13 p_02E_PermisoSolidario
    ' ----------------------------------------------------------------------------------
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASO as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02E")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASO's Total; e.g. 1 day at 250 gives -250.
                    mCONCEPTOS("DIASO").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASO's Total supplies both Cap1 and the negative amount.
                C.Cap1 = mCONCEPTOS("DIASO").Total
                C.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' 2.14 p_02F_PermisoSSueldo
    ' ----------------------------------------------------------------------------------
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASP as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02F")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASP's Total and is charged at full SueldoDiario,
                    ' negated.
                    mCONCEPTOS("DIASP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASP's Total drives Cap1 and the negative amount.
                C.Cap1 = mCONCEPTOS("DIASP").Total
                C.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' 2.14 p_02G_Retardos
    ' ----------------------------------------------------------------------------------
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASR as the counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02G")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Each unit in Cap1 is charged a full SueldoDiario, negated, e.g. 2 units at
                    ' 250 give -500; DIASR's Total is set to Cap1.
                    mCONCEPTOS("DIASR").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASR's Total is the unit count, copied into Cap1.
                C.Cap1 = mCONCEPTOS("DIASR").Total
                C.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' SUSPENDIDO
    ' ----------------------------------------------------------------------------------
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASS as the day counter.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02H")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASS's Total and the deduction is days times
                    ' SueldoDiario, negated.
                    mCONCEPTOS("DIASS").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASS's Total is used for Cap1 and the negative amount.
                C.Cap1 = mCONCEPTOS("DIASS").Total
                C.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' PERMISO CON SUELDO
    ' ----------------------------------------------------------------------------------
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same pattern as the absence concepts, but the amount is positive, so these days are paid
        ' rather than deducted.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02I")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASC's Total, e.g. 2 days at 250 give +500.
                    mCONCEPTOS("DIASC").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASC's Total drives Cap1 and the positive amount.
                C.Cap1 = mCONCEPTOS("DIASC").Total
                C.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' PERMISO PATERNIDAD
    ' ----------------------------------------------------------------------------------
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Only Cap1 is checked when captured, and it is taken as an amount, not days; DPXP is not
        ' written in that case.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02P")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DPXP's Total is the day count and the amount is positive, e.g.
                ' 5 days at 250 give 1250.
                C.Cap1 = mCONCEPTOS("DPXP").Total
                C.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' DESCANSO POR VACACIONES
    ' ----------------------------------------------------------------------------------
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Works like p_02A_FaltaInjust, with DIASX as the day counter and a negative amount.
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02J")

            If C.Capturado = True Then
                If C.Cap1 <> 0 Then
                    ' Captured Cap1 sets DIASX's Total and is charged at SueldoDiario, negated,
                    ' e.g. 3 days at 250 give -750.
                    mCONCEPTOS("DIASX").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' Without capture, DIASX's Total drives Cap1 and the negative amount.
                C.Cap1 = mCONCEPTOS("DIASX").Total
                C.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            C.Exento = 0
            C.Gravado = C.Total - C.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' COMISIONES
    ' ----------------------------------------------------------------------------------
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Capturado is not checked here; the first nonzero of Cap1, Cap2, Cap3 becomes Total as an
        ' amount.
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' If all three captured fields are zero, Total keeps its value from entry and that
            ' value is still added to PGR1.
            If C("03").Cap1 <> 0 Then
                C("03").Total = C("03").Cap1
            ElseIf C("03").Cap2 <> 0 Then
                C("03").Total = C("03").Cap2
            ElseIf C("03").Cap3 <> 0 Then
                C("03").Total = C("03").Cap3
            End If

            ' Accumulates into PGR1 like the other income concepts, so repeated calls add the
            ' commissions again.
            C("PGR1").Total += C("03").Total

            C("03").Exento = 0
            C("03").Gravado = C("03").Total - C("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ' ----------------------------------------------------------------------------------
    ' CUARTOS EXTRAS
    ' ----------------------------------------------------------------------------------
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The table is declared before Try so the query result can be checked inside it; on an
        ' exception the values written so far remain in the 04 entry.
        Dim dt As New DataTable
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO

            Dim total As Double = 0
            Dim num As Integer = 0
            ' Total is reset first, so a stale value does not reach PGR1 when the query returns
            ' Nothing.
            C("04").Total = 0
            If C("04").Capturado = True Then
                ' Captured Cap1 is a room count priced at gPARAMS02.CuartosExtras, plus Cap2 as an
                ' extra amount, e.g. 4 rooms at 100 plus 50 gives 450.
                C("04").Total = C("04").Cap1 * gPARAMS02.CuartosExtras
                C("04").Total += C("04").Cap2
            Else
                ' Without capture, the count and cost come from a query keyed by the trimmed
                ' company and worker keys, the period dates, the rate and the uppercased, trimmed
                ' form key.
                dt = CLS_CALCULO.CalculoCuartosExtras(T.ClaveCompania.Trim,
                                                      T.Clave.Trim,
                                                      P.FechaInicial,
                                                      P.FechaFinal,
                                                      gPARAMS02.CuartosExtras,
                                                      gPARAMS02.ClaveFormulario.ToUpper().Trim)

                If dt IsNot Nothing Then
                    ' Only the first row is read; any further rows are ignored.
                    If dt.Rows.Count > 0 Then
                        Dim dr As DataRow = dt.Rows(0)
                        ' A DBNull column becomes 0; the Object from IIf is converted implicitly
                        ' to Double and Integer because Option Strict is off.
                        total = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                        num = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                    End If
                    ' With a returned but empty table, num and total are still 0, so Cap1 and
                    ' Total are set to 0.
                    C("04").Cap1 = num
                    C("04").Total = total

                End If

            End If

            ' The rooms amount joins PGR1 whether it came from capture, the query or stayed at 0.
            C("PGR1").Total += C("04").Total

            ' No part is exempt, so Gravado matches Total.
            C("04").Exento = 0
            C("04").Gravado = C("04").Total - C("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
