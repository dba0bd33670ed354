' Computes payroll deductions for concepts 52 through 65 on a shared collection of concepts keyed
' by code. Each function reads other concepts' Total, Cap1 to Cap3 and Capturado values, the
' worker and period objects, and global parameters and tables. It then writes its result into its
' own concept's Total, and sometimes into a companion concept such as 52A, 54A or DNOM. The
' functions return Nothing and act only by changing the collection, so the caller must run them
' after the concepts they read, such as day counts, PERC, 42 and 51 to 52, already hold their
' totals. Wherever Capturado is checked, a manual capture replaces the calculation. Any exception
' is shown in a message box prefixed with the function name and then swallowed, so totals keep
' whatever was written before the failure.
#Region "Imports"

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

#End Region

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 52 from the worker's integrated salary and the rate row in force at the
    ''' period end. The result is split into five components over adjusted day counts, and the two
    ''' salary-capped components are also written into 52A. A capture in Cap1, Cap2 or Cap3
    ''' overrides the calculation, and a low daily salary or an operating mode starting with E gives
    ''' 0.
    ''' </summary>
    Public Function d_52_Imss( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
) As Object

        'Cuotas Imss

        Try

            Dim gSMDF As Double

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            mELEMENTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc

            miTRABAJADOR = mTRABAJADOR

            Dim mELEMENTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS_MANUALES = mANUALES

            ' When concept 52 has AplicaUma "SI", the reference daily amount is UMA_Diario instead
            ' of the minimum wage. This amount is the unit for the three-times threshold and for
            ' the IVST and CVST salary caps below.
            gSMDF = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim gDF As Double
            gDF = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Days in the month of the period's start date, for example 31 for a period starting
            ' in a 31-day month; only the value 31 matters, for the extra-day rule below.
            Dim DiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim vDIAS_MES As Integer
            Dim vDIAS_BIMESTRE As Integer
            Dim vDIAS_IMSS As Integer
            Dim vDIAS_IMSS_PAT As Integer
            Dim vDIAS_RCV As Integer
            Dim vDIAS_INFONAVIT As Integer


            Dim mDIAS_IMSS_AJUSTES As Integer
            Dim mDIAS_RCV_AJUSTES As Integer
            Dim mDIAS_INFONAVIT_AJUSTES As Integer

            Dim dFechaInicio As Date
            Dim dFechaTermino As Date
            Dim dNumero As Integer

            '01022019 ' deias cuando es fin de mes se suman 1 dia anta la regla que se habia metido 
            ''se modifica a que solo cuando sea mes de 30 dias antes del mes como febreros no se lee 
            Dim nRESTA_Dias As Integer


            ' Takes the monthly accumulated DAUS from the manual collection and subtracts the
            ' accumulated DINCAP, DIASM and DIAST days.
            nRESTA_Dias = mANUALES("DAUS").AcumuladoMensual
            nRESTA_Dias = nRESTA_Dias - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            If dNumero >= 7 Then
                nRESTA_Dias = nRESTA_Dias - 7
            Else
                nRESTA_Dias = 0
            End If

            Dim mDIAS_AJUSTES As Integer


            ' Current-period DAUS less the DINCAP, DIASM and DIAST totals. This is subtracted only
            ' from the RCV and INFONAVIT day counts, for example DAUS 3 with DINCAP 1 gives 2.
            mDIAS_AJUSTES = mCONCEPTOS("DAUS").Total
            mDIAS_AJUSTES = mDIAS_AJUSTES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)


            Dim DiferenciasO As Integer
            DiferenciasO = nRESTA_Dias + mDIAS_AJUSTES

            DiferenciasO = IIf(DiferenciasO < 0, 0, DiferenciasO)

            ' The base day count is DVIG plus DPEND for this period; every other day count below
            ' starts from this value.
            vDIAS_IMSS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total
            ' si es de 30 dias no se resta incapcaidas
            Dim sDIAS30IMSS As Integer
            sDIAS30IMSS = 0

            ' Adds one day only when all five conditions hold: a 31-day month, a period category
            ' starting with Q or M, a period that closes the month, a worker CategoriaFactor of
            ' "C", and PagoConfianza switched on.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And miTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                sDIAS30IMSS = 1
            End If


            'al 52 no se le resta incapacidades
            'modificado se le resta incapacidades a la 50

            Dim Total As Double

            'objetoconcepto
            Dim coNCEPTOOB As CLS_CONCEPTO
            coNCEPTOOB = mCONCEPTOS("52")
            ' The extra day is added before the five day counts are derived, so each of them
            ' includes it; for example, DVIG 15 and DPEND 0 become 16.
            vDIAS_IMSS = vDIAS_IMSS + sDIAS30IMSS

            ' para los dias imss
            vDIAS_MES = vDIAS_IMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            ' The first three counts are vDIAS_IMSS minus the DINCAP, DIASM and DIAST totals. RCV
            ' and INFONAVIT also subtract mDIAS_AJUSTES, which nets to vDIAS_IMSS minus DAUS
            ' alone. For example, 16 days with DAUS 2 and DINCAP 1 give 15 for the first three
            ' counts and 14 for the last two.
            vDIAS_BIMESTRE = vDIAS_IMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            vDIAS_IMSS_PAT = vDIAS_IMSS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            vDIAS_RCV = vDIAS_IMSS - mDIAS_AJUSTES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            vDIAS_INFONAVIT = vDIAS_IMSS - mDIAS_AJUSTES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            ' Each count is floored at zero, so when absences exceed the days in force that
            ' component becomes 0 instead of a negative charge.
            vDIAS_MES = IIf(vDIAS_MES < 0, 0, vDIAS_MES)
            vDIAS_BIMESTRE = IIf(vDIAS_BIMESTRE < 0, 0, vDIAS_BIMESTRE)
            vDIAS_IMSS_PAT = IIf(vDIAS_IMSS_PAT < 0, 0, vDIAS_IMSS_PAT)
            vDIAS_RCV = IIf(vDIAS_RCV < 0, 0, vDIAS_RCV)
            vDIAS_INFONAVIT = IIf(vDIAS_INFONAVIT < 0, 0, vDIAS_INFONAVIT)

            ' Cap1 takes priority over Cap2, which takes priority over Cap3. Only a Cap1 value is
            ' also added onto DNOM's Total, so calling this again on the same collection adds it
            ' to DNOM again.
            If coNCEPTOOB.Capturado Then
                If coNCEPTOOB.Cap1 <> 0 Then
                    coNCEPTOOB.Total = coNCEPTOOB.Cap1
                    mCONCEPTOS("DNOM").Total += coNCEPTOOB.Cap1
                ElseIf coNCEPTOOB.Cap2 <> 0 Then
                    coNCEPTOOB.Total = coNCEPTOOB.Cap2
                ElseIf coNCEPTOOB.Cap3 <> 0 Then
                    coNCEPTOOB.Total = coNCEPTOOB.Cap3
                Else
                    coNCEPTOOB.Total = 0
                End If

            Else


                ' Uses the minimum wage regardless of AplicaUma. For example, with a minimum of
                ' 100, a SueldoDiario below 104.52 sets 52 to 0, and so does an operating mode
                ' whose first letter is E. In those cases 52A is not touched.
                If miTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Or Mid(gPARAMS02.Modo_Operacion, 1, 1) = "E" Then
                    mCONCEPTOS("52").Total = 0
                Else

                    Dim DVAC As Double
                    Dim P8 As Double
                    Dim Nom1 As Double
                    Dim vNomCompen As Double

                    DVAC = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                    Nom1 = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total)
                    vNomCompen = Nom1 / vDIAS_IMSS

                    Dim SDI As Double
                    Dim salariodiario As Double
                    Dim DiasVac As Double
                    Dim Bono1 As Double
                    Dim Comis As Double
                    Dim CostodeViaje As Double
                    Dim Fondo1 As Double
                    Dim NomCompen1 As Double
                    Dim NTot As Double
                    Dim NOGRAV As Double
                    Dim NGRAV As Double

                    Total = 0
                    DiasVac = 0

                    ' The integrated daily salary is the base for all five components; the two
                    ' capped components below also compare SueldoIntegrado directly against their
                    ' caps.
                    SDI = miTRABAJADOR.SueldoIntegrado


                    Dim rawVALIDAR_SI_ES_EMPRESA_SIA As Double


                    Dim tablaPriv As System.Data.DataRow()

                    ' Rows dated up to the period's end come newest first, so row 0 is the rate
                    ' set in force then.
                    tablaPriv = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    Dim d_CPT As Double
                    Dim d_PDT As Double
                    Dim d_CRPT As Double
                    Dim d_IVT As Double
                    Dim d_CVT As Double
                    Dim d_CVST As Integer
                    Dim d_IVST As Integer

                    ' If no rate row is dated on or before the period end, every rate and both
                    ' caps stay 0, so all five components, and therefore 52 and 52A, come out as
                    ' 0.
                    If tablaPriv.Length > 0 Then
                        Dim PorcDatos As DataRow
                        ' The cpt, pdt, crpt, ivt and cvt columns are percentages that are divided
                        ' by 100 below. The cvst and ivst columns are multiples of gSMDF that cap
                        ' the salary for two components; they are read as Integer, so fractional
                        ' values are rounded. A DBNull column is taken as 0.
                        PorcDatos = tablaPriv(0)

                        Dim d_CPF As Double
                        Dim d_PDF As Double
                        Dim d_IVCF As Double


                        Dim rawFECHA As Date 'El mes actual implica tomar mes de enero y difrencial de tasas

                        Dim rawCPF_I As Double
                        Dim rawPDF_I As Double
                        Dim rawIVCF_I As Double

                        Dim rawCPT_I As Double
                        Dim rawPDT_I As Double
                        Dim rawCRPT_I As Double
                        Dim rawIVT_I As Double
                        Dim rawCVT_I As Double
                        Dim rawCVST_I As Integer
                        Dim rawIVST_I As Integer


                        ''datos de imss
                        d_CPT = CType(IIf(Not IsDBNull(PorcDatos("cpt")), PorcDatos("cpt"), 0), Double)
                        d_PDT = CType(IIf(Not IsDBNull(PorcDatos("pdt")), PorcDatos("pdt"), 0), Double)
                        d_CRPT = CType(IIf(Not IsDBNull(PorcDatos("crpt")), PorcDatos("crpt"), 0), Double)
                        d_IVT = CType(IIf(Not IsDBNull(PorcDatos("ivt")), PorcDatos("ivt"), 0), Double)
                        d_CVT = CType(IIf(Not IsDBNull(PorcDatos("cvt")), PorcDatos("cvt"), 0), Double)
                        d_CVST = CType(IIf(Not IsDBNull(PorcDatos("cvst")), PorcDatos("cvst"), 0), Integer)
                        d_IVST = CType(IIf(Not IsDBNull(PorcDatos("ivst")), PorcDatos("ivst"), 0), Integer)


                    End If


                    ' nueva manera de calcular imss va ticket odl 04365

                    Dim rawENFERMEDAD_MATERNIDAD As Double
                    Dim rawCASH As Double
                    Dim rawCASH_GRAVADO As Double

                    Dim rawENFERMEDAD_MATERNIDAD_PAT As Double
                    Dim rawCASH_PAT As Double
                    Dim rawCASH_GRAVADO_PAT As Double


                    ' Charges only the part of SDI above three times gSMDF, floored at 0. For
                    ' example, SDI 500, gSMDF 100, cpt 1.1 and 15 days give (500 - 300) * 0.011 *
                    ' 15 = 33; an SDI of 300 or less gives 0.
                    rawENFERMEDAD_MATERNIDAD = (SDI - (gSMDF * 3)) * (d_CPT / 100) * vDIAS_MES
                    If rawENFERMEDAD_MATERNIDAD < 0 Then rawENFERMEDAD_MATERNIDAD = 0

                    ' Both of these components apply to the full SDI with no threshold. For
                    ' example, SDI 500, pdt 0.625 and 15 days give 500 * 0.00625 * 15 = 46.875;
                    ' rawCASH_PAT does the same with crpt over the vDIAS_IMSS_PAT days.
                    rawCASH = (SDI) * (d_PDT / 100) * vDIAS_BIMESTRE
                    rawCASH_PAT = (SDI) * (d_CRPT / 100) * vDIAS_IMSS_PAT


                    ' The salary is capped at d_IVST times gSMDF before ivt applies over the RCV
                    ' days. For example, with ivst 25 and gSMDF 100, an SDI of 3000 is charged as
                    ' 2500, while an SDI of 2000 is charged as itself.
                    If miTRABAJADOR.SueldoIntegrado >= d_IVST * gSMDF Then
                        rawCASH_GRAVADO = gSMDF * d_IVST * (d_IVT / 100) * vDIAS_RCV
                    Else
                        rawCASH_GRAVADO = miTRABAJADOR.SueldoIntegrado * (d_IVT / 100) * vDIAS_RCV
                    End If

                    ' The same cap is applied with cvst and cvt over the INFONAVIT days; because
                    ' both capped components use vDIAS_RCV-style counts, DAUS days reduce them and
                    ' not the first three components.
                    If miTRABAJADOR.SueldoIntegrado >= d_CVST * gSMDF Then
                        rawCASH_GRAVADO_PAT = gSMDF * d_CVST * (d_CVT / 100) * vDIAS_INFONAVIT
                    Else
                        rawCASH_GRAVADO_PAT = miTRABAJADOR.SueldoIntegrado * (d_CVT / 100) * vDIAS_INFONAVIT
                    End If

                    If rawENFERMEDAD_MATERNIDAD < 0 Then rawENFERMEDAD_MATERNIDAD = 0

                    ' Concept 52 is the sum of all five components, and 52A receives only the two
                    ' capped ones; both overwrite any earlier totals.
                    mCONCEPTOS("52").Total = rawENFERMEDAD_MATERNIDAD + rawCASH + rawCASH_PAT + rawCASH_GRAVADO + rawCASH_GRAVADO_PAT
                    mCONCEPTOS("52A").Total = rawCASH_GRAVADO + rawCASH_GRAVADO_PAT

                End If

            End If

            ' Returns Nothing; callers read the result from the collection, not from the return
            ' value.
            Exit Function

        Catch ex As Exception
            ' The exception is reported to the user and not rethrown, so any totals already
            ' written, such as DNOM from a Cap1 capture, remain as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' When captured, concept 53A takes Cap1; otherwise it keeps the Total it already had. In
    ''' either case its Exento and Gravado are reset to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
) As Object
        'Cuota Sindical Extraordinaria
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            mELEMENTOS = mCONCEPTOS

            If mELEMENTOS("53A").Capturado Then
                mELEMENTOS("53A").Total = mELEMENTOS("53A").Cap1
            Else
                'Total de Percepciones 029
            End If
            ' These reset lines run on both branches, so any exempt or taxable split set earlier
            ' for 53A is cleared.
            mELEMENTOS("53A").Exento = 0
            mELEMENTOS("53A").Gravado = 0

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' The parameter order differs from the other functions here, with mSALDOS before mANUALES, so
    ''' positional calls must match this order.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
) As Object

        'Fondo de Ahorro 
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            mELEMENTOS = mCONCEPTOS
            Dim mPeriodoActual As CLS_PERIODO
            mPeriodoActual = mPERIODO


            If mELEMENTOS("54").Capturado Then
                ' A capture whose Cap1 is 0 leaves both 54 and 54A unchanged instead of setting
                ' them to 0.
                If mELEMENTOS("54").Cap1 <> 0 Then

                    mELEMENTOS("54").Total = mELEMENTOS("54").Cap1
                    mELEMENTOS("54A").Total = mELEMENTOS("54").Cap1

                End If
            Else
                ' When not captured, 54 and its companion 54A copy concept 42's Total, so 42 must
                ' be computed first. A payroll type of 6 then forces both to 0.
                mELEMENTOS("54").Total = mELEMENTOS("42").Total
                mELEMENTOS("54A").Total = mELEMENTOS("42").Total

                If mPeriodoActual.TipoNomina = 6 Then
                    mELEMENTOS("54").Total = 0
                    mELEMENTOS("54A").Total = 0
                End If
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 55 is either the captured Cap1 or the result of the shared CalculaPensionAlimenticia
    ''' routine, which receives the worker, the period and several already-computed totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object

        'Pension Alimenticia                                                                   
        Try

            Dim miTRABAJADOR As CLS_TRABAJADORc
            miTRABAJADOR = mTRABAJADOR

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            mELEMENTOS = mCONCEPTOS

            Dim mPeriodoActual As CLS_PERIODO
            mPeriodoActual = mPERIODO

            If mELEMENTOS("55").Capturado Then
                mELEMENTOS("55").Total = mELEMENTOS("55").Cap1
            Else
                Dim rawDeduccion As Double
                ' Concepts 51, 51B and 51C are combined into one deduction argument, while 51A and
                ' 52 are passed separately, so d_52_Imss must run before this function.
                rawDeduccion = mELEMENTOS("51").Total + mELEMENTOS("51B").Total + mELEMENTOS("51C").Total
                ' LoadKardexBasico is called on the worker right before the shared calculation,
                ' keeping that order for each call.
                miTRABAJADOR.LoadKardexBasico()

                ' Six of the arguments are passed as 0, and NOGR's Total goes last. The result
                ' replaces 55's Total, so PERC and NOGR must already hold their totals.
                mELEMENTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                    miTRABAJADOR.ClaveCompania, _
                    miTRABAJADOR.Clave, _
                    mPeriodoActual.TipoNomina, _
                    mPeriodoActual.Clave, _
                    mELEMENTOS("PERC").Total, _
                    rawDeduccion, _
                    mELEMENTOS("51A").Total, _
                    mELEMENTOS("52").Total, _
                    0, _
                    0, _
                    0, _
                    0, _
                    0, _
                    0, _
                    mELEMENTOS("NOGR").Total _
                    )

            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and value over a day count. That count is
    ''' either proportional (stored days less absence and incapacity rows) or built from this
    ''' period's day concepts. A capture in Cap1, Cap2 or Cap3 overrides the calculation.
    ''' </summary>
    Public Function d_56_CreditoInfonavit( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
) As Object

        'Descuento Infonavit
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS
            Dim miPERIODO As CLS_PERIODO
            miPERIODO = mPERIODO
            Dim miTRABAJADOR As CLS_TRABAJADORc
            miTRABAJADOR = mTRABAJADOR

            ' Days in the month of the period's start date; credit type 2 divides its monthly
            ' amount by this value, and a value of 31 enables the extra day.
            Dim DiasMes As Double = DateTime.DaysInMonth(miPERIODO.FechaInicial.Year, miPERIODO.FechaInicial.Month)

            Dim sDIAS30CONFIANZA As Integer
            sDIAS30CONFIANZA = 0

            ' Applies the same extra-day rule as concept 52, but the day is added only on the
            ' non-proportional path below.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And miTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                sDIAS30CONFIANZA = 1
            End If

            Dim vSMP As Double
            Dim vDiasCalculoInfonavit As Double
            Dim rawSI_ASISTENCIA As Double
            Dim rawDIAS_FALTAS As Double
            Dim cadQUERY As String
            Dim dtFALTAS() As System.Data.DataRow
            Dim pos As Integer
            Dim mLIMITE As Double
            Dim vPorcentajeCredito As Double = 0

            Dim mELEMENTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS_MANUALES = mANUALES
            Dim objconcepto As CLS_CONCEPTO
            objconcepto = mCONCEPTOS("56")

            Dim d_56 As Double

            ' Cap1 takes priority over Cap2, which takes priority over Cap3. When all three are 0,
            ' a captured concept is set to 0.
            If objconcepto.Capturado Then
                If objconcepto.Cap1 <> 0 Then
                    objconcepto.Total = objconcepto.Cap1
                ElseIf objconcepto.Cap2 <> 0 Then
                    objconcepto.Total = objconcepto.Cap2
                ElseIf objconcepto.Cap3 <> 0 Then
                    objconcepto.Total = objconcepto.Cap3
                Else
                    objconcepto.Total = 0
                End If
            Else

                ' A Tipo_mov_infonavit of 1 forces 0. A TipoCredito outside 1 to 4 leaves the
                ' Total as it was.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' The proportional mode starts from the worker's stored
                        ' DiasCalculoInfonavit. It subtracts one for each absence row of type F,
                        ' O, P, R or S and each incapacity row of type I, M or T, dated from the
                        ' credit start to the period end, and floors the result at 0. For example,
                        ' 30 days with 2 absences and 1 incapacity leave 27.
                        If mTRABAJADOR.InfonavitProporcional = True Then


                            vDiasCalculoInfonavit = mTRABAJADOR.DiasCalculoInfonavit


                            cadQUERY = "(cve146='" & Trim(miTRABAJADOR.Clave).Replace("'", "''") & "') and (fha194>='" & Format(miTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(miPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dtFALTAS = gdtFALTAS.Select(cadQUERY)

                            pos = dtFALTAS.Length
                            cadQUERY = "(CLAVE_TRABAJADOR='" & Trim(miTRABAJADOR.Clave).Replace("'", "''") & "') and (FECHA>='" & Format(miTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(miPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dtFALTAS = gdtINCAPACIDADES.Select(cadQUERY)
                            pos = pos + dtFALTAS.Length

                            vDiasCalculoInfonavit = vDiasCalculoInfonavit - pos

                            If vDiasCalculoInfonavit <= 0 Then
                                vDiasCalculoInfonavit = 0
                            End If

                        Else
                            ' e clcula los dias ya con ssi es prov se cnta e laos dias de imss
                            vDiasCalculoInfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ' The non-proportional days are the sum of the DNOM, DVAC, DIASC,
                            ' DPEND and SEPD totals from the line above; the extra day from the
                            ' 31-day rule is then added on top.
                            vDiasCalculoInfonavit = vDiasCalculoInfonavit + sDIAS30CONFIANZA
                        End If

                        ' Credit types 1 and 4 are charged as a percentage of SueldoIntegrado over
                        ' the computed days.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the cutoff look up their percentage in
                            ' the discount table, using the integrated salary expressed as a
                            ' multiple of the reference wage. Later credits use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                Dim rawVALOR_VSMG As Double
                                Dim rawNumVSM As Double

                                rawVALOR_VSMG = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                rawNumVSM = mTRABAJADOR.SueldoIntegrado / rawVALOR_VSMG

                                Dim dtDESCUENTOsINFONAVIT() As System.Data.DataRow

                                ' Picks the row whose range contains the multiple, with the lower
                                ' bound exclusive and the upper bound inclusive; for example, SDI
                                ' 450 over a reference of 100 gives 4.5. A ValorCredito of 20, 25
                                ' or 30 selects the matching column, and any other value is used
                                ' as the percentage itself. If no row matches, the percentage
                                ' stays 0 and the Total becomes 0.
                                dtDESCUENTOsINFONAVIT = gdtDESCUENTOsINFONAVIT.Select( _
                                        "Rango_inferior < " & rawNumVSM & " AND Rango_superior >= " & rawNumVSM)
                                If dtDESCUENTOsINFONAVIT.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        vPorcentajeCredito = dtDESCUENTOsINFONAVIT(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        vPorcentajeCredito = dtDESCUENTOsINFONAVIT(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        vPorcentajeCredito = dtDESCUENTOsINFONAVIT(0)("30%")
                                    Else
                                        vPorcentajeCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                vPorcentajeCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, 20 percent with SDI 500 over 15 days gives 20 * 7500 /
                            ' 100 = 1500.
                            objconcepto.Total = vPorcentajeCredito * (mTRABAJADOR.SueldoIntegrado * vDiasCalculoInfonavit) / 100

                            Dim d_56A As Double
                            d_56A = mTRABAJADOR.SueldoIntegrado

                            Dim d_56B As Double
                            d_56B = vPorcentajeCredito / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' For credit type 2, ValorCredito is a monthly amount spread over the
                            ' days of the start month. For example, 3100 in a 31-day month with 15
                            ' days gives 1500.
                            objconcepto.Total = mTRABAJADOR.ValorCredito / DiasMes * vDiasCalculoInfonavit

                            Dim d_56A As Double
                            d_56A = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            Dim rawSUBSIDIO As Double
                            Dim rawVALOR_VSMG As Double
                            Dim d_56A As Double

                            ' For credit type 3, ValorCredito is multiplied by a daily factor:
                            ' FactorSubcidio when it is positive, otherwise the reference wage
                            ' chosen by AplicaUma on 56. The product is doubled, divided by the
                            ' period's Dias_Bim and multiplied by the days. For example, factor
                            ' 100, ValorCredito 15, Dias_Bim 60 and 15 days give 100 * 15 * 2 / 60
                            ' * 15 = 750.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                rawSUBSIDIO = gPARAMS02.FactorSubcidio
                                objconcepto.Total = rawSUBSIDIO * mTRABAJADOR.ValorCredito * 2 / miPERIODO.Dias_Bim * vDiasCalculoInfonavit
                                d_56A = rawSUBSIDIO * mTRABAJADOR.ValorCredito / 30
                            Else
                                rawVALOR_VSMG = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                objconcepto.Total = rawVALOR_VSMG * mTRABAJADOR.ValorCredito * 2 / miPERIODO.Dias_Bim * vDiasCalculoInfonavit
                                d_56A = rawVALOR_VSMG * mTRABAJADOR.ValorCredito / 30
                            End If

                            Dim d_56B As Double

                        End If

                    End If
                Else
                    objconcepto.Total = 0
                End If
            End If


            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero value of Cap1, Cap2 and Cap3 without checking Capturado. When all
    ''' three are 0, the Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object
        'AJUSTE CREDITO INFONAVIT
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS


            Dim mELEMETOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            ' para tomar el valor ha ajustar de los valores que meuestra Contabilidad

            If mELEMENTOS("56A").Cap1 <> 0 Then
                mELEMENTOS("56A").Total = mELEMENTOS("56A").Cap1
            ElseIf mELEMENTOS("56A").Cap2 <> 0 Then
                mELEMENTOS("56A").Total = mELEMENTOS("56A").Cap2
            ElseIf mELEMENTOS("56A").Cap3 <> 0 Then
                mELEMENTOS("56A").Total = mELEMENTOS("56A").Cap3
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)

        End Try

    End Function

    Public Function d_58_CUOTA_SINDICAL_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
) As Object


        'Cuota Sindical
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS
            Dim mELEMENTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS_MANUALES = mANUALES

            Dim rawVALOR_VSMG As Double
            rawVALOR_VSMG = IIf(mELEMENTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' A captured Cap1 takes priority; otherwise the Total is the flat CuotaSindicalMonto
            ' parameter, which does not depend on salary or days.
            If mELEMENTOS("58").Capturado Then
                mELEMENTOS("58").Total = mELEMENTOS("58").Cap1

            Else
                mELEMENTOS("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)

        End Try

    End Function

    Public Function d_59_COMEDOREMPLEADOS_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object


        'Comedor
        Try

            Dim miTRABAJADOR As CLS_TRABAJADORc
            miTRABAJADOR = mTRABAJADOR

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS

            Dim rawVALOR_VSMG As Double
            rawVALOR_VSMG = IIf(mELEMENTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim rawCOSTO_COMIDA_EMPRESA As Double

            ' The Total is reset to 0 first, so an uncaptured 59 is always 0. Cap1 is an amount,
            ' while Cap2 is a count multiplied by the Alimentos parameter; for example, 10 times
            ' 25 gives 250.
            mELEMENTOS("59").Total = 0

            If mELEMENTOS("59").Capturado Then
                If mELEMENTOS("59").Cap1 <> 0 Then
                    mELEMENTOS("59").Total = mELEMENTOS("59").Cap1
                ElseIf mELEMENTOS("59").Cap2 <> 0 Then
                    mELEMENTOS("59").Total = mELEMENTOS("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mELEMENTOS("59").Total = 0
                End If
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)

        End Try

    End Function

    Public Function d_60_COSTO_SOCIAL_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object
        'Costo Social
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS

            ' The Total is reset before the check, so 60 is 0 unless it is captured, and then it
            ' is Cap1 even when Cap1 is 0.
            mELEMENTOS("60").Total = 0
            If mELEMENTOS("60").Capturado Then
                mELEMENTOS("60").Total = mELEMENTOS("60").Cap1
            End If


            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)

        End Try

    End Function

    Public Function d_60A_SEGURO_VIDA_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object
        'Costo Seguro Vida Sindicato
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS

            ' The Total is reset first; a captured 60A takes Cap1, and otherwise it takes the flat
            ' SeguroVidaSindicato parameter.
            mELEMENTOS("60A").Total = 0

            If mELEMENTOS("60A").Capturado Then
                mELEMENTOS("60A").Total = mELEMENTOS("60A").Cap1
            Else

                mELEMENTOS("60A").Total = gPARAMS02.SeguroVidaSindicato

            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)

        End Try

    End Function

    Public Function d_61_ANTICIPO_SUELDO_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
) As Object
        'Anticipos Sueldo
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            Dim miTRABAJADOR As CLS_TRABAJADORc
            miTRABAJADOR = mTRABAJADOR

            Dim rawDIAS_CALC As Double
            mELEMENTOS = mCONCEPTOS

            ' Not gated by Capturado: Cap1 counts days at SueldoDiario and Cap2 adds a fixed
            ' amount. For example, 2 days at 300 plus 100 gives 700; with both at 0 the Total
            ' becomes 0, overwriting any earlier value.
            mELEMENTOS("61").Total = (miTRABAJADOR.SueldoDiario * mELEMENTOS("61").Cap1) + mELEMENTOS("61").Cap2

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function

    Public Function d_63_PRES_CAJA_AHORRO_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object
        'Prest Caja Ahorro

        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS
            mELEMENTOS = mCONCEPTOS

            ' Only a capture sets 63's Total, to Cap1; otherwise the concept keeps whatever Total
            ' it already had, since nothing resets it here.
            If mELEMENTOS("63").Capturado Then
                mELEMENTOS("63").Total = mELEMENTOS("63").Cap1
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)

        End Try

    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
) As Object
        'Otras Deducciones
        Try

            Dim mELEMENTOS As CLS_COLLECTION_CONCEPTOS

            mELEMENTOS = mCONCEPTOS

            ' As with 63, only a capture writes 65's Total, and an uncaptured concept keeps its
            ' earlier Total.
            If mELEMENTOS("65").Capturado Then
                mELEMENTOS("65").Total = mELEMENTOS("65").Cap1
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)

        End Try

    End Function

End Class
