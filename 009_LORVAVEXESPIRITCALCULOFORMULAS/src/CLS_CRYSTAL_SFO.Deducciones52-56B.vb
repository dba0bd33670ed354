' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' the concept collection, keyed by concept code. Methods either apply a captured amount (Capturado
' with Cap1 to Cap3) or derive a total from other concepts' totals, the worker, global parameters
' and in-memory tables. The concepts are shared, so call order matters: d_52_Imss fills "52" and
' "52A" before d_52A and d_55 read them, and d_53 fills "53" before d_53D reads it. Every method
' catches its own exceptions and shows the message in a message box, which leaves any totals
' written before the failure in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO
#Region "Variables Generales"

#End Region

    ''' <summary>
    ''' Builds concept 52 from five rate components taken from the newest dbPORCIMSS row, and stores
    ''' the two capped components in "52A" as well. A captured value takes the place of the
    ''' calculation. A worker whose SueldoDiario is below the threshold gets 0. The operacion
    ''' argument only affects the extra-day rule.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mCLS_CONCEPTO As CLS_CONCEPTO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Daily base used for the 3x threshold and for the caps: UMA_Diario when concept 52
            ' has AplicaUma exactly "SI", otherwise SalarioMinimoDf.
            Dim mSMG As Double = CType(IIf(mCONCEPTOS1("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
            Dim GarbaVal As Double = CType(IIf(mCONCEPTOS1("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
            ' Taken from the month of FechaInicial (for example, a period starting in a 31-day
            ' month gives 31) and used only by the extra-day rule below.
            Dim DiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'Hacer mas facil
            Dim mdiasim7 As Integer = mCONCEPTOS2("DAUS").AcumuladoMensual
            ' Accumulated monthly absence days from the annual collection, minus the DINCAP, DIASM
            ' and DIAST accumulations.
            mdiasim7 = mdiasim7 - (mCONCEPTOS2("DINCAP").AcumuladoMensual + mCONCEPTOS2("DIASM").AcumuladoMensual + mCONCEPTOS2("DIAST").AcumuladoMensual)
            Dim mDiaIni As Integer
            If mDiaIni >= 7 Then
                mdiasim7 -= 7
            Else
                mdiasim7 = 0
            End If
            ' Period absence days net of the same three day concepts. The result can be negative,
            ' and it is later subtracted from the day counts of the two capped components.
            Dim datot As Integer = mCONCEPTOS1("DAUS").Total
            datot = datot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            Dim garba As Integer = mdiasim7 + datot
            garba = IIf(garba < 0, 0, garba)
            ' Base day count of the period. The extra day is added to it further down.
            Dim mDaysTot As Integer = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DPEND").Total
            Dim mDiasTotCE = 0
            ' Adds one day only when all of these hold: the month has 31 days, Categoria starts
            ' with "Q" or "M", the period is month end, CategoriaFactor is "C", PagoConfianza is
            ' set and operacion is "N".
            If DiasDelMes = 31 And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                mDiasTotCE = 1
            End If
            mCLS_CONCEPTO = mCONCEPTOS("52")
            mDaysTot = mDaysTot + mDiasTotCE
            ' The first three day counts are equal: base days minus DINCAP, DIASM and DIAST.
            ' Example: DVIG 15 plus 1 extra day gives 16, and DINCAP 2 with DIAST 1 leaves 13.
            Dim mDays0 As Integer = mDaysTot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            Dim mDays1 As Integer = mDaysTot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            Dim mDays2 As Integer = mDaysTot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            'ISN
            Dim mDays3 As Integer = mDaysTot - datot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            Dim mDays4 As Integer = mDaysTot - datot - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            ' Each count is clamped at zero, so no component can turn negative because of excess
            ' absences.
            mDays0 = CType(IIf(mDays0 < 0, 0, mDays0), Integer)
            mDays1 = CType(IIf(mDays1 < 0, 0, mDays1), Integer)
            mDays2 = CType(IIf(mDays2 < 0, 0, mDays2), Integer)
            mDays3 = CType(IIf(mDays3 < 0, 0, mDays3), Integer)
            mDays4 = CType(IIf(mDays4 < 0, 0, mDays4), Integer)

            ' The captured path uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero. "52A" is not touched in this path.
            If (mCLS_CONCEPTO.Capturado) Then
                If mCLS_CONCEPTO.Cap1 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap1
                    ' Only a Cap1 value is also added into the DNOM total, and it is added again
                    ' on every call.
                    mCONCEPTOS("DNOM").Total += mCLS_CONCEPTO.Cap1
                ElseIf mCLS_CONCEPTO.Cap2 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap2
                ElseIf mCLS_CONCEPTO.Cap3 <> 0 Then
                    mCLS_CONCEPTO.Total = mCLS_CONCEPTO.Cap3
                Else
                    mCLS_CONCEPTO.Total = 0
                End If
            Else
                ' Compares SueldoDiario, not the integrated salary, against SalarioMinimoDf no
                ' matter what AplicaUma says. Example: a minimum of 100 gives a threshold of
                ' 104.52, so a salary of 104 sets the total to 0 and leaves "52A" unchanged.
                If (mTRAB.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mCONCEPTOS1("52").Total = 0
                Else
                    Dim lmDiaAguinaldo As Double = (mCONCEPTOS1("DVAC").Total * mCONCEPTOS1("21").Total + mCONCEPTOS1("30").Total) / 365
                    Dim lmDiaVacaciones As Double = (mCONCEPTOS1("10").Total + mCONCEPTOS1("19").Total + mCONCEPTOS1("18").Total + mCONCEPTOS1("17").Total + mCONCEPTOS1("45").Total) / mDaysTot
                    ' Integrated daily salary, the base for the three uncapped components.
                    Dim mSD As Double = mTRAB.SueldoIntegrado

                    Dim c_porc As Double
                    Dim e_porc As Double
                    Dim g_porc As Double
                    Dim prima_riesgo_TGP As Double
                    Dim prima_riesgo_TGS As Double
                    Dim prima_riesgo_TGP_SMIG As Integer
                    Dim prima_riesgo_TGS_SMIG As Integer
                    Dim mRows() As DataRow
                    ' The rate row is chosen by the period start date, so recalculating an
                    ' older period applies the latest row whose FECHA is not after that date.
                    mRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    ' When no row is dated on or before the period start, every rate stays 0, so
                    ' the calculated total is 0.
                    If (mRows.Length > 0) Then
                        Dim mROW As DataRow = mRows(0)
                        ' Null columns read as 0. The rates are percentages and are divided by 100
                        ' when used.
                        c_porc = CType(IIf(Not IsDBNull(mROW.Item("cpt")), mROW.Item("cpt"), 0), Double)
                        e_porc = CType(IIf(Not IsDBNull(mROW.Item("pdt")), mROW.Item("pdt"), 0), Double)
                        g_porc = CType(IIf(Not IsDBNull(mROW.Item("crpt")), mROW.Item("crpt"), 0), Double)
                        prima_riesgo_TGP = CType(IIf(Not IsDBNull(mROW.Item("ivt")), mROW.Item("ivt"), 0), Double)
                        prima_riesgo_TGS = CType(IIf(Not IsDBNull(mROW.Item("cvt")), mROW.Item("cvt"), 0), Double)
                        ' The cap multipliers are converted to Integer, so fractional values are
                        ' rounded. The multiplier read from "ivst" caps the "ivt" rate, and the
                        ' one from "cvst" caps the "cvt" rate.
                        prima_riesgo_TGP_SMIG = CType(IIf(Not IsDBNull(mROW.Item("cvst")), mROW.Item("cvst"), 0), Integer)
                        prima_riesgo_TGS_SMIG = CType(IIf(Not IsDBNull(mROW.Item("ivst")), mROW.Item("ivst"), 0), Integer)
                    End If
                    ' Charges only the part of the salary above three times the daily base.
                    ' Example: mSD 500, base 100, rate 1.1 and 13 days give (500 − 300) × 0.011 ×
                    ' 13 = 28.6. A salary below the threshold gives 0.
                    Dim DPTE As Double = (mSD - mSMG * 3) * (c_porc / 100) * mDays0
                    If (DPTE < 0) Then
                        DPTE = 0
                    End If
                    ' Full integrated salary times the "pdt" rate times the day count. The next
                    ' line does the same with the "crpt" rate.
                    Dim DPPE As Double = mSD * (e_porc / 100) * mDays1
                    Dim CaCfIVTV As Double = mSD * (g_porc / 100) * mDays2
                    'mDays3 &&Dias aus+demasias
                    'mDays4 &&Dias a cobrar ISN
                    Dim DPIRTVSMIG As Double
                    Dim DPIRTVSPE As Double
                    ' Caps the salary at multiplier × base. Example: multiplier 25 and base 100
                    ' cap it at 2500, so an SDI of 3000 is charged on 2500 while an SDI of 2000 is
                    ' charged on 2000. Both capped components use the counts that already net out
                    ' datot.
                    If (mTRAB.SueldoIntegrado >= prima_riesgo_TGS_SMIG * mSMG) Then
                        DPIRTVSMIG = mSMG * prima_riesgo_TGS_SMIG * (prima_riesgo_TGP / 100) * mDays3
                    Else
                        DPIRTVSMIG = mTRAB.SueldoIntegrado * (prima_riesgo_TGP / 100) * mDays3
                    End If
                    If (mTRAB.SueldoIntegrado >= prima_riesgo_TGP_SMIG * mSMG) Then
                        DPIRTVSPE = mSMG * prima_riesgo_TGP_SMIG * (prima_riesgo_TGS / 100) * mDays4
                    Else
                        DPIRTVSPE = mTRAB.SueldoIntegrado * (prima_riesgo_TGS / 100) * mDays4
                    End If
                    If (DPTE < 0) Then
                        DPTE = 0
                    End If
                    ' Concept 52 is the sum of all five components. "52A" is the subset made of
                    ' the two capped ones, and d_52A keeps that value unless a captured value
                    ' replaces it.
                    mCONCEPTOS1("52").Total = DPTE + DPPE + CaCfIVTV + DPIRTVSMIG + DPIRTVSPE
                    mCONCEPTOS1("52A").Total = DPIRTVSMIG + DPIRTVSPE
                End If
            End If
        Catch ex As Exception
            ' After the message the method ends without rethrowing, and concept totals keep
            ' whatever had been assigned so far.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces "52A" with Cap1 only when it is captured, even if Cap1 is 0, and otherwise keeps
    ''' the value left by d_52_Imss. Exento and Gravado are always reset to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("52A").Capturado) Then
                mCONCEPTOS1("52A").Total = mCONCEPTOS1("52A").Cap1
            End If
            mCONCEPTOS1("52A").Exento = 0
            mCONCEPTOS1("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for "52D": a captured Cap1 becomes the total, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("52D").Capturado) Then
                mCONCEPTOS1("52D").Total = mCONCEPTOS1("52D").Cap1
            End If
            mCONCEPTOS1("52D").Exento = 0
            mCONCEPTOS1("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps "53" and "45" equal in both paths: a captured Cap1 is written to both, and otherwise
    ''' "53" copies the current "45" total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("53").Capturado) Then
                mCONCEPTOS1("53").Total = mCONCEPTOS1("53").Cap1
                mCONCEPTOS1("45").Total = mCONCEPTOS1("53").Cap1
            Else
                mCONCEPTOS1("53").Total = mCONCEPTOS1("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 becomes the "53A" total, and Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("53A").Capturado) Then
                mCONCEPTOS1("53A").Total = mCONCEPTOS1("53A").Cap1
            End If
            mCONCEPTOS1("53A").Exento = 0
            mCONCEPTOS1("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when "53B" is captured. Otherwise its total, Exento and Gravado stay as they were.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("53B").Capturado) Then
                mCONCEPTOS1("53B").Total = mCONCEPTOS1("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when "53C" is captured. Otherwise the total stays as it was.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("53C").Capturado) Then
                mCONCEPTOS1("53C").Total = mCONCEPTOS1("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a captured value, a total is derived only for company "002" in a month-end period
    ''' with TipoFactor SPA, SNA or SMB. In every other case the "53D" total stays as it was.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            If (mCONCEPTOS1("53D").Capturado) Then
                mCONCEPTOS1("53D").Total = mCONCEPTOS1("53D").Cap1
            Else
                If mTRAB.ClaveCompania.Trim = "002" And mPER.IsMesFin And (mTRAB.TipoFactor.Trim = "SPA" Or mTRAB.TipoFactor.Trim = "SNA" Or mTRAB.TipoFactor.Trim = "SMB") Then
                    ' Reads the "53" total, so d_53 must have run first. Example: 1500 × 0.001 =
                    ' 1.5.
                    mCONCEPTOS1("53D").Total = mCONCEPTOS1("53").Total * 0.001
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes "54" and "54A" together so they always match.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            If (mCONCEPTOS1("54").Capturado) Then
                ' When the concept is captured but Cap1 is 0, neither total is changed.
                If mCONCEPTOS1("54").Cap1 <> 0 Then
                    mCONCEPTOS1("54").Total = mCONCEPTOS1("54").Cap1
                    mCONCEPTOS1("54A").Total = mCONCEPTOS1("54").Cap1
                End If
            Else
                ' Both totals mirror the "42" total, and a TipoNomina of 6 then zeros both.
                mCONCEPTOS1("54").Total = mCONCEPTOS1("42").Total
                mCONCEPTOS1("54A").Total = mCONCEPTOS1("42").Total
                If mPER.TipoNomina = 6 Then
                    mCONCEPTOS1("54").Total = 0
                    mCONCEPTOS1("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when "54D" is captured. Otherwise the total stays as it was.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("54D").Capturado) Then
                mCONCEPTOS1("54D").Total = mCONCEPTOS1("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Either takes the captured Cap1 or delegates to the shared CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            If (mCONCEPTOS1("55").Capturado) Then
                mCONCEPTOS1("55").Total = mCONCEPTOS1("55").Cap1
            Else
                Dim sg As Double
                ' Sums concepts 51, 51B and 51C into one amount that is passed as a single
                ' argument.
                sg = mCONCEPTOS1("51").Total + mCONCEPTOS1("51B").Total + mCONCEPTOS1("51C").Total
                ' Called on the worker before the shared calculation, which receives only the
                ' worker keys and the listed totals.
                mTrab.LoadKardexBasico()
                ' Reads the "52" total, so d_52_Imss must run first. The six middle arguments are
                ' passed as 0, and NOGR goes last.
                mCONCEPTOS1("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTrab.ClaveCompania, mTrab.Clave, CStr(mPER.TipoNomina), mPER.Clave, mCONCEPTOS1("PERC").Total, sg, mCONCEPTOS1("51A").Total, mCONCEPTOS1("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS1("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 from the credit type (TipoCredito 1 to 4), a day count and the worker's
    ''' credit value. A captured amount takes the place of the calculation. Tipo_mov_infonavit 1
    ''' forces 0, and credit types outside 1 to 4 leave the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            ' Divisor for type 2 credits: a fixed 30 when the trimmed CategoriaFactor is "C",
            ' otherwise the real number of days in the start month.
            Dim mDiasMesInf As Double = CType(IIf(mTRAB.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO1.FechaInicial.Year, mPERIODO1.FechaInicial.Month)), Double)
            'Nota: al factor de infonavit no se aplica sdi extra
            'Begin 25102014 se agrega condición para confianza
            Dim m_ProxPMCE As Integer = 0
            ' Feeds the extra-day rule, which matches the one in d_52_Imss except that it does not
            ' check operacion.
            Dim mDiasMesCe As Double = DateTime.DaysInMonth(mPERIODO1.FechaInicial.Year, mPERIODO1.FechaInicial.Month)

            If mDiasMesCe = 31 And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                m_ProxPMCE = 1
            End If


            '27102014 se cambió este criterio por m_prox_pmce, ya que se debía contar el día 31 en periodos quincenales y semanales
            'End 25102014    se agrega condición para confianza
            'No se Aplica habilitamiento de dias por incapacidad,vacaciones u otras ausencias al factor r de credito infonavitver****
            mCONCEPTO = mCONCEPTOS("56")
            '--------------------------------------------------------------------------
            'Hasta el bimestre 6 del 2009, se agregaron los dias descansados, vacaciones o permisos sindicales tomados aparte de las vacaciones.
            'A partir del bimestre 1 del 2010 se regresa a hacer lo que estaba previamente es decir aplica habilitamiento por vacaciones(días trabajados) para asegurar
            'que el trabajador aporte sus cuotas al Imss completas... se debe dar de alta el tipo de mov 1 para que no haga el habilitamiento de los descansados tomados
            'En el 2011 ya no se aplica desde la nomina de Febrero Como regla de fondeo
            If (mCONCEPTO.Capturado) Then
                ' Uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three are zero.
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
                ' A value of 1 skips the calculation and sets the total to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    'Begin 25/02/10 Modificar las consultas para actualizar Infonavit
                    Dim Dias As Double
                    Dim mean As Double
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' In proportional mode, the days start from DiasCalculoInfonavit and lose
                        ' one day for each absence or incapacity row dated from FechaIniciaCredito
                        ' through the period's FechaFinal.
                        If (mTRABAJADOR.InfonavitProporcional) Then
                            Dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim mSql As String
                            '--------------------------------------------------------------------------
                            'Modificar el 02/10/2009, las faltas ya no se deben marcar por máscara en el arhivo 
                            'de control de jornada y el sueldo integrado inicial debe ser válido para siempre, 
                            'Que pasa con el neto si manejaste descuento dentro del pago anterior?
                            'Hacer una captura del tipo mov 2, como un descuento del total?, inhabilitar en el reporte
                            'de movimientos con tipo 2 con la opcion ACLARACION o UNION
                            '--------------------------------------------------------------------------
                            Dim mROWSFALTAS() As DataRow
                            Dim mCount As Integer
                            ' Counts gdtFALTAS rows of type F, O, P, R or S for this worker. The
                            ' next query adds gdtINCAPACIDADES rows of type I, M or T.
                            mSql = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                            & "' and fha194<='" & Format(mPERIODO1.FechaFinal, "dd/MM/yyyy") _
                            & "') and (tipo IN ('F','O','P','R','S'))"
                            mROWSFALTAS = gdtFALTAS.Select(mSql)
                            mCount = mROWSFALTAS.Length
                            'Agregar incapacidades de la 1 a la 6
                            mSql = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" _
                          & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") _
                          & "' and FECHA<='" & Format(mPERIODO1.FechaFinal, "dd/MM/yyyy") _
                          & "') and (tipo in ('I','M','T'))"
                            mROWSFALTAS = gdtINCAPACIDADES.Select(mSql)
                            mCount = mCount + mROWSFALTAS.Length
                            '--------------------------------------------------------------------------
                            Dias -= mCount
                            ' Clamped at zero. Example: 60 days with 3 absences and 2 incapacities
                            ' gives 55.
                            If Dias <= 0 Then
                                Dias = 0
                            End If
                        Else
                            ' In non-proportional mode, the days are DNOM, DVAC, DIASC, DPEND and
                            ' SEPD plus the possible extra day.
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias = Dias + m_ProxPMCE   '25102014
                        End If
                        ' Types 1 and 4 charge a percentage factor of the integrated salary for
                        ' each day.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'Se verifica el factor a aplicar dependiendo de la fecha de otorgamiento
                            Dim tres_UMA As Double
                            Dim SDI_3_UMA As Double
                            Dim arr_UMAS() As DataRow
                            Dim factor_UMAS As Double = 0
                            ' The cutoff date is built from its parts, independent of the
                            ' current culture.
                            If mTRAB.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                tres_UMA = CType(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                                ' Salary expressed as a multiple of the daily base. The lookup
                                ' takes the first row where Rango_inferior < ratio <=
                                ' Rango_superior.
                                SDI_3_UMA = mTRAB.SueldoIntegrado / tres_UMA
                                arr_UMAS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDI_3_UMA & " AND Rango_superior >= " & SDI_3_UMA)
                                ' With no matching row, factor_UMAS stays 0 and the total becomes
                                ' 0.
                                If arr_UMAS.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching column.
                                    ' Any other value is used directly as the factor.
                                    If mTRAB.ValorCredito = 20 Then
                                        factor_UMAS = arr_UMAS(0)("20%")
                                    ElseIf mTRAB.ValorCredito = 25 Then
                                        factor_UMAS = arr_UMAS(0)("25%")
                                    ElseIf mTRAB.ValorCredito = 30 Then
                                        factor_UMAS = arr_UMAS(0)("30%")
                                    Else
                                        factor_UMAS = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                factor_UMAS = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: factor 20, SDI 400 and 30 days give 20 × 400 × 30 / 100 =
                            ' 2400.
                            mCONCEPTO.Total = factor_UMAS * (mTRABAJADOR.SueldoIntegrado * Dias) / 100.0
                            mean = (mTRABAJADOR.SueldoIntegrado) * factor_UMAS / 100.0
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by days. Example: 900 / 30 × 15 =
                            ' 450.
                            mCONCEPTO.Total = mTRABAJADOR.ValorCredito / mDiasMesInf * Dias
                            mean = mTRABAJADOR.ValorCredito / 30.0
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim mUMA As Double
                            ' A positive FactorSubcidio takes the place of the daily base.
                            ' Otherwise UMA or the minimum is chosen as in concept 52.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                mUMA = gPARAMS02.FactorSubcidio
                                ' Doubles the credit value and spreads it over the bimester's
                                ' days. Example: 100 × 15 × 2 / 61 × 30 ≈ 1475.41.
                                mCONCEPTO.Total = (mUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO1.Dias_Bim) * Dias
                                mean = (mUMA * mTRABAJADOR.ValorCredito) / 30
                            Else
                                mUMA = CType(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                                mCONCEPTO.Total = (mUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO1.Dias_Bim) * Dias
                                mean = (mUMA * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                    'End 25/02/10 Modificar las consultas para actualizar Infonavit
                Else
                    ' Reached when Tipo_mov_infonavit is 1.
                    mCONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when "56B" is captured. Otherwise the total stays as it was.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONCEPTOS1("56B").Capturado) Then
                mCONCEPTOS1("56B").Total = mCONCEPTOS1("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When all three are zero, the "56A" total is left as it was rather than set to 0.
            If (mCONCEPTOS1("56A").Cap1 <> 0) Then
                mCONCEPTOS1("56A").Total = mCONCEPTOS1("56A").Cap1
            ElseIf (mCONCEPTOS1("56A").Cap2 <> 0) Then
                mCONCEPTOS1("56A").Total = mCONCEPTOS1("56A").Cap2
            ElseIf (mCONCEPTOS1("56A").Cap3 <> 0) Then
                mCONCEPTOS1("56A").Total = mCONCEPTOS1("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
