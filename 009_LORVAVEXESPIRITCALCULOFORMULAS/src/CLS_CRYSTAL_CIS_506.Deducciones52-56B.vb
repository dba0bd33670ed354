' Computes payroll deduction concepts 52 through 56 by writing Total, and for some codes Exento
' and Gravado, onto concept objects held in a collection keyed by concept code. Each routine first
' honours a captured value when Capturado is set. Otherwise it derives the amount from other
' concepts, worker data, the period, the global gPARAMS02 parameters and shared DataTables. The
' routines read one another's results through the collection, so call order matters: 52 writes 52A
' before d_52A runs, 53 copies 45, 53D scales 53, 54 copies 42, and 55 reads 51, 51A–51C, 52, PERC
' and NOGR. Every routine catches its own exceptions, shows the message in a MessageBox and
' returns without a value, so any assignments made before the failure remain in place.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    ''' <summary>
    ''' Employer-side amount for concept 52, built from five percentage components of the integrated
    ''' salary, each multiplied by a day count, using the most recent rate row in dbPORCIMSS. It
    ''' also writes the last two components into 52A. The operacion argument only matters for the
    ''' extra 31st-day rule, which applies when it is "N".
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal operacion As String)
        Try
            Dim clCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim clTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim clANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim bdINDICE As Double
            Dim bdSUELDOS As Double
            Dim bdSUELDO_INTEGRADO_MES As Double
            ' bdDIARIO and bdMENSUAL get the same value: UMA_Diario when concept 52 has AplicaUma
            ' = "SI", otherwise SalarioMinimoDf. bdMENSUAL is the base that the thresholds below
            ' multiply.
            Dim bdDIARIO As Double = IIf(clCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim bdMENSUAL As Double = IIf(clCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The day count comes from the month of the period's start date, so a period that
            ' crosses a month boundary is judged by its first month.
            Dim Dias_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim dbSUBROW As DataRow
            Dim cP_PATRON As Double
            Dim pR_RIESGO As Double
            Dim iF_INVALIDEZ_VIDA As Double
            Dim PG_VACACIONES As Double
            Dim CP_ANUALIZADA As Double
            Dim iDIAS_TRA As Integer
            Dim LIMITE As Integer
            Dim SOBRE_SUELDO As Integer
            Dim EXis_RCV As Double
            Dim EXis_ANUALIZADA As Double
            Dim cP_INFONAVIT As Double
            Dim bdMontoPTU As Double
            Dim iDIAS_REAL As Integer
            Dim iDIAS_pINFONAVIT As Integer
            Dim iF_PATRON_RCV As Integer
            Dim iF_INFONAVIT As Integer
            Dim iF_PONFONAVIT_LEY_REAL As Integer
            Dim AF_InicioAnio As Integer
            Dim AF_InicioLaborales As Integer

            ' Year-to-date DAUS accumulation, net of the accumulated DINCAP, DIASM and DIAST days.
            AF_InicioAnio = clANUALES("DAUS").AcumuladoMensual
            AF_InicioAnio = AF_InicioAnio - (clANUALES("DINCAP").AcumuladoMensual + clANUALES("DIASM").AcumuladoMensual + clANUALES("DIAST").AcumuladoMensual)

            If AF_InicioLaborales >= 7 Then
                AF_InicioAnio = AF_InicioAnio - 7
            Else
                AF_InicioAnio = 0
            End If


            ' DAUS for the current period, net of the same three kinds of absence days. The day
            ' counts for the two capped components below subtract this as well.
            Dim AF_InicioLab As Integer = clCONCEPTOS("DAUS").Total
            AF_InicioLab = AF_InicioLab - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)

            Dim AccumAnual As Integer = AF_InicioAnio + AF_InicioLab
            AccumAnual = IIf(AccumAnual < 0, 0, AccumAnual)

            ' Base day count is DVIG plus DPEND. The extra day and the absence deductions are
            ' applied to it further down.
            iDIAS_TRA = clCONCEPTOS("DVIG").Total + clCONCEPTOS("DPEND").Total

            Dim vald As Integer = 0

            ' Adds one day only when every condition holds: the period starts in a 31-day month,
            ' its category begins with Q or M, it is the month-end period, the worker's
            ' CategoriaFactor is "C", PagoConfianza is on and operacion is "N".
            If Dias_Mes = 31 And _
                    (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                    And _
                    mPERIODO.IsMesFin And clTRABAJADOR.CategoriaFactor = "C" And _
                    gPARAMS02.PagoConfianza And operacion = "N" Then

                vald = 1
            End If

            Dim CONC_52 As CLS_CONCEPTO = mCONCEPTOS("52")
            iDIAS_TRA = iDIAS_TRA + vald
            ' The first three counts are identical and the last two also subtract AF_InicioLab.
            ' Example: DVIG 15, DPEND 0 and vald 1 give 16; with DINCAP 2 the first three are 14,
            ' and with current DAUS 3 (so AF_InicioLab = 1) the last two are 13.
            iDIAS_REAL = iDIAS_TRA - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)
            iDIAS_pINFONAVIT = iDIAS_TRA - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)
            iF_PATRON_RCV = iDIAS_TRA - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)
            iF_INFONAVIT = iDIAS_TRA - AF_InicioLab - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)
            iF_PONFONAVIT_LEY_REAL = iDIAS_TRA - AF_InicioLab - (clCONCEPTOS("DINCAP").Total + clCONCEPTOS("DIASM").Total + clCONCEPTOS("DIAST").Total)

            ' Each count is floored at zero so that large absence totals cannot produce negative
            ' amounts.
            iDIAS_REAL = IIf(iDIAS_REAL < 0, 0, iDIAS_REAL)
            iDIAS_pINFONAVIT = IIf(iDIAS_pINFONAVIT < 0, 0, iDIAS_pINFONAVIT)
            iF_PATRON_RCV = IIf(iF_PATRON_RCV < 0, 0, iF_PATRON_RCV)
            iF_INFONAVIT = IIf(iF_INFONAVIT < 0, 0, iF_INFONAVIT)
            iF_PONFONAVIT_LEY_REAL = IIf(iF_PONFONAVIT_LEY_REAL < 0, 0, iF_PONFONAVIT_LEY_REAL)
            ' The first nonzero of Cap1, Cap2, Cap3 wins, and all zero gives 0.
            If CONC_52.Capturado Then
                If CONC_52.Cap1 Then
                    CONC_52.Total = CONC_52.Cap1
                ElseIf CONC_52.Cap2 Then
                    CONC_52.Total = CONC_52.Cap2
                ElseIf CONC_52.Cap3 Then
                    CONC_52.Total = CONC_52.Cap3
                Else
                    CONC_52.Total = 0
                End If

            Else

                ' Workers whose daily salary is below SalarioMinimoDf × 1.0452 get 0, and 52A is
                ' left as it was. Example: a minimum of 200 gives a threshold of 209.04.
                If clTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    clCONCEPTOS("52").Total = 0
                Else
                    bdIndice = (((clCONCEPTOS("DVAC").Total * clCONCEPTOS("21").Total) + clCONCEPTOS("30").Total) / 365) 'PRIMA VACACIONAL DIARIA
                    bdSUELDOS = (clCONCEPTOS("10").Total + clCONCEPTOS("19").Total + clCONCEPTOS("18").Total + clCONCEPTOS("17").Total + clCONCEPTOS("45").Total) / iDIAS_TRA
                    bdSUELDO_INTEGRADO_MES = clTRABAJADOR.SueldoIntegrado
                    ' The Select keeps rate rows dated no later than now and sorts them newest
                    ' first, so ROW(0) is the rate set currently in force. Now is concatenated as
                    ' text in the current culture's format.
                    Dim ROW() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    ' If no row matches, every rate and cap stays 0, so every component and both
                    ' totals come out 0.
                    If ROW.Length > 0 Then
                        dbSUBROW = ROW(0)
                        ' Null rate columns become 0. LIMITE and SOBRE_SUELDO are Integer, so
                        ' their values are rounded on assignment.
                        cP_PATRON = IIf(Not IsDBNull(dbSUBROW("cpt")), dbSUBROW("cpt"), 0)
                        pR_RIESGO = IIf(Not IsDBNull(dbSUBROW("pdt")), dbSUBROW("pdt"), 0)
                        cP_INFONAVIT = IIf(Not IsDBNull(dbSUBROW("crpt")), dbSUBROW("crpt"), 0)
                        iF_INVALIDEZ_VIDA = IIf(Not IsDBNull(dbSUBROW("ivt")), dbSUBROW("ivt"), 0)
                        EXis_ANUALIZADA = IIf(Not IsDBNull(dbSUBROW("cvt")), dbSUBROW("cvt"), 0)
                        LIMITE = IIf(Not IsDBNull(dbSUBROW("cvst")), dbSUBROW("cvst"), 0)
                        SOBRE_SUELDO = IIf(Not IsDBNull(dbSUBROW("ivst")), dbSUBROW("ivst"), 0)
                    End If

                    ' Only the part of the integrated salary above three times the base is
                    ' charged. Example: salary 500, base 100 and cpt 1.1 give (500 − 300) × 0.011
                    ' × 14 days = 30.8, and a negative excess is floored to 0.
                    bdMontoPTU = (bdSUELDO_INTEGRADO_MES - (bdMENSUAL * 3)) * (cP_PATRON / 100) * iDIAS_REAL
                    If bdMontoPTU < 0 Then
                        bdMontoPTU = 0
                    End If

                    ' Two uncapped components: the integrated salary times the pdt percentage and
                    ' the crpt percentage, each times its own day count.
                    PG_VACACIONES = bdSUELDO_INTEGRADO_MES * (pR_RIESGO / 100) * iDIAS_pINFONAVIT
                    CP_ANUALIZADA = bdSUELDO_INTEGRADO_MES * (cP_INFONAVIT / 100) * iF_PATRON_RCV
                    ' The ivt component caps the salary at SOBRE_SUELDO times the base. Example:
                    ' ivst 25 and base 100 cap it at 2500, so a salary of 3000 is charged as 2500.
                    If clTRABAJADOR.SueldoIntegrado >= SOBRE_SUELDO * bdMENSUAL Then
                        EXis_RCV = bdMENSUAL * SOBRE_SUELDO * (iF_INVALIDEZ_VIDA / 100) * iF_INFONAVIT
                    Else
                        EXis_RCV = clTRABAJADOR.SueldoIntegrado * (iF_INVALIDEZ_VIDA / 100) * iF_INFONAVIT
                    End If
                    If clTRABAJADOR.SueldoIntegrado >= LIMITE * bdMENSUAL Then
                        ' EXis_ANUALIZADA first holds the cvt rate read from the row. Here that
                        ' rate is read on the right-hand side and then replaced by the amount,
                        ' capped at LIMITE times the base in the same way as the ivt component.
                        EXis_ANUALIZADA = bdMENSUAL * LIMITE * (EXis_ANUALIZADA / 100) * iF_PONFONAVIT_LEY_REAL
                    Else
                        EXis_ANUALIZADA = clTRABAJADOR.SueldoIntegrado * (EXis_ANUALIZADA / 100) * iF_PONFONAVIT_LEY_REAL
                    End If

                    If bdMontoPTU < 0 Then bdMontoPTU = 0

                    ' Concept 52 receives the sum of all five components.
                    clCONCEPTOS("52").Total = bdMONTOPTU + PG_VACACIONES + CP_ANUALIZADA + EXis_RCV + EXis_ANUALIZADA

                    ' 52A receives only the ivt and cvt components. d_52A later keeps this value
                    ' unless 52A is captured.
                    clCONCEPTOS("52A").Total = EXis_RCV + EXis_ANUALIZADA


                End If

            End If
        Catch ex As Exception
            ' Missing concept keys or bad casts end up here. Totals already assigned above stay as
            ' written.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 52A replaces whatever d_52 wrote with Cap1; otherwise that value is kept. Exento
    ''' and Gravado are zeroed in both cases.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' 52D is only set from Cap1 when captured; otherwise its Total is left unchanged. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' A captured 53 writes Cap1 into both 53 and 45, keeping the two concepts equal. Without a
    ''' capture, 53 mirrors 45, so 45 must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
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
    ''' A captured 53A takes Cap1; the exempt and taxable parts are zeroed either way.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' 53B changes only when captured. Unlike 53A, its Exento and Gravado are not touched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' 53C changes only when captured, with Cap1 as the Total.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Without a capture, 53D is derived only for ClaveCompania "002" in the month-end period with
    ''' TipoFactor SPA, SNA or SMB, as 53 × 0.001 (53 = 1500 gives 1.5). Other workers keep their
    ''' existing Total, and 53 must already be computed.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And _
                        (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54 and 54A always move together. A captured zero Cap1 leaves both unchanged; without a
    ''' capture both copy 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' In a single-line If, both colon-separated statements belong to the Then
                    ' branch, so both concepts are zeroed only for TipoNomina 6.
                    If mPERIODO.TipoNomina = 6 Then .Item("54").Total = 0 : .Item("54A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54D changes only when captured, with Cap1 as the Total.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Without a capture, 55 is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. It receives
    ''' 51, 51B and 51C summed into one amount, plus 51A, the current 52 total, PERC and NOGR, with
    ''' six zero arguments in between. LoadKardexBasico is called on the worker before every such
    ''' calculation. Concept 52 must already hold its final value.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim bdTOTAL_IMSS As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                                                                mTRABAJADOR.ClaveCompania, _
                                                                mTRABAJADOR.Clave, _
                                                                mPERIODO.TipoNomina, mPERIODO.Clave, _
                                                                .Item("PERC").Total, _
                                                                bdTOTAL_IMSS, _
                                                                .Item("51A").Total, _
                                                                .Item("52").Total, _
                                                                0, 0, 0, 0, 0, 0, _
                                                                .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Credit deduction for concept 56: a captured value, or an amount driven by TipoCredito 1 to 4
    ''' and a day count. The day count is either proportional (from absence tables) or the sum of
    ''' paid-day concepts.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim clPERIODO As CLS_PERIODO = mPERIODO
            Dim clTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim bdAUS As Double
            Dim bdDAUS As Double
            Dim bdDIASINFONAVIT As Double
            ' Workers with CategoriaFactor "C" use a fixed 30-day month for prorating TipoCredito
            ' 2; everyone else uses the real length of the period's start month.
            Dim bdDIAS_MES As Double = IIf(clTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(clPERIODO.FechaInicial.Year, clPERIODO.FechaInicial.Month))
            Dim CI_ValorCredito As Double = 0


            Dim vald As Integer = 0

            ' Same extra-day rule as in d_52_Imss, except there is no operacion argument to check.
            If DateTime.DaysInMonth(clPERIODO.FechaInicial.Year, clPERIODO.FechaInicial.Month) = 31 And _
                    (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                    And _
                    mPERIODO.IsMesFin And clTRABAJADOR.CategoriaFactor = "C" And _
                    gPARAMS02.PagoConfianza Then

                vald = 1
            End If
            With mCONCEPTOS("56")
                ' Picks the first nonzero of Cap1, Cap2 and Cap3, and sets 0 when all three are
                ' zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or _
                        mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' for each absence row (types F, O, P, R, S) and each incapacity row
                        ' (types I, M, T) dated from FechaIniciaCredito to the period end,
                        ' flooring the result at 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            bdDIASINFONAVIT = mTRABAJADOR.DiasCalculoInfonavit
                            Dim sSQL As String
                            Dim irw() As DataRow
                            Dim iTOTAL As Integer
                            ' Single quotes in the worker key are doubled so the DataTable filter
                            ' expression stays well formed.
                            sSQL = "(cve146='" & clTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(clTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(clPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            irw = gdtFALTAS.Select(sSQL)
                            iTOTAL = irw.Length
                            sSQL = "(CLAVE_TRABAJADOR='" & clTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(clTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(clPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            irw = gdtINCAPACIDADES.Select(sSQL)
                            iTOTAL = iTOTAL + irw.Length
                            bdDIASINFONAVIT = bdDIASINFONAVIT - iTOTAL
                            If bdDIASINFONAVIT <= 0 Then
                                bdDIASINFONAVIT = 0
                            End If
                        Else
                            ' In non-proportional mode the count is DNOM + DVAC + DIASC + DPEND +
                            ' SEPD, plus the 31st-day extra day.
                            bdDIASINFONAVIT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            bdDIASINFONAVIT = bdDIASINFONAVIT + vald
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before a fixed cutoff take their percentage
                            ' from gdtDESCUENTOsINFONAVIT. The cutoff literal is parsed by CDate
                            ' using the current culture.
                            If clTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim bdDIARIO As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' nVECES is the integrated salary as a multiple of the daily base.
                                ' The table row whose range satisfies lower < nVECES ≤ upper is
                                ' used.
                                Dim nVECES As Double = clTRABAJADOR.SueldoIntegrado / bdDIARIO
                                Dim irw() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & nVECES & " AND Rango_superior >= " & nVECES)
                                If irw.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the matching percentage
                                    ' column; any other value is used as the percentage directly.
                                    ' If no row matches, CI_ValorCredito stays 0 and the Total
                                    ' becomes 0.
                                    If clTRABAJADOR.ValorCredito = 20 Then
                                        CI_ValorCredito = irw(0)("20%")
                                    ElseIf clTRABAJADOR.ValorCredito = 25 Then
                                        CI_ValorCredito = irw(0)("25%")
                                    ElseIf clTRABAJADOR.ValorCredito = 30 Then
                                        CI_ValorCredito = irw(0)("30%")
                                    Else
                                        CI_ValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                CI_ValorCredito = mTRABAJADOR.ValorCredito
                            End If
                            ' The percentage is applied to salary times days. Example: 25, salary
                            ' 400 and 30 days give 25 × 12000 / 100 = 3000.
                            .Total = CI_ValorCredito * (mTRABAJADOR.SueldoIntegrado * bdDIASINFONAVIT) / 100
                            bdAUS = mTRABAJADOR.SueldoIntegrado
                            bdDAUS = CI_ValorCredito / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' TipoCredito 2 treats ValorCredito as a monthly amount prorated by
                            ' day. Example: 3000 / 30 × 15 = 1500.
                            .Total = ((mTRABAJADOR.ValorCredito / bdDIAS_MES) * bdDIASINFONAVIT)
                            bdAUS = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' TipoCredito 3 multiplies ValorCredito by FactorSubcidio when
                            ' positive, otherwise by the daily base, doubles it and spreads it
                            ' over Dias_Bim. Example: factor 100, value 10, Dias_Bim 61 and 15
                            ' days give 2000 / 61 × 15 ≈ 491.8.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim fsSUBSIDIO As Double = gPARAMS02.FactorSubcidio
                                .Total = fsSUBSIDIO * mTRABAJADOR.ValorCredito * 2 / clPERIODO.Dias_Bim * bdDIASINFONAVIT
                                bdAUS = fsSUBSIDIO * mTRABAJADOR.ValorCredito / 30
                            Else
                                Dim bdDIARIO As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Total = bdDIARIO * mTRABAJADOR.ValorCredito * 2 / clPERIODO.Dias_Bim * bdDIASINFONAVIT
                                bdAUS = bdDIARIO * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    End If
                Else
                    .Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 56B changes only when captured, with Cap1 as the Total.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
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
    ''' Capturado is not checked here. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total,
    ''' and when all three are zero the existing Total is left unchanged.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf mCONCEPTOS.Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf mCONCEPTOS.Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
End Class
