' Computes payroll deduction concepts 52 through 56B for one worker and period by reading and
' writing totals in the concept collection passed to each function. Most functions share one
' pattern: a captured concept takes its Total from Cap1 (some fall through Cap1, Cap2 and Cap3),
' and otherwise the total is derived from other concepts, worker data, global parameters or global
' tables. Several results depend on totals that must already be computed, so call order matters:
' 53 reads 45, 53D reads 53, 54 reads 42, and 55 reads 51, 51A, 51B, 51C, 52, PERC and NOGR.
' Errors are shown in a message box, and only d_52_Imss rethrows them.
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports CONSOFT
Imports CONSOFT.CLS_SERVICIO
Imports CONSOFT.CADENAS
Imports CONSOFT.FECHAS
Imports CONSOFT.DATOS

Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO
    '***************************************************************************************************
    '******************************   DEDUCCIONES     **************************************************
    '***************************************************************************************************


    '*****************************************************************************************************
    '                   IMSS TRABAJADOR 52
    '*****************************************************************************************************
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        ' Sets concept 52 either from captured amounts or from five day-weighted contributions
        ' priced with the newest IMSS rate row. On the computed path it also writes 52A with the
        ' two components that have a wage ceiling. The function declares no return value, so
        ' callers see its result only through the concept collection.
        Try
            Dim conceptos = mCONCEPTOS
            Dim trabajador = mTRABAJADOR
            Dim ANUALES = mANUALES
            Dim per = mPERIODO

            Dim dblDiasMes As Double = 30
            Dim KBase As Double = 0
            Dim Kbase2 As Double = 0
            Dim PorcEnf As Double = 0
            Dim PorcRT As Double = 0
            Dim PorcIV As Double = 0
            Dim PorcGuardDay As Double = 0
            Dim PorcCV As Double = 0

            Dim SBC As Double = 0
            Dim Diass As Double = 0

            Dim sMod1 As Integer = 0
            Dim sMod2 As Integer = 0

            Dim IMMSmensual As Double = 0
            Dim IMMSCuotaFija As Double = 0
            Dim IMMSExcedente As Double = 0
            Dim IMMSPrestDinero As Double = 0
            Dim IMMSGuarderiasPres As Double = 0
            Dim IMMSGastosMedecionPens As Double = 0
            Dim IMMSINVALIDEZCES As Double = 0
            Dim IMMSGUARDERIAS As Double = 0
            Dim IMMSCESANTIAVEJEZ As Double = 0
            Dim DiasKard As Integer
            Dim diasPrevios As Integer

            Dim UMAReferencia, IMSSReferencia As Double


            ' The reference daily amount is the UMA when concept 52 is flagged "SI" and the
            ' minimum wage otherwise. It sets the threshold of three times the reference for the
            ' excedente part and the ceilings for the two capped parts.
            IMSSReferencia = IIf(conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            UMAReferencia = IIf(conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim totDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            DiasKard = 0

            DiasKard = ANUALES("DAUS").AcumuladoMensual
            DiasKard = DiasKard - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)
            If diasPrevios >= 7 Then
                DiasKard = DiasKard - 7
            Else
                DiasKard = 0
            End If

            ' diasKE holds this period's DAUS days minus incapacity, DIASM and DIAST days. It is
            ' later subtracted again for the two capped components, so those components count
            ' fewer days than the others.
            Dim diasKE As Integer = conceptos("DAUS").Total
            diasKE = diasKE - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            Dim diasCalculo = DiasKard + diasKE

            diasCalculo = IIf(diasCalculo < 0, 0, diasCalculo)


            ' DiasVig is the base day count: period days (DVIG) plus pending days (DPEND), plus
            ' the extra day decided just below.
            Dim DiasVig As Integer = conceptos("DVIG").Total + conceptos("DPEND").Total
            Dim VtaAnioNva As Integer = 0
            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with Q or M, it is a month-end period, the worker's category
            ' is C, PagoConfianza is on, and operacion is "N".
            If totDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                VtaAnioNva = 1
            End If

            Dim cIMSS As CLS_CONCEPTO = mCONCEPTOS("52")
            DiasVig = DiasVig + VtaAnioNva
            ' All five day counts start from DiasVig less incapacity-type days, and each is
            ' floored at 0 below. For example, with DiasVig 15, DINCAP 2 and diasKE 3, diasCF,
            ' diasRT and diasIV are 13, while diasGD and diasCV are 10.
            Dim diasCF As Integer = DiasVig - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            Dim diasRT As Integer = DiasVig - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            Dim diasIV As Integer = DiasVig - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            Dim diasGD As Integer = DiasVig - diasKE - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            Dim diasCV As Integer = DiasVig - diasKE - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total)
            diasCF = IIf(diasCF < 0, 0, diasCF)
            diasRT = IIf(diasRT < 0, 0, diasRT)
            diasIV = IIf(diasIV < 0, 0, diasIV)
            diasGD = IIf(diasGD < 0, 0, diasGD)
            diasCV = IIf(diasCV < 0, 0, diasCV)


            ' Captured amounts take precedence: the first non-zero of Cap1, Cap2 and Cap3
            ' becomes the total. 52A
            ' is not written on this path.
            If cIMSS.Capturado Then
                If cIMSS.Cap1 <> 0 Then
                    cIMSS.Total = cIMSS.Cap1
                ElseIf cIMSS.Cap2 <> 0 Then
                    cIMSS.Total = cIMSS.Cap2
                ElseIf cIMSS.Cap3 <> 0 Then
                    cIMSS.Total = cIMSS.Cap3
                Else
                    cIMSS.Total = 0
                End If
            Else
                ' Workers whose daily wage is under 1.0452 times the minimum wage pay no IMSS
                ' here. For example, a minimum wage of 100 gives a threshold of 104.52, and a wage
                ' of 104 sets 52 to 0 and leaves 52A untouched.
                If trabajador.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    conceptos("52").Total = 0
                    Exit Function
                End If


                'Susbidio para el empleo
                Dim Subs As Double = 0
                Dim PcSubs As Double = (conceptos("DVAC").Total * conceptos("21").Total + conceptos("30").Total) / 365

                Dim PorcPatron As Double = (conceptos("10").Total + conceptos("19").Total + conceptos("18").Total + conceptos("17").Total + conceptos("45").Total) / DiasVig

                Dim sBase As Double = trabajador.SueldoIntegrado  'DVIG tiene dias del periodo ya incluidas las incidencias

                Dim vFormulaTrabajador As Double = 0
                Dim vFormulaPatron As Double = 0



                'Obtengo el porcentaje de los descuentos del imss tomando la tabla
                Dim DeduccionesIMSS() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                ' Rates come from the newest row dated up to the period's final date.
                ' With no row, every rate and cap multiple stays 0, so the computed 52
                ' total is 0.
                If DeduccionesIMSS.Length > 0 Then
                    Dim drIMSS As DataRow = DeduccionesIMSS(0)
                    ' A null column reads as 0. The columns map as cpt to PorcEnf, pdt to PorcRT,
                    ' crpt to PorcIV, ivt to PorcGuardDay and cvt to PorcCV, while cvst and ivst
                    ' become the whole-number ceiling multiples sMod1 and sMod2.
                    Dim pcpt As Double = IIf(IsDBNull(drIMSS("cpt")) = False, drIMSS("cpt"), 0)
                    Dim pdt As Double = IIf(IsDBNull(drIMSS("pdt")) = False, drIMSS("pdt"), 0)
                    Dim crpt As Double = IIf(IsDBNull(drIMSS("crpt")) = False, drIMSS("crpt"), 0)
                    Dim ivt As Double = IIf(IsDBNull(drIMSS("ivt")) = False, drIMSS("ivt"), 0)
                    Dim cvt As Double = IIf(IsDBNull(drIMSS("cvt")) = False, drIMSS("cvt"), 0)
                    Dim SMGGD As Integer = IIf(IsDBNull(drIMSS("cvst")) = False, drIMSS("cvst"), 0)
                    Dim MMGGD As Integer = IIf(IsDBNull(drIMSS("ivst")) = False, drIMSS("ivst"), 0)

                    PorcEnf = pcpt
                    PorcRT = pdt
                    PorcIV = crpt
                    PorcGuardDay = ivt
                    PorcCV = cvt
                    sMod1 = SMGGD
                    sMod2 = MMGGD
                End If

                'Enfermedad General (Excedente)
                IMMSExcedente = ((sBase - (IMSSReferencia * 3)) * (PorcEnf / 100)) * diasCF
                'Controlar si la diferencia es menor a cero lo hacemos cero
                If IMMSExcedente < 0 Then IMMSExcedente = 0

                'Prestaciones en especie
                IMMSPrestDinero = (sBase * (PorcRT / 100)) * diasRT

                'Invalidez y vida
                IMMSINVALIDEZCES = (sBase * (PorcIV / 100)) * diasIV

                ' The wage used for this component is capped at sMod2 times the reference. For
                ' example, with a reference of 100 and sMod2 of 25, an integrated wage of 3000 is
                ' priced as 2500 and a wage of 1800 as 1800. The component below applies the same
                ' rule with sMod1.
                If trabajador.SueldoIntegrado >= (sMod2 * IMSSReferencia) Then
                    IMMSGastosMedecionPens = (IMSSReferencia * sMod2 * (PorcGuardDay / 100)) * diasGD
                Else
                    IMMSGastosMedecionPens = (trabajador.SueldoIntegrado * (PorcGuardDay / 100)) * diasGD
                End If

                If trabajador.SueldoIntegrado >= (sMod1 * IMSSReferencia) Then
                    IMMSGUARDERIAS = (IMSSReferencia * sMod1 * (PorcCV / 100)) * diasCV
                Else
                    IMMSGUARDERIAS = (trabajador.SueldoIntegrado * (PorcCV / 100)) * diasCV
                End If

                If IMMSExcedente < 0 Then IMMSExcedente = 0
                ' The total is the sum of all five parts, each priced as wage times rate percent
                ' times its day count. For example, the excedente with sBase 500, reference 100,
                ' PorcEnf 0.4 and diasCF 15 is (500 - 300) * 0.004 * 15 = 12. It becomes 0
                ' whenever the wage does not exceed three times the reference.
                conceptos("52").Total = IMMSExcedente + IMMSPrestDinero + IMMSINVALIDEZCES + IMMSGastosMedecionPens + IMMSGUARDERIAS
                ' 52A receives only the two capped components. This is the only place in this code
                ' that computes 52A.
                conceptos("52A").Total = IMMSGastosMedecionPens + IMMSGUARDERIAS

            End If

        Catch ex As Exception
            ' The error is shown and passed on to the caller. Totals assigned before the failure remain, and
            ' a missing concept key ends up here.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Throw
        End Try

    End Function


    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 52A takes Cap1 only when it is captured, and otherwise keeps the Total it
        ' already has, such as the one set by d_52_Imss. Exento and Gravado are always zeroed,
        ' including when it is not captured.
        Try
            With mCONCEPTOS

                If .Item("52A").Capturado <> False Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With

        Catch ex As Exception
            ' The error is shown but not rethrown, so the calculation continues with whatever was
            ' already assigned. Every other handler in this code after d_52_Imss behaves the same
            ' way.
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try


    End Function


    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 52D follows the same rule as 52A: a captured Cap1 becomes the Total, and Exento
        ' and Gravado are always set to 0.
        Try
            With mCONCEPTOS

                If .Item("52D").Capturado <> False Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try


    End Function
    '*****************************************************************************************************
    '                   VALES DE DESPENSA 53
    '*****************************************************************************************************
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos = mCONCEPTOS

            ' A captured amount overrides both 53 and 45, so any later reader of 45 sees the
            ' captured value. Without capture, 53 just mirrors the total that 45 already holds,
            ' which means 45 must be computed first.
            If conceptos("53").Capturado Then
                conceptos("53").Total = conceptos("53").Cap1
                conceptos("45").Total = conceptos("53").Cap1

            Else
                conceptos("53").Total = conceptos("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function


    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 53A copies Cap1 when captured, and its Exento and Gravado are always zeroed.
        Try
            With mCONCEPTOS

                If .Item("53A").Capturado <> False Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try


    End Function

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 53B changes only when captured; otherwise its existing Total is left as it is.
        Try
            With mCONCEPTOS

                If .Item("53B").Capturado <> False Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try


    End Function


    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 53C changes only when captured; otherwise its existing Total is left as it is.
        Try
            With mCONCEPTOS


                If .Item("53C").Capturado <> False Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try


    End Function


    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos = mCONCEPTOS
            Dim trabajador = mTRABAJADOR
            Dim per = mPERIODO
            ' Without capture, 53D is set only for company "002" in a month-end period with
            ' TipoFactor SPA, SNA or SMB, as 53 times 0.001; for example, a 53 total of 2000 gives
            ' 2. In every other case 53D keeps its previous Total, and 53 must already be
            ' computed.
            If conceptos("53D").Capturado Then
                conceptos("53D").Total = conceptos("53D").Cap1
            ElseIf trabajador.ClaveCompania.Trim = "002" And per.IsMesFin And _
                (trabajador.TipoFactor.Trim = "SPA" Or trabajador.TipoFactor.Trim = "SNA" Or trabajador.TipoFactor.Trim = "SMB") Then
                'Calculo proporcional
                conceptos("53D").Total = conceptos("53").Total * 0.001
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function

    '*****************************************************************************************************
    '                   FONDO DE AHORRO 54
    '*****************************************************************************************************
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos = mCONCEPTOS
            Dim per = mPERIODO
            ' A captured 54 whose Cap1 is 0 leaves both 54 and 54A unchanged, instead of zeroing
            ' them.
            If conceptos("54").Capturado Then
                If conceptos("54").Cap1 <> 0 Then
                    conceptos("54").Total = conceptos("54").Cap1
                    conceptos("54A").Total = conceptos("54").Cap1
                End If
            Else
                ' 54 and 54A both mirror concept 42, so 42 must be computed first. They are then
                ' forced to 0 for national travel-expense payrolls.
                conceptos("54").Total = conceptos("42").Total
                conceptos("54A").Total = conceptos("42").Total
                If per.TipoNomina = eTipoNomina.ViaticosNacionales Then
                    conceptos("54").Total = 0
                    conceptos("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 54D changes only when captured; otherwise its existing Total is left as it is.
        Try
            With mCONCEPTOS

                If .Item("54D").Capturado <> False Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    '*****************************************************************************************************
    '                   PENSION ALIMENTICIA 55 ( Deducciones entre 2 )
    '*****************************************************************************************************
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim trabajador = mTRABAJADOR
            Dim conceptos = mCONCEPTOS
            Dim per = mPERIODO

            ' Without capture, the amount is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia.
            ' It receives the perceptions total, the sum of 51, 51B and 51C, then 51A, 52 and
            ' NOGR, with six zero arguments, so all those concepts must be final before this runs.
            If conceptos("55").Capturado Then
                conceptos("55").Total = conceptos("55").Cap1
            Else
                Dim gOtrosDes1 = conceptos("51").Total + conceptos("51B").Total + conceptos("51C").Total
                ' LoadKardexBasico is called on the worker right before the pension calculation.
                trabajador.LoadKardexBasico()
                conceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trabajador.ClaveCompania, trabajador.Clave, CStr(per.TipoNomina), per.Clave, conceptos("PERC").Total, gOtrosDes1, conceptos("51A").Total, conceptos("52").Total, 0, 0, 0, 0, 0, 0, conceptos("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try


    End Function

    '*****************************************************************************************************
    '                   PRESTAMO INFONAVIT 56
    '*****************************************************************************************************
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets concept 56 from captured amounts, or from the worker's credit type, value and a day
        ' count. Some credit types are priced as a percentage of the integrated wage and others as
        ' a fixed amount spread over the month or bimester.
        Dim dias As Double
        Dim sBase As Double
        Dim SDI As Double
        Try
            Dim per = mPERIODO
            Dim trabajador = mTRABAJADOR
            ' Workers in category C use a 30-day month, and everyone else uses the real length of
            ' the period's starting month. diasMes only divides the VQNA amount and enables the
            ' extra day.
            Dim diasMes As Double = IIf(trabajador.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(per.FechaInicial.Year, per.FechaInicial.Month))
            Dim SDA As Double
            Dim valorF As Double
            Dim filasInfo As DataRow()
            Dim pconcat As Double = 0
            Dim aplicaCI As Integer = 0

            ' The extra day follows the same rule used for IMSS, without the operacion check. It
            ' is added only on the non-proportional path.
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                aplicaCI = 1
            End If


            Dim cInfo As CLS_CONCEPTO = mCONCEPTOS("56")

            If cInfo.Capturado Then
                If cInfo.Cap1 <> 0 Then
                    cInfo.Total = cInfo.Cap1
                ElseIf cInfo.Cap2 <> 0 Then
                    cInfo.Total = cInfo.Cap2
                ElseIf cInfo.Cap3 <> 0 Then
                    cInfo.Total = cInfo.Cap3
                Else
                    cInfo.Total = 0
                End If
            Else
                ' Workers whose Infonavit movement type is SuperaVidaTotal get 0. Worker credit
                ' types outside the four listed leave the 56 Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> eTipoMovInfonavit.SuperaVidaTotal Then
                    If mTRABAJADOR.TipoCredito = eTipoCreditoInfonavit.VSM _
                    Or mTRABAJADOR.TipoCredito = eTipoCreditoFOVISSSTE.VQNA _
                    Or mTRABAJADOR.TipoCredito = eTipoCreditoINFONACOT.VSM _
                    Or mTRABAJADOR.TipoCredito = eTipoCreditoInfonavit.PSS_VSMM Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' For proportional credits, each absence row of types F, O, P, R or S
                            ' and each incapacity row of types I, M or T subtracts one day from
                            ' DiasCalculoInfonavit. Only rows dated from the credit start through
                            ' the period end count, and the result is floored at 0.
                            dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim sWhere As String
                            sWhere = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim faltas As DataRow() = gdtFALTAS.Select(sWhere)
                            Dim diasFaltas As Integer = faltas.Length
                            sWhere = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Dim incapacidades As DataRow() = gdtINCAPACIDADES.Select(sWhere)
                            diasFaltas += incapacidades.Length
                            dias = dias - diasFaltas
                            If dias <= 0 Then
                                dias = 0
                            End If
                        Else
                            ' The non-proportional day count is the sum of payroll, vacation,
                            ' DIASC, pending and SEPD days, plus the optional extra day.
                            dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            dias = dias + aplicaCI
                        End If

                        If mTRABAJADOR.TipoCredito = eTipoCreditoInfonavit.VSM _
                        Or mTRABAJADOR.TipoCredito = eTipoCreditoInfonavit.PSS_VSMM Then
                            Dim sueldo As Date
                            sueldo = trabajador.FechaOtorgamiento
                            ' Credits granted on or before 30/1/1998 look up their percentage in a
                            ' table by wage multiple, which is the integrated wage divided by the
                            ' UMA or minimum wage. A ValorCredito of 20, 25 or 30 selects the
                            ' matching column, and any other value is used as the percentage
                            ' itself. If no table row matches, pconcat stays 0, so the Total
                            ' becomes 0.
                            If sueldo <= CDate("30/1/1998") Then
                                valorF = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim vsm As Double = trabajador.SueldoIntegrado / valorF
                                filasInfo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " + CStr(vsm) + " AND Rango_superior >= " + CStr(vsm))
                                If filasInfo.Length > 0 Then
                                    If trabajador.ValorCredito = 20 Then
                                        pconcat = filasInfo(0).Item("20%")
                                    ElseIf trabajador.ValorCredito = 25 Then
                                        pconcat = filasInfo(0).Item("25%")
                                    ElseIf trabajador.ValorCredito = 30 Then
                                        pconcat = filasInfo(0).Item("30%")
                                    Else
                                        pconcat = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                pconcat = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, a percentage of 20, an integrated wage of 400 and 15
                            ' days give 20 * 6000 / 100 = 1200.
                            cInfo.Total = pconcat * (mTRABAJADOR.SueldoIntegrado * dias) / 100
                            sBase = mTRABAJADOR.SueldoIntegrado
                            SDI = pconcat / 100
                        ElseIf mTRABAJADOR.TipoCredito = eTipoCreditoFOVISSSTE.VQNA Then
                            ' The fixed amount is spread over diasMes. For example, 3000 over 30
                            ' days for 15 days is 1500.
                            cInfo.Total = (mTRABAJADOR.ValorCredito / diasMes) * dias
                            SDA = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = eTipoCreditoINFONACOT.VSM Then

                            ' The INFONACOT amount is factor times ValorCredito times 2, spread
                            ' over the bimester days. The factor is FactorSubcidio when it is
                            ' positive, and the UMA or minimum wage otherwise. For example, 100 *
                            ' 10 * 2 / 61 * 15 is about 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim factor As Double = gPARAMS02.FactorSubcidio
                                cInfo.Total = ((factor * mTRABAJADOR.ValorCredito * 2) / per.Dias_Bim) * dias
                                SDA = (factor * mTRABAJADOR.ValorCredito) / 30
                            Else
                                Dim smd As Double
                                smd = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                cInfo.Total = ((smd * mTRABAJADOR.ValorCredito * 2) / per.Dias_Bim) * dias
                                SDA = (smd * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                Else
                    cInfo.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try


    End Function


    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                ' Concept 56B changes only when captured; otherwise its existing Total is left as
                ' it is.
                If .Item("56B").Capturado <> False Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try


    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other concepts, 56A ignores Capturado and takes the first non-zero of
                ' Cap1, Cap2 and Cap3. When all three are 0, its Total is left unchanged.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function
End Class
