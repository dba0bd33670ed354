' Computes day counts and employer provisions for one worker in one payroll period. Each method
' reads and writes the Total of concepts in the shared collection, looked up by concept code; some
' also write Cap1, Exento and Gravado. The day methods fill DAUS, DINCAP, SEPD and related
' concepts, which the PIMSP, PINFP, SAR, PROAG, AGUI, PVAC and PROPV provisions then read, so the
' day methods must run first for the provisions to see current values. Rates and limits come from
' the shared globals gPARAMS02, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION, and
' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ total whatever is present, so they belong last.
' Results go only into the concepts, and each method catches its own exceptions and shows them in
' a message box, leaving any concept already written as it stands.
Option Strict Off
Option Explicit On


Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Funciones_BD

Partial Public Class CLS_TORVAVEX : Implements I_FORMULARIO


    '************************************************************************************************
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trab As CLS_TRABAJADORc
        ' Any concept code missing from the collection throws inside this Try and ends the whole
        ' method at that point, with the worker's Clave in the message.
        Try
            trab = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim factor As Double
            ' Most discount day counts are multiplied by this factor before being turned into
            ' money; DIASO is used without it. For example, 2 DIASF days become 2.32 days of wage.
            factor = 1.16

            ' SEPD's Total and Cap1 are zeroed here and again below, and nothing later in the
            ' method sets them, so this method leaves SEPD at zero for the day sums in the
            ' provision methods.
            conc.Item("SEPD").Total = 0
            Dim SA As Double
            Dim SD As Double
            Dim porcP As Double
            Dim sdP As Double
            ' SA is DNOM divided by 6 when vigencia pay is off, otherwise DVIG divided by 6; for
            ' example, a DNOM of 12 gives 2.
            If gPARAMS02.PagoVigencia = "NO" Then
                SA = 0
                SD = 0
                SA = conc.Item("DNOM").Total / 6
            Else
                SA = 0
                SD = 0
                SA = conc.Item("DVIG").Total / 6
                SD = 0
            End If
            conc.Item("SEPD").Cap1 = 0
            conc.Item("SEPD").Total = 0

            Dim SF As Double
            Dim SJ As Double
            Dim SM As Double
            Dim ST As Double
            Dim SO As Double
            Dim SP As Double
            Dim SR As Double
            Dim SS As Double
            Dim SC As Double
            Dim SX As Double
            ' Discount concepts 02A to 02J are written only when PagoVigencia is "NO" and DAUS
            ' holds fewer than 7 days, so c_DAUS_DiasAusentismos must already have run; otherwise
            ' they keep whatever values they had.
            If gPARAMS02.PagoVigencia = "NO" And conc.Item("DAUS").Total < 7 Then
                SF = 0
                SJ = 0
                SM = 0
                ST = 0
                SO = 0
                SP = 0
                SR = 0
                SS = 0
                SC = 0
                SX = 0


                ' Each day-count concept with at least one day feeds its money concept: Cap1 keeps
                ' the raw count, Exento is zero, and Total and Gravado get the scaled days times
                ' SueldoDiario, negated. With DIASF 2 and SueldoDiario 300, SF is 2.32 and both
                ' Total and Gravado are -696. Counts below 1, such as 0.5, are skipped.
                If conc.Item("DIASF").Total >= 1 Then
                    SF = conc.Item("DIASF").Total * factor
                    SF = CLS_TRABAJADORc.TruncaDecimalesDos(SF, 2)
                    conc.Item("02A").Cap1 = conc.Item("DIASF").Total
                    conc.Item("02A").Total = SF * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02A").Exento = 0
                    conc.Item("02A").Gravado = SF * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASJ").Total >= 1 Then
                    SJ = conc.Item("DIASJ").Total * factor
                    SJ = CLS_TRABAJADORc.TruncaDecimalesDos(SJ, 2)
                    conc.Item("02L").Cap1 = conc.Item("DIASJ").Total
                    conc.Item("02L").Total = SJ * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02L").Exento = 0
                    conc.Item("02L").Gravado = SJ * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASM").Total >= 1 Then
                    SM = conc.Item("DIASM").Total * factor
                    SM = CLS_TRABAJADORc.TruncaDecimalesDos(SM, 2)
                    conc.Item("02C").Cap1 = conc.Item("DIASM").Total
                    conc.Item("02C").Total = SM * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02C").Exento = 0
                    conc.Item("02C").Gravado = SM * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIAST").Total >= 1 Then
                    ST = conc.Item("DIAST").Total * factor
                    ST = CLS_TRABAJADORc.TruncaDecimalesDos(ST, 2)
                    conc.Item("02D").Cap1 = conc.Item("DIAST").Total
                    conc.Item("02D").Total = ST * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02D").Exento = 0
                    conc.Item("02D").Gravado = ST * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASO").Total >= 1 Then
                    ' DIASO is not multiplied by factor, so 3 days at a daily wage of 300 give
                    ' exactly -900.
                    SO = conc.Item("DIASO").Total
                    conc.Item("02E").Cap1 = conc.Item("DIASO").Total
                    conc.Item("02E").Total = SO * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02E").Exento = 0
                    conc.Item("02E").Gravado = SO * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASP").Total >= 1 Then
                    SP = conc.Item("DIASP").Total * factor
                    SP = CLS_TRABAJADORc.TruncaDecimalesDos(SP, 2)
                    conc.Item("02F").Cap1 = conc.Item("DIASP").Total
                    conc.Item("02F").Total = SP * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02F").Exento = 0
                    conc.Item("02F").Gravado = SP * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASR").Total >= 1 Then
                    SR = conc.Item("DIASR").Total * factor
                    SR = CLS_TRABAJADORc.TruncaDecimalesDos(SR, 2)
                    conc.Item("02G").Cap1 = conc.Item("DIASR").Total
                    conc.Item("02G").Total = SR * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02G").Exento = 0
                    conc.Item("02G").Gravado = SR * mTRABAJADOR.SueldoDiario * -1
                End If
                If conc.Item("DIASS").Total >= 1 Then
                    SS = conc.Item("DIASS").Total * factor
                    SS = CLS_TRABAJADORc.TruncaDecimalesDos(SS, 2)
                    conc.Item("02H").Cap1 = conc.Item("DIASS").Total
                    conc.Item("02H").Total = SS * mTRABAJADOR.SueldoDiario * -1
                    conc.Item("02H").Exento = 0
                    conc.Item("02H").Gravado = SS * mTRABAJADOR.SueldoDiario * -1
                End If
                ' DIASC goes into 02I with a positive sign, so it adds instead of subtracting; 1
                ' day at 300 gives 348.
                If conc.Item("DIASC").Total >= 1 Then
                    SC = conc.Item("DIASC").Total * factor
                    SC = CLS_TRABAJADORc.TruncaDecimalesDos(SC, 2)
                    conc.Item("02I").Cap1 = conc.Item("DIASC").Total
                    conc.Item("02I").Total = SC * mTRABAJADOR.SueldoDiario
                    conc.Item("02I").Exento = 0
                    conc.Item("02I").Gravado = SC * mTRABAJADOR.SueldoDiario
                End If
                ' DIASX is scaled by factor like the others, and 02J's Total is set positive.
                If conc.Item("DIASX").Total >= 1 Then
                    SX = conc.Item("DIASX").Total * factor
                    SX = CLS_TRABAJADORc.TruncaDecimalesDos(SX, 2)
                    conc.Item("02J").Cap1 = conc.Item("DIASX").Total
                    conc.Item("02J").Total = SX * mTRABAJADOR.SueldoDiario
                    conc.Item("02J").Exento = 0
                    conc.Item("02J").Gravado = SX * mTRABAJADOR.SueldoDiario * -1
                End If


                ' This repeats the outer condition; DAUS has not changed since that test, so it
                ' holds again here.
                If gPARAMS02.PagoVigencia = "NO" And conc.Item("DAUS").Total < 7 Then
                    ' DAUS is replaced by the sum of nine day concepts: DINCAP is included, but
                    ' DIASC and DIASX are not. With DIASF 1 and DINCAP 2 and the rest zero, DAUS
                    ' becomes 3. This overwrites the value set by c_DAUS_DiasAusentismos, so
                    ' provisions run afterwards see this sum.
                    conc.Item("DAUS").Total = conc.Item("DIASF").Total + conc.Item("DINCAP").Total + conc.Item("DIASM").Total + conc.Item("DIAST").Total + conc.Item("DIASO").Total + conc.Item("DIASP").Total + conc.Item("DIASR").Total + conc.Item("DIASS").Total + conc.Item("DIASJ").Total

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured value wins when Cap1 is non-zero or Capturado is set, so a capture of 0 with
    ''' Capturado True forces DAUS to 0 instead of the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trab As CLS_TRABAJADORc
            trab = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS

            If conc.Item("DAUS").Cap1 <> 0 Or conc.Item("DAUS").Capturado = True Then
                conc.Item("DAUS").Total = conc.Item("DAUS").Cap1
            Else
                conc.Item("DAUS").Total = trab.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DPE counts the worker's absence rows of type 'PE' dated inside the period.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trab As CLS_TRABAJADORc
            trab = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim per As CLS_PERIODO
            per = mPERIODO
            ' This message box and the one after the count show the period bounds, and each blocks
            ' until the user closes it.
            MessageBox.Show("FechaInicial : " & per.FechaInicial & "   FechaFinal : " & per.FechaFinal)
            Dim dt As DataTable
            Dim fil As String
            Dim totalpe As Integer

            dt = trab.GetAusentismos()

            ' When GetAusentismos returns Nothing, totalpe keeps its default of 0, so DPE ends at
            ' 0.
            If Not dt Is Nothing Then
                ' The filter uses #...# date literals of the DataTable expression syntax and is
                ' inclusive at both ends. Each matching row counts as one, so two 'PE' rows on the
                ' same date count as 2.
                fil = "(fecha_ausentismo>=#" & Format(per.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(per.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                totalpe = dt.Select(fil).Length
            End If
            MessageBox.Show("FechaInicial : " & per.FechaInicial & "   FechaFinal : " & per.FechaFinal & "  total: " & totalpe)

            conc.Item("DPE").Total = totalpe
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIAS_DESCANSO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    ''' <remarks></remarks>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' DDESC is copied straight from the worker, with no captured override as in DAUS and
            ' DINCAP.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            ' Same capture rule as DAUS: a non-zero Cap1 or a set Capturado flag replaces the
            ' worker's DiasIncapacidad, even when Cap1 is 0.
            If conc.Item("DINCAP").Cap1 <> 0 Or conc.Item("DINCAP").Capturado = True Then
                conc.Item("DINCAP").Total = conc.Item("DINCAP").Cap1
            Else
                conc.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' PIMSP_PROVISION_IMSS_
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim sueldoBase As Double
            Dim salMax As Double
            Dim salMin As Double
            ' The base is UMA_Diario when PIMSP is flagged AplicaUma "SI", otherwise
            ' SalarioMinimoDf. With a base of 100, salMax is 2500 and salMin is 300.
            sueldoBase = IIf(conc.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            salMax = sueldoBase * 25
            salMin = sueldoBase * 3
            Dim registros() As DataRow
            Dim registro As DataRow
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivp As Double
            Dim retiro As Double
            Dim guard As Double
            Dim ivst As Double
            Dim cvp As Double
            Dim APINF As Double
            'obteniendo los datos de la tabla de procentajes 
            registros = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If registros.Length > 0 Then
                registro = registros(0)
                cfp = CDbl(registro("cfp"))
                cpp = CDbl(registro("cpp"))
                pdp = CDbl(registro("pdp"))
                crpp = CDbl(registro("crpp"))
                ivp = CDbl(registro("ivp"))
                guard = CDbl(registro("guard"))
                ivst = CDbl(registro("ivst"))
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A DBNull in the other rate
                ' columns makes CDbl throw, which leaves PIMSP, PROIV and PROCV unwritten.
                retiro = CDbl(IIf(Not IsDBNull(registro("retiro")), registro("retiro"), 0))
                cvp = CDbl(IIf(Not IsDBNull(registro("cvp")), registro("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(registro("APINF")), registro("APINF"), 0))
            End If
            Dim pimss01 As Double
            Dim pimss02 As Double
            Dim pimss03 As Double
            Dim pimss04 As Double
            Dim pimss05 As Double
            Dim pimss06 As Double
            Dim pimss07 As Double
            Dim pimss08 As Double
            Dim pimss09 As Double
            Dim pimss10 As Double

            Dim dAUS As Integer
            Dim incap As Integer
            'calculando los dias ausentismo
            dAUS = conc.Item("DAUS").Total
            ' incap adds DINCAP, DIASM and DIAST, and these days are taken out of every term
            ' below.
            incap = conc.Item("DINCAP").Total + conc.Item("DIASM").Total + conc.Item("DIAST").Total
            Dim totalDays As Double
            ' SEPD is part of this sum, but c_SEPD_SeptimoDia leaves it at zero.
            totalDays = conc.Item("DNOM").Total + conc.Item("SEPD").Total + conc.Item("DVAC").Total + conc.Item("DPEND").Total + conc.Item("DIASC").Total + conc.Item("DIASZ").Total


            ' retiro is replaced by RIESGO_TRABAJO from the worker's first registro patronal row,
            ' or 0 when there is none, so the rate table's retiro column does not reach pimss05.
            registros = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If registros.Length > 0 Then
                registro = registros(0)
                retiro = CDbl(registro("RIESGO_TRABAJO"))
            Else
                retiro = 0
            End If


            ' This term uses the base wage, not the integrated one. With base 100, totalDays 7,
            ' incap 1 and cfp 20.4, it gives 100 × 6 × 0.204 = 122.4.
            pimss01 = sueldoBase * (totalDays - incap) * (cfp / 100)

            ' Only the part of the integrated wage above three bases is charged. With an
            ' integrated wage of 400, salMin 300, 6 days and cpp 1.1, pimss02 is 100 × 6 × 0.011 =
            ' 6.6; at or below salMin it is 0.
            If mTRABAJADOR.SueldoIntegrado > salMin Then
                pimss02 = (mTRABAJADOR.SueldoIntegrado - salMin) * (totalDays - incap) * (cpp / 100)
            Else
                pimss02 = 0
            End If

            pimss03 = mTRABAJADOR.SueldoIntegrado * (totalDays - incap) * (pdp / 100)
            pimss04 = mTRABAJADOR.SueldoIntegrado * (totalDays - incap) * (crpp / 100)
            ' From this term on, absences are also removed from the days: totalDays 7, dAUS 1 and
            ' incap 1 leave 5 days.
            pimss05 = mTRABAJADOR.SueldoIntegrado * (totalDays - (dAUS + incap)) * (retiro / 100)

            ' At or above 25 bases, sueldoBase times ivst replaces the integrated wage in the
            ' charge; below that, the actual integrated wage is used. The cvp term below follows
            ' the same rule.
            If mTRABAJADOR.SueldoIntegrado >= salMax Then
                pimss06 = sueldoBase * ivst * (totalDays - (dAUS + incap)) * (ivp / 100)
            Else
                pimss06 = mTRABAJADOR.SueldoIntegrado * (totalDays - (dAUS + incap)) * (ivp / 100)
            End If
            pimss07 = mTRABAJADOR.SueldoIntegrado * (totalDays - (dAUS + incap)) * (guard / 100)
            'cuota seguro vejez
            If mTRABAJADOR.SueldoIntegrado >= salMax Then
                pimss09 = sueldoBase * ivst * (totalDays - (dAUS + incap)) * (cvp / 100)
                pimss10 = APINF / 100
            Else
                pimss09 = mTRABAJADOR.SueldoIntegrado * (totalDays - (dAUS + incap)) * (cvp / 100)
                pimss10 = mTRABAJADOR.SueldoIntegrado
                pimss10 = APINF / 100

            End If
            ' PROIV and PROCV expose the ivp and cvp parts separately, while PIMSP sums pimss01 to
            ' pimss07 plus pimss09.
            conc.Item("PROIV").Total = pimss06
            conc.Item("PROCV").Total = pimss09

            conc.Item("PIMSP").Total = pimss01 + pimss02 + pimss03 + pimss04 + pimss05 + pimss06 + pimss07 + pimss09

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' PINFP_PROVISION_INFONAVIT_
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' PINFP is 5% of the integrated wage over the period's days minus DAUS; incapacity days
        ' are not subtracted here, unlike PIMSP. For example, a wage of 400 over 7 days with 1
        ' absence gives 400 × 6 × 0.05 = 120.
        Try
            Dim trab As CLS_TRABAJADORc
            trab = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS

            Dim totalDays As Double

            Dim dAUS As Integer
            dAUS = conc.Item("DAUS").Total

            totalDays = conc.Item("DNOM").Total + conc.Item("SEPD").Total + conc.Item("DVAC").Total + conc.Item("DPEND").Total + conc.Item("DIASC").Total + conc.Item("DIASZ").Total
            conc.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (totalDays - dAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''PROAG_PROVISION_AGUINALDO_ 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            'calculo de la provision aguinaldo 
            Dim til As CLS_TIEMPoEXTRA_COLLECTION
            Dim registros() As DataRow
            Dim registro As DataRow
            Dim provAguinaldo As Double
            Dim antiguedad As Integer
            ' DateDiff in years counts calendar-year boundaries crossed, not completed years.
            ' AGUI, PVAC and PROPV use AniosCumplidos instead, so for the same worker and period
            ' they can land on a different antiguedad row.
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Finds the integration row for the trimmed worker type and the computed antiguedad.
            ' If no row matches, provAguinaldo stays 0 and PROAG is set to 0.
            registros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If registros.Length > 0 Then
                registro = registros(0)
                ' Paid days are DNOM plus DPEND plus SEPD. With 15 aguinaldo days, 7 paid days and
                ' a daily wage of 300, the provision is 15 / 365 × 7 × 300 ≈ 86.30; CInt rounds a
                ' fractional dias_aguinaldo first.
                provAguinaldo = (CInt(registro("dias_aguinaldo")) / 365) * (conc.Item("DNOM").Total + conc.Item("DPEND").Total + conc.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            conc.Item("PROAG").Total = provAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''AGUI_PROVISION_AGUINALDO_ 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            'calculo de la provision aguinaldo 
            Dim til As CLS_TIEMPoEXTRA_COLLECTION
            Dim registros() As DataRow
            Dim registro As DataRow
            Dim provAguinaldo As Double
            Dim antiguedad As Integer
            ' Same formula as PROAG, written to AGUI; only the way antiguedad is counted differs.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            registros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If registros.Length > 0 Then
                registro = registros(0)
                provAguinaldo = (CInt(registro("dias_aguinaldo")) / 365) * (conc.Item("DNOM").Total + conc.Item("DPEND").Total + conc.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            conc.Item("AGUI").Total = provAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''PVAC_PROVISION_VACACIONES_
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim til As CLS_TIEMPoEXTRA_COLLECTION
            Dim registros() As DataRow
            Dim registro As DataRow
            Dim provAguinaldo As Double
            Dim antiguedad As Integer
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            registros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If registros.Length > 0 Then
                registro = registros(0)
                ' Uses dias_vacaciones instead of dias_aguinaldo. With 12 days, 7 paid days and a
                ' wage of 300, PVAC is 12 / 365 × 7 × 300 ≈ 69.04.
                provAguinaldo = (CInt(registro("dias_vacaciones")) / 365) * (conc.Item("DNOM").Total + conc.Item("DPEND").Total + conc.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario

            End If
            conc.Item("PVAC").Total = provAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim til As CLS_TIEMPoEXTRA_COLLECTION
            Dim registros() As DataRow
            Dim registro As DataRow
            Dim provAguinaldo As Double
            Dim antiguedad As Integer
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            registros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If registros.Length > 0 Then
                registro = registros(0)
                Dim diasVac As Integer
                diasVac = CInt(registro("dias_vacaciones"))
                Dim porcPrima As Double
                porcPrima = CDbl(registro("porcentaje_prima"))

                ' The vacation provision is scaled by porcentaje_prima. At 25%, the 69.04 of the
                ' PVAC example becomes about 17.26.
                provAguinaldo = (diasVac / 365) * (conc.Item("DNOM").Total + conc.Item("DPEND").Total + conc.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * (porcPrima / 100)

            End If
            conc.Item("PROPV").Total = provAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''SAR_PROVISION_SAR_
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            conc = mCONCEPTOS
            Dim provSAR As Double

            Dim dAUS As Integer

            dAUS = conc.Item("DAUS").Total

            Dim totalDays As Double
            totalDays = conc.Item("DNOM").Total + conc.Item("SEPD").Total + conc.Item("DVAC").Total + conc.Item("DPEND").Total + conc.Item("DIASC").Total + conc.Item("DIASZ").Total
            ' SAR is 2% of the integrated wage over the days minus DAUS. With a wage of 400 and 6
            ' net days, it gives 48.
            provSAR = mTRABAJADOR.SueldoIntegrado * (totalDays - dAUS) * 0.02
            conc.Item("SAR").Total = provSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            Dim con As CLS_CONCEPTO
            conc = mCONCEPTOS
            ' PERC and NOGR are reset first, so calling this again recomputes them rather than
            ' adding to old sums.
            conc.Item("PERC").Total = 0
            conc.Item("NOGR").Total = 0
            For Each con In mCONCEPTOS
                ' The two tests are independent, so a "P" concept that totals and is of class
                ' "AJUSTE" counts in both PERC and NOGR. NOGR ignores the Totaliza flag.
                If con.TipoConcepto.Trim = "P" And con.Totaliza = True Then
                    conc.Item("PERC").Total += con.Total

                End If
                If con.TipoConcepto.Trim = "P" And con.ClaseCon.Trim = "AJUSTE" Then
                    conc.Item("NOGR").Total += con.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS
            Dim con As CLS_CONCEPTO
            conc = mCONCEPTOS
            ' DEDU is reset before summing, so repeated calls do not accumulate.
            conc.Item("DEDU").Total = 0
            For Each con In mCONCEPTOS
                ' Only concepts of type "D" flagged Totaliza are added, so this must run after
                ' every deduction concept has its final Total.
                If con.TipoConcepto.Trim = "D" And con.Totaliza = True Then
                    conc.Item("DEDU").Total += con.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
