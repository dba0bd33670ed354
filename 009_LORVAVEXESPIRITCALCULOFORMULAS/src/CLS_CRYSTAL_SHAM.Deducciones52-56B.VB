Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSULTA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.MOD_TEXTO
Imports LORVAVEX.ESPIRIT.ADMINISTRACION

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mcoll As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim CRE As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SBCI, cpt, pdt, crpt, ivt, cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer
            Dim dr As DataRow
            Dim drs() As DataRow

            Dim QTUMA As Double
            Dim TUMA As Double
            QTUMA = IIf(mcoll("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TUMA = IIf(mcoll("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasDelMes As Integer
            DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim PagoConfianza As Integer
            Dim DiasPeriodo As Integer
            Dim DelDia As Integer
            'exclusión de vacaciones del mes anterior al horizontal
            Dim DAUS As Integer = CRE("DAUS").AcumuladoMensual

            Dim DiasXimusACte As Integer = DAUS - (CRE("DINCAP").AcumuladoMensual + CRE("DIASM").AcumuladoMensual + CRE("DIAST").AcumuladoMensual)

            If DelDia >= 7 Then
                DiasXimusACte = DiasXimusACte - 7
            Else
                DiasXimusACte = 0
            End If

            Dim DiasXimusNuevos As Integer = mcoll("DAUS").Total
            DiasXimusNuevos = DiasXimusNuevos - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)
            Dim DiasXimusTotal As Integer = DiasXimusACte + DiasXimusNuevos
            DiasXimusTotal = IIf(DiasXimusTotal < 0, 0, DiasXimusTotal)

            DiasPeriodo = mcoll("DVIG").Total + mcoll("DPEND").Total
            '************************************************************************
            'Si el bim es de 31 dias, s es el fin de mes, nom quincenal o mensual
            'y es emp de confianza cambia ImssDiasPeriodo de 30 a 31
            PagoConfianza = 0
            If (DiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then PagoConfianza = 1
            Dim mC52 As CLS_CONCEPTO = mCONCEPTOS("52")
            DiasPeriodo = DiasPeriodo + PagoConfianza
            Dim ImssDiasPeriodo As Integer = DiasPeriodo - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)
            Dim ImssDiasPeriodoPatron As Integer = DiasPeriodo - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)
            Dim ImssDiasPeriodoRiesgo As Integer = DiasPeriodo - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)

            Dim ImssDiasPeriodoEmpresa As Integer = DiasPeriodo - DiasXimusNuevos - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)
            Dim ImssDiasPeriodoEmpresa_ As Integer = DiasPeriodo - DiasXimusNuevos - (mcoll("DINCAP").Total + mcoll("DIASM").Total + mcoll("DIAST").Total)
            ImssDiasPeriodo = IIf(ImssDiasPeriodo < 0, 0, ImssDiasPeriodo)
            ImssDiasPeriodoPatron = IIf(ImssDiasPeriodoPatron < 0, 0, ImssDiasPeriodoPatron)
            ImssDiasPeriodoRiesgo = IIf(ImssDiasPeriodoRiesgo < 0, 0, ImssDiasPeriodoRiesgo)
            ImssDiasPeriodoEmpresa = IIf(ImssDiasPeriodoEmpresa < 0, 0, ImssDiasPeriodoEmpresa)
            ImssDiasPeriodoEmpresa_ = IIf(ImssDiasPeriodoEmpresa_ < 0, 0, ImssDiasPeriodoEmpresa_)
            '************************************************************************
            If mC52.Capturado Then
                If mC52.Cap1 <> 0 Then
                    mC52.Total = mC52.Cap1
                    mCONCEPTOS("DNOM").Total += mC52.Cap1
                ElseIf mC52.Cap2 <> 0 Then
                    mC52.Total = mC52.Cap2
                ElseIf mC52.Cap3 <> 0 Then
                    mC52.Total = mC52.Cap3
                Else
                    mC52.Total = 0
                End If
            Else
                If mTRAB.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mcoll("52").Total = 0
                    Exit Function
                End If

                Dim sbCal As Double = mcoll("DVAC").Total * mcoll("21").Total + mcoll("30").Total

                Dim prdc = (sbCal) / 365

                Dim dou = mcoll("10").Total + mcoll("19").Total + mcoll("18").Total + mcoll("17").Total + mcoll("45").Total

                Dim mpdt As Double = dou / DiasPeriodo

                SBCI = mTRAB.SueldoIntegrado
                drs = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                If drs.Length > 0 Then
                    dr = drs(0)
                    cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                    pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                    crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                    ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                    cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                    cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                    ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                End If
                Dim v1000 As Double = QTUMA * 3 'UMA * 3
                Dim Imms As Double
                Imms = (SBCI - v1000) * (cpt / 100) * ImssDiasPeriodo
                If Imms < 0 Then Imms = 0
                Dim Imss1 As Double
                Imss1 = (SBCI * (pdt / 100) * ImssDiasPeriodoPatron)

                Dim Imss2 As Double = (SBCI * (crpt / 100) * ImssDiasPeriodoRiesgo)
                Dim Imss3 As Double

                Dim Imss4 As Double
                If mTRAB.SueldoIntegrado >= ivst * QTUMA Then
                    Imss3 = (QTUMA * ivst) * (ivt / 100) * ImssDiasPeriodoEmpresa
                Else
                    Imss3 = mTRAB.SueldoIntegrado * (ivt / 100) * ImssDiasPeriodoEmpresa
                End If
                If mTRAB.SueldoIntegrado >= cvst * QTUMA Then
                    Imss4 = (QTUMA * cvst) * (cvt / 100) * ImssDiasPeriodoEmpresa_
                Else
                    Imss4 = mTRAB.SueldoIntegrado * (cvt / 100) * ImssDiasPeriodoEmpresa_
                End If

                If Imms < 0 Then Imms = 0
                mcoll("52").Total = Imms + Imss1 + Imss2 + Imss3 + Imss4
                mcoll("52A").Total = Imss3 + Imss4
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0 : .Item("52D").Gravado = 0
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0 : .Item("53A").Gravado = 0
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function


    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim cTRAB = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim mC53D = .Item("53D")
                If mC53D.Capturado Then
                    mC53D.Total = mC53D.Cap1
                ElseIf cTRAB.ClaveCompania.Trim = "002" And cPERIODO.IsMesFin And (cTRAB.TipoFactor.Trim = "SPA" Or cTRAB.TipoFactor.Trim = "SNA" Or cTRAB.TipoFactor.Trim = "SMB") Then
                    mC53D.Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'fondo_ahorro
        Try
            With mCONCEPTOS
                Dim mC54 = .Item("54")
                Dim cPERIODO = mPERIODO
                Dim mD42 = mCONCEPTOS.Item("42")
                If mC54.Capturado Then
                    If mC54.Cap1 <> 0 Then
                        mC54.Total = mC54.Cap1
                        .Item("54A").Total = mC54.Cap1
                    End If
                Else
                    mC54.Total = mD42.Total
                    .Item("54A").Total = mD42.Total
                    If cPERIODO.TipoNomina = 6 Then mC54.Total = 0 : .Item("54A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cTRAB = mTRABAJADOR
            Dim mCColl = mCONCEPTOS
            Dim mPer = mPERIODO
            If mCColl("55").Capturado Then
                mCColl("55").Total = mCColl("55").Cap1
            Else
                Dim Impuestos = mCColl("51").Total + mCColl("51B").Total + mCColl("51C").Total

                cTRAB.LoadKardexBasico()
                Dim gavadosSinTopes = mCColl("51A").Total

                Dim TOTIMSS = mCColl("52").Total

                mCColl("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRAB.ClaveCompania, cTRAB.Clave, CStr(mPer.TipoNomina), mPer.Clave, mCColl("PERC").Total, Impuestos, gavadosSinTopes, TOTIMSS, 0, 0, 0, 0, 0, 0, mCColl("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ValorInfonavit As Double = 0
        Try
            Dim mC56 As CLS_CONCEPTO
            Dim cPERIODO As CLS_PERIODO
            Dim cTRAB As CLS_TRABAJADORc
            Dim i As Integer
            Dim strSQL As String
            Dim drFilas() As DataRow
            Dim QUOTA As Double
            Dim QUOTA2 As Double
            Dim nDays As Double
            Dim PagoConfianza As Integer
            Dim AdditionalDays As Integer

            Dim FaktorVSM As Object

            cPERIODO = mPERIODO
            cTRAB = mTRABAJADOR

            nDays = IIf(cTRAB.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month))

            PagoConfianza = 0
            AdditionalDays = 0
            If (nDays = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And cTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then PagoConfianza = 1
            AdditionalDays = PagoConfianza

            mC56 = mCONCEPTOS("56")
            Dim CreditDays As Double
            If mC56.Capturado Then
                If mC56.Cap1 <> 0 Then
                    mC56.Total = mC56.Cap1
                ElseIf mC56.Cap2 <> 0 Then
                    mC56.Total = mC56.Cap2
                ElseIf mC56.Cap3 <> 0 Then
                    mC56.Total = mC56.Cap3
                Else
                    mC56.Total = 0
                End If
            Else
                'In case that credit payment is done on reference base
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            CreditDays = mTRABAJADOR.DiasCalculoInfonavit
                            strSQL = "(cve146='" & cTRAB.Clave.Trim & "') and (fha194>='" & Format(cTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            drFilas = gdtFALTAS.Select(strSQL)
                            i = drFilas.Length
                            strSQL = "(CLAVE_TRABAJADOR='" & cTRAB.Clave.Trim & "') and (FECHA>='" & Format(cTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            drFilas = gdtINCAPACIDADES.Select(strSQL)
                            i = i + drFilas.Length
                            CreditDays = CreditDays - i
                            If CreditDays <= 0 Then CreditDays = 0
                        Else
                            CreditDays = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            CreditDays = CreditDays + AdditionalDays
                        End If


                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'In case that the credit is not given after 30/01/1998, then the value will be taken from the database
                            If cTRAB.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim rate As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                Dim intX As Double
                                intX = cTRAB.SueldoIntegrado / rate

                                drFilas = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & intX & " AND Rango_superior >= " & intX)

                                If drFilas.Length > 0 Then
                                    If cTRAB.ValorCredito = 20 Then
                                        ValorInfonavit = drFilas(0)("20%")
                                    ElseIf cTRAB.ValorCredito = 25 Then
                                        ValorInfonavit = drFilas(0)("25%")
                                    ElseIf cTRAB.ValorCredito = 30 Then
                                        ValorInfonavit = drFilas(0)("30%")
                                    Else
                                        ValorInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorInfonavit = mTRABAJADOR.ValorCredito
                            End If
                            'La cuota ahora si se calculan lo dias y sueldos ya son del bimestre
                            mC56.Total = ValorInfonavit * (mTRABAJADOR.SueldoIntegrado * CreditDays) / 100
                            QUOTA = mTRABAJADOR.SueldoIntegrado
                            QUOTA2 = (ValorInfonavit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            mC56.Total = (mTRABAJADOR.ValorCredito / nDays) * CreditDays
                            QUOTA = mTRABAJADOR.ValorCredito / 30


                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            If gPARAMS02.FactorSubcidio > 0 Then
                                FaktorVSM = gPARAMS02.FactorSubcidio

                                mC56.Total = (((FaktorVSM * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * CreditDays

                                QUOTA = CDbl(FaktorVSM * mTRABAJADOR.ValorCredito) / 30
                            Else

                                Dim cuotaBase As Double
                                cuotaBase = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                mC56.Total = ((cuotaBase * mTRABAJADOR.ValorCredito * 2) / cPERIODO.Dias_Bim) * CreditDays
                                QUOTA = (cuotaBase * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                Else
                    mC56.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
End Class
