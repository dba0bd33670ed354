' Computes a block of payroll deduction concepts, keyed by codes "52" through "56B", for one
' worker and one period. Each function reads and writes entries of the concept collection passed
' in and returns no value, so results travel only through the Total, Exento and Gravado fields it
' changes. A concept flagged as captured takes a manually entered amount from Cap1, or in some
' functions the first nonzero of Cap1 to Cap3. Otherwise the amount is derived from other
' concepts, the worker record, global parameters and lookup tables. Several functions read totals
' that others write, such as "52A" after "52" or "55" reading "52", so results depend on the order
' the caller runs them in. Any exception is caught and shown in a message box, leaving the
' concepts as far as they had been updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONCEPTO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "52" from the rate row in dbPORCIMSS in force at the period start and
    ''' stores the IV and CV share separately in "52A".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object
        Try
            Dim miConcepto As CLS_CONCEPTO
            Dim oPrestamo As CLS_TRABAJADORc
            Dim mES_problema As Integer
            Dim mDIAS_BIMESTRE As Integer
            Dim mDiaUmaBim As Double
            Dim mDiaSalminBim As Double
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            Dim mDIAS_MES As Integer
            Dim feWxs As Integer
            Dim es_prjv As Integer
            Dim datErow As DataRow()
            Dim dtrOW As DataRow
            Dim Cuota_fija As Double
            Dim Excedente_del_salario_minimo As Double
            Dim Prestaciones_en_dinero As Double
            Dim invalidez_y_vid_patronal As Double
            Dim Cesantia_y_Vejez_patronal As Double
            Dim Cesantia_y_Vejez_inv_vida As Integer
            Dim Incapacidad_y_vida_patronal As Integer
            Dim DiasTrabBimIMSS As Integer
            Dim Dias_inc_issste As Integer
            Dim diasImssBim As Integer
            Dim DiasIvBim As Integer
            Dim DiasCvBim As Integer
            Dim feWxs2 As Integer

            mCONCEPTOS_ = mCONCEPTOS
            oPrestamo = mTRABAJADOR
            mANUALES_ = mANUALES

            ' The daily reference value is the UMA when concept "52" has AplicaUma = "SI",
            ' otherwise the minimum wage parameter. It is used below both for the three-times
            ' threshold and for the two salary caps.
            mDiaUmaBim = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mDiaSalminBim = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Length of the month that contains the period start; only a 31-day month can trigger
            ' the extra day further down.
            mDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Starts from the monthly accumulated DAUS and removes the incapacity, DIASM and DIAST
            ' days, all taken from the annual collection.
            feWxs = mANUALES_("DAUS").AcumuladoMensual
            feWxs = feWxs - (mANUALES_("DINCAP").AcumuladoMensual + mANUALES_("DIASM").AcumuladoMensual + mANUALES_("DIAST").AcumuladoMensual)
            ' mES_problema still holds its default 0 at this test, so the else branch runs and
            ' feWxs becomes 0. As a result feWxs2 reduces to es_prjv clamped at 0.
            If mES_problema >= 7 Then
                feWxs = feWxs - 7
            Else
                feWxs = 0
            End If
            ' es_prjv is this period's DAUS net of incapacity, DIASM and DIAST days. Example: DAUS
            ' 3 and DINCAP 2 give 1, which is later taken off the IV and CV day counts.
            es_prjv = mCONCEPTOS_("DAUS").Total
            es_prjv = es_prjv - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            feWxs2 = feWxs + es_prjv
            feWxs2 = IIf(feWxs2 < 0, 0, feWxs2)
            '''''''Dias Imss del Bimestre
            ''''''Dias del Periodo con Subsidio


            mDIAS_BIMESTRE = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total

            ' feWxs is reused here as a one-day flag. It is set in a 31-day month for Q or M
            ' period categories at month end, for category "C" workers, when PagoConfianza is on
            ' and operacion is "N".
            feWxs = 0
            If mDIAS_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oPrestamo.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                feWxs = 1
            End If
            miConcepto = mCONCEPTOS("52")
            mDIAS_BIMESTRE = mDIAS_BIMESTRE + feWxs

            ' The first three day counts are the same: DVIG plus DPEND plus the extra day, less
            ' incapacity, DIASM and DIAST days. IV and CV also subtract es_prjv. Example: 15 days,
            ' DINCAP 2, es_prjv 1 gives 13 and 12.
            Dias_inc_issste = mDIAS_BIMESTRE - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DiasTrabBimIMSS = mDIAS_BIMESTRE - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            '-- Dias IMSS  (Dias Trabajados)
            diasImssBim = mDIAS_BIMESTRE - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DiasIvBim = mDIAS_BIMESTRE - es_prjv - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DiasCvBim = mDIAS_BIMESTRE - es_prjv - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

            ' Negative counts are clamped to 0, so a period with more absences than days yields no
            ' charge rather than a credit.
            Dias_inc_issste = IIf(Dias_inc_issste < 0, 0, Dias_inc_issste)
            DiasTrabBimIMSS = IIf(DiasTrabBimIMSS < 0, 0, DiasTrabBimIMSS)
            diasImssBim = IIf(diasImssBim < 0, 0, diasImssBim)
            DiasIvBim = IIf(DiasIvBim < 0, 0, DiasIvBim)
            DiasCvBim = IIf(DiasCvBim < 0, 0, DiasCvBim)

            ' A captured amount wins: the first nonzero of Cap1, Cap2 or Cap3, else 0. Only a Cap1
            ' amount is also added to DNOM, which d_56_CreditoInfonavit later reads as part of its
            ' day base.
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                    mCONCEPTOS("DNOM").Total += miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                Dim SUMA_52, T_DAT_DT As Double
                ' Workers at or below the minimum wage parameter get 0. "52A" is not written on
                ' this branch, so it keeps whatever value it already had.
                If oPrestamo.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS_("52").Total = 0
                Else
                    T_DAT_DT = (mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total + mCONCEPTOS_("30").Total) / 365
                    SUMA_52 = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / mDIAS_BIMESTRE
                    '-------------- Calculados--------------
                    Dim Sueldo_integrado As Double = oPrestamo.SueldoIntegrado
                    'consulta de las tablas de porcentajes en la BD
                    datErow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' The filter keeps rows dated on or before the period start and sorts them
                    ' newest first, so row 0 holds the rates in force at that date. With no match
                    ' every rate stays 0, and all five parts come out 0.
                    If datErow.Length > 0 Then
                        dtrOW = datErow(0)
                        ' A DBNull column falls back to 0. IIf evaluates both arms, which does no
                        ' harm here because reading a null column does not throw.
                        Cuota_fija = IIf(Not IsDBNull(dtrOW("cpt")), dtrOW("cpt"), 0)
                        Excedente_del_salario_minimo = IIf(Not IsDBNull(dtrOW("pdt")), dtrOW("pdt"), 0)
                        Prestaciones_en_dinero = IIf(Not IsDBNull(dtrOW("crpt")), dtrOW("crpt"), 0)
                        invalidez_y_vid_patronal = IIf(Not IsDBNull(dtrOW("ivt")), dtrOW("ivt"), 0)
                        Cesantia_y_Vejez_patronal = IIf(Not IsDBNull(dtrOW("cvt")), dtrOW("cvt"), 0)
                        ' These two cap multipliers are Integer variables, so a fractional table
                        ' value is rounded to a whole number when it is assigned.
                        Cesantia_y_Vejez_inv_vida = IIf(Not IsDBNull(dtrOW("cvst")), dtrOW("cvst"), 0)
                        Incapacidad_y_vida_patronal = IIf(Not IsDBNull(dtrOW("ivst")), dtrOW("ivst"), 0)
                    End If

                    Dim VX1, VX2, VX3, VX4, VX5 As Double

                    ' This part charges only on the salary above three daily reference values.
                    ' Example: salary 500, reference 100, cpt 1.1 and 10 days give
                    ' (500-300)*0.011*10 = 22. At or below 300 the result is negative and is
                    ' clamped to 0.
                    VX1 = (Sueldo_integrado - mDiaUmaBim * 3) * (Cuota_fija / 100) * Dias_inc_issste
                    If VX1 < 0 Then VX1 = 0

                    ' VX2 and VX3 apply the pdt and crpt percentages to the full integrated salary
                    ' over their day counts, with no threshold.
                    VX2 = (Sueldo_integrado) * (Excedente_del_salario_minimo / 100) * DiasTrabBimIMSS
                    VX3 = (Sueldo_integrado) * (Prestaciones_en_dinero / 100) * diasImssBim

                    ' The salary is capped at the ivst multiplier times the daily reference value.
                    ' Example: a multiplier of 25 with reference 100 gives a cap of 2500, so a
                    ' salary of 3000 is charged on 2500 and a salary of 500 on 500.
                    If oPrestamo.SueldoIntegrado >= Incapacidad_y_vida_patronal * mDiaUmaBim Then
                        VX4 = mDiaUmaBim * Incapacidad_y_vida_patronal * (invalidez_y_vid_patronal / 100) * DiasIvBim
                    Else
                        VX4 = oPrestamo.SueldoIntegrado * (invalidez_y_vid_patronal / 100) * DiasIvBim
                    End If

                    ' Same cap rule, using the cvst multiplier with the cvt percentage over
                    ' DiasCvBim.
                    If oPrestamo.SueldoIntegrado >= Cesantia_y_Vejez_inv_vida * mDiaUmaBim Then
                        VX5 = mDiaUmaBim * Cesantia_y_Vejez_inv_vida * (Cesantia_y_Vejez_patronal / 100) * DiasCvBim
                    Else
                        VX5 = oPrestamo.SueldoIntegrado * (Cesantia_y_Vejez_patronal / 100) * DiasCvBim
                    End If

                    If VX1 < 0 Then VX1 = 0

                    ' "52" holds all five parts, while "52A" gets only VX4 + VX5, so the amount in
                    ' "52A" is already included in "52".
                    mCONCEPTOS_("52").Total = (VX1) + (VX2) + VX3 + VX4 + VX5
                    mCONCEPTOS_("52A").Total = VX4 + VX5
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces the share that d_52_Imss wrote into "52A". Otherwise Total is left
    ''' as it is, and Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("52A").Capturado Then
                mCONCEPTOS_("52A").Total = mCONCEPTOS_("52A").Cap1
            End If
            mCONCEPTOS_("52A").Exento = 0
            mCONCEPTOS_("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For "52D", only a captured Cap1 sets Total, and Exento and Gravado are zeroed either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("52D").Capturado Then
                mCONCEPTOS_("52D").Total = mCONCEPTOS_("52D").Cap1
            End If
            mCONCEPTOS_("52D").Exento = 0
            mCONCEPTOS_("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps "53" and "45" equal. A captured Cap1 is written to both; otherwise "53" copies "45".
    ''' Functions that read "45" after this one therefore see the captured amount.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("53").Capturado Then
                mCONCEPTOS_("53").Total = mCONCEPTOS_("53").Cap1
                mCONCEPTOS_("45").Total = mCONCEPTOS_("53").Cap1
            Else
                mCONCEPTOS_("53").Total = mCONCEPTOS_("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For "53A", a captured Cap1 sets Total, and Exento and Gravado are zeroed on every run that
    ''' reaches them.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("53A").Capturado Then
                mCONCEPTOS_("53A").Total = mCONCEPTOS_("53A").Cap1
            End If
            mCONCEPTOS_("53A").Exento = 0
            mCONCEPTOS_("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "53B" changes only when it is captured; otherwise its Total is left untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("53B").Capturado Then
                mCONCEPTOS_("53B").Total = mCONCEPTOS_("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "53C" follows the same rule: only a captured Cap1 changes Total.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("53C").Capturado Then
                mCONCEPTOS_("53C").Total = mCONCEPTOS_("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, "53D" is derived only for company "002" at month end with TipoFactor SPA,
    ''' SNA or SMB. In every other case its Total is not changed.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            If mCONCEPTOS_("53D").Capturado Then
                mCONCEPTOS_("53D").Total = mCONCEPTOS_("53D").Cap1
            Else
                If mTRABAJADOR_.ClaveCompania.Trim = "002" _
                And mPERIODO_.IsMesFin _
                And (mTRABAJADOR_.TipoFactor.Trim = "SPA" Or mTRABAJADOR_.TipoFactor.Trim = "SNA" Or mTRABAJADOR_.TipoFactor.Trim = "SMB") Then
                    ' Takes one thousandth of "53"; for example, 2000 gives 2. It reads "53" as it
                    ' currently stands, so d_53_VALES_DESPENSA_ needs to run first to supply this
                    ' period's value.
                    mCONCEPTOS_("53D").Total = mCONCEPTOS_("53").Total * (1 / 1000)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "54" and "54A" always move together. A captured Cap1 of zero leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            If mCONCEPTOS_("54").Capturado Then
                If mCONCEPTOS_("54").Cap1 <> 0 Then
                    mCONCEPTOS_("54").Total = mCONCEPTOS_("54").Cap1
                    mCONCEPTOS_("54A").Total = mCONCEPTOS_("54").Cap1
                End If
            Else
                ' When not captured, both mirror concept "42", and both are forced to 0 when
                ' TipoNomina is 6.
                mCONCEPTOS_("54").Total = mCONCEPTOS_("42").Total
                mCONCEPTOS_("54A").Total = mCONCEPTOS_("42").Total
                If mPERIODO_.TipoNomina = 6 Then
                    mCONCEPTOS_("54").Total = 0
                    mCONCEPTOS_("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "54D" changes only through a captured Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("54D").Capturado Then
                mCONCEPTOS_("54D").Total = mCONCEPTOS_("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim Total_Imps_Local As Double

            If mCONCEPTOS_("55").Capturado Then
                mCONCEPTOS_("55").Total = mCONCEPTOS_("55").Cap1
            Else
                ' The local tax total passed on is the sum of "51", "51B" and "51C"; "51A" goes in
                ' its own argument.
                Total_Imps_Local = mCONCEPTOS_("51").Total + mCONCEPTOS_("51B").Total + mCONCEPTOS_("51C").Total
                ' LoadKardexBasico runs on the worker before the shared calculation. That
                ' calculation receives company, worker key, payroll type as text, period key, the
                ' PERC, "52" and NOGR totals, and zeros for six further arguments.
                mTRABAJADOR_.LoadKardexBasico()
                mCONCEPTOS_("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR_.ClaveCompania, mTRABAJADOR_.Clave, CStr(mPERIODO_.TipoNomina), mPERIODO_.Clave, mCONCEPTOS_("PERC").Total, Total_Imps_Local, mCONCEPTOS_("51A").Total, mCONCEPTOS_("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS_("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes credit deduction "56" by TipoCredito 1 to 4 from a day base and the worker's
    ''' ValorCredito. Tipo_mov_infonavit = 1 forces 0, and any other TipoCredito leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim miConcepto As CLS_CONCEPTO
            Dim oPrestamo As CLS_TRABAJADORc
            Dim mES_problema As Double
            Dim mDIAS_BIMESTRE As Double
            Dim Miss1 As Integer
            Dim sqlstr As String
            Dim datErow As DataRow()
            Dim MesActual As Integer
            Dim mDiaUmaBim As Double
            Dim piltra As Double = 0 'Porcentaje correcto de descuento Credito Infonavit
            Dim mCuotaCreditoInfonavit As Double = 0
            oPrestamo = mTRABAJADOR

            ' This is the divisor for type 2: 30 for category "C", and the real month length
            ' otherwise. Example: 3000 over 15 days gives 1500 for "C" and about 1451.6 in a
            ' 31-day month.
            mES_problema = IIf(oPrestamo.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
            MesActual = 0
            ' Same one-day rule as in d_52_Imss, but without the operacion check. Only the
            ' non-proportional day base adds it.
            If DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oPrestamo.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                MesActual = 1
            End If
            miConcepto = mCONCEPTOS("56")

            ' A captured amount uses the first nonzero of Cap1, Cap2 or Cap3, else 0.
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    miConcepto.Total = 0
                Else
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        'Obtiene los Dias trabajados Mensual ó Bimestrales
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            ' Starts from DiasCalculoInfonavit and subtracts one day for each
                            ' absence row of type F, O, P, R or S and each incapacity row of type
                            ' I, M or T. Only rows dated from the credit start through the period
                            ' end count, and the result is floored at 0. Quotes in the worker key
                            ' are doubled so the filter string stays valid.
                            mDIAS_BIMESTRE = mTRABAJADOR.DiasCalculoInfonavit
                            sqlstr = "(cve146='" & oPrestamo.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(oPrestamo.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            datErow = MOD_TABLAS.gdtFALTAS.Select(sqlstr)
                            Miss1 = datErow.Length
                            sqlstr = "(CLAVE_TRABAJADOR='" & oPrestamo.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(oPrestamo.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            datErow = MOD_TABLAS.gdtINCAPACIDADES.Select(sqlstr)
                            Miss1 = Miss1 + datErow.Length
                            mDIAS_BIMESTRE = mDIAS_BIMESTRE - Miss1
                            If mDIAS_BIMESTRE <= 0 Then mDIAS_BIMESTRE = 0
                        Else
                            ' Otherwise the base is DNOM + DVAC + DIASC + DPEND + SEPD, plus the
                            ' month-end day.
                            mDIAS_BIMESTRE = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            mDIAS_BIMESTRE = mDIAS_BIMESTRE + MesActual
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the fixed cutoff take their percentage
                            ' from gdtDESCUENTOsINFONAVIT. Veces is the salary in daily reference
                            ' units, and the chosen band satisfies Rango_inferior < Veces <=
                            ' Rango_superior. Example: 350 / 100 = 3.5.
                            If oPrestamo.FechaOtorgamiento <= #1/30/1998# Then
                                mDiaUmaBim = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim Veces As Double = oPrestamo.SueldoIntegrado / mDiaUmaBim
                                Dim _datErow As DataRow()
                                _datErow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Veces & " AND Rango_superior >= " & Veces)
                                If _datErow.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 picks the matching column, and any
                                    ' other value is used as the percentage itself. With no
                                    ' matching band, piltra stays 0 and the deduction is 0.
                                    If oPrestamo.ValorCredito = 20 Then
                                        piltra = _datErow(0)("20%")
                                    ElseIf oPrestamo.ValorCredito = 25 Then
                                        piltra = _datErow(0)("25%")
                                    ElseIf oPrestamo.ValorCredito = 30 Then
                                        piltra = _datErow(0)("30%")
                                    Else
                                        piltra = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Credits granted after the cutoff use ValorCredito directly as
                                ' the percentage.
                                piltra = mTRABAJADOR.ValorCredito
                            End If

                            ' Applies the percentage to the integrated salary over the day base.
                            ' Example: piltra 20, salary 400 and 30 days give 20*400*30/100 =
                            ' 2400.
                            miConcepto.Total = piltra * (mTRABAJADOR.SueldoIntegrado * mDIAS_BIMESTRE) / 100
                            mCuotaCreditoInfonavit = (mTRABAJADOR.SueldoIntegrado * (piltra / 100))
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' Type 2 prorates a fixed amount by days, using the divisor chosen
                            ' above.
                            miConcepto.Total = (mTRABAJADOR.ValorCredito / mES_problema) * mDIAS_BIMESTRE
                            mCuotaCreditoInfonavit = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            Dim SubsidioHipotecario As Double
                            ' Type 3 uses a positive FactorSubcidio as the daily factor. The
                            ' amount is factor × ValorCredito × 2 / Dias_Bim × days; for example,
                            ' 100, 5, 60 and 30 days give 500.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                SubsidioHipotecario = gPARAMS02.FactorSubcidio

                                miConcepto.Total = (SubsidioHipotecario * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * mDIAS_BIMESTRE
                                mCuotaCreditoInfonavit = SubsidioHipotecario * mTRABAJADOR.ValorCredito / 30
                            Else
                                Dim mFactorDiaCreditoInfonavit As Double

                                ' Without FactorSubcidio, the UMA or the minimum wage (chosen by
                                ' AplicaUma on "56") is the factor in the same formula.
                                mFactorDiaCreditoInfonavit = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                miConcepto.Total = (mFactorDiaCreditoInfonavit * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * mDIAS_BIMESTRE
                                mCuotaCreditoInfonavit = mFactorDiaCreditoInfonavit * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "56B" changes only through a captured Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("56B").Capturado Then
                mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is not checked here. The first nonzero of Cap1, Cap2 or Cap3 becomes Total, and if
    ''' all three are zero Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("56A").Cap1 <> 0 Then
                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap1
            ElseIf mCONCEPTOS_("56A").Cap2 <> 0 Then
                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap2
            ElseIf mCONCEPTOS_("56A").Cap3 <> 0 Then
                mCONCEPTOS_("56A").Total = mCONCEPTOS_("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
