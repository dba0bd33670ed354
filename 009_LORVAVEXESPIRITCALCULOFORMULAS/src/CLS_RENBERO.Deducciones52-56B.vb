' Computes payroll deduction concepts 52 through 56B for one worker and period by writing Total,
' and sometimes Exento and Gravado, on items of the mCONCEPTOS collection; no function assigns a
' return value. Almost every function first honours a captured override (Capturado with Cap1, or
' the first nonzero of Cap1 to Cap3) and derives a value only otherwise. Some results read others,
' so 45 must be set before 53, 53 before 53D, 42 before 54, and 52 and the 51 series before 55;
' d_52A runs after d_52 so a captured 52A keeps its Cap1. Reference data comes from shared globals
' such as gPARAMS02, dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Each
' function traps its own exceptions and shows them in a MessageBox, so a failure keeps whatever
' was already assigned.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONEXION


Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 as the sum of five employer contributions, each a daily base times a
    ''' percentage rate times a day count. It also stores the part from the ivt and cvt rates in
    ''' 52A. Rates come from the newest dbPORCIMSS row dated on or before the period start.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                 ByVal operacion As String)

        'Variables utilizadas para consultar la tabla dbPORCIMSS
        Dim drIMSSPATRON() As DataRow
        Dim dr As DataRow
        Dim CuotaPatronal As Double
        Dim Gastos_medicos As Double
        Dim Riesgo_Trabajo As Double

        ' The rates stay 0 when no dbPORCIMSS row qualifies or a column is null, so every
        ' contribution that uses them comes out 0.
        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double
        Dim cvst As Integer
        Dim ivst As Integer

        Try
            With mCONCEPTOS
                Dim baseV As Double
                Dim baseNV As Double
                Dim Subsidio As Double
                Dim IMSSobrero As Double
                Dim rGMP As Double
                Dim rPyD As Double
                Dim rIV As Double
                Dim rGG As Double
                Dim diasGMP As Integer
                Dim diasPyD As Integer
                Dim diasIV As Integer
                Dim diasIVT As Integer
                Dim diasCVT As Integer
                Dim TotdiasMes As Integer
                Dim diasVac As Integer
                Dim AuxFinMes As Integer
                Dim DiaCorte As Integer

                Dim cIMSSPatron As CLS_CONCEPTO
                Dim cIMSSObrero As CLS_CONCEPTO

                Dim bUMA As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Concept 52's AplicaUma flag picks the unit: "SI" uses UMA_Diario, anything else
                ' uses SalarioMinimoDf. BaseMinima sets the 3x threshold for rGMP and the ivst and
                ' cvst caps.
                Dim BaseMinima As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim IMSSEmpleado As Double

                ' TotdiasMes is used only to detect a 31-day month for the extra-day rule below.
                TotdiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                ''para traer los dias cotizados de crysta
                AuxFinMes = mANUALES.Item("DAUS").AcumuladoMensual
                AuxFinMes = AuxFinMes - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                If DiaCorte >= 7 Then
                    AuxFinMes = AuxFinMes - 7
                Else
                    AuxFinMes = 0
                End If

                Dim CFF As Integer = 0
                ' CFF is this period's DAUS total less the DINCAP, DIASM and DIAST totals. Only
                ' the IVT and CVT day counts subtract it. Example: DAUS 3 and DINCAP 1 give CFF 2.
                CFF = .Item("DAUS").Total
                CFF = CFF - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                AuxFinMes = AuxFinMes + CFF
                AuxFinMes = IIf(AuxFinMes < 0, 0, AuxFinMes)
                'End of Traer dias cotizados de Crysta

                Dim DaysAvgIMSS As Integer

                ' The starting day count is DVIG plus DPEND. A branch of the calculation never
                ' uses more days than this.
                DaysAvgIMSS = .Item("DVIG").Total + .Item("DPEND").Total
                ' One extra day is added only when all six conditions hold: a 31-day month, a
                ' period category starting with Q or M, a month-end period, factor category "C",
                ' PagoConfianza enabled, and operacion "N".
                diasVac = 0
                'MODIFICACION PAGO A CONFIANZA DIA EXTRA (30)
                If (TotdiasMes = 31 And
                    (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                    mPERIODO.IsMesFin = True And
                    mTRABAJADOR.CategoriaFactor.Trim = "C" And
                    gPARAMS02.PagoConfianza = True And
                    operacion = "N") Then
                    diasVac = 1
                End If
                'FIN DE MODIFICACION

                cIMSSPatron = mCONCEPTOS.Item("52")

                DaysAvgIMSS = DaysAvgIMSS + diasVac

                'DESCONTAR AUSENCIAS AL CÁLCULO DEL IMSS
                diasGMP = DaysAvgIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Like diasGMP above, each day count is DaysAvgIMSS less DINCAP, DIASM and DIAST,
                ' and diasIVT and diasCVT also subtract CFF. Example: DVIG 15, DPEND 0, no extra
                ' day, DINCAP 2 and CFF 1 give 13 days for GMP, PyD and IV and 12 for IVT and CVT.
                diasPyD = DaysAvgIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasIV = DaysAvgIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasIVT = DaysAvgIMSS - CFF - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasCVT = DaysAvgIMSS - CFF - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Negative day counts are clamped to zero so large absences cannot produce a
                ' negative contribution.
                diasGMP = IIf(diasGMP < 0, 0, diasGMP)
                diasPyD = IIf(diasPyD < 0, 0, diasPyD)
                diasIV = IIf(diasIV < 0, 0, diasIV)
                diasIVT = IIf(diasIVT < 0, 0, diasIVT)
                diasCVT = IIf(diasCVT < 0, 0, diasCVT)

                ' For a captured value, the first nonzero of Cap1, Cap2 and Cap3 wins. 52A is not
                ' touched in this branch or in the minimum-wage branch.
                If cIMSSPatron.Capturado Then
                    If cIMSSPatron.Cap1 <> 0 Then
                        cIMSSPatron.Total = cIMSSPatron.Cap1
                    ElseIf cIMSSPatron.Cap2 <> 0 Then
                        cIMSSPatron.Total = cIMSSPatron.Cap2
                    ElseIf cIMSSPatron.Cap3 <> 0 Then
                        cIMSSPatron.Total = cIMSSPatron.Cap3
                    Else
                        cIMSSPatron.Total = 0
                    End If
                ElseIf mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' This test uses SueldoDiario against SalarioMinimoDf whatever AplicaUma says,
                    ' while the amounts below use SueldoIntegrado. At or below that wage, 52 is
                    ' forced to 0.
                    .Item("52").Total = 0
                Else
                    'DESCONTAR AUSENCIAS AL CÁLCULO DEL IMSS
                    baseV = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    baseNV = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DaysAvgIMSS 'Para Ajustar al IMSS

                    Dim _baseIMSS As Double

                    ' All five contributions below take SueldoIntegrado as the daily base.
                    _baseIMSS = mTRABAJADOR.SueldoIntegrado

                    ' The filter keeps rows dated on or before the period start, and the
                    ' descending sort puts the most recent first. Only element 0 is read.
                    drIMSSPATRON = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    If drIMSSPATRON.Length > 0 Then
                        dr = drIMSSPATRON(0)

                        ' Each rate column maps a null to 0 and otherwise takes the stored value.
                        ' cvst and ivst are held as Integer multipliers of BaseMinima.
                        cpt = IIf(IsDBNull(dr.Item("cpt")) = False, dr.Item("cpt"), 0)
                        pdt = IIf(IsDBNull(dr.Item("pdt")) = False, dr.Item("pdt"), 0)
                        crpt = IIf(IsDBNull(dr.Item("crpt")) = False, dr.Item("crpt"), 0)
                        ivt = IIf(IsDBNull(dr.Item("ivt")) = False, dr.Item("ivt"), 0)
                        cvt = IIf(IsDBNull(dr.Item("cvt")) = False, dr.Item("cvt"), 0)
                        cvst = IIf(IsDBNull(dr.Item("cvst")) = False, dr.Item("cvst"), 0)
                        ivst = IIf(IsDBNull(dr.Item("ivst")) = False, dr.Item("ivst"), 0)

                    End If

                    'Se calcula la cuotaPatronal
                    rGMP = (_baseIMSS - (BaseMinima * 3)) * (cpt / 100) * diasGMP
                    ' rGMP charges only the part of the base above three times BaseMinima.
                    ' Example: base 500, BaseMinima 100, cpt 1.1 and 15 days give (500 - 300) *
                    ' 0.011 * 15 = 33. A base under the threshold yields 0.
                    If rGMP < 0 Then rGMP = 0
                    ' rPyD and rIV apply their rates to the full base with no threshold or cap.
                    rPyD = _baseIMSS * (pdt / 100) * diasPyD
                    rIV = _baseIMSS * (crpt / 100) * diasIV
                    ' The ivt contribution caps the base at ivst times BaseMinima. Example: ivst
                    ' 25 and BaseMinima 100 cap it at 2500, so a SueldoIntegrado of 3000 is
                    ' charged on 2500 per day.
                    If mTRABAJADOR.SueldoIntegrado >= (ivst * BaseMinima) Then
                        CuotaPatronal = (BaseMinima * ivst * (ivt / 100)) * diasIVT
                    Else
                        CuotaPatronal = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * diasIVT
                    End If

                    ' The cvt contribution uses the same cap rule with cvst.
                    If mTRABAJADOR.SueldoIntegrado >= (cvst * BaseMinima) Then
                        rGG = (BaseMinima * cvst * (cvt / 100)) * diasCVT
                    Else
                        rGG = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * diasCVT
                    End If

                    If rGMP < 0 Then rGMP = 0
                    ' 52 receives all five parts. 52A receives only the two capped parts, which
                    ' are also included in 52.
                    .Item("52").Total = rGMP + rPyD + rIV + CuotaPatronal + rGG
                    .Item("52A").Total = CuotaPatronal + rGG
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies Cap1 into 52A only when captured; otherwise the total set by d_52 stays. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '********************************************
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
    ''' Copies Cap1 into 52D when captured and always zeroes its Exento and Gravado.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured 53 writes Cap1 into both 53 and 45 so the two stay equal. Otherwise 53 mirrors
    ''' whatever total 45 already holds.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Copies Cap1 into 53A when captured and always zeroes its Exento and Gravado.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Copies Cap1 into 53B only when captured; otherwise the existing total is left unchanged.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'cuota sindical fallecimiento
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
    ''' Copies Cap1 into 53C only when captured; otherwise the existing total is left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Sets 53D from Cap1 when captured, or from 53 under a company and factor-type rule. If
    ''' neither applies, the existing total stays.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tdNomina As DataTable
        Dim drNomina As DataRow
        Dim sql As String

        Try

            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' The rule needs company "002", a month-end period and TipoFactor SPA, SNA or
                    ' SMB. 53D is then one thousandth of 53, so a 53 of 2000 gives 2.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And (((mTRABAJADOR.TipoFactor.Trim = "SPA") Or (mTRABAJADOR.TipoFactor.Trim = "SNA") Or (mTRABAJADOR.TipoFactor.Trim = "SMB"))) Then
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54 and 54A together, so both always hold the same value after this runs.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured concept whose Cap1 is 0 leaves both 54 and 54A untouched rather
                    ' than zeroing them.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Uncaptured, both copy 42's total, so 42 must be computed first.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Payroll type 6 overrides the copy and zeroes both concepts.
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
    ''' Copies Cap1 into 54D only when captured; otherwise the existing total stays.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sets 55 from Cap1 when captured; otherwise CLS_CONCEPTO.CalculaPensionAlimenticia computes
    ''' it from totals already present in the collection.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ConceptosGravadosPA As Double

        Try

            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                    ' Exit Function returns at once, so the worker's kardex is not loaded for a
                    ' captured value.
                    Exit Function
                End If

                ' The 51, 51B and 51C totals are summed into one argument, while 51A is passed on
                ' its own.
                ConceptosGravadosPA = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                mTRABAJADOR.LoadKardexBasico()

                ' Passes PERC, the 51 sum, 51A, 52, six zeros and NOGR. 52 must therefore be
                ' computed before this runs.
                .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                    mTRABAJADOR.Clave,
                                    mPERIODO.TipoNomina,
                                    mPERIODO.Clave,
                                    .Item("PERC").Total,
                                    ConceptosGravadosPA,
                                    .Item("51A").Total,
                                    .Item("52").Total,
                                    0,
                                    0,
                                    0,
                                    0,
                                    0,
                                    0,
                                    .Item("NOGR").Total)
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Computes the Infonavit credit deduction 56 from the credit type: percentage of the
    ''' integrated wage (types 1 and 4), fixed amount (type 2), or multiples of a daily base (type
    ''' 3). The day count is either proportional to recorded absences or summed from day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim c56 As CLS_CONCEPTO
        Dim p As CLS_PERIODO
        Dim t As CLS_TRABAJADORc
        Dim AdicionalConfianza As Integer

        Dim aux_infonavit As Double
        Dim tDias As Double
        Dim DiasCredito As Double
        Dim uma As Double
        Dim razon As Double
        Dim CreditoInfonavit As Double = 0.0
        'Modificado el 16 de enero del 2020 
        Dim drCredito() As DataRow

        'FALTAS
        Dim Condition As String
        Dim RowsSelect() As DataRow
        Dim RowsResult As Integer

        Try
            p = mPERIODO
            t = mTRABAJADOR

            ' tDias divides a type 2 fixed amount: 30 for factor category "C", the real month
            ' length otherwise.
            tDias = IIf(t.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month))


            'MODIFICACION PAGO A CONFIANZA DIA EXTRA (31)
            AdicionalConfianza = 0
            ' Same extra-day rule as in d_52 but without the operacion check. It is added only on
            ' the non-proportional day path.
            If (DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month) = 31 And
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin = True And
                t.CategoriaFactor.Trim = "C" And
                gPARAMS02.PagoConfianza = True) Then
                AdicionalConfianza = 1
            End If
            'FIN DE MODIFICACION

            c56 = mCONCEPTOS.Item("56")

            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or 0.
            If c56.Capturado Then
                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                ElseIf c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                ElseIf c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                Else
                    c56.Total = 0
                End If
            Else
                ' Tipo_mov_infonavit 1 goes to the Else branch that forces 56 to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then 'si no es una baja

                    ' Only credit types 1 to 4 are calculated; any other type leaves 56's existing
                    ' total unchanged.
                    If mTRABAJADOR.TipoCredito = 1 Or
                        mTRABAJADOR.TipoCredito = 2 Or
                        mTRABAJADOR.TipoCredito = 3 Or
                        mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' The proportional path starts from DiasCalculoInfonavit and removes
                            ' one day per matching absence row.
                            DiasCredito = mTRABAJADOR.DiasCalculoInfonavit
                            ' Dates are formatted dd/MM/yyyy and bound the window from the credit
                            ' start to the period end; only fault types F, O, P, R and S count.
                            Condition = "(cve146='" & t.Clave.Trim &
                                     "') and (fha194>='" & Format(t.FechaIniciaCredito, "dd/MM/yyyy") &
                                     "' and fha194<='" & Format(p.FechaFinal, "dd/MM/yyyy") &
                                     "') and (tipo IN ('F','O','P','R','S'))"
                            RowsSelect = gdtFALTAS.Select(Condition)
                            RowsResult = RowsSelect.Length

                            'INCAPACIDADES
                            Condition = "(CLAVE_TRABAJADOR='" & t.Clave.Trim &
                                        "') and (FECHA>='" & Format(t.FechaIniciaCredito, "dd/MM/yyyy") &
                                        "' and FECHA<='" & Format(p.FechaFinal, "dd/MM/yyyy") &
                                        "') and (tipo in ('I','M','T'))"
                            ' Incapacity rows of types I, M and T in the same window are added to
                            ' the same count.
                            RowsSelect = gdtINCAPACIDADES.Select(Condition)
                            RowsResult += RowsSelect.Length
                            ' Example: 30 calculation days, 2 fault rows and 1 incapacity row
                            ' leave 27. A result at or below zero becomes 0.
                            DiasCredito -= RowsResult
                            If DiasCredito <= 0 Then
                                DiasCredito = 0
                            End If

                        Else
                            ' The non-proportional days are DNOM + DVAC + DIASC + DPEND + SEPD,
                            ' plus the extra confianza day when it applies.
                            DiasCredito = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DiasCredito += AdicionalConfianza
                        End If



                        'Primera amortización
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'porcentaje
                            ' Only credits granted on or before this date look up the percentage
                            ' in the discount table; later ones use ValorCredito directly.
                            If t.FechaOtorgamiento <= "30/1/1998" Then
                                uma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' razon is the integrated wage as a multiple of the daily base
                                ' chosen by concept 56's AplicaUma flag.
                                razon = mTRABAJADOR.SueldoIntegrado / uma
                                ' Selects the row whose range holds razon, with the lower bound
                                ' exclusive and the upper bound inclusive. With no row,
                                ' CreditoInfonavit stays 0 and so does 56.
                                drCredito = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & razon & " AND Rango_superior >= " & razon)
                                If drCredito.Length > 0 Then

                                    ' ValorCredito 20, 25 or 30 picks the matching table column;
                                    ' any other value is used as the percentage itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        CreditoInfonavit = CDbl(drCredito(0).Item("20%"))
                                    Else
                                        If mTRABAJADOR.ValorCredito = 25 Then
                                            CreditoInfonavit = CDbl(drCredito(0).Item("25%"))
                                        Else
                                            If mTRABAJADOR.ValorCredito = 30 Then
                                                CreditoInfonavit = CDbl(drCredito(0).Item("30%"))
                                            Else
                                                CreditoInfonavit = mTRABAJADOR.ValorCredito

                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                CreditoInfonavit = mTRABAJADOR.ValorCredito
                            End If


                            ' The percentage applies to wage times days. Example: 20 percent,
                            ' SueldoIntegrado 500 and 30 days give 20 * 500 * 30 / 100 = 3000.
                            c56.Total = CreditoInfonavit * (mTRABAJADOR.SueldoIntegrado * DiasCredito) / 100

                            aux_infonavit = mTRABAJADOR.SueldoIntegrado
                            uma = CreditoInfonavit / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'cuota fija
                            ' A fixed credit is prorated by days. Example: ValorCredito 1500,
                            ' tDias 30 and 15 days give 750.
                            c56.Total = mTRABAJADOR.ValorCredito / tDias * DiasCredito
                            aux_infonavit = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'veces salario minimo

                            ' A positive FactorSubcidio replaces the daily base for type 3;
                            ' otherwise AplicaUma picks UMA_Diario or SalarioMinimoDf.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim IMSSobrero As Double = gPARAMS02.FactorSubcidio

                                ' The amount is spread over the bimester's days, then multiplied
                                ' by the credit days. Example: base 100, ValorCredito 10, Dias_Bim
                                ' 61 and 15 days give 100 * 10 * 2 / 61 * 15, about 491.80.
                                c56.Total = ((IMSSobrero * mTRABAJADOR.ValorCredito) * 2 / p.Dias_Bim) * DiasCredito


                                aux_infonavit = (IMSSobrero * mTRABAJADOR.ValorCredito) / 30
                            Else
                                Dim BaseMinima As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                c56.Total = ((BaseMinima * mTRABAJADOR.ValorCredito) * 2 / p.Dias_Bim) * DiasCredito


                                aux_infonavit = (BaseMinima * mTRABAJADOR.ValorCredito) / 30

                            End If

                        End If
                    End If


                Else
                    ' Sets 56 to 0 for Tipo_mov_infonavit 1, whether or not a credit type is set.
                    c56.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 into 56B only when captured; otherwise the existing total stays.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3. When all
    ''' three are 0, 56A keeps its existing total.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

End Class
