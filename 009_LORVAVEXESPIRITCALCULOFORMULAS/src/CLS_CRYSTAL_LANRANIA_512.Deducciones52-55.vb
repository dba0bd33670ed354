' Calculates the payroll deduction concepts 52 through 55 by reading and writing the Total, Exento
' and Gravado fields of concept entries looked up by code in the shared concept collection. Each
' function follows the same pattern: a concept flagged Capturado takes its captured amount, and
' otherwise it is derived from other concepts. This creates an order of calls: d_53 needs 45
' already set, d_53D reads the 53 total, d_55 reads the 52 total, and d_52A_IMSS_CESENTIA_VEJEZ_
' can overwrite the 52A value that d_52_Imss wrote. Each function catches its own exceptions,
' shows them in a message box and returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

#Region "_52 157 IMSS ENF MATERNIDAD"
    ''' <summary>
    ''' Computes the IMSS deduction 52 as the sum of five parts and stores the sum in 52. The two
    ''' capped parts are also stored in 52A. Each part is a daily base times a percentage read from
    ''' dbPORCIMSS times its own count of contribution days. A captured 52 skips the whole
    ''' calculation, and 52A is then not touched here.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Importe As CLS_CONCEPTO
            'Calculos : EnfMaternidad, InvVida, CeVejez, GuardarInfoTodos
            Dim PorcExcedente As Double, PorcPresDinero As Double, PorcGastMedPens As Double, PorcInvVida As Double, PorcEnfMaternidad As Double
            Dim SMIFijo As Integer, SMIExcedente As Integer
            Dim BaseCalculo As Double
            Dim EnfMaternidadExcedente As Double, InvVida As Double, CeVejez As Double, GuardarInfoTodos As Double


            Dim ValorUMADF As Double

            ' The reference daily amount is the UMA when concept 52 is set to apply UMA ("SI"),
            ' and the minimum wage otherwise. It sets the threshold for the excedente part and the
            ' caps for the two capped parts.
            ValorUMADF = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim SALARIO_M As Double = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasMesMov As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly accumulated absences, less the monthly incapacity and DIASM/DIAST days, come
            ' from the annual collection.
            Dim DiasFaltInJust As Integer = oANUAL("DAUS").AcumuladoMensual
            DiasFaltInJust = DiasFaltInJust - (oANUAL("DINCAP").AcumuladoMensual + oANUAL("DIASM").AcumuladoMensual + oANUAL("DIAST").AcumuladoMensual)

            'Resta de otorgamiento de vacaciones
            Dim dias As Integer
            If dias >= 7 Then DiasFaltInJust = DiasFaltInJust - 7 Else DiasFaltInJust = 0

            ' Absences in this period, net of incapacity days. For example, DAUS 3 and DINCAP 2
            ' give DiasFalt 1.
            Dim DiasFalt As Integer = oCONCEPTOS("DAUS").Total
            DiasFalt = DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)
            Dim FaltasMov As Integer = DiasFaltInJust + DiasFalt

            FaltasMov = IIf(FaltasMov < 0, 0, FaltasMov)

            ' Preguntar por descuentos, faltas, PD,PCS,VA,FI,jFI,FINJ  resecar vacaciones, incapacidades, etc
            Dim BaseCalc As Integer = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total

            Dim DiasNoTrab As Integer = 0
            ' Adds one extra day only when all of these hold: a 31-day month, a category starting
            ' with Q or M, an end-of-month period, worker factor "C", PagoConfianza enabled, and
            ' operation "N".
            If (DiasMesMov = 31 And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then DiasNoTrab = 1

            Importe = mCONCEPTOS("52")

            BaseCalc = BaseCalc + DiasNoTrab

            ' The first three day counts subtract only the incapacity-type days. For example, DVIG
            ' 15 plus the extra day gives 16, and less DINCAP 2 leaves 14.
            Dim DiasCotizar As Integer = BaseCalc - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            Dim DiasCotGuardarInfo As Integer = BaseCalc - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            Dim DiasCotEnfMat As Integer = BaseCalc - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            ' The two capped parts also subtract the net absences. Continuing the example, 16 - 1
            ' - 2 = 13 days.
            Dim DiasCotInvVida As Integer = BaseCalc - DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            Dim DiasCeVejez As Integer = BaseCalc - DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)


            ' Negative day counts are clamped to zero, so a part can reach zero but never a
            ' negative amount.
            DiasCotizar = IIf(DiasCotizar < 0, 0, DiasCotizar)
            DiasCotGuardarInfo = IIf(DiasCotGuardarInfo < 0, 0, DiasCotGuardarInfo)
            DiasCotEnfMat = IIf(DiasCotEnfMat < 0, 0, DiasCotEnfMat)
            DiasCotInvVida = IIf(DiasCotInvVida < 0, 0, DiasCotInvVida)
            DiasCeVejez = IIf(DiasCeVejez < 0, 0, DiasCeVejez)

            ' For a captured amount, the first non-zero value among Cap1, Cap2 and Cap3 wins, and
            ' if all are zero the total is 0. Only a Cap1 value is also added to the DNOM total.
            If Importe.Capturado Then
                If Importe.Cap1 <> 0 Then
                    Importe.Total = Importe.Cap1
                    mCONCEPTOS("DNOM").Total += Importe.Cap1
                Else
                    If Importe.Cap2 <> 0 Then
                        Importe.Total = Importe.Cap2
                    Else
                        If Importe.Cap3 <> 0 Then
                            Importe.Total = Importe.Cap3
                        Else
                            Importe.Total = 0
                        End If
                    End If
                End If

            Else
                ' Workers earning below the minimum wage times 1.0452 get a zero deduction. For
                ' example, a minimum of 200 sets the threshold at 209.04.
                If oTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    oCONCEPTOS("52").Total = 0
                Else
                    'Obtenemos el SDI con el promedio
                    Dim SDIBimestral As Double = ((oCONCEPTOS("DVAC").Total * oCONCEPTOS("21").Total) + (oCONCEPTOS("30").Total)) / 365
                    Dim VariablesDiarias As Double = (oCONCEPTOS("10").Total + oCONCEPTOS("19").Total + oCONCEPTOS("18").Total + oCONCEPTOS("17").Total + oCONCEPTOS("45").Total) / BaseCalc

                    Dim SDI As Double
                    ' All five parts use the worker's stored integrated salary as the base.
                    SDI = oTRABAJADOR.SueldoIntegrado

                    Dim filas As DataRow()
                    Dim row As DataRow

                    ' Takes the newest percentage row dated on or before now. If there is none,
                    ' every percentage and multiplier stays 0, and all parts come out as 0.
                    filas = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If filas.Length > 0 Then
                        row = filas(0)

                        ' A null column falls back to 0 for that rate or multiplier.
                        PorcExcedente = IIf(IsDBNull(row("cpt")) = False, row("cpt"), 0)
                        PorcPresDinero = IIf(IsDBNull(row("pdt")) = False, row("pdt"), 0)
                        PorcGastMedPens = IIf(IsDBNull(row("crpt")) = False, row("crpt"), 0)
                        PorcInvVida = IIf(IsDBNull(row("ivt")) = False, row("ivt"), 0)
                        PorcEnfMaternidad = IIf(IsDBNull(row("cvt")) = False, row("cvt"), 0)
                        SMIFijo = IIf(IsDBNull(row("cvst")) = False, row("cvst"), 0)
                        SMIExcedente = IIf(IsDBNull(row("ivst")) = False, row("ivst"), 0)
                    End If


                    'excedente
                    BaseCalculo = (SDI - (ValorUMADF * 3)) * (PorcExcedente / 100) * DiasCotizar
                    ' Only the salary above three times the reference amount counts. For example,
                    ' SDI 500, reference 100, rate 1.1 and 14 days give (500 - 300) × 0.011 × 14 =
                    ' 30.8. A salary at or below 300 yields 0.
                    If BaseCalculo < 0 Then BaseCalculo = 0


                    'Presraciones Depien
                    EnfMaternidadExcedente = (SDI) * (PorcPresDinero / 100) * DiasCotGuardarInfo

                    'Gprastos meeidicos
                    GuardarInfoTodos = (SDI) * (PorcGastMedPens / 100) * DiasCotEnfMat


                    ' invalidez primero
                    If oTRABAJADOR.SueldoIntegrado >= SMIExcedente * ValorUMADF Then
                        ' The base is capped at SMIExcedente times the reference amount. For
                        ' example, a multiplier of 25 with reference 100 caps the base at 2500, so
                        ' a 3000 salary at 0.625% over 13 days gives 2500 × 0.00625 × 13 =
                        ' 203.125.
                        InvVida = (ValorUMADF * SMIExcedente) * (PorcInvVida / 100) * DiasCotInvVida

                    Else
                        InvVida = (oTRABAJADOR.SueldoIntegrado) * (PorcInvVida / 100) * DiasCotInvVida

                    End If

                    'enfermedad
                    If oTRABAJADOR.SueldoIntegrado >= SMIFijo * ValorUMADF Then
                        ' Works the same way as the part above, but uses the SMIFijo multiplier
                        ' for the cap and the cvt percentage.
                        CeVejez = (ValorUMADF * SMIFijo) * (PorcEnfMaternidad / 100) * DiasCeVejez

                    Else
                        CeVejez = (oTRABAJADOR.SueldoIntegrado) * (PorcEnfMaternidad / 100) * DiasCeVejez

                    End If


                    If BaseCalculo < 0 Then BaseCalculo = 0

                    ' 52 holds all five parts, while 52A keeps just the two capped parts for its
                    ' own concept.
                    Dim ImporteTotal As Double = BaseCalculo + EnfMaternidadExcedente + GuardarInfoTodos + InvVida + CeVejez
                    oCONCEPTOS("52").Total = ImporteTotal
                    oCONCEPTOS("52A").Total = InvVida + CeVejez

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Derives the same kinds of day counts as d_52_Imss, with different rules. The extra day needs
    ''' a Q category and a worker type starting with "C", and there is no operation check. The first
    ''' three counts add the net absences instead of subtracting them. Only the captured branch
    ''' writes to any concept.
    ''' </summary>
    Public Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Importe As CLS_CONCEPTO


            Dim SALARIO_M As Double = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorUMADF As Double = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasMesMov As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasFaltInJust As Integer = oANUAL("DAUS").AcumuladoMensual
            DiasFaltInJust = DiasFaltInJust - (oANUAL("DINCAP").AcumuladoMensual + oANUAL("DIASM").AcumuladoMensual + oANUAL("DIAST").AcumuladoMensual)

            'Resta de otorgamiento de vacaciones
            Dim dias As Integer
            If dias >= 7 Then DiasFaltInJust = DiasFaltInJust - 7 Else DiasFaltInJust = 0

            Dim DiasFalt As Integer = oCONCEPTOS("DAUS").Total
            DiasFalt = DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total)

            Dim FaltasMov As Integer = DiasFaltInJust + DiasFalt
            FaltasMov = IIf(FaltasMov < 0, 0, FaltasMov)

            ' Preguntar por descuentos, faltas, PD,PCS,VA,FI,jFI,FINJ  resecar vacaciones, incapacidades, etc
            Dim BaseCalc As Integer = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total

            Dim DiasNoTrab As Integer = 0
            If (DiasMesMov = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then DiasNoTrab = 1

            Importe = mCONCEPTOS("52")

            Dim DiasCotizar As Integer = BaseCalc + DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total) + DiasNoTrab
            Dim DiasCotGuardarInfo As Integer = BaseCalc + DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total) + DiasNoTrab
            Dim DiasCotEnfMat As Integer = BaseCalc + DiasFalt - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total) + DiasNoTrab
            Dim DiasCotInvVida As Integer = BaseCalc - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total) + DiasNoTrab
            Dim DiasCeVejez As Integer = BaseCalc - (oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total) + DiasNoTrab


            DiasCotizar = IIf(DiasCotizar < 0, 0, DiasCotizar)
            DiasCotGuardarInfo = IIf(DiasCotGuardarInfo < 0, 0, DiasCotGuardarInfo)
            DiasCotEnfMat = IIf(DiasCotEnfMat < 0, 0, DiasCotEnfMat)
            DiasCotInvVida = IIf(DiasCotInvVida < 0, 0, DiasCotInvVida)
            DiasCeVejez = IIf(DiasCeVejez < 0, 0, DiasCeVejez)
            ' Captured amounts are resolved with the same Cap1/Cap2/Cap3 precedence as in
            ' d_52_Imss, including adding Cap1 to DNOM.
            If Importe.Capturado Then
                If Importe.Cap1 <> 0 Then
                    Importe.Total = Importe.Cap1
                    mCONCEPTOS("DNOM").Total += Importe.Cap1
                Else
                    If Importe.Cap2 <> 0 Then
                        Importe.Total = Importe.Cap2
                    Else
                        If Importe.Cap3 <> 0 Then
                            Importe.Total = Importe.Cap3
                        Else
                            Importe.Total = 0
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A captured 52A replaces whatever d_52_Imss stored, so this must run after it for the
    ''' captured value to stick. Exento and Gravado are forced to zero whether or not the concept
    ''' was captured.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("52A").Capturado Then

                oCONCEPTOS("52A").Total = oCONCEPTOS("52A").Cap1

            End If

            oCONCEPTOS("52A").Exento = 0 'asegura que el exento siempre se queda en cero
            oCONCEPTOS("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Only a captured 52D gets a total. Its exempt and taxed portions are reset to zero on every
    ''' call.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("52D").Capturado Then

                oCONCEPTOS("52D").Total = oCONCEPTOS("52D").Cap1

            End If

            oCONCEPTOS("52D").Exento = 0 'asegura que el exento siempre se queda en cero
            oCONCEPTOS("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A captured 53 also overwrites concept 45 with the same amount. Otherwise 53 mirrors the
    ''' current 45 total, so 45 must be final before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("53").Capturado Then
                oCONCEPTOS("53").Total = oCONCEPTOS("53").Cap1
                oCONCEPTOS("45").Total = oCONCEPTOS("53").Cap1
            Else
                oCONCEPTOS("53").Total = oCONCEPTOS("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A captured 53A sets its total. Its exempt and taxed portions are zeroed on every call,
    ''' captured or not.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("53A").Capturado Then

                oCONCEPTOS("53A").Total = oCONCEPTOS("53A").Cap1

            End If

            oCONCEPTOS("53A").Exento = 0 'asegura que el exento siempre se queda en cero
            oCONCEPTOS("53A").Gravado = 0 'asegura que el gravado siempre sea igual a 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The total is set only when captured; otherwise the existing total is left as is.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("53B").Capturado Then

                oCONCEPTOS("53B").Total = oCONCEPTOS("53B").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Like 53B, a total is written only from a captured Cap1.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("53C").Capturado Then

                oCONCEPTOS("53C").Total = oCONCEPTOS("53C").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' When not captured, the total is one thousandth of the 53 total, for example 1000 gives 1.00.
    ''' It therefore depends on d_53_VALES_DESPENSA_ running first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("53D").Capturado Then

                oCONCEPTOS("53D").Total = oCONCEPTOS("53D").Cap1

            Else

                oCONCEPTOS("53D").Total = oCONCEPTOS("53").Total * 0.001

            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If oCONCEPTOS("54").Capturado Then
                ' A captured Cap1 of zero changes neither 54 nor 54A, so their earlier totals
                ' remain.
                If oCONCEPTOS("54").Cap1 <> 0 Then

                    oCONCEPTOS("54").Total = oCONCEPTOS("54").Cap1
                    oCONCEPTOS("54A").Total = oCONCEPTOS("54").Cap1
                End If

            Else
                ' When not captured, both copy the 42 total. Payroll type 6 then zeroes them,
                ' overriding the copy.
                oCONCEPTOS("54").Total = oCONCEPTOS("42").Total
                oCONCEPTOS("54A").Total = oCONCEPTOS("42").Total
                If oPERIODO.TipoNomina = 6 Then
                    oCONCEPTOS("54").Total = 0
                    oCONCEPTOS("54A").Total = 0

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The total is written only when captured; otherwise 54D keeps its current total.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("54D").Capturado Then

                oCONCEPTOS("54D").Total = oCONCEPTOS("54D").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A captured 55 uses Cap1. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, using the current PERC, 51, 51A, 51B, 51C, 52 and
    ''' NOGR totals, so those must already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            If oCONCEPTOS("55").Capturado Then
                oCONCEPTOS("55").Total = oCONCEPTOS("55").Cap1
            Else
                ' Adds the 51, 51B and 51C totals into a single income figure for the calculation.
                Dim INGRESO_Acumulable_ROCH As Double = oCONCEPTOS("51").Total + oCONCEPTOS("51B").Total + oCONCEPTOS("51C").Total
                ' Loads the worker's basic kardex before the calculation.
                oTRABAJADOR.LoadKardexBasico()
                ' Passes the company, worker, payroll type as text, period key, perceptions, the
                ' combined income, 51A, the 52 IMSS amount, six zero arguments and NOGR.
                oCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTRABAJADOR.ClaveCompania, oTRABAJADOR.Clave, CStr(oPERIODO.TipoNomina), oPERIODO.Clave, oCONCEPTOS("PERC").Total, INGRESO_Acumulable_ROCH, oCONCEPTOS("51A").Total, oCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, oCONCEPTOS("NOGR").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
#End Region

End Class
