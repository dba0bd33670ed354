' Each function computes the Total of one deduction concept for a worker and period, writing into
' the shared concept collection in place and returning nothing. Concepts are looked up by code
' string, and the functions read worker and period fields, gPARAMS02 and global DataTables. On
' most concepts a captured value (Capturado with Cap1, Cap2 or Cap3) replaces the computed amount.
' Several functions read totals that other functions set (53 reads 45, 53D reads 53, 54 reads 42,
' 55 reads 51, 51A, 51B, 51C, 52, PERC and NOGR), so those totals must be filled in first. Every
' function catches its own exceptions and shows a message box instead of rethrowing, so any totals
' already assigned before the error stay in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CRUD.ESPIRIT.MOD_GLOBAL
Imports clMINETRA
Imports clEXCEL
Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Builds concept 52 from five parts, each computed as a daily wage base times a percentage
    ''' rate from dbPORCIMSS times a day count from the collection. It also stores the sum of the
    ''' two capped parts in 52A. The operacion argument only takes part in the extra-day test, where
    ''' just "N" allows it.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try

            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORS As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The base unit is UMA_Diario when concept 52's AplicaUma is "SI" and SalarioMinimoDf
            ' otherwise. It multiplies the caps and is subtracted from the integrated wage further
            ' down.
            Dim mSUELDO_DIARIO As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mPARAM_DESEMPLEO As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' This counts the days of the month in which the period starts; for a period starting
            ' in March it is 31.
            Dim tDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'se cambia el día 24/07/2020
            Dim mDIASXX As Integer = mMANUALES("DAUS").AcumuladoMensual
            ' Takes the monthly DINCAP, DIASM and DIAST accumulations away from the monthly DAUS
            ' accumulation.
            mDIASXX = mDIASXX - (mMANUALES("DINCAP").AcumuladoMensual + mMANUALES("DIASM").AcumuladoMensual + mMANUALES("DIAST").AcumuladoMensual)

            Dim diasAcunulado As Integer = 0
            If diasAcunulado >= 7 Then
                mDIASXX = mDIASXX - 7
            Else
                mDIASXX = 0
            End If

            Dim mENTERAC As Integer = mCOLLECTION("DAUS").Total
            ' Current-period DAUS total less the same three totals; with DAUS 3, DINCAP 1 and the
            ' others 0 this gives 2.
            mENTERAC = mENTERAC - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)

            Dim mDIASIDEM As Integer = mDIASXX + mENTERAC

            mDIASIDEM = IIf(mDIASIDEM < 0, 0, mDIASIDEM)

            ' DVIG plus DPEND totals form the day base from which all five part day counts are
            ' taken.
            Dim mDIASPRESTCION As Integer = mCOLLECTION("DVIG").Total + mCOLLECTION("DPEND").Total
            Dim DiaConfianza = 0
            ' One extra day is added only when all of these hold: a 31-day month, a period
            ' category starting with Q or M, a month-end period, a worker CategoriaFactor of "C",
            ' PagoConfianza on, and operacion "N".
            If (tDiasMes = 31) And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And (mPERIODO.IsMesFin) And (mTRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (operacion = "N") Then
                DiaConfianza = 1
            End If
            'logica
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            mDIASPRESTCION = mDIASPRESTCION + DiaConfianza

            ' The first three day counts are equal: base days minus the DINCAP, DIASM and DIAST
            ' totals. For example, DVIG 15 plus the extra day gives 16, and with DINCAP 1 the
            ' result is 15.
            Dim mDIASIMSS1 As Integer = mDIASPRESTCION - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)

            Dim mDIASIMSS2 As Integer = mDIASPRESTCION - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)

            Dim mDIASIMSS3 As Integer = mDIASPRESTCION - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)


            ' Because mENTERAC already has the three totals taken out, this comes to base days
            ' minus the DAUS total. For example, 16 minus 2 minus 1 gives 13, which equals 16
            ' minus 3.
            Dim mDIASIMSS4 As Integer = mDIASPRESTCION - mENTERAC - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)

            Dim mDIASIMSS5 As Integer = mDIASPRESTCION - mENTERAC - (mCOLLECTION("DINCAP").Total + mCOLLECTION("DIASM").Total + mCOLLECTION("DIAST").Total)

            ' Negative day counts are clamped to zero, so absences can never make a part negative.
            mDIASIMSS1 = IIf(mDIASIMSS1 < 0, 0, mDIASIMSS1)
            mDIASIMSS2 = IIf(mDIASIMSS2 < 0, 0, mDIASIMSS2)
            mDIASIMSS3 = IIf(mDIASIMSS3 < 0, 0, mDIASIMSS3)
            mDIASIMSS4 = IIf(mDIASIMSS4 < 0, 0, mDIASIMSS4)
            mDIASIMSS5 = IIf(mDIASIMSS5 < 0, 0, mDIASIMSS5)


            ' A captured 52 takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are zero.
            ' Only the Cap1 branch also adds the amount to DNOM's total. Exiting here leaves 52A
            ' untouched.
            If mCONCEPTO.Capturado Then
                'OJO SE DEBE CALCULAR 3 NOV 17
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCOLLECTION("DNOM").Total += mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                Exit Function
            End If
            ' Workers whose SueldoDiario is below SalarioMinimoDf times 1.0452 get 52 set to zero,
            ' and 52A keeps its previous value.
            If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mCOLLECTION("52").Total = 0
                Exit Function
            End If

            Dim mBENEFICIOS As Double = (mCOLLECTION("DVAC").Total * mCOLLECTION("21").Total + mCOLLECTION("30").Total) / 365

            Dim mBENIFICIOSA As Double = (mCOLLECTION("10").Total + mCOLLECTION("19").Total + mCOLLECTION("18").Total + mCOLLECTION("17").Total + mCOLLECTION("45").Total) / mDIASPRESTCION
            Dim mSUELDO_INTEGRADO As Double = mTRABAJADOR.SueldoIntegrado

            Dim mPORENFERMCONTPATRON As Double = 0
            Dim mPORSOBSUEMEN3SUELDOS As Double = 0
            Dim mPORSOBSUEDIALARIO As Double = 0
            Dim mPORGUARDERIA As Double = 0
            Dim mPORINVAVIDA As Double = 0
            Dim mMAXVECES As Integer = 0
            Dim mMAXGUAR As Integer = 0

            Dim mSBCCONCEPTO As Double = 0


            Dim dr() As DataRow
            ' The rates in force are taken from the newest row dated no later than the period's
            ' final date.
            dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            ' When no dated row exists, every rate and cap stays 0, so all five parts, and
            ' therefore 52, come out as 0.
            If dr.Length > 0 Then
                Dim DRX As DataRow = dr(0)
                ' DBNull columns fall back to 0. The two cap columns are converted into Integer
                ' variables.
                mPORENFERMCONTPATRON = IIf(Not IsDBNull(DRX("cpt")), DRX("cpt"), 0)
                mPORSOBSUEMEN3SUELDOS = IIf(Not IsDBNull(DRX("pdt")), DRX("pdt"), 0)
                mPORSOBSUEDIALARIO = IIf(Not IsDBNull(DRX("crpt")), DRX("crpt"), 0)
                mPORGUARDERIA = IIf(Not IsDBNull(DRX("ivt")), DRX("ivt"), 0)
                mPORINVAVIDA = IIf(Not IsDBNull(DRX("cvt")), DRX("cvt"), 0)
                mMAXVECES = IIf(Not IsDBNull(DRX("cvst")), DRX("cvst"), 0)
                mMAXGUAR = IIf(Not IsDBNull(DRX("ivst")), DRX("ivst"), 0)
            End If

            ' This is the amount by which the integrated wage exceeds three base units. With SI
            ' 500 and base 100 it is 200; when SI is at most three base units it is zero or
            ' negative.
            mSBCCONCEPTO = mSUELDO_INTEGRADO - (mSUELDO_DIARIO * 3)

            '*** CALCULO CONCEPTOS
            'CALCULO DE LA CUOTA OBRERO PATRONAL.

            Dim mCUOTAenfermedad As Double = (((mSBCCONCEPTO) * (mPORENFERMCONTPATRON / 100)) * mDIASIMSS1)

            ' A negative excess would give a negative part, so it is floored at 0. With an excess
            ' of 200, cpt 1 and 15 days, the part is 200 × 0.01 × 15 = 30.
            If mCUOTAenfermedad < 0 Then mCUOTAenfermedad = 0
            ' The pdt and crpt rates are percentages applied to the full integrated wage, not to
            ' the excess.
            Dim mCUOTA3 As Double = ((mSUELDO_INTEGRADO * (mPORSOBSUEMEN3SUELDOS / 100)) * mDIASIMSS2)
            Dim invali As Double = (((mSUELDO_INTEGRADO * (mPORSOBSUEDIALARIO / 100)) * mDIASIMSS3))

            Dim mCONCEPTOIS As Double
            ' The wage base is capped at mMAXGUAR base units. With base 100, mMAXGUAR 25 and SI
            ' 3000, the part uses 2500 × ivt% × days; below the cap it uses the worker's own
            ' SueldoIntegrado.
            If mSUELDO_INTEGRADO >= (mMAXGUAR * mSUELDO_DIARIO) Then
                mCONCEPTOIS = mSUELDO_DIARIO * mMAXGUAR * (mPORGUARDERIA / 100) * mDIASIMSS4
            Else
                mCONCEPTOIS = (mTRABAJADOR.SueldoIntegrado * (mPORGUARDERIA / 100)) * mDIASIMSS4

            End If
            Dim mCONCEPTOIAT As Double
            ' The same capping rule applies to the cvt part, with the cap set at mMAXVECES base
            ' units.
            If mSUELDO_INTEGRADO >= (mMAXVECES * mSUELDO_DIARIO) Then
                mCONCEPTOIAT = mSUELDO_DIARIO * mMAXVECES * (mPORINVAVIDA / 100) * mDIASIMSS5
            Else
                mCONCEPTOIAT = (mTRABAJADOR.SueldoIntegrado * (mPORINVAVIDA / 100)) * mDIASIMSS5
            End If
            If mCUOTAenfermedad < 0 Then mCUOTAenfermedad = 0
            ' 52A holds only the two capped parts. d_52A_IMSS_CESENTIA_VEJEZ_ later keeps that
            ' value unless 52A is captured.
            mCOLLECTION("52").Total = (mCUOTAenfermedad + mCUOTA3 + invali + mCONCEPTOIS + mCONCEPTOIAT)
            mCOLLECTION("52A").Total = (mCONCEPTOIS + mCONCEPTOIAT)
        Catch ex As Exception
            ' The error is shown and swallowed, so 52 and 52A keep whatever values they had before
            ' the failure.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 52A as d_52_Imss left it unless 52A is captured, in which case Cap1 replaces it.
    ''' Exento and Gravado are zeroed in either case.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECTION("52A").Capturado Then
                mCOLLECTION("52A").Total = mCOLLECTION("52A").Cap1
            End If

            mCOLLECTION("52A").Exento = 0
            mCOLLECTION("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 52D: Cap1 is used only when captured, and Exento and Gravado are reset to
    ''' 0.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECTION("52D").Capturado Then
                mCOLLECTION("52D").Total = mCOLLECTION("52D").Cap1
            End If

            mCOLLECTION("52D").Exento = 0
            mCOLLECTION("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 writes Cap1 into both 53 and 45. Otherwise 53 mirrors the total already
    ''' computed for 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same pattern for 53A: Cap1 is used only when captured, and Exento and Gravado are cleared.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECTION("53A").Capturado Then
                mCOLLECTION("53A").Total = mCOLLECTION("53A").Cap1
            End If

            mCOLLECTION("53A").Exento = 0
            mCOLLECTION("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 53B changes only when captured; otherwise its total, Exento and Gravado are left as they
    ''' are.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECTION("53B").Capturado Then
                mCOLLECTION("53B").Total = mCOLLECTION("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 53C follows the same capture-only rule as 53B.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECTION("53C").Capturado Then
                mCOLLECTION("53C").Total = mCOLLECTION("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53D takes Cap1. Otherwise it is set only for company "002" in a month-end period
    ''' with TipoFactor SPA, SNA or SMB, to 53's total times 0.001, so 1500 gives 1.5. In every
    ''' other case the total is unchanged.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORS As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOS As CLS_PERIODO = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf (mTRABAJADORS.ClaveCompania.Trim = "002" And mPERIODOS.IsMesFin And (mTRABAJADORS.TipoFactor.Trim = "SPA" Or mTRABAJADORS.TipoFactor.Trim = "SNA" Or mTRABAJADORS.TipoFactor.Trim = "SMB")) Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 54 with a non-zero Cap1 sets both 54 and 54A to Cap1, while a captured zero Cap1
    ''' leaves both as they were. When not captured, both copy 42's total, and both are then forced
    ''' to 0 when TipoNomina is 6.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOS As CLS_PERIODO = mPERIODO
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total

                    .Item("54A").Total = .Item("42").Total
                    If mPERIODOS.TipoNomina = 6 Then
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
    ''' 54D changes only when captured.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured 55 takes Cap1. Otherwise the amount comes from CalculaPensionAlimenticia, which
    ''' is given the PERC, 51A, 52 and NOGR totals, the sum of 51, 51B and 51C as one argument, and
    ''' six zero arguments.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORS As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOS As CLS_PERIODO = mPERIODO


            If mCONCEPTO.Item("55").Capturado Then
                mCONCEPTO.Item("55").Total = mCONCEPTO.Item("55").Cap1
            Else
                Dim sumaIMPUESTO As Double = mCONCEPTO.Item("51").Total + mCONCEPTO.Item("51B").Total + mCONCEPTO.Item("51C").Total

                ' The worker's kardex is loaded before the calculation call is made.
                mTRABAJADORS.LoadKardexBasico()


                Dim mPENSIONALIMENTICIA As Double = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORS.ClaveCompania, mTRABAJADORS.Clave, mPERIODOS.TipoNomina, mPERIODOS.Clave, mCONCEPTO("PERC").Total, sumaIMPUESTO, mCONCEPTO("51A").Total, mCONCEPTO("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTO("NOGR").Total)

                mCONCEPTO.Item("55").Total = mPENSIONALIMENTICIA
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 56 takes the first non-zero capture. Otherwise, a Tipo_mov_infonavit of 1 gives
    ''' 0, TipoCredito 1 to 4 each get their own formula, and any other credit type leaves the total
    ''' unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim ValorExt As Double = 0

        Try
            Dim mPERIODOS As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORS As CLS_TRABAJADORc = mTRABAJADOR

            ' tDias is 30 for CategoriaFactor "C" and the real month length otherwise. Only the
            ' TipoCredito 2 formula uses it.
            Dim tDias As Double = IIf(mTRABAJADORS.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODOS.FechaInicial.Year, mPERIODOS.FechaInicial.Month))

            Dim DiaConfianza = 0
            ' Same extra-day test as in d_52_Imss, but without the operacion condition.
            If (Date.DaysInMonth(mPERIODOS.FechaInicial.Year, mPERIODOS.FechaInicial.Month) = 31) And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And (mPERIODO.IsMesFin) And (mTRABAJADORS.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) Then
                DiaConfianza = 1
            End If


            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("56")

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
                Exit Function
            End If

            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    Dim DiasCalculo As Double

                    'Solo si está dentro de la nomina y esta en el rango de fechas obtener las inasistencias
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        ' Starts from DiasCalculoInfonavit and subtracts one day for each matching
                        ' row. Rows come from gdtFALTAS with types F, O, P, R or S and from
                        ' gdtINCAPACIDADES with types I, M or T, for this worker between
                        ' FechaIniciaCredito and the period's FechaFinal. With 30 days, 2 faltas
                        ' and 1 incapacidad the result is 27, and it is floored at 0.
                        DiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                        Dim stOBJ As String
                        Dim tDiasPago As Integer
                        Dim dr() As DataRow
                        stOBJ = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODOS.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        dr = gdtFALTAS.Select(stOBJ)
                        tDiasPago = dr.Length

                        stOBJ = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODOS.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        dr = gdtINCAPACIDADES.Select(stOBJ)

                        tDiasPago = tDiasPago + dr.Length
                        DiasCalculo = DiasCalculo - tDiasPago
                        If DiasCalculo <= 0 Then
                            DiasCalculo = 0
                        End If
                    Else

                        ' Without proportional mode, the days are the sum of the DNOM, DVAC,
                        ' DIASC, DPEND and SEPD totals plus the extra day; absences are not
                        ' subtracted here.
                        DiasCalculo = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                        DiasCalculo = DiasCalculo + DiaConfianza
                    End If

                    ' Types 1 and 4 charge a percentage of the integrated wage over the days. With
                    ' Vperc 20, SI 400 and 15 days: 20 × 6000 / 100 = 1200.
                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                        Dim vSbc As Double
                        Dim Vperc As Double
                        ' For grants up to that date, SI is expressed in base units and matched to
                        ' a gdtDESCUENTOsINFONAVIT range, with the lower bound exclusive and the
                        ' upper bound inclusive. ValorCredito 20, 25 or 30 selects that column's
                        ' value, and any other value is used as the rate itself. If no range
                        ' matches, Vperc stays 0 and the total becomes 0.
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            Dim UnExt As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            vSbc = mTRABAJADOR.SueldoIntegrado / UnExt
                            Dim dr() As DataRow
                            dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSbc & " AND Rango_superior >= " & vSbc)
                            If dr.Length > 0 Then
                                If mTRABAJADOR.ValorCredito = 20 Then
                                    Vperc = dr(0)("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                    Vperc = dr(0)("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                    Vperc = dr(0)("30%")
                                Else
                                    Vperc = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            Vperc = mTRABAJADOR.ValorCredito
                        End If
                        mCONCEPTO.Total = (Vperc * (mTRABAJADOR.SueldoIntegrado * DiasCalculo) / 100)
                        Dim base = mTRABAJADOR.SueldoIntegrado
                        Dim porcCalc = Vperc / 100

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 prorates ValorCredito by day; 3000 / 30 × 15 days gives 1500.
                        mCONCEPTO.Total = mTRABAJADOR.ValorCredito / tDias * DiasCalculo
                        Dim porc = mTRABAJADOR.ValorCredito / 30
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then

                        ' Type 3 multiplies FactorSubcidio, or the base unit when FactorSubcidio
                        ' is not positive, by ValorCredito × 2, divides by Dias_Bim, and
                        ' multiplies by the days. With base 100, ValorCredito 10, Dias_Bim 61 and
                        ' 15 days: 2000 / 61 × 15 ≈ 491.80.
                        If (gPARAMS02.FactorSubcidio > 0) Then
                            Dim factorSubcidio = gPARAMS02.FactorSubcidio

                            mCONCEPTO.Total = (factorSubcidio * mTRABAJADOR.ValorCredito * 2) / mPERIODOS.Dias_Bim * DiasCalculo

                            Dim porc2 = factorSubcidio * mTRABAJADOR.ValorCredito / 30
                        Else
                            Dim UnExt As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCONCEPTO.Total = (UnExt * mTRABAJADOR.ValorCredito * 2) / mPERIODOS.Dias_Bim * DiasCalculo

                            Dim porc2 = UnExt * mTRABAJADOR.ValorCredito / 30
                        End If

                    End If
                End If
            Else
                ' A Tipo_mov_infonavit of 1 zeroes the deduction, whatever the credit type.
                mCONCEPTO.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 56B changes only when captured.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' 56A does not check Capturado. The first non-zero of Cap1, Cap2 and Cap3 becomes the total,
    ''' and when all three are zero the total is left unchanged.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("56A")

            If mCONCEPTO.Cap1 <> 0 Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            ElseIf mCONCEPTO.Cap2 <> 0 Then
                mCONCEPTO.Total = mCONCEPTO.Cap2
            ElseIf mCONCEPTO.Cap3 <> 0 Then
                mCONCEPTO.Total = mCONCEPTO.Cap3
            Else
                Exit Function
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
End Class
