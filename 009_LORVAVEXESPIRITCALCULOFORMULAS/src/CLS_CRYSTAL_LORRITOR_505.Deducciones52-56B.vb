' Computes payroll deduction concepts 52 through 56A for one worker and period by writing Total,
' and for some concepts Exento and Gravado, on entries of the concepts collection keyed by concept
' code. Most methods follow one shape: a concept flagged Capturado takes a captured amount,
' otherwise its amount is derived from other concepts' totals, worker fields, gPARAMS02 parameters
' and global DataTables. Several methods read totals that others write, so call order matters:
' d_52_Imss fills 52 and 52A, d_53_VALES_DESPENSA_ fills 53 which d_53D_VALES_DESPENSA_ reads, and
' d_55_PENSION_ALIMENTICIA_ reads 52. No method sets a return value, and every exception is shown
' in a message box and swallowed, keeping any totals already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS
Imports LORVAVEX.MINETRA.LOGIC
Partial Public Class CLS_CRYSTAL_LORRITOR_505 : Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 52 with the sum of five contribution parts and 52A with two of them, taking
    ''' day counts from the concepts, rates from the newest dbPORCIMSS row and the daily base from
    ''' the worker's SueldoIntegrado. operacion matters only for the extra day below, which needs
    ''' the value "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)

        Try

            Dim mContGpo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORDet As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESdet As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Both values pick UMA_Diario when concept 52 has AplicaUma "SI", else
            ' SalarioMinimoDf; umaDiario is the unit for the 3-UMA excess and the IV and CV caps.
            Dim umaDiario As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim salarioMinimo As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Calendar days of the period's starting month; only the 31-day test for the extra day
            ' uses it.
            Dim DiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

            Dim DiasPagadosOT As Integer = mANUALESdet.Item("DAUS").AcumuladoMensual
            DiasPagadosOT = DiasPagadosOT - (mANUALESdet.Item("DINCAP").AcumuladoMensual + mANUALESdet.Item("DIASM").AcumuladoMensual + mANUALESdet.Item("DIAST").AcumuladoMensual)

            Dim DiferenciaFinMes As Integer
            If DiferenciaFinMes >= 7 Then DiasPagadosOT = DiasPagadosOT - 7 Else DiasPagadosOT = 0

            ' Days paid in this run are DAUS less DINCAP, DIASM and DIAST; this count is
            ' subtracted again below to get the IV and CV day counts.
            Dim DiasPagadosCalc As Integer = mContGpo.Item("DAUS").Total
            DiasPagadosCalc = DiasPagadosCalc - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)

            Dim DiasPAGO As Integer = DiasPagadosOT + DiasPagadosCalc
            DiasPAGO = IIf(DiasPAGO < 0, 0, DiasPAGO)

            ' Base contribution days are DVIG plus DPEND.
            Dim dIMSS As Integer = mContGpo.Item("DVIG").Total + mContGpo.Item("DPEND").Total

            Dim pagoconfianza As Integer
            pagoconfianza = 0
            ' One extra day is counted only when all of these hold: a 31-day month, a category
            ' beginning with Q or M, a period that closes the month, worker CategoriaFactor "C",
            ' gPARAMS02.PagoConfianza on and operacion "N". For example, 15 DVIG days become 16.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
          mPERIODO.IsMesFin And mTRABAJADORDet.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                pagoconfianza = 1
            End If

            Dim mCONCEPTO52 As CLS_CONCEPTO = mCONCEPTOS.Item("52")

            dIMSS = dIMSS + pagoconfianza

            ' The Enf, Gmp and RT counts are equal: dIMSS less the DINCAP, DIASM and DIAST days.
            ' For example, 16 days with 2 of incapacity give 14.
            Dim diasImssEnf As Integer = dIMSS - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)
            Dim diasImssGmp As Integer = dIMSS - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)
            Dim diasImssRT As Integer = dIMSS - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)

            ' The IV and CV counts also subtract DiasPagadosCalc, so they shrink whenever paid
            ' days are positive; for example 16 − 14 − 2 = 0. All five counts are then floored at
            ' zero, so a part never turns negative through its days.
            Dim diasImssEnfIv As Integer = dIMSS - DiasPagadosCalc - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)
            Dim diasImssGmpIv As Integer = dIMSS - DiasPagadosCalc - (mContGpo.Item("DINCAP").Total + mContGpo.Item("DIASM").Total + mContGpo.Item("DIAST").Total)

            ' *********************************************************************************
            diasImssEnf = IIf(diasImssEnf < 0, 0, diasImssEnf)
            diasImssGmp = IIf(diasImssGmp < 0, 0, diasImssGmp)
            diasImssRT = IIf(diasImssRT < 0, 0, diasImssRT)
            diasImssEnfIv = IIf(diasImssEnfIv < 0, 0, diasImssEnfIv)
            diasImssGmpIv = IIf(diasImssGmpIv < 0, 0, diasImssGmpIv)

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or zero; only a Cap1
            ' amount is also added to the DNOM total. For example, Cap1 0 and Cap2 350 give 350
            ' with DNOM unchanged.
            If mCONCEPTO52.Capturado = True Then
                If mCONCEPTO52.Cap1 <> 0 Then
                    mCONCEPTO52.Total = mCONCEPTO52.Cap1
                    mContGpo.Item("DNOM").Total += mCONCEPTO52.Cap1
                ElseIf mCONCEPTO52.Cap2 <> 0 Then
                    mCONCEPTO52.Total = mCONCEPTO52.Cap2

                ElseIf mCONCEPTO52.Cap3 <> 0 Then
                    mCONCEPTO52.Total = mCONCEPTO52.Cap3
                Else
                    mCONCEPTO52.Total = 0
                End If
            Else
                ' Workers whose SueldoDiario is below 1.0452 times SalarioMinimoDf get 52 set to
                ' zero, and Exit Try leaves at once, so 52A keeps whatever total it already had.
                ' For example, a minimum of 200 makes the threshold 209.04.
                If mTRABAJADORDet.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mContGpo.Item("52").Total = 0
                    Exit Try
                End If

                Dim cuotaINTEGRADA = (((mContGpo.Item("DVAC").Total * mContGpo.Item("21").Total) + (mContGpo.Item("30").Total)) / 365) +
                                    (mContGpo.Item("10").Total + mContGpo.Item("19").Total + mContGpo.Item("18").Total + mContGpo.Item("17").Total + mContGpo.Item("45").Total) / dIMSS

                ' All five parts use SueldoIntegrado as the daily base.
                Dim sueldoIntegrado As Double = mTRABAJADORDet.SueldoIntegrado

                Dim dr As Data.DataRow()
                ' Rows dated up to now, newest first; only the first row is read, so the latest
                ' effective rates apply. With no row every rate and multiple stays zero, and
                ' concept 52 and 52A come out zero.
                dr = dbPORCIMSS.Select("FECHA<='" & DateAndTime.Now & "'", "FECHA DESC")

                Dim porcIMSSObrero As Double
                Dim porcIMSSPatron As Double
                Dim porcIMSSTopeObrero As Double
                Dim porcIMSSTopePatron As Double

                Dim basercv As Double
                Dim cv As Integer
                Dim ivss As Integer


                If dr.Length > 0 Then
                    Dim drOBJ As Data.DataRow = dr(0)

                    porcIMSSObrero = IIf(Not IsDBNull(drOBJ.Item("cpt")), drOBJ.Item("cpt"), 0)
                    porcIMSSPatron = IIf(Not IsDBNull(drOBJ.Item("pdt")), drOBJ.Item("pdt"), 0)
                    porcIMSSTopeObrero = IIf(Not IsDBNull(drOBJ.Item("crpt")), drOBJ.Item("crpt"), 0)
                    porcIMSSTopePatron = IIf(Not IsDBNull(drOBJ.Item("ivt")), drOBJ.Item("ivt"), 0)

                    basercv = IIf(Not IsDBNull(drOBJ.Item("cvt")), drOBJ.Item("cvt"), 0)
                    ' cv and ivss are Integer, so fractional column values are rounded to whole
                    ' multiples of umaDiario.
                    cv = IIf(Not IsDBNull(drOBJ.Item("cvst")), drOBJ.Item("cvst"), 0)
                    ivss = IIf(Not IsDBNull(drOBJ.Item("ivst")), drOBJ.Item("ivst"), 0)

                End If

                ' Part one charges only the salary above three umaDiario. For example,
                ' SueldoIntegrado 500, umaDiario 100, rate 0.4 and 14 days give 200 × 0.004 × 14 =
                ' 11.2; a salary at or under three units gives 0.
                Dim exced3UMA = (sueldoIntegrado - (umaDiario * 3)) * (porcIMSSObrero / 100) * diasImssEnf
                If exced3UMA < 0 Then exced3UMA = 0

                ' Parts two and three apply their rates to the whole SueldoIntegrado for the Gmp
                ' and RT day counts.
                Dim prestEspecie = (sueldoIntegrado * (porcIMSSPatron / 100)) * diasImssGmp

                Dim rt = sueldoIntegrado * (porcIMSSTopeObrero / 100) * diasImssRT

                Dim invVida As Double
                Dim cesantiaVejez As Double

                ' The IV base is capped at ivss times umaDiario. For example, ivss 25 and
                ' umaDiario 100 cap the base at 2500, so a salary of 3000 is charged on 2500.
                If mTRABAJADOR.SueldoIntegrado >= (ivss * umaDiario) Then
                    invVida = (umaDiario * ivss) * (porcIMSSTopePatron / 100) * diasImssEnfIv
                Else
                    invVida = mTRABAJADOR.SueldoIntegrado * (porcIMSSTopePatron / 100) * diasImssEnfIv
                End If


                ' CV uses the same cap rule, with cv as the multiple and basercv as the rate.
                If mTRABAJADOR.SueldoIntegrado >= (cv * umaDiario) Then
                    cesantiaVejez = (umaDiario * cv) * (basercv / 100) * diasImssGmpIv
                Else
                    cesantiaVejez = mTRABAJADOR.SueldoIntegrado * (basercv / 100) * diasImssGmpIv
                End If

                If exced3UMA < 0 Then exced3UMA = 0

                ' 52 holds all five parts, while 52A holds only the IV and CV parts;
                ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces 52A only when it is captured.
                mContGpo.Item("52").Total = exced3UMA + prestEspecie + rt + invVida + cesantiaVejez
                mContGpo.Item("52A").Total = invVida + cesantiaVejez
            End If

        Catch Exc As Exception

            ' Errors are only reported; concepts written before the failure keep their new totals.
            MessageBox.Show("d_52_IMSS_ : " & Exc.Message)

        End Try

    End Function


    ''' <summary>
    ''' Keeps the 52A total left by d_52_Imss unless 52A is captured, in which case Cap1 replaces
    ''' it; Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("52A").Capturado = True Then

                mCONGP.Item("52A").Total = mCONGP.Item("52A").Cap1

            End If

            mCONGP.Item("52A").Exento = 0
            mCONGP.Item("52A").Gravado = 0

        Catch Exc As Exception

            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & Exc.Message)

        End Try

    End Function


    ''' <summary>
    ''' 52D takes Cap1 when captured and is otherwise left as is; Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("52D").Capturado = True Then

                mCONGP.Item("52D").Total = mCONGP.Item("52D").Cap1

            End If

            mCONGP.Item("52D").Exento = 0
            mCONGP.Item("52D").Gravado = 0

        Catch Exc As Exception

            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & Exc.Message)

        End Try

    End Function


    ''' <summary>
    ''' Keeps 53 and 45 in step: a captured 53 writes Cap1 into both, otherwise 53 copies the
    ''' current 45 total, so 45 must already hold this period's value.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("53").Capturado = True Then

                mCONGP.Item("53").Total = mCONGP.Item("53").Cap1
                mCONGP.Item("45").Total = mCONGP.Item("53").Cap1
            Else

                mCONGP.Item("53").Total = mCONGP.Item("45").Total

            End If

        Catch Exc As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured 53A takes Cap1; Exento and Gravado are zeroed whether it is captured or not.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("53A").Capturado = True Then

                mCONGP.Item("53A").Total = mCONGP.Item("53A").Cap1

            End If

            mCONGP.Item("53A").Exento = 0
            mCONGP.Item("53A").Gravado = 0

        Catch Exc As Exception

            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' 53B changes only when captured, and then to Cap1; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("53B").Capturado = True Then

                mCONGP.Item("53B").Total = mCONGP.Item("53B").Cap1

            End If

        Catch Exc As Exception

            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' 53C follows the same capture-only rule, taking Cap1.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("53C").Capturado = True Then

                mCONGP.Item("53C").Total = mCONGP.Item("53C").Cap1

            End If

        Catch Exc As Exception

            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured 53D takes Cap1. Otherwise, for company "002" at month end with TipoFactor SPA,
    ''' SNA or SMB, it is one thousandth of the 53 total, so d_53_VALES_DESPENSA_ must run first;
    ''' for example 53 at 1000 gives 1. Any other case leaves 53D unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCONGP.Item("53D").Capturado = True Then

                mCONGP.Item("53D").Total = mCONGP.Item("53D").Cap1

            ElseIf mTRAB.ClaveCompania.Trim = "002" And mPER.IsMesFin And (mTRAB.TipoFactor.Trim = "SPA" Or mTRAB.TipoFactor.Trim = "SNA" Or mTRAB.TipoFactor.Trim = "SMB") Then
                mCONGP.Item("53D").Total = mCONGP.Item("53").Total * 0.001
            End If

        Catch Exc As Exception

            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & Exc.Message)

        End Try

    End Function


    ''' <summary>
    ''' Writes the same amount to 54 and 54A. A captured 54 with Cap1 zero changes neither; when not
    ''' captured, both copy the 42 total and are then zeroed if TipoNomina is 6.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCONGP.Item("54").Capturado = True Then

                If mCONGP.Item("54").Cap1 <> 0 Then
                    mCONGP.Item("54").Total = mCONGP.Item("54").Cap1
                    mCONGP.Item("54A").Total = mCONGP.Item("54").Cap1
                End If


            Else
                mCONGP.Item("54").Total = mCONGP.Item("42").Total
                mCONGP.Item("54A").Total = mCONGP.Item("42").Total

                If mPER.TipoNomina = 6 Then
                    mCONGP.Item("54").Total = 0
                    mCONGP.Item("54A").Total = 0
                End If
            End If

        Catch Exc As Exception

            MessageBox.Show("d_54_FONDO_AHORRO_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' 54D changes only when captured, and then to Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("54D").Capturado = True Then

                mCONGP.Item("54D").Total = mCONGP.Item("54D").Cap1

            End If

        Catch Exc As Exception

            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the worker's kardex is loaded and
    ''' CalculaPensionAlimenticia receives the PERC, 51A, 52 and NOGR totals plus a base of 51 + 51B
    ''' + 51C, with six zero arguments. Because it reads 52, the IMSS deduction must already be
    ''' computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mJS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mJS.Item("55").Capturado = True Then

                mJS.Item("55").Total = mJS.Item("55").Cap1

            Else

                Dim pbse0 = mJS.Item("51").Total + mJS.Item("51B").Total + mJS.Item("51C").Total

                mTRAB.LoadKardexBasico()
                mJS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania, mTRAB.Clave, mPER.TipoNomina, mPER.Clave, mJS.Item("PERC").Total, pbse0, mJS.Item("51A").Total, mJS.Item("52").Total, 0, 0, 0, 0, 0, 0, mJS.Item("NOGR").Total)
            End If

        Catch Exc As Exception

            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets 56 from the worker's credit type: types 1 and 4 as a percentage of SueldoIntegrado,
    ''' type 2 as a monthly amount prorated by days, and type 3 as a bimonthly amount in units of a
    ''' factor. Any other type leaves the total as it was, and a Tipo_mov_infonavit of 1 forces
    ''' zero.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCON As CLS_CONCEPTO
            Dim porcentajeCredito As Double = 0

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim diasTrab As Double

            ' Month length for type 2 is 30 for CategoriaFactor "C" and otherwise the calendar
            ' days of the start month.
            Dim DiasMes As Double = IIf(mTRAB.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month))

            Dim pagoconfianza As Integer
            pagoconfianza = 0
            ' Same extra-day rule as d_52_Imss without the operacion test; it is added only to the
            ' non-proportional day count.
            If DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
          mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                pagoconfianza = 1
            End If

            mCON = mCONCEPTOS.Item("56")

            Dim factorSub

            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or zero.
            If mCON.Capturado = True Then

                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If

            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' ************************************************************************************************************************************
                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional credits start from DiasCalculoInfonavit and subtract
                            ' one day for each absence row of type F, O, P, R or S and each
                            ' incapacity row of type I, M or T dated from the credit start to the
                            ' period end, flooring at zero. For example, 15 days with 2 absences
                            ' and 1 incapacity give 12.
                            diasTrab = mTRABAJADOR.DiasCalculoInfonavit

                            Dim fi As String = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim drFAL() As Data.DataRow = gdtFALTAS.Select(fi)
                            Dim faltas As Integer
                            faltas = drFAL.Length

                            fi = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Dim drINC() As Data.DataRow = gdtINCAPACIDADES.Select(fi)
                            faltas = faltas + drINC.Length

                            diasTrab = diasTrab - faltas
                            If diasTrab <= 0 Then diasTrab = 0
                        Else

                            ' Non-proportional days sum the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' totals.
                            diasTrab = mCONCEPTOS.Item("DNOM").Total +
                                       mCONCEPTOS.Item("DVAC").Total +
                                       mCONCEPTOS.Item("DIASC").Total +
                                       mCONCEPTOS.Item("DPEND").Total +
                                       mCONCEPTOS.Item("SEPD").Total

                            diasTrab += pagoconfianza
                        End If


                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For credits granted up to 30/1/1998, the percentage comes from the
                            ' discount table row whose range holds the salary in UMAs, in the
                            ' column matching a ValorCredito of 20, 25 or 30. Any other
                            ' ValorCredito is itself the percentage, and no matching row leaves it
                            ' at 0, so the total is 0. Later credits use ValorCredito directly.
                            If mTRAB.FechaOtorgamiento <= "30/1/1998" Then
                                Dim umaDiario As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                Dim UMAs As Double = mTRAB.SueldoIntegrado / umaDiario
                                ' Each range is open below and closed above, so 4.5 UMAs falls in
                                ' a 4 < x ≤ 5 row, and a value equal to a Rango_superior stays in
                                ' that row.
                                Dim drDESCto() As Data.DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & UMAs & " AND Rango_superior >= " & UMAs)

                                If drDESCto.Length > 0 Then
                                    If mTRAB.ValorCredito = 20.0 Then
                                        porcentajeCredito = drDESCto(0).Item("20%")
                                    ElseIf mTRAB.ValorCredito = 25.0 Then
                                        porcentajeCredito = drDESCto(0).Item("25%")
                                    ElseIf mTRAB.ValorCredito = 30.0 Then
                                        porcentajeCredito = drDESCto(0).Item("30%")
                                    Else
                                        porcentajeCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentajeCredito = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, 20 percent of SueldoIntegrado 300 over 15 days gives 20
                            ' × 4500 / 100 = 900.
                            mCON.Total = porcentajeCredito * (mTRABAJADOR.SueldoIntegrado * diasTrab) / 100
                            Dim descuentoPeriodoPct = mTRABAJADOR.SueldoIntegrado
                            Dim porcentajeInfonavit = porcentajeCredito / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' For example, a ValorCredito of 3000 in a 30-day month over 15 days
                            ' gives 1500.
                            mCON.Total = (mTRABAJADOR.ValorCredito / DiasMes) * diasTrab
                            Dim descuentoPeriodoFija As Double = CDbl(mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' A positive FactorSubcidio replaces the UMA or minimum wage as the
                            ' unit; the charge is two units per ValorCredito spread over Dias_Bim
                            ' days. For example, factor 100, ValorCredito 25, Dias_Bim 61 and 15
                            ' days give 5000 / 61 × 15 ≈ 1229.51.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                factorSub = gPARAMS02.FactorSubcidio
                                mCON.Total = ((factorSub * mTRABAJADOR.ValorCredito * 2) / mPER.Dias_Bim) * diasTrab
                                Dim descuentoPeriodoFija As Double = CDbl(factorSub * mTRABAJADOR.ValorCredito) / 30
                            Else
                                Dim salarioMinimoVig As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mCON.Total = ((salarioMinimoVig * mTRABAJADOR.ValorCredito * 2) / mPER.Dias_Bim) * diasTrab
                                Dim descPeriodoSub = (salarioMinimoVig * mTRABAJADOR.ValorCredito) / 30
                            End If

                        End If
                    End If

                Else
                    mCON.Total = 0
                End If
            End If


        Catch Exc As Exception

            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & Exc.Message)

        End Try

    End Function


    ''' <summary>
    ''' 56B changes only when captured, and then to Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONGP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONGP.Item("56B").Capturado = True Then

                mCONGP.Item("56B").Total = mCONGP.Item("56B").Cap1

            End If

        Catch Exc As Exception

            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & Exc.Message)

        End Try

    End Function

    ''' <summary>
    ''' 56A ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3; when all three are
    ''' zero its Total is left unchanged rather than set to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("56A").Cap1 <> 0 Then
                mCONCEPTO.Item("56A").Total = mCONCEPTO.Item("56A").Cap1
            ElseIf mCONCEPTO.Item("56A").Cap2 <> 0 Then
                mCONCEPTO.Item("56A").Total = mCONCEPTO.Item("56A").Cap2
            ElseIf mCONCEPTO.Item("56A").Cap3 <> 0 Then
                mCONCEPTO.Item("56A").Total = mCONCEPTO.Item("56A").Cap3
            End If

        Catch Exc As Exception

            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & Exc.Message)

        End Try

    End Function


End Class
