' Computes the payroll deductions with concept codes 52 through 56B for one worker and period, one
' public function per concept, on a partial class implementing I_FORMULARIO. Every function works
' on the shared concept collection keyed by code: it reads totals that other concepts left there
' and writes its own Total, so results travel through that collection rather than through the
' Object return, which is left as Nothing. A manual capture (Capturado with Cap1, and for some
' concepts Cap2 and Cap3) replaces the computed value. Some results depend on call order:
' d_52_Imss fills 52A before d_52A_IMSS_CESENTIA_VEJEZ_ runs, d_53D_VALES_DESPENSA_ reads 53, and
' d_55_PENSION_ALIMENTICIA_ reads 52. Rates, limits and absence records come from global
' parameters and tables, and any exception is shown in a message box instead of being raised.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the worker's social security deduction, concept 52, as the sum of five parts over
    ''' day counts taken from this period's concepts. One part applies only to integrated salary
    ''' above three units (UMA or minimum wages), two apply to the whole integrated salary, and two
    ''' use a base capped at a multiple of the unit. Rates come from the newest row of dbPORCIMSS.
    ''' Besides 52 it writes 52A with the two capped parts. operacion only matters for the extra
    ''' 31st day, which is added just when it equals "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal operacion As String) As Object

        Try
            Dim c52 As CLS_CONCEPTO
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORx As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
            Dim dr() As DataRow
            Dim r As DataRow

            Dim cpt As Double 'Cuota Patorn
            Dim pdt As Double 'Prestaciones dinero trabajador
            Dim crpt As Double 'Cuota retiro patron
            Dim ivt As Double  'Invalidez y Vida Trabajador
            Dim cvt As Double ' Cesantia en edad Avanzada y Vida Trabajador
            ' Declared Integer, so the cap multiples read from the rate row are rounded to whole
            ' numbers when assigned.
            Dim cvst As Integer 'Cuota variable salario trabajador
            Dim ivst As Integer 'Invalidez y Vida salario trabajador

            Dim CPEspecie As Double
            Dim PDTEspecie As Double
            Dim CRPEspecie As Double

            Dim CPEspecie5upma As Double

            Dim d1 As Double
            Dim diasm As Integer
            Dim diasconc As Integer
            Dim diasIMSS As Integer
            Dim diasIMSS2 As Integer

            Dim diasIMSS3ALsm As Integer
            Dim diasIMSS5UMA As Integer

            Dim diascapturado As Integer

            Dim uma As Double 'salario minimo o uma
            Dim smz As Double 'salario minimoz uma diario

            Dim diasanterior As Integer
            Dim dias_antes As Integer

            Dim auxx As Integer

            Dim S3SMdf As Double
            Dim diasConSbc As Double

            Dim CBSI_UMA As Double

            Dim diasreal As Integer
            Dim diasValPat As Integer

            Dim T52 As Double

            mCONCEPTOSx = mCONCEPTOS
            mTRABAJADORx = mTRABAJADOR
            mANUALESx = mANUALES

            ' The unit used for the thresholds below is the daily UMA when concept 52 is flagged
            ' AplicaUma = "SI", otherwise the daily minimum wage; smz takes the same value.
            uma = IIf(mCONCEPTOSx.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            smz = IIf(mCONCEPTOSx.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Number of days in the month where the period starts; it is only used to detect a
            ' 31-day month for the extra day below.
            diasm = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Days accumulated this month in DAUS, less the month's incapacity and absence day
            ' counts (DINCAP, DIASM, DIAST).
            diasanterior = mANUALESx.Item("DAUS").AcumuladoMensual
            diasanterior = diasanterior - (mANUALESx.Item("DINCAP").AcumuladoMensual + _
                                           mANUALESx.Item("DIASM").AcumuladoMensual + _
                                           mANUALESx.Item("DIAST").AcumuladoMensual)
            ' Unless dias_antes reaches 7, the previous-days figure is replaced by 0, so only this
            ' period's days feed diascapturado.
            If dias_antes >= 7 Then
                diasanterior = diasanterior - 7
            Else
                diasanterior = 0
            End If

            ' Days of this period net of incapacities and absences; for example DAUS 15, DINCAP 2,
            ' DIASM 1 and DIAST 0 give 12. This value is also subtracted from the two day counts
            ' used for the capped parts.
            diasconc = mCONCEPTOSx.Item("DAUS").Total
            diasconc = diasconc - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)

            diascapturado = diasanterior + diasconc
            diascapturado = IIf(diascapturado < 0, 0, diascapturado)

            ' Base days of the period are the valid days plus the pending days.
            diasreal = mCONCEPTOSx.Item("DVIG").Total + mCONCEPTOSx.Item("DPEND").Total

            auxx = 0
            ' Adds one day when the month has 31 days, the period category starts with Q or M, the
            ' period closes the month, the worker's factor is "C", PagoConfianza is on and the run
            ' is a normal one ("N"). Example: 15 valid days in a month-end quincena of a 31-day
            ' month become 16.
            If diasm = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
            And mPERIODO.IsMesFin = True _
            And mTRABAJADORx.CategoriaFactor = "C" _
            And gPARAMS02.PagoConfianza = True _
            And operacion = "N" Then
                auxx = 1
            End If

            c52 = mCONCEPTOS.Item("52")

            diasreal = diasreal + auxx

            ' The first three day counts are the same figure, base days less incapacity and
            ' absence days, e.g. 16 − 3 = 13.
            diasIMSS = diasreal - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)
            diasIMSS2 = diasreal - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)
            diasIMSS3ALsm = diasreal - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)
            ' The counts for the two capped parts subtract this period's net days as well; with
            ' diasreal 16, diasconc 12 and 3 absence days the result is 1.
            diasIMSS5UMA = diasreal - diasconc - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)
            diasValPat = diasreal - diasconc - (mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total)

            ' Negative day counts are floored at 0, so a large absence count yields zero days
            ' instead of a negative amount.
            diasIMSS = IIf(diasIMSS < 0, 0, diasIMSS)
            diasIMSS2 = IIf(diasIMSS2 < 0, 0, diasIMSS2)
            diasIMSS3ALsm = IIf(diasIMSS3ALsm < 0, 0, diasIMSS3ALsm)
            diasIMSS5UMA = IIf(diasIMSS5UMA < 0, 0, diasIMSS5UMA)
            diasValPat = IIf(diasValPat < 0, 0, diasValPat)

            ' A manual capture wins over the calculation. The first nonzero value of Cap1, Cap2
            ' and Cap3 is used, and if all three are zero the total is 0.
            If c52.Capturado = True Then
                If c52.Cap1 <> 0 Then
                    c52.Total = c52.Cap1
                ElseIf c52.Cap2 <> 0 Then
                    c52.Total = c52.Cap2
                ElseIf c52.Cap3 <> 0 Then
                    c52.Total = c52.Cap3
                Else
                    c52.Total = 0
                End If
            ElseIf mTRABAJADORx.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mCONCEPTOSx.Item("52").Total = 0
            Else
                S3SMdf = (mCONCEPTOSx.Item("DVAC").Total * mCONCEPTOSx.Item("21").Total + mCONCEPTOSx.Item("30").Total) / 365
                diasConSbc = (mCONCEPTOSx.Item("10").Total + mCONCEPTOSx.Item("19").Total + mCONCEPTOSx.Item("18").Total + _
                              mCONCEPTOSx.Item("17").Total + mCONCEPTOSx.Item("45").Total) / diasreal

                ' All five parts are computed on the worker's integrated daily salary.
                CBSI_UMA = mTRABAJADORx.SueldoIntegrado

                ' Takes the newest rate row dated up to the current moment (FECHA descending,
                ' first row), so the rates follow the run time, not the period dates. With no row
                ' found every rate stays 0 and the computed total is 0.
                dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If dr.Length > 0 Then
                    r = dr(0)
                    ' Null columns in the rate row are read as 0, which zeroes the matching part.
                    cpt = IIf(IsDBNull(r.Item("cpt")) = False, r.Item("cpt"), 0)
                    pdt = IIf(IsDBNull(r.Item("pdt")) = False, r.Item("pdt"), 0)
                    crpt = IIf(IsDBNull(r.Item("crpt")) = False, r.Item("crpt"), 0)
                    ivt = IIf(IsDBNull(r.Item("ivt")) = False, r.Item("ivt"), 0)
                    cvt = IIf(IsDBNull(r.Item("cvt")) = False, r.Item("cvt"), 0)
                    cvst = IIf(IsDBNull(r.Item("cvst")) = False, r.Item("cvst"), 0)
                    ivst = IIf(IsDBNull(r.Item("ivst")) = False, r.Item("ivst"), 0)
                End If

                ' Only the salary above three units pays this rate: integrated salary 400, unit
                ' 100, cpt 0.4 and 15 days give (400 − 300) × 0.004 × 15 = 6. At or below three
                ' units the product would be negative, so it is floored at 0.
                d1 = (CBSI_UMA - uma * 3) * (cpt / 100) * diasIMSS
                If d1 < 0 Then
                    d1 = 0
                End If

                'Prestaciones en Especie del Trabajador
                PDTEspecie = (CBSI_UMA * (pdt / 100)) * diasIMSS2
                'Retiro, Cesantia en Edad Avanzada y Vejez (Invalidos)
                CRPEspecie = (CBSI_UMA * (crpt / 100)) * diasIMSS3ALsm

                'Invalidez y Vida
                If mTRABAJADOR.SueldoIntegrado >= (ivst * uma) Then
                    CPEspecie = (uma * ivst) * (ivt / 100) * diasIMSS5UMA
                Else
                    CPEspecie = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * diasIMSS5UMA
                End If

                ' Same cap rule with the cvst multiple and the cvt rate, over diasValPat days.
                If mTRABAJADOR.SueldoIntegrado >= (cvst * uma) Then
                    CPEspecie5upma = (uma * cvst) * (cvt / 100) * diasValPat
                Else
                    CPEspecie5upma = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * diasValPat
                End If

                If d1 < 0 Then
                    d1 = 0
                End If

                ' Concept 52 holds the sum of all five parts.
                T52 = d1 + PDTEspecie + CRPEspecie + CPEspecie + CPEspecie5upma
                mCONCEPTOSx.Item("52").Total = T52

                ' 52A receives only the two capped parts; d_52A_IMSS_CESENTIA_VEJEZ_ keeps this
                ' value unless 52A is captured.
                mCONCEPTOSx.Item("52A").Total = CPEspecie + CPEspecie5upma
            End If

        Catch ex As Exception
            ' A failure is only reported: values written before it stay in the collection and the
            ' caller receives Nothing.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52A keeps the value written by d_52_Imss unless it is captured, in which case Cap1
    ''' replaces it. Its exempt and taxed parts are then reset to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("52A").Capturado = True Then
                mCONCEPTOSx.Item("52A").Total = mCONCEPTOSx.Item("52A").Cap1
            End If

            mCONCEPTOSx.Item("52A").Exento = 0
            mCONCEPTOSx.Item("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52D only takes a value from capture (Cap1); otherwise its Total is left as found.
    ''' Exempt and taxed parts are reset to 0 either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("52D").Capturado = True Then
                mCONCEPTOSx.Item("52D").Total = mCONCEPTOSx.Item("52D").Cap1
            End If

            mCONCEPTOSx.Item("52D").Exento = 0
            mCONCEPTOSx.Item("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal: a captured Cap1 is written to both, and without capture 53
    ''' copies the total already in 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("53").Capturado = True Then
                mCONCEPTOSx.Item("53").Total = mCONCEPTOSx.Item("53").Cap1
                ' Los vales se pagan en la nomina de este mes
                mCONCEPTOSx.Item("45").Total = mCONCEPTOSx.Item("53").Cap1
            Else
                mCONCEPTOSx.Item("53").Total = mCONCEPTOSx.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53A takes Cap1 when captured and otherwise keeps its Total; exempt and taxed parts
    ''' are reset to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("53A").Capturado = True Then
                mCONCEPTOSx.Item("53A").Total = mCONCEPTOSx.Item("53A").Cap1
            End If

            mCONCEPTOSx.Item("53A").Exento = 0
            mCONCEPTOSx.Item("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53B takes Cap1 when captured; unlike 53A its exempt and taxed parts are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("53B").Capturado = True Then
                mCONCEPTOSx.Item("53B").Total = mCONCEPTOSx.Item("53B").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53C takes Cap1 when captured and is otherwise left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("53C").Capturado = True Then
                mCONCEPTOSx.Item("53C").Total = mCONCEPTOSx.Item("53C").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53D is Cap1 when captured. Otherwise, only for company "002" at month end with
    ''' factor type SPA, SNA or SMB, it is 0.001 times concept 53, which d_53_VALES_DESPENSA_ must
    ''' already have set; for example 53 at 1000 gives 1. In any other case the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc
            Dim mPERIODOx As CLS_PERIODO

            mCONCEPTOSx = mCONCEPTOS
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            If mCONCEPTOSx.Item("53D").Capturado = True Then
                mCONCEPTOSx.Item("53D").Total = mCONCEPTOSx.Item("53D").Cap1
            ElseIf mTRABAJADORx.ClaveCompania.Trim = "002" And mPERIODOx.IsMesFin = True And _
                    (mTRABAJADORx.TipoFactor.Trim = "SPA" Or mTRABAJADORx.TipoFactor.Trim = "SNA" _
                    Or mTRABAJADORx.TipoFactor.Trim = "SMB") Then
                mCONCEPTOSx.Item("53D").Total = mCONCEPTOSx.Item("53").Total * (0.001)
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concepts 54 and 54A move together. A capture applies only when Cap1 is nonzero, so a capture
    ''' of 0 leaves both totals as they were. Without capture both copy concept 42, except for
    ''' payroll type 6, which sets both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO

            mCONCEPTOSx = mCONCEPTOS
            mPERIODOx = mPERIODO
            If mCONCEPTOSx.Item("54").Capturado = True Then
                If mCONCEPTOSx.Item("54").Cap1 <> 0 Then
                    mCONCEPTOSx.Item("54").Total = mCONCEPTOSx.Item("54").Cap1
                    mCONCEPTOSx.Item("54A").Total = mCONCEPTOSx.Item("54").Cap1
                End If

            Else
                mCONCEPTOSx.Item("54").Total = mCONCEPTOSx.Item("42").Total
                mCONCEPTOSx.Item("54A").Total = mCONCEPTOSx.Item("42").Total
                If mPERIODOx.TipoNomina = 6 Then
                    mCONCEPTOSx.Item("54").Total = 0
                    mCONCEPTOSx.Item("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54D takes Cap1 when captured and is otherwise left unchanged.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS


            mCONCEPTOSx = mCONCEPTOS

            If mCONCEPTOSx.Item("54D").Capturado = True Then
                mCONCEPTOSx.Item("54D").Total = mCONCEPTOSx.Item("54D").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 55 is Cap1 when captured; otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with the worker, payroll type and period keys,
    ''' the perceptions total PERC, the deductions gathered below, and NOGR. Because 52 is passed
    ''' in, d_52_Imss must run first for the pension to see this period's social security.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc

            mTRABAJADORx = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS
            mPERIODOx = mPERIODO

            'Pension Alimenticia Variable 
            If mCONCEPTOSx.Item("55").Capturado = True Then
                mCONCEPTOSx.Item("55").Total = mCONCEPTOSx.Item("55").Cap1
            Else
                Dim t1 As Double
                ' Concepts 51, 51B and 51C are passed as one combined amount, while 51A and 52 go
                ' in their own arguments; six zero arguments fill the remaining slots.
                t1 = mCONCEPTOSx.Item("51").Total + mCONCEPTOSx.Item("51B").Total + mCONCEPTOSx.Item("51C").Total

                ' The worker's basic kardex is loaded right before the pension call, on every
                ' uncaptured run.
                mTRABAJADORx.LoadKardexBasico()
                mCONCEPTOSx.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORx.ClaveCompania, _
                mTRABAJADORx.Clave, mPERIODOx.TipoNomina, _
                mPERIODOx.Clave, mCONCEPTOSx.Item("PERC").Total, _
                t1, mCONCEPTOSx.Item("51A").Total, _
                mCONCEPTOSx.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOSx.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit discount, concept 56. A capture uses the first nonzero of Cap1,
    ''' Cap2 and Cap3, or 0 if all are zero. Otherwise, unless Tipo_mov_infonavit is 1 (which sets
    ''' 0), credit types 1 to 4 produce a day count and then an amount: types 1 and 4 as a
    ''' percentage of integrated salary, type 2 as a monthly amount prorated by day, and type 3 as a
    ''' multiple of a daily unit spread over the bimester. Any other credit type leaves the Total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim c56 As CLS_CONCEPTO
            Dim mPERIODOx As CLS_PERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc
            Dim Des_Inf As Double = 0
            Dim dr() As DataRow
            Dim dias As Double
            Dim uma As Double
            Dim diasmes As Double

            mPERIODOx = mPERIODO
            mTRABAJADORx = mTRABAJADOR

            ' Month length for type 2 proration is a flat 30 for factor "C" workers and the
            ' calendar days of the period's starting month for everyone else.
            diasmes = IIf(mTRABAJADORx.CategoriaFactor.Trim = "C", 30, _
            Date.DaysInMonth(mPERIODOx.FechaInicial.Year, mPERIODOx.FechaInicial.Month))

            Dim dias18 As Integer = 0
            ' Same extra-day rule as d_52_Imss, without the check on the operation type; it only
            ' adds to the non-proportional day count.
            If Date.DaysInMonth(mPERIODOx.FechaInicial.Year, mPERIODOx.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
            And mPERIODO.IsMesFin = True _
            And mTRABAJADORx.CategoriaFactor = "C" _
            And gPARAMS02.PagoConfianza = True Then
                dias18 = 1
            End If


            c56 = mCONCEPTOS.Item("56")

            If c56.Capturado = True Then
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

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or _
                        mTRABAJADOR.TipoCredito = 4 Then


                        ' Proportional credits start from DiasCalculoInfonavit and lose one day
                        ' for every absence or incapacity record between the credit start and the
                        ' period end, floored at 0.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim str As String
                            ' Selects the worker's absence records of type F, O, P, R or S in that
                            ' date range; each matching row counts as one day.
                            str = "(cve146='" & mTRABAJADORx.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(mTRABAJADORx.FechaIniciaCredito, "dd/MM/yyyy") & _
                                        "' and fha194<='" & Format(mPERIODOx.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                        "(tipo IN ('F','O','P','R','S'))"

                            dr = gdtFALTAS.Select(str)
                            Dim f As Integer = dr.Length

                            str = "(CLAVE_TRABAJADOR='" & mTRABAJADORx.Clave.Trim & "') and " & _
                                        "(FECHA>='" & Format(mTRABAJADORx.FechaIniciaCredito, "dd/MM/yyyy") & _
                                        "' and FECHA<='" & Format(mPERIODOx.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                        "(tipo in ('I','M','T'))"

                            ' Incapacity records of type I, M or T in the same range are added to
                            ' the count.
                            dr = gdtINCAPACIDADES.Select(str)
                            f += dr.Length

                            dias -= f
                            If dias <= 0 Then dias = 0
                        Else
                            ' Otherwise the days are the period's payroll, vacation, DIASC,
                            ' pending and SEPD days, plus the extra 31st day when it applies.
                            dias = mCONCEPTOS.Item("DNOM").Total + _
                                    mCONCEPTOS.Item("DVAC").Total + _
                                    mCONCEPTOS.Item("DIASC").Total + _
                                    mCONCEPTOS.Item("DPEND").Total + _
                                    mCONCEPTOS.Item("SEPD").Total


                            dias += dias18

                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the cutoff date here use the discount
                            ' table; later ones use ValorCredito directly as the percentage.
                            If mTRABAJADORx.FechaOtorgamiento <= CDate("30/1/1998") Then

                                uma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim Suelo_Mins As Double
                                ' Salary expressed in units; for example integrated salary 350
                                ' with unit 100 is 3.5, which selects the row whose lower bound is
                                ' below 3.5 and whose upper bound is 3.5 or more.
                                Suelo_Mins = mTRABAJADORx.SueldoIntegrado / uma
                                dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Suelo_Mins & " AND Rango_superior >= " & Suelo_Mins)
                                If dr.Length > 0 Then
                                    ' A credit value of 20, 25 or 30 picks the matching table
                                    ' column, and any other value is used as the percentage
                                    ' itself. If no row matches, Des_Inf stays 0 and so does the
                                    ' discount.
                                    If mTRABAJADORx.ValorCredito = 20 Then
                                        Des_Inf = dr(0).Item("20%")
                                    ElseIf mTRABAJADORx.ValorCredito = 25 Then
                                        Des_Inf = dr(0).Item("25%")
                                    ElseIf mTRABAJADORx.ValorCredito = 30 Then
                                        Des_Inf = dr(0).Item("30%")
                                    Else
                                        Des_Inf = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Des_Inf = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of integrated salary times days: 20% of 300 over 15 days
                            ' is 900.
                            c56.Total = (Des_Inf * (mTRABAJADOR.SueldoIntegrado * dias) / 100)
                            Dim deduc_variable As Double
                            deduc_variable = mTRABAJADOR.SueldoIntegrado
                            Dim acumulable As Double
                            acumulable = Des_Inf / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Monthly fixed amount prorated by day: 3000 over a 30-day month for
                            ' 15 days is 1500.
                            c56.Total = ((mTRABAJADOR.ValorCredito / diasmes) * dias)
                            Dim de_var As Double = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' With a positive FactorSubcidio that factor is the daily unit;
                            ' otherwise UMA or the minimum wage is used, as chosen by the
                            ' concept's AplicaUma flag.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Factor_menos0 As Object = gPARAMS02.FactorSubcidio
                                c56.Total = Factor_menos0 * mTRABAJADOR.ValorCredito * 2 / mPERIODOx.Dias_Bim * dias
                                Dim deduc_variable As Double = CDbl(Factor_menos0 * mTRABAJADOR.ValorCredito) / 30

                            Else
                                uma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The credit value counts units per month, doubled for a bimester
                                ' and divided by its days: unit 100, value 20, Dias_Bim 61 and 15
                                ' days give 100 × 20 × 2 / 61 × 15 ≈ 983.61.
                                c56.Total = uma * mTRABAJADOR.ValorCredito * 2 / mPERIODOx.Dias_Bim * dias  'Multiplicado por los dias INFONAVIT
                                Dim de_var As Double = uma * mTRABAJADOR.ValorCredito / 30

                            End If

                        End If

                    End If

                Else
                    ' Movement type 1 cancels the discount for the period.
                    c56.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56B takes Cap1 when captured and is otherwise left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS
            If mCONCEPTOSx.Item("56B").Capturado = True Then
                mCONCEPTOSx.Item("56B").Total = mCONCEPTOSx.Item("56B").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56A does not check Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' Total, and if all three are zero the Total is left as found rather than set to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS

            If mCONCEPTOSx.Item("56A").Cap1 <> 0 Then
                mCONCEPTOSx.Item("56A").Total = mCONCEPTOSx.Item("56A").Cap1
            ElseIf mCONCEPTOSx.Item("56A").Cap2 <> 0 Then
                mCONCEPTOSx.Item("56A").Total = mCONCEPTOSx.Item("56A").Cap2
            ElseIf mCONCEPTOSx.Item("56A").Cap3 <> 0 Then
                mCONCEPTOSx.Item("56A").Total = mCONCEPTOSx.Item("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try


    End Function

End Class
