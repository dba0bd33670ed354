' Computes the payroll deduction concepts 52 through 56B for one worker and period by writing the
' Total, and sometimes Exento and Gravado, of entries in the concept collection keyed by concept
' code; none of the functions returns a value. In every function except d_56A, a concept flagged
' Capturado takes its captured amount (Cap1, or the first non-zero of Cap1 to Cap3 for 52 and 56)
' instead of being calculated. Several results depend on call order: d_52 fills 52A, which d_52A
' then keeps; d_53 must run before d_53D; and d_52 must run before d_55, which reads the 52 total.
' Rates and reference values come from gPARAMS02 and from shared tables (dbPORCIMSS and the
' MOD_TABLAS tables). Any exception is caught and shown in a message box, leaving whatever totals
' were already written.
Imports CARGA_DATA_ESPIRIT.MOD_NOMINA_ESPIRIT
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports LORVAVEX.ESPIRIT.MOD_APE
Imports LORVAVEX.ESPIRIT.CONEXION_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONTABILIZACION

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Calculates concept 52 as the sum of five day-weighted components (CPT, PDT, CRPT, IVT, CVT),
    ''' based on the worker's integrated salary and the latest rate row in dbPORCIMSS, and stores
    ''' the IVT+CVT part in 52A. A captured 52 skips the calculation and does not touch 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mCONCEPTo As CLS_CONCEPTO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            Dim mCONANUALES As CLS_COLLECTION_CONCEPTOS

            Dim ValorUMA_25giros As Double
            Dim SMLGDF As Double

            Dim cuotaFija As Double
            Dim exedenteTrab As Double
            Dim exedentePatron As Double
            Dim PensionadosPatron As Double
            Dim PrestacionDinero As Double
            Dim GMP As Double
            Dim CPP As Double
            Dim CPT As Double
            Dim PDT As Double
            Dim CRPT As Double
            Dim IVT As Double
            Dim CVT As Double
            Dim CVST As Integer
            Dim IVST As Integer
            Dim InvalidezPatron As Double
            Dim InvalidezTrabajador As Double
            Dim GuarderiaPrestamosSociales As Double

            Dim mFactor_Integracion As Double = 0


            Dim pr16 As System.Data.DataRow
            Dim oRows() As System.Data.DataRow

            Dim mDiasMes As Integer
            Dim SMLCDF_tmp As Double
            Dim mFALTAS As Integer
            Dim mDIAS_ACUMMES As Integer
            Dim mDIAS_TOTALES As Integer
            Dim mDIAS_PRIMA_DOMINICAL As Integer

            mCONCEPTOSTMP = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR
            mCONANUALES = mANUALES

            ' The reference daily value is UMA_Diario when concept 52 has AplicaUma = "SI",
            ' otherwise SalarioMinimoDf. It is the unit for the three-times threshold in CPT and
            ' for the IVST and CVST salary caps.
            ValorUMA_25giros = IIf(mCONCEPTOSTMP("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SMLGDF = IIf(mCONCEPTOSTMP("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' Only a 31-day month, judged by the period's start date, can add the extra day below.
            mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '*** SE RESTAN DIAS DE ACUMMES
            mFALTAS = Math.Round(mCONANUALES("DAUS").AcumuladoMensual)
            mFALTAS = Math.Round(mFALTAS - (mCONANUALES("DINCAP").AcumuladoMensual + mCONANUALES("DIASM").AcumuladoMensual _
                                      + mCONANUALES("DIAST").AcumuladoMensual))

            If mDIAS_ACUMMES >= 7 Then
                mFALTAS = mFALTAS - 7
            Else
                mFALTAS = 0
            End If

            ' Net absence days of the current period: the DAUS total less the DINCAP, DIASM and
            ' DIAST totals, rounded. This value is subtracted again to get the day counts for IVT
            ' and CVT.
            mDIAS_TOTALES = Math.Round(mCONCEPTOSTMP("DAUS").Total)

            mDIAS_TOTALES = Math.Round(mDIAS_TOTALES - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total _
                                      + mCONCEPTOSTMP("DIAST").Total))

            mFALTAS = mFALTAS + mDIAS_TOTALES

            mFALTAS = IIf(mFALTAS < 0, 0, mFALTAS)

            ' Base day count for every component: the DVIG plus DPEND totals of this period.
            mDIAS_PRIMA_DOMINICAL = Math.Round((mCONCEPTOSTMP("DVIG").Total + mCONCEPTOSTMP("DPEND").Total))

            Dim Aplica_Prima_ded = 0

            ' The extra day applies only when all of these hold: a 31-day month, a period category
            ' starting with Q or M, a period flagged IsMesFin, a worker CategoriaFactor of exactly
            ' "C" (not trimmed here), PagoConfianza on, and operacion = "N". VB's And evaluates
            ' every operand, so none of these checks is skipped.
            If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And (mTRABAJADOR2.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) And operacion = "N" Then

                Aplica_Prima_ded = 1
            Else

            End If

            mCONCEPTo = mCONCEPTOS("52")

            ' The extra day is added to the base before any day count is derived, so it raises
            ' both the vacation and normal counts by one.
            mDIAS_PRIMA_DOMINICAL = mDIAS_PRIMA_DOMINICAL + Aplica_Prima_ded
            ' The three vacation counts are equal: base days minus the DINCAP, DIASM and DIAST
            ' totals. Each one feeds a single component (CPT, PDT or CRPT) as its day multiplier.
            Dim mdVacaciones As Integer = Math.Round(mDIAS_PRIMA_DOMINICAL - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total + mCONCEPTOSTMP("DIAST").Total))
            Dim mdrtVacaciones As Integer = Math.Round(mDIAS_PRIMA_DOMINICAL - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total + mCONCEPTOSTMP("DIAST").Total))
            Dim mdPDTVacaciones As Integer = Math.Round(mDIAS_PRIMA_DOMINICAL - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total + mCONCEPTOSTMP("DIAST").Total))
            ' The normal counts also subtract mDIAS_TOTALES, which cancels the DINCAP/DIASM/DIAST
            ' part, so in effect they are base days minus DAUS. Example: DVIG 15, DPEND 0 and the
            ' extra day give 16; with DINCAP 2 and DAUS 3, the vacation days are 14, mDIAS_TOTALES
            ' is 1, and the normal days are 16 − 1 − 2 = 13.
            Dim mDIASNORMALES As Integer = Math.Round(mDIAS_PRIMA_DOMINICAL - mDIAS_TOTALES - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total + mCONCEPTOSTMP("DIAST").Total))
            Dim mdrtNormales As Integer = Math.Round(mDIAS_PRIMA_DOMINICAL - mDIAS_TOTALES - (mCONCEPTOSTMP("DINCAP").Total + mCONCEPTOSTMP("DIASM").Total + mCONCEPTOSTMP("DIAST").Total))

            ' When absences exceed base days, the counts are clamped to zero so that a day
            ' multiplier can never turn a component negative.
            mdVacaciones = IIf(mdVacaciones < 0, 0, mdVacaciones)
            mdrtVacaciones = IIf(mdrtVacaciones < 0, 0, mdrtVacaciones)
            mdPDTVacaciones = IIf(mdPDTVacaciones < 0, 0, mdPDTVacaciones)
            mDIASNORMALES = IIf(mDIASNORMALES < 0, 0, mDIASNORMALES)
            mdrtNormales = IIf(mdrtNormales < 0, 0, mdrtNormales)


            ' Captured amounts are checked in the order Cap1, Cap2, Cap3, and the first non-zero
            ' one wins. If all three are zero, the total becomes 0.
            If mCONCEPTo.Capturado Then
                If mCONCEPTo.Cap1 <> 0 Then
                    mCONCEPTo.Total = mCONCEPTo.Cap1
                ElseIf mCONCEPTo.Cap2 <> 0 Then
                    mCONCEPTo.Total = mCONCEPTo.Cap2
                ElseIf mCONCEPTo.Cap3 <> 0 Then
                    mCONCEPTo.Total = mCONCEPTo.Cap3
                Else
                    mCONCEPTo.Total = 0
                End If
            Else

                ' A worker whose SueldoDiario is below 1.0452 times SalarioMinimoDf pays no
                ' concept 52; this test always uses the minimum wage, never UMA. For example, a
                ' minimum of 100 gives a threshold of 104.52. Concept 52A is not reset on this
                ' path and keeps any earlier value.
                If mTRABAJADOR2.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOSTMP("52").Total = 0
                Else
                    mFactor_Integracion = (mCONCEPTOSTMP("DVAC").Total * mCONCEPTOSTMP("21").Total + mCONCEPTOSTMP("30").Total) / 365

                    Dim Fact_inte = (mCONCEPTOSTMP("10").Total + mCONCEPTOSTMP("19").Total + mCONCEPTOSTMP("18").Total + mCONCEPTOSTMP("17").Total + mCONCEPTOSTMP("45").Total) / mDIAS_PRIMA_DOMINICAL
                    Dim SDI As Double
                    ' Every component is based on the worker's SueldoIntegrado; the salary-capped
                    ' IVT and CVT read it again directly.
                    SDI = mTRABAJADOR2.SueldoIntegrado

                    ' Takes the most recent rate row dated up to now: rows are sorted by FECHA
                    ' descending and the first is used. The current time is joined into the filter
                    ' as text. If no row matches, every rate stays 0 and all five components come
                    ' out 0.
                    oRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If oRows.Length > 0 Then
                        pr16 = oRows(0)
                        ' A null rate column becomes 0. cpt, pdt, crpt, ivt and cvt are
                        ' percentages (divided by 100 below). cvst and ivst are multiples of the
                        ' reference value used as salary caps, and they are held as Integer, so a
                        ' fractional column value is rounded.
                        cuotaFija = IIf(IsDBNull(pr16("cpt")) = False, pr16("cpt"), 0)
                        exedenteTrab = IIf(IsDBNull(pr16("pdt")) = False, pr16("pdt"), 0)
                        exedentePatron = IIf(IsDBNull(pr16("crpt")) = False, pr16("crpt"), 0)
                        InvalidezPatron = IIf(IsDBNull(pr16("ivt")) = False, pr16("ivt"), 0)
                        InvalidezTrabajador = IIf(IsDBNull(pr16("cvt")) = False, pr16("cvt"), 0)
                        CVST = IIf(IsDBNull(pr16("cvst")) = False, pr16("cvst"), 0)
                        IVST = IIf(IsDBNull(pr16("ivst")) = False, pr16("ivst"), 0)
                    End If


                    ' CPT applies cuotaFija only to the part of SDI above three times the
                    ' reference value. Example: SDI 400, reference 100, rate 0.40 and 14 days give
                    ' (400 − 300) × 0.004 × 14 = 5.6. Below the threshold the result is negative
                    ' and is clamped to 0.
                    CPT = ((SDI - (ValorUMA_25giros * 3)) * (cuotaFija / 100)) * (mdVacaciones)
                    If CPT < 0 Then
                        CPT = 0
                    End If
                    ' PDT and CRPT apply their rate to the full SDI with no cap. For example, SDI
                    ' 400, a rate of 0.25 and 14 days give 14.
                    PDT = ((SDI * (exedenteTrab / 100)) * mdrtVacaciones)
                    CRPT = ((SDI) * (exedentePatron / 100)) * mdPDTVacaciones

                    ' IVT's salary base is capped at IVST times the reference value. For example,
                    ' IVST 25 and reference 100 give a cap of 2500, so an SDI of 3000 is charged
                    ' as 2500. IVT uses normal days, not vacation days.
                    If mTRABAJADOR2.SueldoIntegrado >= (IVST * (ValorUMA_25giros)) Then
                        IVT = ((ValorUMA_25giros * IVST) * (InvalidezPatron / 100)) * mDIASNORMALES
                    Else
                        IVT = ((mTRABAJADOR2.SueldoIntegrado) * (InvalidezPatron / 100)) * mDIASNORMALES
                    End If

                    ' CVT follows the same capping rule with CVST and the cvt rate, multiplied by
                    ' mdrtNormales.
                    If mTRABAJADOR2.SueldoIntegrado >= (CVST * (ValorUMA_25giros)) Then
                        CVT = ((ValorUMA_25giros * CVST) * (InvalidezTrabajador / 100)) * mdrtNormales
                    Else
                        CVT = ((mTRABAJADOR2.SueldoIntegrado) * (InvalidezTrabajador / 100)) * mdrtNormales
                    End If

                    If CPT < 0 Then
                        CPT = 0
                    End If

                    ' Concept 52 receives all five components. Concept 52A receives only IVT+CVT,
                    ' which d_52A keeps unless 52A is captured.
                    mCONCEPTOSTMP("52").Total = CPT + PDT + CRPT + IVT + CVT
                    mCONCEPTOSTMP("52A").Total = IVT + CVT

                End If
            End If

        Catch ex As Exception
            ' On any error, such as a concept code missing from a collection, the message is shown
            ' and the function ends; totals written before the failure remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52A takes Cap1 only; Cap2 and Cap3 are ignored. Otherwise it keeps the total that
    ''' d_52 left, so d_52 must run first. Exento and Gravado are always zeroed, even when captured.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("52A").Capturado Then
                mCONCEPTOSTMP("52A").Total = mCONCEPTOSTMP("52A").Cap1
            End If

            mCONCEPTOSTMP("52A").Exento = 0
            mCONCEPTOSTMP("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 52D: Cap1 when captured, otherwise the total is left untouched; Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("52D").Capturado Then
                mCONCEPTOSTMP("52D").Total = mCONCEPTOSTMP("52D").Cap1
            End If

            mCONCEPTOSTMP("52D").Exento = 0
            mCONCEPTOSTMP("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 in step. A captured Cap1 overwrites both; otherwise 53 copies the
    ''' current total of 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS

            If mCONCEPTOSTMP("53").Capturado Then
                mCONCEPTOSTMP("53").Total = mCONCEPTOSTMP("53").Cap1
                mCONCEPTOSTMP("45").Total = mCONCEPTOSTMP("53").Cap1
            Else
                mCONCEPTOSTMP("53").Total = mCONCEPTOSTMP("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 52A: Cap1 when captured, and Exento and Gravado always zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("53A").Capturado Then
                mCONCEPTOSTMP("53A").Total = mCONCEPTOSTMP("53A").Cap1
            End If

            mCONCEPTOSTMP("53A").Exento = 0
            mCONCEPTOSTMP("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B is set, to Cap1. Unlike 53A, Exento and Gravado are not touched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("53B").Capturado Then
                mCONCEPTOSTMP("53B").Total = mCONCEPTOSTMP("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53C is set, to Cap1; any other total is left as it is.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("53C").Capturado Then
                mCONCEPTOSTMP("53C").Total = mCONCEPTOSTMP("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS

            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim mPERIODO2 As CLS_PERIODO

            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO


            If mCONCEPTOSTMP("53D").Capturado Then
                mCONCEPTOSTMP("53D").Total = mCONCEPTOSTMP("53D").Cap1
            ElseIf mTRABAJADOR2.ClaveCompania.Trim = "002" And mPERIODO2.IsMesFin And (mTRABAJADOR2.TipoFactor.Trim = "SPA" Or mTRABAJADOR2.TipoFactor.Trim = "SNA" Or mTRABAJADOR2.TipoFactor.Trim = "SMB") Then
                mCONCEPTOSTMP("53D").Total = mCONCEPTOSTMP("53").Total * 0.001
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            Dim mPerido2 As CLS_PERIODO
            mPerido2 = mPERIODO

            ' A captured 54 with Cap1 = 0 leaves both 54 and 54A unchanged; Cap2 and Cap3 are not
            ' considered.
            If mCONCEPTOSTMP("54").Capturado Then
                If mCONCEPTOSTMP("54").Cap1 <> 0 Then
                    mCONCEPTOSTMP("54").Total = mCONCEPTOSTMP("54").Cap1
                    mCONCEPTOSTMP("54A").Total = mCONCEPTOSTMP("54").Cap1
                End If
            Else
                ' A non-captured 54 mirrors concept 42 into both 54 and 54A; payroll type 6 then
                ' zeroes both.
                mCONCEPTOSTMP("54").Total = mCONCEPTOSTMP("42").Total
                mCONCEPTOSTMP("54A").Total = mCONCEPTOSTMP("42").Total

                If mPerido2.TipoNomina = 6 Then
                    mCONCEPTOSTMP("54").Total = 0
                    mCONCEPTOSTMP("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54D is set, to Cap1.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("54D").Capturado Then
                mCONCEPTOSTMP("54D").Total = mCONCEPTOSTMP("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc

            mPERIODO2 = mPERIODO
            mTRABAJADOR2 = mTRABAJADOR

            If mCONCEPTOSTMP("55").Capturado Then
                mCONCEPTOSTMP("55").Total = mCONCEPTOSTMP("55").Cap1

            Else
                Dim totalers As Double
                Dim tst As Double

                ' totalers sums the 51, 51B and 51C totals. It is passed with the PERC, 51A, 52
                ' and NOGR totals and six zero arguments. Because the current 52 total is read
                ' here, d_52 must already have run.
                totalers = mCONCEPTOSTMP("51").Total + mCONCEPTOSTMP("51B").Total + mCONCEPTOSTMP("51C").Total
                ' LoadKardexBasico is called on the worker before every non-captured calculation.
                mTRABAJADOR2.LoadKardexBasico()

                mCONCEPTOSTMP("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR2.ClaveCompania, mTRABAJADOR2.Clave, mPERIODO2.TipoNomina, mPERIODO2.Clave, mCONCEPTOSTMP("PERC").Total, totalers, mCONCEPTOSTMP("51A").Total, mCONCEPTOSTMP("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOSTMP("NOGR").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates concept 56 from the worker's credit type (1 to 4), a day count and the integrated
    ''' salary or reference value.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPERIODO2 As CLS_PERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc
            Dim factor As Double

            Dim mDias_IMSS As Double
            Dim mDIAS_MES As Double
            Dim ValorUMA_25giros As Double
            Dim diasincapacidad As Integer
            Dim sbQuery As String
            Dim dataRow() As System.Data.DataRow
            Dim oRows() As System.Data.DataRow
            Dim valorDescuentoInfonavit As Double = 0


            mPERIODO2 = mPERIODO
            mTRABAJADOR2 = mTRABAJADOR


            ' Month length for prorating fixed-amount credits (type 2): 30 for CategoriaFactor "C"
            ' (trimmed), otherwise the days in the start month. Example: 3000 monthly over 30 days
            ' with 15 days worked gives 1500.
            mDIAS_MES = IIf(mTRABAJADOR2.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO2.FechaInicial.Year, mPERIODO2.FechaInicial.Month))

            '******************************************************************************************************************************
            '******************************************************************************************************************************
            'APLICA LA TABLA DE DESCUENTO MAYO 2024 
            'Variables para la tabla 
            Dim valorUmaMensual As Double
            Dim valorNetoDescontarPesos As Double
            Dim valorSdi As Double
            '******************************************************************************************************************************
            '******************************************************************************************************************************
            Dim Aplica_Prima_ded = 0

            ' Same extra-day rule as in d_52, but without the operacion check. The day is added
            ' only to the non-proportional day count.
            If Date.DaysInMonth(mPERIODO2.FechaInicial.Year, mPERIODO2.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And (mTRABAJADOR2.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) Then
                Aplica_Prima_ded = 1
            Else

            End If

            mCONCEPTO = mCONCEPTOS("56")

            ' Same Cap1, Cap2, Cap3 precedence as concept 52, with zero when all three are zero.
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
                ' Credit types outside 1 to 4 leave Total unchanged; Tipo_mov_infonavit = 1 forces
                ' zero below.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        '******************************************************************************************************************************
                        '******************************************************************************************************************************
                        'APLICA LA TABLA DE DESCUENTO MAYO 2024 
                        '******************************************************************************************************************************
                        '******************************************************************************************************************************

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from DiasCalculoInfonavit and lose one
                            ' day for each matching absence or incapacity row, from the credit
                            ' start date to the period's end date inclusive.
                            mDias_IMSS = mTRABAJADOR.DiasCalculoInfonavit

                            ' Absence rows count for the worker key when tipo is F, O, P, R or S;
                            ' the date bounds are written as dd/MM/yyyy text.
                            sbQuery = "(cve146='" & mTRABAJADOR2.Clave.Trim & "')"
                            sbQuery += " and (fha194>='" & Format(mTRABAJADOR2.FechaIniciaCredito, "dd/MM/yyyy")
                            sbQuery += "' and fha194<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dataRow = MOD_TABLAS.gdtFALTAS.Select(sbQuery)
                            diasincapacidad = dataRow.Length

                            sbQuery = "(CLAVE_TRABAJADOR='" & mTRABAJADOR2.Clave.Trim & "')"
                            sbQuery += " and (FECHA>='" & Format(mTRABAJADOR2.FechaIniciaCredito, "dd/MM/yyyy")
                            sbQuery += "' and FECHA<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            ' Incapacity rows count when tipo is I, M or T. Each row counts as one
                            ' day, whatever its length.
                            dataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(sbQuery)
                            diasincapacidad = diasincapacidad + dataRow.Length

                            ' Floored at zero, so heavy absences give a zero charge rather than a
                            ' negative one.
                            mDias_IMSS = mDias_IMSS - diasincapacidad
                            If mDias_IMSS <= 0 Then
                                mDias_IMSS = 0
                            End If
                        Else
                            ' Non-proportional credits use the payroll's DNOM, DVAC, DIASC, DPEND
                            ' and SEPD totals plus the extra day.
                            mDias_IMSS = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            mDias_IMSS = mDias_IMSS + Aplica_Prima_ded
                        End If


                        ' Types 1 and 4 charge a percentage of SDI times days: Total = pct × SDI ×
                        ' days / 100. For example, 20, 500 and 15 give 1500.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before this date use the discount table. CDate
                            ' parses the literal with the current culture.
                            If mTRABAJADOR2.FechaOtorgamiento <= CDate("30/1/1998") Then
                                valorUmaMensual = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Salary expressed in multiples of the reference value; for
                                ' example, SDI 500 with reference 100 gives 5.
                                valorSdi = mTRABAJADOR2.SueldoIntegrado / valorUmaMensual
                                ' Range bounds are exclusive below and inclusive above. When no
                                ' row matches, the percentage stays 0 and the total becomes 0.
                                oRows = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & valorSdi & " AND Rango_superior >= " & valorSdi)

                                If oRows.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching table
                                    ' column; any other value is used directly as the percentage.
                                    If mTRABAJADOR2.ValorCredito = 20 Then
                                        valorDescuentoInfonavit = oRows(0)("20%")
                                    ElseIf mTRABAJADOR2.ValorCredito = 25 Then
                                        valorDescuentoInfonavit = oRows(0)("25%")
                                    ElseIf mTRABAJADOR2.ValorCredito = 30 Then
                                        valorDescuentoInfonavit = oRows(0)("30%")
                                    Else
                                        valorDescuentoInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Credits granted later use ValorCredito directly as the
                                ' percentage.
                                valorDescuentoInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            'proporcional infonavit / porcetaje credito / 100
                            mCONCEPTO.Total = (valorDescuentoInfonavit * (mTRABAJADOR.SueldoIntegrado * mDias_IMSS)) / 100
                            valorNetoDescontarPesos = (mTRABAJADOR.SueldoIntegrado)
                            valorNetoDescontarPesos = (valorDescuentoInfonavit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'proporcional monto fijo en pesos
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / mDIAS_MES) * mDias_IMSS
                            valorNetoDescontarPesos = (mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim Factor_Subsidio As Double
                            'proporcional VSM x numero de veces
                            If gPARAMS02.FactorSubcidio > 0 Then
                                ' Type 3 multiplies a per-unit value by ValorCredito, doubles it,
                                ' spreads it over Dias_Bim and charges it per day. A positive
                                ' FactorSubcidio is used as the unit instead of the reference
                                ' value.
                                Factor_Subsidio = gPARAMS02.FactorSubcidio
                                mCONCEPTO.Total = (Factor_Subsidio * (mTRABAJADOR.ValorCredito)) * 2 / mPERIODO2.Dias_Bim * mDias_IMSS
                                valorNetoDescontarPesos = (Factor_Subsidio * (mTRABAJADOR.ValorCredito) / 30)

                            Else
                                ' Example: reference 100 and ValorCredito 15 give 3000 over a
                                ' Dias_Bim of 61, about 49.18 a day, or about 737.70 for 15 days.
                                ValorUMA_25giros = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mCONCEPTO.Total = (ValorUMA_25giros * (mTRABAJADOR.ValorCredito)) * 2 / mPERIODO2.Dias_Bim * mDias_IMSS
                                valorNetoDescontarPesos = (ValorUMA_25giros * (mTRABAJADOR.ValorCredito) / 30)

                            End If
                        End If

                    Else
                    End If
                Else
                    ' When Tipo_mov_infonavit is 1, a non-captured 56 is always zero.
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            ' Errors are shown and end the calculation; any total already assigned remains.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 56B is set, to Cap1.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS
            If mCONCEPTOSTMP("56B").Capturado Then
                mCONCEPTOSTMP("56B").Total = mCONCEPTOSTMP("56B").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56A ignores Capturado: the first non-zero of Cap1, Cap2 and Cap3 wins. When all three are
    ''' zero, Total is left untouched rather than zeroed as in 52 and 56.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSTMP = mCONCEPTOS

            If mCONCEPTOSTMP("56A").Cap1 <> 0 Then
                mCONCEPTOSTMP("56A").Total = mCONCEPTOSTMP("56A").Cap1
            ElseIf mCONCEPTOSTMP("56A").Cap2 <> 0 Then
                mCONCEPTOSTMP("56A").Total = mCONCEPTOSTMP("56A").Cap2
            ElseIf mCONCEPTOSTMP("56A").Cap3 <> 0 Then
                mCONCEPTOSTMP("56A").Total = mCONCEPTOSTMP("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
