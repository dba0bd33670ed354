' Payroll formula routines for perception concepts 41A through 44Z. Each routine reads and writes
' entries in a shared concept collection keyed by concept code. The usual pattern is this: a
' manually captured concept takes its Total from Cap1, Cap2 or Cap3; otherwise the Total is
' derived from worker data, global parameters, balances or other concepts' totals. Most routines
' then add that Total into accumulator concepts such as PGR1 or PSGR and set the Exento/Gravado
' split. Call order matters, because 44Z sums and clears 44, 44A and 28, and 42 adjusts 13. Each
' routine catches its own errors and shows them in a message box, so the overall calculation
' continues even if one concept fails partway.
Option Compare Binary
Option Explicit On


Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT
Imports System.IO.File
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LORRITOR : Implements I_FORMULARIO


    ' FORMULAS CALCULOS


    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 41A. A captured Cap2 wins over Cap1 when it is nonzero: Cap1=200 with Cap2=0
        ' gives 200, and Cap2=250 gives 250. When 41A is not captured, its existing Total is kept
        ' and used as the base for the bonuses below.
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then .Item("41A").Total = CDbl(.Item("41A").Cap2) Else .Item("41A").Total = CDbl(.Item("41A").Cap1)
                End If
                ' Month-end bonuses apply only to company "012" and are added on top of the
                ' current Total. They are chosen by characters 5 to 7 of the trimmed job code, so
                ' a job "ABCD605X" yields "605" and gets +100. The three code lists share no
                ' entries, so at most one bonus applies. A code shorter than five characters
                ' matches none of them.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total = .Item("41A").Total + CDbl(100)
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total = .Item("41A").Total + CDbl(150)
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total = .Item("41A").Total + CDbl(80)
                    End If
                End If

                ' 53E is overwritten with the final 41A total, but PGR1 is accumulated. This
                ' routine must therefore run only once per worker calculation, or PGR1 would count
                ' 41A twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total

                ' The whole premium is taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch exc As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 41B. A captured Cap1 is used directly. Otherwise only company "005" with branch
        ' "005" receives a value, copied from the captured Cap1 of 40B rather than its Total. Any
        ' other worker keeps 41B's existing Total, which is still added to PGR1 and fully taxed.
        Try

            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = CDbl(.Item("41B").Cap1)
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                ' 01022014 Para que se cubra el 22 oct afectar PGR ' 21072014
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With


        Catch exc As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 41C. Here the captured Cap1 is a number of days multiplied by the daily salary:
        ' Cap1=2 with SueldoDiario=450 gives 900. The result is also written to 40B, replacing
        ' that concept's Total and making it fully taxable.
        Try

            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = CDbl(.Item("41C").Cap1) * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ''Se autorizó la petición para modificar el concepto 41C para que solo ocupe el grupo Hac
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        ' The automatic case grants one day's salary, but only when the company,
                        ' category factor, worker type and department conditions above all hold.
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' The premium is cancelled when DAUS differs from DIASO, or when DIASR is
                        ' nonzero. With DAUS=2, DIASO=2 and DIASR=0 the day's salary stays; with
                        ' DAUS=3 and DIASO=2 it becomes 0, and 40B receives that 0 as well.
                        If Not .Item("DAUS").Total - .Item("DIASO").Total = 0 Or Not .Item("DIASR").Total = 0 Then .Item("41C").Total = 0
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                End If
                ' PGR1 receives 41C's Total whichever branch ran, including a Total left unchanged
                ' when neither branch applied.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch exc As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 41D. Only a captured Cap1 sets the Total; otherwise the existing Total is kept.
        ' Either way it is added to PGR1 and treated as fully taxable.
        Try

            With mCONCEPTOS
                If .Item("41D").Capturado Then .Item("41D").Total = CDbl(.Item("41D").Cap1)
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With


        Catch exc As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 41E the same way as 41D: a captured Cap1 or the existing Total, added to PGR1
        ' and fully taxable.
        Try

            With mCONCEPTOS
                If .Item("41E").Capturado Then .Item("41E").Total = CDbl(.Item("41E").Cap1)
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With


        Catch exc As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & exc.Message)
        Finally
        End Try
    End Function


    ''DEVOLUCION DE FONDO DE AHORRO
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        ' Computes concept 42 and its exempt part under two caps. MOD_CALCULO "F" removes vacation
        ' days and clears 42 unless the concept is flagged for finiquito.
        Dim vDIAS_DEVENGADOS As Double = 0
        Dim vDIAS_DEVENGADOS_OTROS As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mSDI_FONACOT As Double
                        Dim STD As Double
                        Dim Fondo_Ahorro As Double
                        Dim exento_24 As Double

                        Dim mEXENTO_ANUAL As Double

                        ' The base for the prorated annual cap is the UMA daily value when
                        ' AplicaUma is "SI", and the general minimum wage otherwise. STD chooses
                        ' between the same two values using the Exento_UMA flag.
                        mSDI_FONACOT = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        STD = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        Dim VAC As Double = mCONCEPTOS("DVAC").Total


                        ' In mode "F", vacation days (DVAC) are left out of both the exempt-cap
                        ' day count and the day base.
                        If MOD_CALCULO = "F" Then
                            VAC = 0
                        End If

                        ' 30 × 10 × 0.13 equals 39 times the base, prorated by the days worked. A
                        ' base of 100 gives 3900, and 15 counted days give 3900 / 30 × 15 = 1950.
                        mEXENTO_ANUAL = (mSDI_FONACOT * 30 * 10 * 0.13)
                        mEXENTO_ANUAL = mEXENTO_ANUAL / 30 * (mCONCEPTOS("DNOM").Total + VAC + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)

                        ' The monthly cap is 39 × STD less the exempt amount already accumulated
                        ' in EX42 this month, floored at zero. STD=100 with 1000 already
                        ' accumulated leaves 2900.
                        exento_24 = (STD * 30 * 10 * 0.13)
                        exento_24 = exento_24 - mANUALES("EX42").AcumuladoMensual

                        exento_24 = CDbl(IIf(exento_24 <= 0, 0, exento_24))

                        If mPERIODO.Dias < 7 Then
                            vDIAS_DEVENGADOS = vDIAS_DEVENGADOS
                        End If

                        ' A captured amount is taken from Cap1 only, and a zero Cap1 yields zero.
                        ' The whole captured amount is exempt, and neither cap is applied.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = CDbl(mCONCEPTOS.Item("42").Cap1)
                                Fondo_Ahorro = mCONCEPTOS.Item("42").Total
                            Else
                                Fondo_Ahorro = 0
                                mCONCEPTOS.Item("42").Total = Fondo_Ahorro
                            End If

                            ' In mode "F", a concept without the finiquito flag has all captures
                            ' wiped and Capturado reset, so 42 ends at zero.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                Fondo_Ahorro = 0
                                mCONCEPTOS.Item("42").Cap1 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Cap2 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Cap3 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Total = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            .Item("42").Exento = Fondo_Ahorro
                        Else



                            ' NoPagaFondoDepto is searched as a comma-delimited list, with commas
                            ' wrapped around the code, so "30" cannot match "304". Entries at the
                            ' ends of the list need surrounding commas. A match jumps to SALIR,
                            ' skipping every later write, including EX42, PSGR and the company
                            ' "001" adjustment.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then

                                GoTo SALIR

                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                GoTo SALIR
                            End If


                            Dim DiasBase As Double = .Item("DVIG").Total + VAC + .Item("SEPD").Total + .Item("DPEND").Total
                            ' The day base is DVIG plus earned days (VAC, DIASC, DPEND, SEPD)
                            ' minus absences not covered by DIASO, floored at zero. DVIG=15 with
                            ' DAUS=2 and DIASO=1, and the rest 0, gives 14.
                            vDIAS_DEVENGADOS = VAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total


                            vDIAS_DEVENGADOS_OTROS = .Item("DAUS").Total - .Item("DIASO").Total

                            DiasBase = .Item("DVIG").Total + vDIAS_DEVENGADOS - vDIAS_DEVENGADOS_OTROS 'Descontando dias descansados y dias no laborados vigentes 
                            If DiasBase <= 0 Then DiasBase = 0

                            Dim tFondo As Double

                            ' The rate comes from the first letter of the worker type: "S" selects
                            ' FondoAhorroSp, and anything else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                tFondo = gPARAMS02.FondoAhorroSp
                            Else
                                tFondo = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, SueldoDiario 400 × 14 days × a rate of 0.05 gives 280.
                            ' Cap1 then records the 14 days that were used.
                            Fondo_Ahorro = mTRABAJADOR.SueldoDiario * DiasBase * tFondo

                            .Item("42").Cap1 = DiasBase
                            .Item("42").Total = Fondo_Ahorro


                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                Fondo_Ahorro = 0
                                mCONCEPTOS.Item("42").Cap1 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Cap2 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Cap3 = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Total = Fondo_Ahorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If


                            ' The amount is first capped by the prorated annual exemption, and
                            ' that capped value becomes the Total at the next shared assignment.
                            ' The exempt part is then the smaller of the amount and the monthly
                            ' cap: 280 against 1950 and 2900 is fully exempt, while 3000 is cut to
                            ' 1950.
                            If Fondo_Ahorro > mEXENTO_ANUAL Then Fondo_Ahorro = mEXENTO_ANUAL
                            If Fondo_Ahorro > exento_24 Then
                                .Item("42").Exento = exento_24
                            Else
                                .Item("42").Exento = Fondo_Ahorro
                            End If


                        End If

                        ' The Total is rewritten from Fondo_Ahorro, and EX42 mirrors the exempt
                        ' part. PSGR accumulates only the taxable remainder, Total minus EX42;
                        ' 42's own Gravado is not set here.
                        .Item("42").Total = Fondo_Ahorro
                        .Item("EX42").Total = .Item("42").Exento

                        .Item("PSGR").Total = .Item("PSGR").Total + (.Item("42").Total - .Item("EX42").Total)


                        ' For payroll type 6, concept 42 and EX42 are zeroed after PSGR has
                        ' already received its share, so PSGR keeps that amount.
                        If mPERIODO.TipoNomina = 6 Then
                            With mCONCEPTOS.Item("42")
                                .Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                .Exento = 0
                                .Gravado = 0
                            End With
                        End If

                    End With

                End With
            End With


            ' For company "001", the worker's extra-data row is looked up by key. Single quotes in
            ' the key are doubled so the Select filter stays valid. A missing row or a null
            ' COMP_EJECUTIVA counts as False.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                'CORRECCION ANT 20170622
                Dim dtrowTRABAJADOR() As DataRow
                dtrowTRABAJADOR = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim vCOMP_EJECUTIVA As Boolean = False
                If dtrowTRABAJADOR.Length > 0 Then vCOMP_EJECUTIVA = CBool(IIf(IsDBNull(dtrowTRABAJADOR(0)("COMP_EJECUTIVA")) = False, dtrowTRABAJADOR(0)("COMP_EJECUTIVA"), False))


                ' For flagged workers with a positive concept 13, 42's Total is subtracted from
                ' 13, which is then made fully taxable. With 13=5000 and 42=280, 13 becomes 4720.
                ' Concept 13 must therefore be computed before this routine.
                If vCOMP_EJECUTIVA = True Then
                    With mCONCEPTOS
                        If .Item("13").Total > 0 Then
                            .Item("13").Total = .Item("13").Total - .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End With
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & exc.Message)
        Finally
        End Try
