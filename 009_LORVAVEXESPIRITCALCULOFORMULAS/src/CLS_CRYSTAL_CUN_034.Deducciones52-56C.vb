' Computes payroll deduction concepts 52 through 56C for one worker and period, reading and
' writing totals in the shared mCONCEPTOS collection by concept code. Most methods follow one
' pattern: a captured value becomes the concept's Total, and otherwise a formula derives it from
' other concepts' totals, worker and period fields, and global tables such as gPARAMS02,
' dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several methods read totals
' that other methods write: 53D reads 53, 55 reads 52, and both 52 and 53 touch 45. The caller
' must therefore run them in an order where those inputs are already final. Every method catches
' its own exceptions and shows them in a MessageBox instead of propagating them, and Option Strict
' Off lets the late-bound IIf and DataRow values be assigned to typed variables.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Runtime.Remoting.Messaging
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN_034 : Implements I_FORMULARIO
    ''' <summary>
    ''' Fills concept 52 with the sum of five employer contribution components and 52A with two of
    ''' them. Each component multiplies SueldoIntegrado, or a capped multiple of sdFactor, by a
    ''' percentage from the newest dbPORCIMSS row and by a day count derived from the DVIG, DPEND,
    ''' DINCAP, DIASM, DIAST and DAUS totals. The operacion argument only affects the extra
    ''' month-end day, which is added only when it is "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object


        Try
            With mCONCEPTOS
                ' sdFactor is the daily base for the thresholds below: UMA_Diario when concept 52
                ' has AplicaUma = "SI", otherwise SalarioMinimoDf.
                Dim sdFactor As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim sdMinimo As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                Dim DiasMesNomActual As Integer
                ' Counts the days in the calendar month of the period's start date; only a 31-day
                ' month can trigger the extra day below.
                DiasMesNomActual = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                Dim DiasAusNom As Integer 'dias ausentismo nomina anterior
                DiasAusNom = mANUALES("DAUS").AcumuladoMensual
                ' Nets the monthly DAUS accumulation against the DINCAP, DIASM and DIAST
                ' accumulations; e.g. DAUS 5 with DINCAP 2 and the others 0 gives 3.
                DiasAusNom = DiasAusNom - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

                Dim DigCapNom As Integer
                Dim iDiasCapNom7 As Integer

                If DigCapNom >= 7 Then
                    iDiasCapNom7 = DiasAusNom - 7
                Else
                    iDiasCapNom7 = 0
                End If

                Dim DiasAusNomAct As Integer 'dias ausentismo nomina actual
                DiasAusNomAct = .Item("DAUS").Total
                ' Current-run absences are DAUS net of DINCAP, DIASM and DIAST. This value is
                ' subtracted again only for the two Domingos day counts.
                DiasAusNomAct = DiasAusNomAct - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasAusNomTotal As Integer
                DiasAusNomTotal = iDiasCapNom7 + DiasAusNomAct

                ' Clamped at zero when the subtractions exceed the absence total.
                DiasAusNomTotal = IIf(DiasAusNomTotal < 0, 0, DiasAusNomTotal)


                'VEJEZ MENSUAL
                Dim DiasInctSueldoMens As Integer

                'CESANTIA EN EDAD AVANZADA Y VEJEZ CONFIANZA
                Dim DiasInctSueldoConf As Integer

                'CESANTIA EN EDAD AVANZADA Y VEJEZ OPERATIVO DOMINGOS
                Dim DiasInctSueldoOper As Integer

                Dim DiasDescInc As Integer
                Dim DiasInctSueldoDomingos As Integer
                Dim DiasInctSueldoDomingosCV As Integer

                ' Base paid days for the contributions: the DVIG total plus the DPEND total.
                DiasDescInc = .Item("DVIG").Total + .Item("DPEND").Total

                'se agrega un solo domingo a la confianza
                Dim valDiaDomingo As Integer = 0
                ' One extra day is added only when all six conditions hold: a 31-day month, a
                ' Categoria starting with Q or M, a period marked IsMesFin, a worker with
                ' CategoriaFactor "C", PagoConfianza enabled, and operacion "N". For example, a Q
                ' period that ends a 31-day month for a "C" worker in an "N" run adds 1.
                If DiasMesNomActual = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                    valDiaDomingo = 1
                End If

                Dim oc As CLS_CONCEPTO

                oc = mCONCEPTOS("52")

                DiasDescInc += valDiaDomingo

                ' The three counts hold the same number, DiasDescInc minus the DINCAP, DIASM and
                ' DIAST totals, kept apart for the risk, money and in-kind components. For
                ' example, DVIG 15, DPEND 0, an extra day of 1 and DINCAP 2 gives 14.
                DiasInctSueldoMens = DiasDescInc - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasInctSueldoConf = DiasDescInc - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasInctSueldoOper = DiasDescInc - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                'daus - 15 - incapacidad - maternidad - dias suspension
                DiasInctSueldoDomingos = DiasDescInc - DiasAusNomAct - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Both Domingos counts also subtract the current net absences (DiasAusNomAct);
                ' e.g. 14 from the example above with 3 absence days gives 11. These two counts
                ' drive the two capped components.
                DiasInctSueldoDomingosCV = DiasDescInc - DiasAusNomAct - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                'Se agrega este renglon para cesantia avanzada y vejez mensual
                DiasInctSueldoMens = IIf(DiasInctSueldoMens < 0, 0, DiasInctSueldoMens)
                ' Every day count is clamped at zero so that large deductions never turn a
                ' contribution negative.
                DiasInctSueldoConf = IIf(DiasInctSueldoConf < 0, 0, DiasInctSueldoConf)
                DiasInctSueldoOper = IIf(DiasInctSueldoOper < 0, 0, DiasInctSueldoOper)
                DiasInctSueldoDomingos = IIf(DiasInctSueldoDomingos < 0, 0, DiasInctSueldoDomingos)
                DiasInctSueldoDomingosCV = IIf(DiasInctSueldoDomingosCV < 0, 0, DiasInctSueldoDomingosCV)

                ' A captured 52 uses the first non-zero of Cap1, Cap2 and Cap3, or 0 when all are
                ' zero. Only a Cap1 capture is also added to the DNOM total, so a Cap2 or Cap3
                ' capture leaves DNOM unchanged.
                If oc.Capturado Then
                    If oc.Cap1 <> 0 Then
                        oc.Total = oc.Cap1
                        .Item("DNOM").Total += oc.Cap1
                    ElseIf oc.Cap2 <> 0 Then
                        oc.Total = oc.Cap2
                    ElseIf oc.Cap3 <> 0 Then
                        oc.Total = oc.Cap3
                    Else
                        oc.Total = 0
                    End If
                Else

                    'Se calculan las aportaciones por parte del patron
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Workers whose SueldoDiario is at or below SalarioMinimoDf get a 52 of 0,
                        ' and 52A is left as it was.
                        .Item("52").Total = 0
                    Else

                        Dim AportacionFond As Double 'Aportacion Fondo de Viv.
                        AportacionFond = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        Dim AportacionFondViv As Double
                        AportacionFondViv = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasDescInc
                        Dim SueldoIntegrado As Double
                        SueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                        '*************** tabla de imss ***************
                        Dim row() As DataRow
                        Dim rowPorciento As DataRow
                        Dim prima_riesgo_pat As Double
                        Dim cuota_patron_prestaciones_dinero As Double
                        Dim cuota_patron_prestaciones_especie As Double
                        Dim incapacidades_enfermedades As Double
                        Dim invalidez_vida_vejez As Double
                        Dim cuota_variable_vejez_sm As Integer
                        Dim inva_vida_sm As Integer

                        ' Takes the dbPORCIMSS row with the latest FECHA not after the current
                        ' time. If no row qualifies, every rate stays 0 and all five components
                        ' compute to 0.
                        row = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If row.Length > 0 Then
                            rowPorciento = row(0)
                            ' Each rate column falls back to 0 when it is null. The cvst and ivst
                            ' multipliers are stored as Integer, so fractional values in those
                            ' columns are rounded on assignment.
                            prima_riesgo_pat = IIf(IsDBNull(rowPorciento("cpt")) = False, rowPorciento("cpt"), 0)
                            cuota_patron_prestaciones_dinero = IIf(IsDBNull(rowPorciento("pdt")) = False, rowPorciento("pdt"), 0)
                            cuota_patron_prestaciones_especie = IIf(IsDBNull(rowPorciento("crpt")) = False, rowPorciento("crpt"), 0)
                            incapacidades_enfermedades = IIf(IsDBNull(rowPorciento("ivt")) = False, rowPorciento("ivt"), 0)
                            invalidez_vida_vejez = IIf(IsDBNull(rowPorciento("cvt")) = False, rowPorciento("cvt"), 0)
                            cuota_variable_vejez_sm = IIf(IsDBNull(rowPorciento("cvst")) = False, rowPorciento("cvst"), 0)
                            inva_vida_sm = IIf(IsDBNull(rowPorciento("ivst")) = False, rowPorciento("ivst"), 0)
                        End If


                        ' The risk component charges only the part of SueldoIntegrado above three
                        ' times sdFactor. For example, SueldoIntegrado 500, sdFactor 100, a rate
                        ' of 1.1 and 14 days gives (500-300)*0.011*14 = 30.8. A salary below the
                        ' threshold is clamped to 0.
                        Dim IV_CEAV_Imss_patron As Double = ((SueldoIntegrado - (sdFactor * 3)) * (prima_riesgo_pat / 100)) * DiasInctSueldoMens 'Se usara para las diferencias
                        If IV_CEAV_Imss_patron < 0 Then
                            IV_CEAV_Imss_patron = 0
                        End If
                        ' The money and in-kind components apply their rates to the full
                        ' SueldoIntegrado with no cap, over the same number of days.
                        Dim Gua_Imss_Patr_Dom As Double = (SueldoIntegrado * (cuota_patron_prestaciones_dinero / 100)) * DiasInctSueldoConf
                        Dim Pres_espec_Imss_patron As Double = (SueldoIntegrado * (cuota_patron_prestaciones_especie / 100)) * DiasInctSueldoOper

                        Dim enferm_Imss_patron As Double
                        ' In this capped component, the base is SueldoIntegrado limited to
                        ' inva_vida_sm times sdFactor. For example, with inva_vida_sm 25 and
                        ' sdFactor 100, a salary of 3000 is charged on 2500, while a salary of 500
                        ' is charged on 500.
                        If mTRABAJADOR.SueldoIntegrado >= inva_vida_sm * sdFactor Then
                            enferm_Imss_patron = (sdFactor * inva_vida_sm) * (incapacidades_enfermedades / 100) * DiasInctSueldoDomingos
                        Else
                            enferm_Imss_patron = (mTRABAJADOR.SueldoIntegrado * (incapacidades_enfermedades / 100)) * DiasInctSueldoDomingos
                        End If

                        Dim Guar_imss_patron As Double
                        ' Applies the same cap rule using cuota_variable_vejez_sm and the cvt
                        ' rate, over DiasInctSueldoDomingosCV days.
                        If mTRABAJADOR.SueldoIntegrado >= cuota_variable_vejez_sm * sdFactor Then
                            Guar_imss_patron = (sdFactor * cuota_variable_vejez_sm) * (invalidez_vida_vejez / 100) * DiasInctSueldoDomingosCV
                        Else
                            Guar_imss_patron = (mTRABAJADOR.SueldoIntegrado * (invalidez_vida_vejez / 100)) * DiasInctSueldoDomingosCV
                        End If
                        If IV_CEAV_Imss_patron < 0 Then
                            IV_CEAV_Imss_patron = 0
                        End If

                        ' 52 holds all five components, while 52A receives only the two capped
                        ' ones. Because 52A is written unconditionally here, a captured 52A
                        ' survives only when d_52A_IMSS_CESENTIA_VEJEZ_ runs after this method.
                        .Item("52").Total = IV_CEAV_Imss_patron + Gua_Imss_Patr_Dom + Pres_espec_Imss_patron + enferm_Imss_patron + Guar_imss_patron
                        .Item("52A").Total = enferm_Imss_patron + Guar_imss_patron
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so any totals written before the failure stay in the
            ' collection.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the 52A total written by d_52_Imss unless 52A is captured, in which case Cap1 replaces
    ''' it. Exento and Gravado are reset to 0 in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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

    ''' <summary>
    ''' Only a captured 52D changes its Total, taken from Cap1; otherwise the existing Total stays.
    ''' Exento and Gravado are zeroed either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Concept 53 mirrors concept 45. A captured Cap1 sets both 53 and 45; otherwise 53 copies the
    ''' 45 total, so 45 must already be computed. A capture here also changes the 45 value that
    ''' d_52_Imss reads.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Follows the same capture-only pattern as 52D for 53A, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Only a captured 53B changes its Total; Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture-only rule for 53C, leaving Exento and Gravado as they are.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a capture, 53D is one thousandth of the 53 total; e.g. 53 = 1500 gives 1.5. It
    ''' therefore depends on d_53_VALES_DESPENSA_ having run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount. They take Cap1 when 54 is captured with
    ''' a non-zero Cap1; a capture whose Cap1 is 0 leaves both unchanged. Otherwise both copy the 42
    ''' total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' TipoNomina 6 overrides the copied 42 amount with 0 for both concepts.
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

    ''' <summary>
    ''' Only a captured 54D changes its Total, which is taken from Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the value comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, using the PERC, 51A, 52 and NOGR totals plus the sum
    ''' of 51, 51B and 51C. Those concepts must therefore be final before this method runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim Prestaciones As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total 'prestamos de infonacot
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, Prestaciones, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For an uncaptured 56, workers whose Tipo_mov_infonavit is not 1 and whose TipoCredito is 1
    ''' to 4 get a per-day amount multiplied by the day count diasperiodo. A Tipo_mov_infonavit of 1
    ''' sets the total to 0, and any other credit type leaves it untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim mConcepto As CLS_CONCEPTO
        Dim mPer As CLS_PERIODO
        Dim mTra As CLS_TRABAJADORc
        Dim diasperiodo As Double
        Dim Factorperiodo As Double
        Try
            mPer = mPERIODO
            mTra = mTRABAJADOR
            'Obtener los dias del mes
            Factorperiodo = IIf(mTra.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month))
            Dim valDiaDomingo As Integer = 0
            ' Uses the same extra-day rule as d_52_Imss but without the operacion check. The extra
            ' day is added only to the non-proportional day count.
            If DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin = True And mTra.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                valDiaDomingo = 1
            End If

            mConcepto = mCONCEPTOS("56")
            ' Captured values win in Cap1, Cap2, Cap3 order, and the total is 0 when all three are
            ' zero.
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then

                            'Buscar faltas y incapacidades para determinar dias trabajados


                            diasperiodo = mTRABAJADOR.DiasCalculoInfonavit

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day per matching row. It counts gdtFALTAS rows of type F, O, P, R or
                            ' S and gdtINCAPACIDADES rows of type I, M or T for this worker, dated
                            ' from FechaIniciaCredito through the period's FechaFinal.
                            Dim strSelect As String
                            Dim Rows() As DataRow
                            Dim Registos As Integer

                            'Consulta Faltas
                            strSelect = "(cve146='" & mTra.Clave.Trim() & "') and " & "(fha194>='" & Format(mTra.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and " & _
                            "(tipo IN ('F','O','P','R','S'))"
                            Rows = gdtFALTAS.Select(strSelect)
                            Registos = Rows.Length

                            'Consulta Incapacidades
                            strSelect = "(CLAVE_TRABAJADOR='" & mTra.Clave.Trim() & "') and " & "(FECHA>='" & Format(mTra.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and " & _
                            "(tipo in ('I','M','T'))"
                            Rows = gdtINCAPACIDADES.Select(strSelect)
                            Registos = Registos + Rows.Length
                            diasperiodo = diasperiodo - Registos
                            ' For example, 30 days with 2 matching falta rows and 3 incapacidad
                            ' rows gives 25; a result of 0 or less becomes 0.
                            If diasperiodo <= 0 Then
                                diasperiodo = 0
                            End If
                        Else
                            ' Without proportional mode, the days are the DNOM, DVAC, DIASC, DPEND
                            ' and SEPD totals plus the extra month-end day.
                            diasperiodo = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            diasperiodo = diasperiodo + valDiaDomingo
                        End If
                        ' Types 1 and 4 charge a percentage (PorcRiescos) of SueldoIntegrado over
                        ' diasperiodo days.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            '----------------------------------------------
                            'Calcula nuevo descuento ACI
                            '----------------------------------------------

                            Dim UMA As Double
                            Dim Salmin_integrado As Double
                            Dim row() As DataRow
                            Dim PorcRiescos As Double = 0


                            ' Grants dated on or before the cut-off compared here take the
                            ' percentage from gdtDESCUENTOsINFONAVIT, while later grants use
                            ' ValorCredito directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                'Obtener UMAS
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Expresses SueldoIntegrado in multiples of the chosen base. For
                                ' example, 450 over a base of 150 gives 3, which selects the row
                                ' whose Rango_inferior is below 3 and whose Rango_superior is at
                                ' least 3.
                                Salmin_integrado = mTRABAJADOR.SueldoIntegrado / UMA
                                'Obtener Tabla
                                row = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Salmin_integrado & " AND Rango_superior >= " & Salmin_integrado)
                                If row.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching percent
                                    ' column, and any other value is used as the percentage
                                    ' itself. If no range matches, PorcRiescos stays 0 and the
                                    ' deduction is 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        PorcRiescos = row(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        PorcRiescos = row(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        PorcRiescos = row(0).Item("30%")
                                    Else
                                        PorcRiescos = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcRiescos = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, PorcRiescos 20, SueldoIntegrado 450 and 15 days gives
                            ' 20 * 6750 / 100 = 1350.
                            mConcepto.Total = PorcRiescos * (mTRABAJADOR.SueldoIntegrado * diasperiodo) / 100

                            Dim sueldoboni As Double = mTRABAJADOR.SueldoIntegrado
                            Dim valorCredi15 As Double = PorcRiescos / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then ' Factor de Desceunto
                            ' Type 2 spreads ValorCredito over Factorperiodo days; e.g. 3000 over
                            ' 30 days for 15 days gives 1500.
                            mConcepto.Total = mTRABAJADOR.ValorCredito / Factorperiodo * diasperiodo
                            Dim sueldoboni As Double = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then ' Salarios Minimos Subsidio
                            ' Type 3 uses FactorSubcidio as the daily base when it is positive,
                            ' otherwise the UMA_Diario or SalarioMinimoDf base chosen by
                            ' AplicaUma. The base times ValorCredito times 2 is then spread over
                            ' Dias_Bim days.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim sbdNew As Double = gPARAMS02.FactorSubcidio
                                ' For example, a base of 100, ValorCredito 10, Dias_Bim 60 and 15
                                ' days gives 100*10*2/60*15 = 500.
                                mConcepto.Total = sbdNew * mTRABAJADOR.ValorCredito * 2 / mPer.Dias_Bim * (diasperiodo)
                                Dim sueldoboni As Double = sbdNew * mTRABAJADOR.ValorCredito / 30
                            Else
                                Dim Factor As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mConcepto.Total = Factor * mTRABAJADOR.ValorCredito * 2 / mPer.Dias_Bim * (diasperiodo)
                                Dim sueldoboni As Double = Factor * mTRABAJADOR.ValorCredito / 30

                            End If

                        End If
                    End If
                Else ' si es infonavit tipo movimiento alta se paga
                    mConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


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

    ''' <summary>
    ''' Unlike the capture-only methods, 56A ignores Capturado and takes the first non-zero of Cap1,
    ''' Cap2 and Cap3. When all three are 0, the existing Total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Applies the same rule as 56A to 56C: the first non-zero capture wins, otherwise Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

End Class
