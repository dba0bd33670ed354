' Computes the payroll deduction concepts 52 through 56B for one worker and one period by reading
' and overwriting Total values in the shared concepts collection passed in. Most methods follow
' one pattern: if a concept is flagged Capturado, a manually captured amount (Cap1, or the first
' nonzero of Cap1 to Cap3) replaces the result; otherwise the amount comes from other concepts'
' Totals, worker fields, gPARAMS02 parameters or global data tables. Several methods read Totals
' that other concepts produce (45, 42, 53, the 51 series, PERC, NOGR and 52), so those must
' already be computed when these run. Each method catches its own exceptions and shows them in a
' message box, so a failure leaves whatever Totals were already written and the run continues.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CLASS_PROCESOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.Viatico_Bitacora
Imports LORVAVEX.ZALBENO.CALCULO.FONACOT
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL_VTA_030
        Implements I_FORMULARIO

        ''' <summary>
        ''' Computes the IMSS worker contribution as concept 52 and its capped subtotal as concept
        ''' 52A. It uses the integrated daily wage, the day concepts of this payroll and the latest
        ''' rate row in dbPORCIMSS. The operacion argument only affects whether a paid Sunday is
        ''' added.
        ''' </summary>
        Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal operacion As String)
            Try

                Dim mCONCEPTO As CLS_CONCEPTO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
                Dim mCONCEPTOS_MANUALES As CLS_COLLECTION_CONCEPTOS
                Dim mCONCEPTOS_SUELDO() As System.Data.DataRow
                Dim mCONCEPTOS_SUELDO_ As System.Data.DataRow
                Dim p_com_ext As Double
                Dim p_ret_inv_vid As Double
                Dim p_ces_vej As Double
                Dim p_gu_df_eyg As Double
                Dim p_gu_inc_eyg As Double
                Dim Tope_Aportacion As Integer
                Dim Tope_Invalidez As Integer
                Dim FactorCaptura As Double
                With mCONCEPTOS
                    mCONCEPTOS_ = mCONCEPTOS
                    mTRABAJADOR_ = mTRABAJADOR
                    mCONCEPTOS_MANUALES = mANUALES
                    ' FactorCaptura is the daily UMA when concept 52 has AplicaUma "SI", otherwise
                    ' the minimum wage. It is the unit for the three-times threshold of the excess
                    ' component and for both contribution caps below.
                    FactorCaptura = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim SalarioMinimoDiario As Double = IIf(mCONCEPTOS_("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim D_mpr As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim d_inhab As Integer = 0
                    d_inhab = mCONCEPTOS_MANUALES("DAUS").AcumuladoMensual
                    d_inhab = d_inhab - (mCONCEPTOS_MANUALES("DINCAP").AcumuladoMensual + mCONCEPTOS_MANUALES("DIASM").AcumuladoMensual + mCONCEPTOS_MANUALES("DIAST").AcumuladoMensual)

                    Dim mes As Integer = 0

                    If (mes >= 7) Then
                        d_inhab = d_inhab - 7
                    Else
                        d_inhab = 0
                    End If

                    ' Days of this payroll not covered by incapacity or absences: DAUS minus
                    ' DINCAP, DIASM and DIAST. For example, DAUS 2 with DINCAP 1 gives 1. The
                    ' result is subtracted again in dt1 and dt2.
                    Dim d_inhabn As Integer = 0 ' días inhabiles de la nómina 
                    d_inhabn = mCONCEPTOS_("DAUS").Total
                    d_inhabn = d_inhabn - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

                    Dim dt As Integer = d_inhab + d_inhabn
                    dt = IIf(dt < 0, 0, dt)
                    Dim d_vig As Integer = 0 ' containes the number of imss days
                    ' Base contribution days are the DVIG and DPEND Totals of this payroll, plus
                    ' at most one paid Sunday added below.
                    d_vig = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total
                    Dim DomingoPagado As Integer = 0
                    ' One extra day is counted only when all of these hold: the month of the
                    ' period start has 31 days, the period category starts with Q or M, the period
                    ' closes the month, the worker's factor category is "C", PagoConfianza is on
                    ' and operacion is "N".
                    If (D_mpr = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N") Then
                        DomingoPagado = 1

                    End If
                    mCONCEPTO = mCONCEPTOS("52")
                    d_vig = d_vig + DomingoPagado
                    Dim d_real As Integer = 0 ' d_vig - (dincap+diasm+diast)
                    Dim d_real1 As Integer = 0
                    Dim d_real2 As Integer = 0
                    Dim dt1 As Integer = 0
                    Dim dt2 As Integer = 0


                    ' Contribution days net of incapacity and absences; they are clamped to zero
                    ' below. For example, d_vig 15 with DINCAP 2, DIASM 1 and DIAST 0 gives 12.
                    ' The same value feeds the excess, disability-life and nursery components.
                    d_real = d_vig - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
                    d_real1 = d_vig - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
                    d_real2 = d_vig - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
                    ' The days for the two capped components also drop d_inhabn. With the numbers
                    ' above and d_inhabn 1, dt1 = dt2 = 11; a negative result becomes 0.
                    dt1 = d_vig - d_inhabn - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
                    dt2 = d_vig - d_inhabn - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

                    d_real = IIf(d_real < 0, 0, d_real)
                    d_real1 = IIf(d_real1 < 0, 0, d_real1)
                    d_real2 = IIf(d_real2 < 0, 0, d_real2)
                    dt1 = IIf(dt1 < 0, 0, dt1)
                    dt2 = IIf(dt2 < 0, 0, dt2)

                    ' A captured amount takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if
                    ' all are zero. Only the Cap1 path also adds the amount to the DNOM Total.
                    ' Concept 52A is not touched on this path.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                            mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' Workers whose daily wage does not exceed the minimum wage get 52 = 0,
                        ' and 52A keeps its previous value.
                        If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS_("52").Total = 0
                        Else
                            Dim PRIMA_VAC = (mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total + mCONCEPTOS_("30").Total) / 365
                            Dim prima_dominical = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / d_vig
                            Dim si = mTRABAJADOR_.SueldoIntegrado
                            '*************************************************************** inicio parametros imss
                            mCONCEPTOS_SUELDO = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            ' The filter keeps rate rows dated up to now, sorted newest first, so
                            ' row 0 is the rate set currently in force. If no row exists, every
                            ' rate and cap stays 0, and each component, and therefore 52 and 52A,
                            ' comes out 0.
                            If mCONCEPTOS_SUELDO.Length > 0 Then
                                mCONCEPTOS_SUELDO_ = mCONCEPTOS_SUELDO(0)
                                ' Each column holds a percentage that is divided by 100 below; a
                                ' DBNull becomes 0. The two caps are stored in Integer variables,
                                ' so a fractional table value is rounded on assignment.
                                p_com_ext = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("cpt")), mCONCEPTOS_SUELDO_("cpt"), 0)
                                p_ret_inv_vid = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("pdt")), mCONCEPTOS_SUELDO_("pdt"), 0)
                                p_gu_df_eyg = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("crpt")), mCONCEPTOS_SUELDO_("crpt"), 0)
                                p_gu_inc_eyg = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("ivt")), mCONCEPTOS_SUELDO_("ivt"), 0)
                                p_ces_vej = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("cvt")), mCONCEPTOS_SUELDO_("cvt"), 0)
                                Tope_Aportacion = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("cvst")), mCONCEPTOS_SUELDO_("cvst"), 0)
                                Tope_Invalidez = IIf(Not IsDBNull(mCONCEPTOS_SUELDO_("ivst")), mCONCEPTOS_SUELDO_("ivst"), 0)
                            End If
                            ' The excess component charges only the part of the integrated wage
                            ' above three times FactorCaptura. For example, si 500, FactorCaptura
                            ' 100, rate 0.4 and d_real 12 give (500 - 300) * 0.004 * 12 = 9.6. A
                            ' wage below the threshold gives a negative value, which is reset to
                            ' 0.
                            Dim _prestaciones As Double = (si - (FactorCaptura * 3.0)) * (p_com_ext / 100.0) * d_real
                            If _prestaciones < 0 Then
                                _prestaciones = 0
                            End If
                            ' These two components apply their rates to the full integrated wage
                            ' with no cap.
                            Dim _infonavit As Double = si * (p_ret_inv_vid / 100.0) * d_real1
                            Dim _guarderias As Double = si * (p_gu_df_eyg / 100.0) * d_real2
                            Dim _iva_infonavit As Double
                            ' The wage is capped at Tope_Invalidez times FactorCaptura. For
                            ' example, a cap of 25 with FactorCaptura 100 limits a wage of 3000 to
                            ' 2500; at rate 0.625 and 11 days this gives 2500 * 0.00625 * 11 =
                            ' 171.875.
                            If mTRABAJADOR_.SueldoIntegrado >= (Tope_Invalidez * FactorCaptura) Then
                                _iva_infonavit = FactorCaptura * Tope_Invalidez * (p_gu_inc_eyg / 100.0) * dt1

                            Else
                                _iva_infonavit = (mTRABAJADOR_.SueldoIntegrado) * (p_gu_inc_eyg / 100.0) * dt1
                            End If
                            Dim _treta_ces_vej As Double
                            ' The same cap rule applies, using Tope_Aportacion, the p_ces_vej rate
                            ' and dt2.
                            If mTRABAJADOR_.SueldoIntegrado >= (Tope_Aportacion * FactorCaptura) Then
                                _treta_ces_vej = FactorCaptura * Tope_Aportacion * (p_ces_vej / 100.0) * dt2
                            Else
                                _treta_ces_vej = (mTRABAJADOR_.SueldoIntegrado) * (p_ces_vej / 100.0) * dt2
                            End If
                            If _prestaciones < 0 Then
                                _prestaciones = 0
                            End If
                            ' Concept 52 is the sum of all five components. 52A holds only the two
                            ' capped ones, so 52A is always part of 52 on this path.
                            mCONCEPTOS_("52").Total = _prestaciones + _infonavit + _guarderias + _iva_infonavit + _treta_ces_vej
                            mCONCEPTOS_("52A").Total = _iva_infonavit + _treta_ces_vej
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_52_IMSS_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Finalizes concept 52A. A captured Cap1 replaces the value written by d_52_Imss, so this
        ''' method must run after d_52_Imss; the reverse order would overwrite the capture. Exento
        ''' and Gravado are reset to 0 whether or not the concept is captured.
        ''' </summary>
        Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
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
                MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Concept 52D gets a value only from a captured Cap1; otherwise its Total stays as it was.
        ''' Exento and Gravado are always reset to 0.
        ''' </summary>
        Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Concept 53 mirrors concept 45. A captured Cap1 is written to both 53 and 45. Otherwise
        ''' 53 copies the current 45 Total, so concept 45 must be computed first.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Concept 53A keeps its Total unless Cap1 is captured. Exento and Gravado are reset to 0
        ''' in every case.
        ''' </summary>
        Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Only a captured Cap1 sets concept 53B; otherwise its Total is left unchanged.
        ''' </summary>
        Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("53B").Capturado Then
                        .Item("53B").Total = .Item("53B").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Only a captured Cap1 sets concept 53C; otherwise its Total is left unchanged.
        ''' </summary>
        Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("53C").Capturado Then
                        .Item("53C").Total = .Item("53C").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Apart from a captured Cap1, concept 53D is set only for company "002" in a month-closing
        ''' period with TipoFactor SPA, SNA or SMB. In that case it is 0.1% of the concept 53 Total:
        ''' 53 = 1500 gives 1.5. All other workers keep the previous Total, so 53 must already be
        ''' computed.
        ''' </summary>
        Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("53D").Capturado Then
                        .Item("53D").Total = .Item("53D").Cap1
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                            .Item("53D").Total = .Item("53").Total * 0.001
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Concepts 54 and 54A are always set together to the same amount. If the concept is
        ''' captured with Cap1 zero, both are left unchanged. If it is not captured, both copy the
        ''' concept 42 Total, and payrolls of type NA force both to 0.
        ''' </summary>
        Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("54").Capturado Then
                        If mCONCEPTOS("54").Cap1 <> 0 Then
                            .Item("54").Total = .Item("54").Cap1
                            .Item("54A").Total = .Item("54").Cap1
                        End If
                    Else
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total
                        If mPERIODO.TipoNomina = TiposdeNomina.NA Then
                            .Item("54").Total = 0
                            .Item("54A").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Only a captured Cap1 sets concept 54D; otherwise its Total is left unchanged.
        ''' </summary>
        Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("54D").Capturado Then
                        .Item("54D").Total = .Item("54D").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Without a capture, concept 55 is delegated to CalculaPensionAlimenticia. It receives
        ''' PERC, the sum of 51, 51B and 51C, 51A, 52 and NOGR, so all of those must be final before
        ''' this runs. LoadKardexBasico is called on the worker first.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        Dim IMSSINFONACOT = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                        mTRABAJADOR.LoadKardexBasico()

                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, IMSSINFONACOT, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Computes the Infonavit credit deduction as concept 56, from the credit type, the credit
        ''' value and the paid days, with the period as the With target.
        ''' </summary>
        Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim mCONCEPTO As CLS_CONCEPTO
            Try
                With mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                ' For a worker with factor category "C" a month counts as 30 days; otherwise it
                ' uses the real days of the start month. It is the divisor for fixed-amount
                ' credits. For example, 900 per month over 30 days with 15 paid days gives 450.
                Dim DMPR As Double = IIf(mTRABAJADOR_.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month))

                    Dim DiasPagados As Double
                    Dim valor As Double = 0
                    Dim DomingoPagado As Integer = 0
                ' Uses the same paid-Sunday conditions as concept 52, except that there is no
                ' operacion check.
                If (Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR_.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) Then
                    DomingoPagado = 1
                    End If
                    mCONCEPTO = mCONCEPTOS("56")
                With mPERIODO
                    ' The first nonzero of Cap1, Cap2 and Cap3 wins, or 0 if all are zero. Unlike
                    ' concept 52, no other concept is updated.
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
                        ' Tipo_mov_infonavit 1 zeroes the deduction. A credit type outside 1 to 4
                        ' leaves the Total unchanged.
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            mCONCEPTO.Total = 0
                        Else
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Proportional mode starts from DiasCalculoInfonavit and subtracts
                                ' one day per absence row and per incapacity row, counting from
                                ' the credit start through the period end, with a floor of 0. For
                                ' example, 30 days with 2 absence rows and 1 incapacity row gives
                                ' 27.
                                If mTRABAJADOR.InfonavitProporcional Then
                                    DiasPagados = mTRABAJADOR.DiasCalculoInfonavit

                                    Dim CC As String
                                    Dim lFALTAS() As DataRow
                                    Dim lINCAPACIDADES() As DataRow
                                    Dim Num_dias As Integer

                                    ' Single quotes in the worker key are doubled so the DataTable
                                    ' filter expression stays well formed. Dates are formatted
                                    ' dd/MM/yyyy, and only absence types F, O, P, R and S are
                                    ' counted.
                                    CC = "(cve146='" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    lFALTAS = gdtFALTAS.Select(CC)
                                    Num_dias = lFALTAS.Length

                                    CC = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    lINCAPACIDADES = gdtINCAPACIDADES.Select(CC)

                                    Num_dias += lINCAPACIDADES.Length
                                    DiasPagados -= Num_dias
                                    If DiasPagados <= 0 Then
                                        DiasPagados = 0
                                    End If
                                Else
                                    ' Non-proportional mode pays for the days of this payroll:
                                    ' DNOM, DVAC, DIASC, DPEND and SEPD, plus the possible paid
                                    ' Sunday.
                                    DiasPagados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    DiasPagados += DomingoPagado
                                End If
                                ' Types 1 and 4 are percentage credits: the deduction is valor
                                ' percent of the integrated wage times the paid days.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                        Dim UMI As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' VSMG expresses the integrated wage in multiples of UMA
                                        ' or minimum wage; for example, 450 / 100 = 4.5. The
                                        ' lookup picks the row whose lower bound is below VSMG and
                                        ' whose upper bound is at or above it.
                                        Dim VSMG = mTRABAJADOR.SueldoIntegrado / UMI
                                        Dim mENCONTRADOS() As System.Data.DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSMG & " AND Rango_superior >= " & VSMG)
                                        If mENCONTRADOS.Length > 0 Then
                                            ' Only credit values 20, 25 and 30 map to table
                                            ' columns; any other value is used as the percentage
                                            ' directly. If no range row matches, valor stays 0 and
                                            ' the deduction is 0.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                valor = mENCONTRADOS(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                valor = mENCONTRADOS(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                valor = mENCONTRADOS(0).Item("30%")
                                            Else
                                                valor = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        valor = mTRABAJADOR.ValorCredito
                                    End If

                                    ' For example, valor 20, integrated wage 450 and 15 paid days
                                    ' give 20 * (450 * 15) / 100 = 1350.
                                    mCONCEPTO.Total = valor * (mTRABAJADOR.SueldoIntegrado * DiasPagados) / 100
                                    Dim SueldoIntegrado_ = mTRABAJADOR.SueldoIntegrado
                                    Dim PorcentajeDescuento = valor / 100
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Type 2 is a fixed monthly amount prorated per day, using
                                    ' DMPR as the month length.
                                    mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / DMPR) * DiasPagados
                                    Dim ImporteIntegral As Double = mTRABAJADOR.ValorCredito
                                    Dim ImporteDiario_ = ImporteIntegral / 30
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    Dim SalarioMinimo_ As Double
                                    ' Type 3 multiplies the credit value by a base, either
                                    ' FactorSubcidio when it is positive or else UMA or the
                                    ' minimum wage. It doubles the result for two months, spreads
                                    ' it over Dias_Bim and multiplies by the paid days. For
                                    ' example, 100 * 15 * 2 / 61 * 15 ≈ 737.7.
                                    If gPARAMS02.FactorSubcidio > 0 Then

                                        Dim FactorS As Object = gPARAMS02.FactorSubcidio
                                        mCONCEPTO.Total = ((FactorS * mTRABAJADOR.ValorCredito * 2) / .Dias_Bim) * DiasPagados
                                        Dim ImporteIntegral As Double = (FactorS * mTRABAJADOR.ValorCredito)
                                        Dim ImporteDiario_ = ImporteIntegral / 30
                                    Else
                                        SalarioMinimo_ = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        mCONCEPTO.Total = ((SalarioMinimo_ * mTRABAJADOR.ValorCredito * 2) / (.Dias_Bim)) * DiasPagados
                                        Dim ImporteIntegral As Double = (SalarioMinimo_ * mTRABAJADOR.ValorCredito)
                                        Dim ImporteDiario_ = ImporteIntegral / 30
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message())
            End Try
        End Function

        ''' <summary>
        ''' Only a captured Cap1 sets concept 56B; otherwise its Total is left unchanged.
        ''' </summary>
        Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("56B").Capturado Then
                        .Item("56B").Total = .Item("56B").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message())
            End Try
        End Function
        ''' <summary>
        ''' Concept 56A does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes
        ''' the Total, and if all three are zero the Total is left unchanged.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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
                MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message())
            End Try
        End Function

    End Class
End Namespace
