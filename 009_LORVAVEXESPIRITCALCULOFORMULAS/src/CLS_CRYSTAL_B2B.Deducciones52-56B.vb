' Computes the payroll deduction concepts numbered 52 through 56 (the IMSS-named contributions,
' food vouchers, union and funeral dues, savings fund, alimony and the INFONAVIT-named credit) for
' one worker and period. Each routine writes its result into the Total, Exento or Gravado of
' entries in the passed concepts collection rather than returning a value. Almost every routine
' first honours a captured amount (Cap1, sometimes falling back to Cap2 and Cap3) and only
' computes a value when nothing was captured. Several read totals that other routines set, so call
' order matters: d_52 before d_52A and d_55, and 45 and 42 before d_53 and d_54. Errors are caught
' per routine and shown in a message box, leaving totals as they were when the failure happened.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO
    ''' <summary>
    ''' Builds the 52 total from five parts, each a daily base times a rate from the newest
    ''' dbPORCIMSS row times a day count, and stores the sum of the two salary-capped parts in 52A.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESc As CLS_COLLECTION_CONCEPTOS
            Dim mrowPorcIMSS As DataRow()
            Dim tblro As DataRow

            Dim SDMC, SMGFC, PorcentPHIMSS, PorcentIMSSPatn, PorcentIMSSObrer, SinPHInssPat As Double
            Dim SinPHIGuardPat, SinPHIenferAccident, SinPHIValorUnidSinPH, SinPHITrabajadoresCol As Double
            Dim inssInValidVida, inssCesantiayVejez, ActualUMA, ImssVacaDiaria, ImssPrimaDominicalDiaria As Double
            Dim IBDC, DTEC, SDFT, DAUS, DAUSA, DiasLab As Integer
            Dim TotPreVPeriodo, PreVDesar, APCEduca, Limitecdia, LimiteIVdia As Integer

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mANUALESc = mANUALES

            ' Chooses the daily base by the concept's AplicaUma flag: "SI" picks the UMA daily
            ' parameter, anything else the minimum-wage parameter; SMGFC and ActualUMA hold the
            ' same value.
            SMGFC = CDbl(IIf(mCONCEPTOSc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            ActualUMA = CDbl(IIf(mCONCEPTOSc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            Dim DIAS_DEL_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            PreVDesar = CInt(mANUALESc("DAUS").AcumuladoMensual)
            PreVDesar = PreVDesar - (mANUALESc("DINCAP").AcumuladoMensual + mANUALESc("DIASM").AcumuladoMensual + mANUALESc("DIAST").AcumuladoMensual)
            If DAUSA >= 7 Then
                PreVDesar = PreVDesar - 7
            Else
                PreVDesar = 0
            End If


            ' APCEduca is the period's DAUS days less incapacity and DIASM/DIAST days; it is later
            ' subtracted again when deriving DTEC and DiasLab.
            APCEduca = CInt(mCONCEPTOSc("DAUS").Total)

            APCEduca = APCEduca - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total)


            TotPreVPeriodo = PreVDesar + APCEduca
            TotPreVPeriodo = IIf(TotPreVPeriodo < 0, 0, TotPreVPeriodo)

            ' IBDC, the base day count, is the period's DVIG plus DPEND days; it is also the
            ' divisor for the daily Sunday-premium figure below.
            IBDC = CInt(mCONCEPTOSc("DVIG").Total + mCONCEPTOSc("DPEND").Total)

            Dim xCo As Integer = 0

            ' Adds one day only for a 31-day month when the period category starts with "Q" or
            ' "M", the period closes the month, the worker's factor category is exactly "C", the
            ' PagoConfianza parameter is on and operacion is "N".
            If (DIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin = True And mTRABAJADORc.CategoriaFactor = "C") And gPARAMS02.PagoConfianza And operacion = "N" Then
                xCo = 1
            End If

            mCONCEPTO = mCONCEPTOS("52")
            IBDC = IBDC + xCo

            ' SDFT, DAUS and DAUSA get the same value. For example, DVIG 15 and DPEND 0 plus the
            ' extra day give IBDC 16, and 2 incapacity days leave 14.
            SDFT = CInt(IBDC - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total))
            DAUS = CInt(IBDC - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total))
            DAUSA = CInt(IBDC - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total))
            ' DTEC and DiasLab also subtract APCEduca: with IBDC 16, APCEduca 3 and 2 absence days
            ' they come to 11.
            DTEC = CInt(IBDC - APCEduca - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total))
            DiasLab = CInt(IBDC - APCEduca - (mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + mCONCEPTOSc("DIAST").Total))


            ' Each day count is floored at zero so absences larger than the base cannot turn a
            ' contribution part negative.
            SDFT = IIf(SDFT < 0, 0, SDFT)
            DAUS = IIf(DAUS < 0, 0, DAUS)
            DAUSA = IIf(DAUSA < 0, 0, DAUSA)
            DTEC = IIf(DTEC < 0, 0, DTEC)
            DiasLab = IIf(DiasLab < 0, 0, DiasLab)

            ' Captured amounts take precedence in the order Cap1, Cap2, Cap3.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    ' In the captured path only 52 is set; 52A keeps whatever value it already
                    ' had.
                    mCONCEPTO.Total = 0
                End If
            Else
                ' PAGO DE IMSS SOLO SI GANA MAS DE UN SALARIO MINITMO
                If mTRABAJADORc.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mCONCEPTOSc("52").Total = 0
                    Exit Function
                End If
                ImssVacaDiaria = ((mCONCEPTOSc("DVAC").Total * mCONCEPTOSc("21").Total) + mCONCEPTOSc("30").Total) / 365
                ImssPrimaDominicalDiaria = (mCONCEPTOSc("10").Total + mCONCEPTOSc("19").Total + mCONCEPTOSc("18").Total + mCONCEPTOSc("17").Total + mCONCEPTOSc("45").Total) / IBDC
                SDMC = mTRABAJADORc.SueldoIntegrado
                ' Rows are sorted newest first, so row 0 is the rate set in force at the
                ' period's closing date.
                mrowPorcIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                ' When no rate row is dated on or before the period end, every rate and ceiling
                ' stays 0 and each part below comes to 0.
                If mrowPorcIMSS.Length > 0 Then
                    tblro = mrowPorcIMSS(0)

                    ' A DBNull column counts as 0; the two ceiling columns go into Integer
                    ' variables, so they are whole multiples of the daily base.
                    PorcentPHIMSS = IIf(Not IsDBNull(tblro("cpt")), tblro("cpt"), 0)
                    PorcentIMSSPatn = IIf(Not IsDBNull(tblro("pdt")), tblro("pdt"), 0)
                    PorcentIMSSObrer = IIf(Not IsDBNull(tblro("crpt")), tblro("crpt"), 0)
                    inssInValidVida = IIf(Not IsDBNull(tblro("ivt")), tblro("ivt"), 0)
                    inssCesantiayVejez = IIf(Not IsDBNull(tblro("cvt")), tblro("cvt"), 0)
                    Limitecdia = IIf(Not IsDBNull(tblro("cvst")), tblro("cvst"), 0)
                    LimiteIVdia = IIf(Not IsDBNull(tblro("ivst")), tblro("ivst"), 0)
                End If

                ' Only the salary above three times the daily base is charged: SDMC 500, base 100
                ' and a 1.1 rate over 14 days give 200 × 0.011 × 14 = 30.8; a salary below three
                ' bases gives a negative product, which is reset to 0.
                SinPHInssPat = (SDMC - (SMGFC * 3)) * (PorcentPHIMSS / 100) * SDFT

                If SinPHInssPat < 0 Then
                    SinPHInssPat = 0
                End If

                ' These two parts use the full integrated salary with no ceiling, over DAUS and
                ' DAUSA days respectively.
                SinPHIGuardPat = SDMC * (PorcentIMSSPatn / 100) * DAUS
                SinPHIenferAccident = SDMC * (PorcentIMSSObrer / 100) * DAUSA

                ' The salary is capped at LimiteIVdia times the base: with a ceiling of 25 and a
                ' base of 100, any integrated salary of 2500 or more is charged as 2500.
                If mTRABAJADORc.SueldoIntegrado >= (LimiteIVdia * SMGFC) Then
                    SinPHIValorUnidSinPH = SMGFC * LimiteIVdia * (inssInValidVida / 100) * DTEC
                Else
                    SinPHIValorUnidSinPH = mTRABAJADORc.SueldoIntegrado * (inssInValidVida / 100) * DTEC
                End If

                ' Same ceiling rule with Limitecdia, applied over DiasLab days.
                If mTRABAJADORc.SueldoIntegrado >= (Limitecdia * SMGFC) Then
                    SinPHITrabajadoresCol = SMGFC * Limitecdia * (inssCesantiayVejez / 100) * DiasLab
                Else
                    SinPHITrabajadoresCol = mTRABAJADORc.SueldoIntegrado * (inssCesantiayVejez / 100) * DiasLab
                End If

                If SinPHInssPat < 0 Then
                    SinPHInssPat = 0
                End If

                ' 52A receives only the two capped parts, so it is always a portion of 52's total.
                mCONCEPTOSc("52").Total = SinPHInssPat + SinPHIGuardPat + SinPHIenferAccident + SinPHIValorUnidSinPH + SinPHITrabajadoresCol
                mCONCEPTOSc("52A").Total = SinPHIValorUnidSinPH + SinPHITrabajadoresCol

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Because d_52 writes 52A when 52 is not captured, this routine must run after it for a
    ''' captured 52A to survive; the uncaptured value is kept, and both exempt and taxable amounts
    ''' are forced to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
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
    ''' A captured 52D takes Cap1; otherwise Total is left unchanged. Exempt and taxable amounts are
    ''' always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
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
    ''' A captured 53 writes Cap1 into both 53 and 45, so a later reader of 45 sees the captured
    ''' figure; otherwise 53 copies 45's current total, so 45 must already be calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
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
    ''' Captured Cap1 becomes the total; exempt and taxable amounts are zeroed whether or not a
    ''' value was captured.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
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
    ''' Only a captured value is applied; without one the total keeps what it already held.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured value is applied; without one the total keeps what it already held.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 53D from Cap1 when captured, otherwise computes it only for one company code at month
    ''' end.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mPERIODOc As CLS_PERIODO

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            With mCONCEPTOSc


                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' All three conditions must hold, and any other factor type leaves the total
                    ' untouched. For example, a 53 total of 1000 gives 1000 × 0.001 = 1.
                    If mTRABAJADORc.ClaveCompania.Trim = "002" And mPERIODOc.IsMesFin = True And (mTRABAJADORc.TipoFactor.Trim = "SPA" Or mTRABAJADORc.TipoFactor.Trim = "SNA" Or mTRABAJADORc.TipoFactor.Trim = "SMB") Then
                        ' Reads the 53 total, so d_53 has to run before this routine.
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 54 and 54A always receive the same value, so the two concepts stay paired.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOc As CLS_PERIODO

            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            With mCONCEPTOSc
                If .Item("54").Capturado Then
                    ' A captured entry with a zero Cap1 changes neither total, so earlier values
                    ' remain.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Uncaptured, both mirror concept 42's total, which must be computed first;
                    ' payroll type 6 then overrides both to zero.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODOc.TipoNomina = 6 Then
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
    ''' Only a captured Cap1 is applied; the total is otherwise left as found.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes alimony from the period's perceptions and deductions, unless a value was captured.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOc As CLS_PERIODO

            Dim otrasDedNOAdic As Double

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            With mCONCEPTOSc
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' Nuevo Sistema de Finiquitos 10/04/2018
                    otrasDedNOAdic = mCONCEPTOSc("51").Total + mCONCEPTOSc("51B").Total + mCONCEPTOSc("51C").Total

                    ' The worker's kardex data is loaded before the shared calculation is called.
                    mTRABAJADORc.LoadKardexBasico()

                    ' The six literal zeros fill fixed argument positions; NOGR's total is passed
                    ' last.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORc.ClaveCompania,
                                                                                 mTRABAJADORc.Clave,
                                                                                 CStr(mPERIODOc.TipoNomina),
                                                                                 mPERIODOc.Clave,
                                                                                 .Item("PERC").Total,
                                                                                 otrasDedNOAdic,
                                                                                 .Item("51A").Total,
                                                                                 .Item("52").Total,
                                                                                 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the 56 credit discount from the worker's credit type and a day count, unless a
    ''' captured value overrides it.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Dim mPERIODOc As CLS_PERIODO
        Dim mTRABAJADORc As CLS_TRABAJADORc

        Dim DIAS_DEL_MES As Double
        Dim descInfonavit As Double
        Dim TOPE_SALARIO_MINIMO As Double
        Dim SueldoInfonavit As Double = 0
        Dim RowsFound As DataRow()

        Try

            mPERIODOc = mPERIODO
            mTRABAJADORc = mTRABAJADOR

            ' Factor category "C" (after trimming) always uses a 30-day month; others use the
            ' actual days of the period's starting month.
            DIAS_DEL_MES = CDbl(IIf(mTRABAJADORc.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODOc.FechaInicial.Year, mPERIODOc.FechaInicial.Month)))

            Dim xCo As Integer = 0
            If (DIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin = True And mTRABAJADORc.CategoriaFactor = "C") And gPARAMS02.PagoConfianza Then
                xCo = 1
            End If

            mCONCEPTO = mCONCEPTOS("56")

            With mCONCEPTO
                ' Captured amounts win in the order Cap1, Cap2, Cap3; if all are zero the total
                ' becomes 0.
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
                Else
                    ' A movement type of 1 forces the total to 0, and a credit type outside 1 to 4
                    ' leaves the total unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then


                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                            ' In proportional mode the day count starts from DiasCalculoInfonavit
                            ' and is reduced by one day per matching absence or incapacity row.
                            If mTRABAJADOR.InfonavitProporcional Then
                                SueldoInfonavit = mTRABAJADOR.DiasCalculoInfonavit
                                Dim DiasLab As Integer
                                Dim cad As String
                                Dim RW As DataRow()
                                ' Absences of types F, O, P, R and S from the credit start date to
                                ' the period end are counted for this worker.
                                cad = "(cve146='" & mTRABAJADORc.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADORc.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOc.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                RW = gdtFALTAS.Select(cad)
                                DiasLab = RW.Length
                                ' Incapacity rows of types I, M and T over the same range are
                                ' added to the count, and the result is floored at zero.
                                cad = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADORc.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODOc.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                RW = gdtINCAPACIDADES.Select(cad)
                                DiasLab = DiasLab + RW.Length
                                SueldoInfonavit = SueldoInfonavit - DiasLab
                                If SueldoInfonavit <= 0 Then
                                    SueldoInfonavit = 0
                                End If
                            Else
                                ' Otherwise the days are the sum of the DNOM, DVAC, DIASC, DPEND
                                ' and SEPD totals, plus the extra day computed above.
                                SueldoInfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                SueldoInfonavit = SueldoInfonavit + xCo
                            End If


                            ' Types 1 and 4 charge a percentage of integrated salary over the day
                            ' count.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' Credits granted on or before the cutoff take the percentage from
                                ' a table band; later ones use ValorCredito directly as the
                                ' percentage.
                                If mTRABAJADORc.FechaOtorgamiento <= "30/1/1998" Then
                                    TOPE_SALARIO_MINIMO = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                                    Dim SBC As Double
                                    ' SBC expresses the salary in multiples of the daily base. For
                                    ' example, 400 over 100 gives 4, which matches a band with a
                                    ' lower bound below 4 and an upper bound of at least 4.
                                    SBC = mTRABAJADORc.SueldoIntegrado / TOPE_SALARIO_MINIMO
                                    RowsFound = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SBC & " AND Rango_superior >= " & SBC)
                                    If RowsFound.Length > 0 Then

                                        ' Only values 20, 25 and 30 map to table columns; any
                                        ' other value is used as the percentage itself. If no band
                                        ' matches, descInfonavit keeps its current value.
                                        If mTRABAJADORc.ValorCredito = 20 Then
                                            descInfonavit = CDbl(RowsFound(0).Item("20%"))
                                        ElseIf mTRABAJADORc.ValorCredito = 25 Then
                                            descInfonavit = CDbl(RowsFound(0).Item("25%"))
                                        ElseIf mTRABAJADORc.ValorCredito = 30 Then
                                            descInfonavit = CDbl(RowsFound(0).Item("30%"))
                                        Else
                                            descInfonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    descInfonavit = mTRABAJADOR.ValorCredito
                                End If
                                ' Example: a 20 percent rate, a salary of 400 and 15 days give 20
                                ' × 6000 / 100 = 1200.
                                .Total = descInfonavit * (mTRABAJADOR.SueldoIntegrado * SueldoInfonavit) / 100

                                Dim Dia_Pesos As Double
                                Dim INFO_PORCENT As Double

                                Dia_Pesos = mTRABAJADOR.SueldoIntegrado
                                INFO_PORCENT = descInfonavit / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 spreads a fixed monthly amount over the month length:
                                ' 3000 over 30 days for 15 days gives 1500.
                                .Total = ((mTRABAJADOR.ValorCredito / DIAS_DEL_MES) * SueldoInfonavit)

                                Dim Dia_Pesos As Double

                                Dia_Pesos = mTRABAJADOR.ValorCredito / 30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 multiplies ValorCredito by the FactorSubcidio parameter
                                ' when it is positive, else by the AplicaUma-selected daily base.
                                ' It then doubles the result, divides by the period's Dias_Bim and
                                ' multiplies by the day count.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim FSUB As Double
                                    FSUB = gPARAMS02.FactorSubcidio
                                    .Total = ((FSUB * mTRABAJADOR.ValorCredito * 2) / (mPERIODOc.Dias_Bim) * SueldoInfonavit)

                                    Dim Dia_Pesos As Double

                                    Dia_Pesos = FSUB * mTRABAJADOR.ValorCredito / 30
                                Else
                                    Dim IMMS As Double
                                    IMMS = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    .Total = ((IMMS * mTRABAJADOR.ValorCredito * 2) / (mPERIODOc.Dias_Bim) * SueldoInfonavit)

                                    Dim Dia_Pesos As Double

                                    Dia_Pesos = IMMS * mTRABAJADOR.ValorCredito / 30
                                End If
                            End If


                        End If
                    Else
                        .Total = 0
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 is applied; otherwise the reimbursement total stays as found.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS


            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The Capturado flag is not checked here: the first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' total, and when all are zero the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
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
