' Computes one worker's payroll concept totals for a period: day counts, percentage-based
' provisions and summed perceptions. Each method reads and writes Total values in the shared
' CLS_COLLECTION_CONCEPTOS, keyed by concept code, so the methods are linked through that
' collection rather than through return values. For example, c_SEPD_SeptimoDia reads DVIG and
' overwrites DAUS, c_PIMSP_PROVISION_IMSS_ reads DAUS, DINCAP, DNOM and DPEND, and
' c_PERC_PERCEPCIONES_ sums totals already stored, so results depend on the day-count methods
' running before the provisions and the perception sum running last. Rates and seniority-based day
' allowances come from the module tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION, and
' switches come from gPARAMS02. Each method catches any exception, shows it in a MessageBox and
' returns, so a failed step leaves its target concept holding its previous value.
Imports System.Data.OleDb
Imports LORVAVEX.DATOS
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Runtime.CompilerServices

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

   ''' <summary>
   ''' A captured DVIG keeps its Cap1 value. Otherwise DVIG is the worker's DiasTrabajados minus the
   ''' DVAC, DIASC and DPXP totals, floored at 0. For example, 15 worked days with DVAC 3 and the
   ''' other two at 0 gives 12.
   ''' </summary>
   Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           With mTRABAJADOR
               Dim m_periodo As CLS_PERIODO = mPERIODO
               With mCONCEPTOS

                   ' Exit Function also skips the floor at 0 further down, so a captured value is
                   ' stored exactly as entered.
                   If .Item("DVIG").Capturado Then
                       .Item("DVIG").Total = .Item("DVIG").Cap1
                       Exit Function
                   End If

                   Dim mVACAC_DIAS As Double = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                   ' This second sum never reduces DVIG. It only decides the "Q" period override
                   ' below.
                   Dim mVACAC_DIAS2 As Double = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                   .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mVACAC_DIAS

                   If gPARAMS02.PagoVigencia = "NO" Then
                       ' In a period whose Categoria starts with "Q", if the DIASF, DIASO, DIASP,
                       ' DIASR and DIASS days exceed the worked days, the subtraction above is
                       ' discarded and DVIG becomes the full DiasTrabajados. For example, 15
                       ' worked days with 16 such days gives 15, not 15 minus the vacation days.
                       If Mid$(m_periodo.Categoria, 1, 1) = "Q" And mVACAC_DIAS2 > mTRABAJADOR.DiasTrabajados Then
                           .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados
                       End If
                   End If

                   ' The subtraction can go below zero when the vacation-type days exceed the
                   ' worked days. Zero is the lowest value DVIG can hold.
                   If .Item("DVIG").Total < 0 Then
                       .Item("DVIG").Total = 0
                   End If

               End With
           End With
       Catch ex As Exception
           MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' SEPD Cap1 is DNOM/6 and SEPD Total is DVIG/6, and both are zeroed for a 7-day period. The
   ''' method also rewrites DAUS, so whichever of this method and c_DAUS_DiasAusentismos runs later
   ''' decides DAUS. For example, DVIG 12 in a 15-day period gives a SEPD Total of 2.
   ''' </summary>
   Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Dim mSeptimoDia As Double
       Try
           With mTRABAJADOR
                Dim M_Periodo As CLS_PERIODO = mPERIODO

                With mCONCEPTOS

                    If gPARAMS02.PagoVigencia = "NO" Then
                        mSeptimoDia = .Item("DNOM").Total / 6
                    Else
                        mSeptimoDia = .Item("DVIG").Total / 6
                    End If


                    ' Both values are written whatever PagoVigencia says: Cap1 keeps the
                    ' DNOM-based figure and Total keeps the DVIG-based figure.
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6

                    ' A period of exactly 7 days gets no SEPD amount in either field.
                    If M_Periodo.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO", DAUS becomes the sum of eight day concepts. For
                        ' example, DIASF 1 and DINCAP 2 with the rest at 0 gives 3. Any other
                        ' setting fixes DAUS at 7.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If

                End With
            End With
       Catch ex As Exception
           MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
       End Try

   End Function
   ''' <summary>
   ''' A nonzero Cap1 or a set Capturado flag makes Cap1 the DAUS total, so a captured 0 forces 0.
   ''' Otherwise DAUS takes the worker's DiasAusentismo.
   ''' </summary>
   Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
       Try
           With mTRABAJADOR


               With mCONCEPTOS

                   If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                       .Item("DAUS").Total = .Item("DAUS").Cap1
                   Else
                       .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                   End If


               End With
           End With
       Catch ex As Exception
           MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' DPE counts the worker's absence rows of type 'PE' dated inside the period. Each matching row
   ''' adds one day whatever else the row holds. When GetAusentismos returns Nothing, mRes stays 0
   ''' and DPE is set to 0.
   ''' </summary>
   Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

       Dim mRes As Integer
       Try
           With mTRABAJADOR
               With mCONCEPTOS
                   Dim mM_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                   Dim mM_PERIODO As CLS_PERIODO = mPERIODO

                   Dim Tt As DataTable = mTRABAJADOR.GetAusentismos
                   Dim filtro As String

                   Dim S As DataRow()

                   If Not Tt Is Nothing Then
                       ' Dates are written as #MM/dd/yyyy# literals for the DataTable expression,
                       ' and both bounds are inclusive. For example, a row dated on FechaFinal
                       ' counts.
                       filtro = "(fecha_ausentismo>=#" & Format(mM_PERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & _
                                " AND (fecha_ausentismo<=#" & Format(mM_PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                                " AND (tipo_ausentismo IN ('PE'))"
                       S = Tt.Select(filtro)
                       mRes = S.Length
                   End If

                   mM_CONCEPTOS.Item("DPE").Total = mRes
               End With
           End With
       Catch ex As Exception
           MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
       End Try

   End Function

   ''' <summary>
   ''' DDESC copies the worker's DiasDescanso directly. It has no capture override like DAUS or
   ''' DINCAP have.
   ''' </summary>
   Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

       Try
           With mCONCEPTOS
               .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
           End With
       Catch ex As Exception
           MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
       End Try
   End Function

   Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
       Try
           With mCONCEPTOS
               ' INASISTENCIAS
               If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                   ' This follows the same rule as DAUS: a nonzero Cap1 or the Capturado flag
                   ' makes Cap1 the total, and otherwise the worker's DiasIncapacidad is used.
                   .Item("DINCAP").Total = .Item("DINCAP").Cap1
               Else
                   .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
               End If

           End With

       Catch ex As Exception
           MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' PIMSP is the sum of eight parts, each formed as base × days × rate/100. The rates come from
   ''' the dbPORCIMSS row and the worker's RIESGO_TRABAJO rate. Some parts subtract only DINCAP from
   ''' the period days, while others subtract all of DAUS. The invalidity part and the
   ''' retirement-age part (cvp) are also stored on their own in PROIV and PROCV.
   ''' </summary>
   Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Dim Sel As DataRow()

       Dim mPORCENTAJE_CUOTA_FIJA As Double
       Dim mPORCENTAJE_PRESTACIONES As Double
       Dim mPORCENTAJE_PRESTACIONES_PAGADO_POR_PATRON_ As Double
       Dim mPORCENTAJE_GASTOS_MEDICOS As Double
       Dim mPORCENTAJE_INVALIDEZ_Y_VIDA As Double

       Dim mPORCENTAJE_INVALIDEZ_Y_VIDA_ST As Double
       Dim mPORCENTAJE_RETIRO As Double
       Dim mPORCENTAJE_CESANTIA_VEJEZ As Double
       Dim mPORCENTAJE_IMSS_PROPIO_ As Double
       Dim mPORCENTAJE_Apport_Infonavit As Double

       Dim mUMA As Double
       Dim mVACACIONES_HABIlES_DIARIAS As Double
       Dim mSALARIO_MINIMO_DF_MENSUAL As Double

       Try


           Dim m_periodo As CLS_PERIODO = mPERIODO

           Dim M_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

           ' With AplicaUma "SI" the base is UMA_Diario, and with any other value it is
           ' SalarioMinimoDf. The upper threshold is 25 times the base and the lower one 3 times
           ' the base, so a base of 100 gives 2500 and 300.
           mUMA = IIf(M_CONCEPTOS.Item("PIMSP").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
           mVACACIONES_HABIlES_DIARIAS = mUMA * 25
           mSALARIO_MINIMO_DF_MENSUAL = mUMA * 3

           Dim mDiasMes As Integer = Date.DaysInMonth(Year(m_periodo.FechaInicial), Month(m_periodo.FechaInicial))
           ' This value is never changed in this method, so it adds nothing to the day counts
           ' below. In the other provision methods the same value can become 1.
           Dim mES_31_QUINCENA As Integer = 0

           ' Takes the newest rate row dated on or before the period's final date. If no row
           ' matches, every rate
           ' stays 0 and only the work-risk part can be nonzero.
           Sel = dbPORCIMSS.Select("FECHA<=#" & Format(m_periodo.FechaFinal, "MM/dd/yyyy") & "#", "FECHA DESC")

           If Sel.Length > 0 Then
               Dim multidimensional As DataRow = Sel(0)

               ' The columns cfp through ivst are converted directly. Only retiro, cvp and APINF
               ' below turn DBNull into 0.
               mPORCENTAJE_CUOTA_FIJA = CDbl(multidimensional("cfp"))
               mPORCENTAJE_PRESTACIONES = CDbl(multidimensional("cpp"))
               mPORCENTAJE_PRESTACIONES_PAGADO_POR_PATRON_ = CDbl(multidimensional("pdp"))
               mPORCENTAJE_GASTOS_MEDICOS = CDbl(multidimensional("crpp"))
               mPORCENTAJE_INVALIDEZ_Y_VIDA = CDbl(multidimensional("ivp"))

               mPORCENTAJE_RETIRO = CDbl(multidimensional("guard"))

               mPORCENTAJE_INVALIDEZ_Y_VIDA_ST = CDbl(multidimensional("ivst"))
               mPORCENTAJE_Apport_Infonavit = CDbl(IIf(IsDBNull(multidimensional("retiro")), 0, multidimensional("retiro")))
               'ESTA ES CORRECTA IMPORTANTE DECIVIDOR
               mPORCENTAJE_CESANTIA_VEJEZ = CDbl(IIf(IsDBNull(multidimensional("cvp")), 0, multidimensional("cvp")))

               mPORCENTAJE_IMSS_PROPIO_ = CDbl(IIf(IsDBNull(multidimensional("APINF")), 0, multidimensional("APINF")))

           End If

           ' Because mINCAPACIDADES_DIAS is DAUS minus DINCAP, adding mFALTAS_INASISTENCIAS back
           ' gives exactly DAUS. For example, DAUS 3 and DINCAP 1 give 2 and 1, and the parts that
           ' subtract both take off 3 days. Both values are rounded to Integer.
           Dim mINCAPACIDADES_DIAS As Integer = M_CONCEPTOS.Item("DAUS").Total - M_CONCEPTOS.Item("DINCAP").Total
           Dim mFALTAS_INASISTENCIAS As Integer = M_CONCEPTOS.Item("DINCAP").Total
           Dim mRIESGOS_POR_TRABAJO As Double

           ' The first row whose CLAVE_TRABAJADOR equals the worker's Clave supplies the work-risk
           ' rate. Without a match, that rate is 0.
           Sel = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

           ' Any nonzero row count counts as True here.
           If Sel.Length Then
               Dim multidimensional As DataRow = Sel(0)
               mRIESGOS_POR_TRABAJO = CDbl(multidimensional("RIESGO_TRABAJO"))
           Else
               mRIESGOS_POR_TRABAJO = 0
           End If

           ' Only DINCAP is subtracted here. For example, a base of 100, 15 period days, DINCAP 1
           ' and cfp 20 give 100 × 14 × 0.20 = 280.
           Dim mTotalCUOTA_FIJA As Double = mUMA * (m_periodo.Dias + mES_31_QUINCENA - mFALTAS_INASISTENCIAS) * (mPORCENTAJE_CUOTA_FIJA / 100)

           Dim mTotalPRESTACIONES As Double

           ' Only the part of SueldoIntegrado above 3 times the base is charged. For example, 400
           ' against a base of 100 charges 100 per day. At or below the threshold this part is 0.
           If mTRABAJADOR.SueldoIntegrado > mSALARIO_MINIMO_DF_MENSUAL Then
               mTotalPRESTACIONES = (mTRABAJADOR.SueldoIntegrado - mSALARIO_MINIMO_DF_MENSUAL) * (m_periodo.Dias + mES_31_QUINCENA - mFALTAS_INASISTENCIAS) * (mPORCENTAJE_PRESTACIONES / 100)
           Else
               mTotalPRESTACIONES = 0
           End If

           Dim mTotalPRESTACIONES_PAGADO_POR_PATRON_ As Double = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - mFALTAS_INASISTENCIAS) * (mPORCENTAJE_PRESTACIONES_PAGADO_POR_PATRON_ / 100)
           Dim mTotalGASTOS_MEDICOS As Double = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - mFALTAS_INASISTENCIAS) * (mPORCENTAJE_GASTOS_MEDICOS / 100)
           ' The work-risk part subtracts all of DAUS, not only DINCAP.
           Dim mTotalRIESGO_DE_TRABAJO As Double = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mRIESGOS_POR_TRABAJO / 100)
           Dim mTotalINVALIDEZ_Y_VIDA As Double

           ' At or above 25 times the base, the daily amount is base × ivst instead of the salary,
           ' and this branch leaves out mES_31_QUINCENA. For example, a base of 100, ivst 25, 12
           ' days and ivp 0.625 give 100 × 25 × 12 × 0.00625 = 187.5.
           If mTRABAJADOR.SueldoIntegrado >= mVACACIONES_HABIlES_DIARIAS Then
               mTotalINVALIDEZ_Y_VIDA = mUMA * mPORCENTAJE_INVALIDEZ_Y_VIDA_ST * (m_periodo.Dias - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mPORCENTAJE_INVALIDEZ_Y_VIDA / 100)
           Else
               mTotalINVALIDEZ_Y_VIDA = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mPORCENTAJE_INVALIDEZ_Y_VIDA / 100)
           End If

           Dim mTotalRETIRO As Double = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mPORCENTAJE_RETIRO / 100)
           Dim mTotalCESANTIA_Y_VEJEZ As Double

           ' The same 25-times-base threshold and base × ivst daily amount apply to the cvp part.
           ' The locals declared in either branch are not used in any total.
           If mTRABAJADOR.SueldoIntegrado >= mVACACIONES_HABIlES_DIARIAS Then
               mTotalCESANTIA_Y_VEJEZ = mUMA * mPORCENTAJE_INVALIDEZ_Y_VIDA_ST * (m_periodo.Dias + mES_31_QUINCENA - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mPORCENTAJE_CESANTIA_VEJEZ / 100)

               Dim mTOTAL_DE_NOMINA As Double = M_CONCEPTOS.Item("DNOM").Total
               Dim mIMSS_BRUTO As Double = M_CONCEPTOS.Item("DPEND").Total
               Dim mIMSS_PROPIO As Double = mPORCENTAJE_IMSS_PROPIO_ / 100
           Else
               mTotalCESANTIA_Y_VEJEZ = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mFALTAS_INASISTENCIAS + mINCAPACIDADES_DIAS)) * (mPORCENTAJE_CESANTIA_VEJEZ / 100)
               Dim mAPORTACION_PATRONALES As Double = mTRABAJADOR.SueldoIntegrado
               Dim mTOTAL_DE_NOMINA As Double = M_CONCEPTOS.Item("DNOM").Total
               Dim mIMSS_BRUTO As Double = M_CONCEPTOS.Item("DPEND").Total
               Dim mIMSS_PROPIO As Double = mPORCENTAJE_IMSS_PROPIO_ / 100
           End If

           M_CONCEPTOS.Item("PROIV").Total = mTotalINVALIDEZ_Y_VIDA
           M_CONCEPTOS.Item("PROCV").Total = mTotalCESANTIA_Y_VEJEZ
           ' PIMSP includes the PROIV and PROCV amounts, so those two concepts are also counted
           ' inside this sum.
           M_CONCEPTOS.Item("PIMSP").Total = mTotalCUOTA_FIJA + mTotalPRESTACIONES + mTotalPRESTACIONES_PAGADO_POR_PATRON_ + mTotalGASTOS_MEDICOS + mTotalRIESGO_DE_TRABAJO + mTotalINVALIDEZ_Y_VIDA + mTotalRETIRO + mTotalCESANTIA_Y_VEJEZ

       Catch ex As Exception
           MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' PINFP is SueldoIntegrado × (period days + extra day − DAUS) × 0.05. For example, 500 × (16 +
   ''' 1 − 2) × 0.05 = 375. DAUS must already be final, and the value rounded to Integer is used.
   ''' </summary>
   Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

       Try

           With mTRABAJADOR
               With mCONCEPTOS
                   Dim m_periodo As CLS_PERIODO = mPERIODO

                   Dim mDiasMes As Integer = Date.DaysInMonth(Year(m_periodo.FechaInicial), Month(m_periodo.FechaInicial))
                   Dim mES_31_QUINCENA As Integer = 0
                   ' The extra day is 1 only when all five tests hold: FechaInicial's month has 31
                   ' days, Categoria starts with "Q", IsMesFin is set, TipoTrabajador starts with
                   ' "C", and PagoConfianza is set. And evaluates every operand, even after one
                   ' fails.
                   If mDiasMes = 31 And Mid$(m_periodo.Categoria, 1, 1) = "Q" And m_periodo.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mES_31_QUINCENA = 1

                   Dim mDIAS_AUSENTISMOS As Integer = .Item("DAUS").Total
                   .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mDIAS_AUSENTISMOS)) * 0.05

               End With
           End With
       Catch ex As Exception
           MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
       End Try

   End Function
   ''' <summary>
   ''' PROAG is dias_aguinaldo/365 × (DNOM + DPEND) × SueldoDiario, using the dbTIPOSINTEGRACION row
   ''' for the worker type and seniority. With no row, PROAG is 0. For example, 15 days, DNOM 15 and
   ''' a SueldoDiario of 300 give about 184.93.
   ''' </summary>
   Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Dim R As DataRow()
       Try


           With mCONCEPTOS

               ' Seniority counts full anniversaries completed by the period's final date, plus 1.
               ' A hire late in one year with a period ending early the next gives 1.
               Dim m_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
               ' antiguedad is compared as a quoted text value, and CLAVE_FACTOR must equal the
               ' trimmed TipoTrabajador for a row to match.
               R = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & m_antiguedad & "'")

               Dim mDiasAguinaldo As Double
               If R.Length Then

                   ' CInt rounds the table's day count first, but / divides in floating point, so
                   ' 15/365 keeps its fraction and does not become 0.
                   mDiasAguinaldo = CInt(R(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

               End If

               .Item("PROAG").Total = mDiasAguinaldo

           End With
       Catch ex As Exception
           MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' AGUI uses the same seniority lookup and formula as PROAG, but adds the 31st-day extra under
   ''' the same five-part test, and writes to AGUI instead.
   ''' </summary>
   Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

       Dim R As DataRow()
       Try

           With mCONCEPTOS

               Dim m_periodo As CLS_PERIODO = mPERIODO
               Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR


               Dim mDiasMes As Integer = Date.DaysInMonth(Year(m_periodo.FechaInicial), Month(m_periodo.FechaInicial))
               Dim mES_31_QUINCENA As Integer = 0
               If mDiasMes = 31 And Mid$(m_periodo.Categoria, 1, 1) = "Q" And m_periodo.IsMesFin And Mid$(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mES_31_QUINCENA = 1

               Dim m_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
               R = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & m_antiguedad & "'")

               Dim mDiasAguinaldo As Double
               If R.Length Then

                   ' With 15 days, DNOM 15, DPEND 0, an extra day of 1 and a SueldoDiario of 300,
                   ' the result is 15/365 × 16 × 300 ≈ 197.26.
                   mDiasAguinaldo = CInt(R(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + mES_31_QUINCENA) * mTRABAJADOR.SueldoDiario

               End If

               .Item("AGUI").Total = mDiasAguinaldo

           End With
       Catch ex As Exception
           MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
       End Try
   End Function
   ''' <summary>
   ''' PVAC uses the AGUI formula with dias_vacaciones in place of dias_aguinaldo, including the
   ''' possible extra day. With no matching row, PVAC is 0.
   ''' </summary>
   Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

       Dim R As DataRow()
       Try

           With mCONCEPTOS

               Dim m_periodo As CLS_PERIODO = mPERIODO
               Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

               Dim mDiasMes As Integer = Date.DaysInMonth(Year(m_periodo.FechaInicial), Month(m_periodo.FechaInicial))
               Dim mES_31_QUINCENA As Integer = 0
               If mDiasMes = 31 And Mid$(m_periodo.Categoria, 1, 1) = "Q" And m_periodo.IsMesFin And Mid$(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mES_31_QUINCENA = 1

               Dim m_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
               R = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & m_antiguedad & "'")

               Dim mDiasVacaciones As Double
               If R.Length Then
                   mDiasVacaciones = CInt(R(0)("dias_vacaciones")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + mES_31_QUINCENA) * mTRABAJADOR.SueldoDiario
               End If

               .Item("PVAC").Total = mDiasVacaciones


           End With
       Catch ex As Exception
           MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
       End Try

   End Function
   ''' <summary>
   ''' PROPV is dias_vacaciones/365 × (DNOM + DPEND) × SueldoDiario × porcentaje_prima/100, with no
   ''' extra day. For example, 12 days, 15 paid days, a SueldoDiario of 300 and 25 percent give
   ''' about 36.99. With no row, PROPV is 0.
   ''' </summary>
   Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Dim R As DataRow()
       Try

           With mCONCEPTOS

               Dim m_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
               R = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & m_antiguedad & "'")

               Dim mDiasVacaciones As Integer
               Dim mPorDiasPrima As Double
               Dim mDiasPrimaVacaciones As Double
               If R.Length Then

                   mDiasVacaciones = CInt(R(0)("dias_vacaciones"))
                   mPorDiasPrima = CDbl(R(0)("porcentaje_prima"))
                   mDiasPrimaVacaciones = mDiasVacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorDiasPrima / 100)
               End If

               .Item("PROPV").Total = mDiasPrimaVacaciones

           End With
       Catch ex As Exception
           MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
       End Try

   End Function

   ''' <summary>
   ''' SAR is SueldoIntegrado × (period days + extra day − DAUS) × 0.02. For example, 500 × 15 ×
   ''' 0.02 = 150. The extra-day test matches c_PINFP_PROVISION_INFONAVIT_.
   ''' </summary>
   Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Dim mSAR As Double
       Try

           With mCONCEPTOS

               Dim M_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim m_periodo As CLS_PERIODO = mPERIODO
               Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

               Dim mDiasMes As Integer = Date.DaysInMonth(Year(m_periodo.FechaInicial), Month(m_periodo.FechaInicial))

               Dim mES_31_QUINCENA As Integer = 0
               If mDiasMes = 31 And Mid$(m_periodo.Categoria, 1, 1) = "Q" And m_periodo.IsMesFin And Mid$(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mES_31_QUINCENA = 1

               Dim mDiasAusentismos As Integer = M_CONCEPTOS.Item("DAUS").Total

               mSAR = mTRABAJADOR.SueldoIntegrado * (m_periodo.Dias + mES_31_QUINCENA - (mDiasAusentismos)) * 0.02

               M_CONCEPTOS.Item("SAR").Total = mSAR
           End With


       Catch ex As Exception
           MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
       End Try
   End Function


   ''' <summary>
   ''' AYDE is set to 210 only for an active worker of type "SAB" in compania "003" and sucursal
   ''' "043". For every other worker AYDE is left as it was, not reset to 0.
   ''' </summary>
   Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           With mCONCEPTOS

               With mTRABAJADOR
                   If .Activo = True Then
                       If .TipoTrabajador.Trim = "SAB" Then
                           If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                               mCONCEPTOS.Item("AYDE").Total = 210
                           End If
                       End If
                   End If
               End With

           End With
       Catch ex As Exception
           MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
       End Try

   End Function
   ''' <summary>
   ''' PERC and NOGR are reset to 0 and then rebuilt from every concept in the collection, so this
   ''' method gives full results only after the other concepts hold their final totals.
   ''' </summary>
   Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           With mCONCEPTOS

               .Item("PERC").Total = 0
               .Item("NOGR").Total = 0

               For Each Cs As CLS_CONCEPTO In mCONCEPTOS
                   'CALCULO DE LAS PERCEPCIONES
                   If Cs.TipoConcepto.Trim = "P" And Cs.Totaliza = True Then
                       .Item("PERC").Total += Cs.Total
                   End If
                   If Cs.TipoConcepto.Trim = "P" And Cs.ClaseCon.Trim = "AJUSTE" Then
                       .Item("NOGR").Total += Cs.Total
                   End If
               Next

           End With
       Catch ex As Exception
           MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
       End Try

   End Function

End Class