' SALIR is reached both at the normal end and from the excluded department or job jumps.
SALIR:
    End Function


    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 42A. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or zero
        ' if all are zero; an uncaptured one keeps its Total. Exento and Gravado are both set to
        ' 0, and nothing is added to accumulators.
        Try
            With mCONCEPTOS
                With mCONCEPTOS.Item("42A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0

                End With

            End With


        Catch exc As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & exc.Message)
        Finally
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 43 from a captured Cap1, adds it to PGR1 and taxes it fully.
        ' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever of the two
        ' runs later determines its Total.
        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = CDbl(.Item("43").Cap1)
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With


        Catch exc As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & exc.Message)
        Finally
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 44. A captured concept takes the first nonzero capture. Otherwise the value is
        ' the balance "54" when mSALDOS has one, and the Total is unchanged when it does not. The
        ' whole amount is exempt and is mirrored into EX44.
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With


        Catch exc As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 44A the same way as 44, from the "54A" balance. The whole amount is exempt and
        ' is mirrored into EX44A.
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If
                mCONCEPTOS.Item("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With


        Catch exc As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & exc.Message)
        Finally
        End Try
    End Function




    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When not captured, 43's Total is the annual accumulation of 54 minus half of 71's Total:
        ' 6000 − 400 / 2 = 5800. Exento and Gravado are not touched here.
        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If
            End With


        Catch exc As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & exc.Message)
        Finally
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' 43A uses the same formula, including the same sources, 54 and 71, as concept 43.
        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))

                End If
            End With


        Catch exc As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & exc.Message)
        Finally
        End Try
    End Function


    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes 44Z. A captured concept takes the first nonzero capture; otherwise 44Z is the
        ' sum of 44, 44A and 28, so 3000 + 3000 + 200 gives 6200. This routine must run after
        ' those three are computed.
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap1)
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap2)
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = CDbl(.Item("44Z").Cap3)
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source totals are cleared so their amounts appear only under 44Z.
                ' EX44, EX44A and their Exento fields keep their values, and 44Z itself is neither
                ' exempt nor taxed here.
                .Item("44").Total = 0.0#
                .Item("44A").Total = 0.0#
                .Item("28").Total = 0.0#
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With


        Catch exc As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & exc.Message)
        Finally
        End Try
    End Function
End Class
