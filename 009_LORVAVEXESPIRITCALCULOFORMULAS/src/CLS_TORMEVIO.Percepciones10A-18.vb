' Splits the pay of individual payroll perception concepts into exempt and taxed parts and adds
' them into shared accumulator concepts. Each public p_ method reads and writes items of the
' CLS_COLLECTION_CONCEPTOS passed in, keyed by concept code; its Function return value is never
' assigned, so results exist only in that collection. Several methods add into PGR1, EX10 or EXEN
' with +=, so each should run once per calculation. p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento
' already set on 10, 17 and 18, so those must be computed before it. The private SUB_ helpers
' return their split as a Double array instead of writing to the collection.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Procnasa.CapaDatos
Imports Consoft.AccesoLogica
Imports Consoft.AccesoDatos

Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports System
Imports System.ComponentModel.Design

Imports LORVAVEX.INTERFAZ.CAPADATOS

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

#Region "SUB RUTINAS"


    ''' <summary>
    ''' Prices fixed overtime hours at (SueldoDiario / 7) * 2 per hour and splits the result. Out(0)
    ''' gets the total, Out(1) the exempt part, Out(2) the taxed part and Out(3) the exempt amount;
    ''' Out(4) is left at 0. Example: SueldoDiario 700, Horas 3, and a base of 100 giving a limit of
    ''' 500: Out(0) = 200 * 3 = 600, half is 300 &lt;= 500, so Out(1), Out(2) and Out(3) are all
    ''' 300. With Horas &lt;= 0 the array is returned all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal Horas As Double, _
                                                 ByVal MontoAnterior As Double, _
                                                 ByVal nExentos As Integer, _
                                                 ByVal AcumEx As Double, _
                                                 ByVal ExentoUMA As Boolean) As Double()

        Dim Out(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim mUMA_MINIMO As Double

        Try
            mTRAB = mTRABAJADOR
            If Horas > 0 Then
                ' The daily base is UMA_Diario or SalarioMinimoDf depending on ExentoUMA, and the
                ' limit is five times that base. IIf returns Object, so CDbl converts it.
                mUMA_MINIMO = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                Out(0) = ((mTRAB.SueldoDiario / 7) * 2) * Horas
                ' Workers at or below SalarioMinimoDf have the whole amount treated as exempt and
                ' Out(2) stays 0. This test always uses SalarioMinimoDf, even when ExentoUMA
                ' selects UMA_Diario for the limit.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Out(1) = Out(0)
                    Out(3) = Out(0)
                Else
                    If Out(0) / 2 <= mUMA_MINIMO Then
                        Out(1) = Out(0) / 2
                        Out(2) = Out(0) / 2
                        Out(3) = Out(0) / 2
                    Else
                        Out(1) = mUMA_MINIMO
                        Out(2) = Out(0) - mUMA_MINIMO
                        Out(3) = mUMA_MINIMO
                    End If
                End If
            End If
            ' If an exception occurs before this line, the function returns Nothing after the
            ' message box, and callers indexing the array would fail.
            SUB_HORAS_EXTRAS_FIJAS_P_ = Out

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works like SUB_HORAS_EXTRAS_FIJAS_P_, but prices whole days at SueldoDiario * 2 and scales
    ''' the limit by nExentos. It then caps the exempt part against AcumEx, the exempt amount
    ''' already used. Out(3) comes back as the new running exempt total.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal Dias As Double, _
                                     ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Double, _
                                     ByVal AcumEx As Double, _
                                     ByVal ExentoUMA As Boolean) As Double()

        Dim Out(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim mUMA_MINIMO As Double

        Try

            mTRAB = mTRABAJADOR
            If Dias > 0 Then
                mUMA_MINIMO = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                Out(0) = mTRAB.SueldoDiario * 2 * Dias
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Out(1) = Out(0)
                    Out(3) = Out(0)
                Else
                    If Out(0) / 2 <= mUMA_MINIMO Then
                        Out(1) = Out(0) / 2
                        Out(2) = Out(0) / 2
                        Out(3) = Out(0) / 2
                    Else
                        Out(1) = mUMA_MINIMO
                        Out(2) = Out(0) - mUMA_MINIMO
                        Out(3) = mUMA_MINIMO
                    End If
                End If
                ' Applies the running cap. Example: limit 500, Out(0) 600, so Out(3) is 300; with
                ' AcumEx 350, 650 > 500. Out(1) becomes 150, Out(2) becomes 450 and Out(3) becomes
                ' 500. When AcumEx alone already exceeds the limit, the clamp on Out(1) keeps the
                ' exempt part at 0 and everything is taxed.
                If AcumEx + Out(3) > mUMA_MINIMO Then
                    Out(1) = mUMA_MINIMO - AcumEx
                    If Out(1) < 0 Then
                        Out(1) = 0
                    End If
                    Out(2) = Out(0) - Out(1)
                    Out(3) = mUMA_MINIMO
                Else
                    ' Under the limit, Out(3) accumulates, so a caller can pass it back as AcumEx
                    ' on the next call.
                    Out(3) = AcumEx + Out(3)
                End If
            End If

            SUB_DESCANSO_ = Out

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same split and running cap as SUB_DESCANSO_, except that the limit is scaled by Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                               ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double, _
                                 ByVal AcumEx As Double, _
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim Out(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim mUMA_MINIMO As Double

        Try

            mTRAB = mTRABAJADOR
            If Dias > 0 Then
                Dim mUMA_DIARIO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Overwrites the nExentos argument with Dias, so the caller's value has no effect.
                ' Example: Dias 2 with a base of 100 gives a limit of 1000.
                nExentos = Dias
                mUMA_MINIMO = mUMA_DIARIO * 5 * nExentos
                Out(0) = mTRAB.SueldoDiario * 2 * Dias
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Out(1) = Out(0)
                    Out(3) = Out(0)
                Else
                    If Out(0) / 2 <= mUMA_MINIMO Then
                        Out(1) = Out(0) / 2
                        Out(2) = Out(0) / 2
                        Out(3) = Out(0) / 2
                    Else
                        Out(1) = mUMA_MINIMO
                        Out(2) = Out(0) - mUMA_MINIMO
                        Out(3) = mUMA_MINIMO
                    End If
                End If
                If AcumEx + Out(3) > mUMA_MINIMO Then
                    Out(1) = mUMA_MINIMO - AcumEx
                    If Out(1) < 0 Then
                        Out(1) = 0
                    End If
                    Out(2) = Out(0) - Out(1)
                    Out(3) = mUMA_MINIMO
                Else
                    Out(3) = AcumEx + Out(3)
                End If
            End If

            SUB_FESTIVO_ = Out

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)

        End Try

    End Function


#End Region

#Region "Nominas Normales"
#Region "Percepciones"

    ''' <summary>
    ''' Concept 10A is fully taxed. When captured, Total comes from Cap1; otherwise the Total
    ''' already on the item is kept.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing, _
                                   Optional ByVal mSALDOS As CLS_SALDOS_COLLECTION = Nothing, _
                                   Optional ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION = Nothing)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' Total is added into PGR1 each time this runs, so a second call in the same
                ' calculation counts it twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes 10C only when it is captured, from Cap1 hours at (SueldoDiario / 7) * 2 each. It
    ''' adds the resulting exempt part into both EX10 and EXEN, but adds nothing to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   Optional ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION = Nothing)

        Try

            With mCONCEPTOS

                If .Item("10C").Capturado Then
                    ' Example: Cap1 4 and SueldoDiario 350 give 4 * 50 * 2 = 400. With a base of
                    ' 100 the limit is 500, and half of 400 is 200 <= 500, so Exento is 200 and
                    ' Gravado is 200.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim mUMA_DIARIO As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mUMA_MINIMO As Double = mUMA_DIARIO * 5

                    If .Item("10C").Total <> 0 Then
                        Dim mEXENTO_ACUM As Double
                        ' Unlike the SUB_ helpers, the low-wage test here compares against the
                        ' same base chosen by AplicaUma, not always SalarioMinimoDf.
                        If mTRABAJADOR.SueldoDiario <= mUMA_DIARIO Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= mUMA_MINIMO Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = mUMA_MINIMO
                                .Item("10C").Gravado = .Item("10C").Total - mUMA_MINIMO
                            End If
                            ' Sums the exempt parts already assigned to 10, 17 and 18, so those
                            ' concepts must be calculated first. If this sum is over the limit,
                            ' mUMA_MINIMO - mEXENTO_ACUM is negative and Math.Max makes 10C fully
                            ' taxed.
                            mEXENTO_ACUM = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If mEXENTO_ACUM > mUMA_MINIMO Then
                                .Item("10C").Exento = Math.Max(0, mUMA_MINIMO - mEXENTO_ACUM)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 12 follows the same pattern as 10A: it takes Cap1 when captured, is fully taxed and
    ''' is added into PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes concept 13 in one of two ways. If it is captured with a nonzero Cap1, that amount
    ''' is used. Otherwise, if it is not captured or Cap3 is 1, it is derived from savings-fund
    ''' parameters and day counts. Inside the nested With blocks, .Item refers to mCONCEPTOS, the
    ''' innermost one. The result is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          Optional ByVal mANUALES As CLS_COLLECTION_CONCEPTOS = Nothing, _
                                          Optional ByVal mSALDOS As CLS_SALDOS_COLLECTION = Nothing, _
                                          Optional ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION = Nothing)

        Dim mNOMINAS As Double
        Dim mUMA_SUELDO As Double
        Dim SalarioAg As Double
        Dim mSALARIO As Double
        Dim FondoAgts As Double
        Dim FondoAusencias As Double = 0
        Dim FondoPendientes As Double = 0
        Dim Capturado As Boolean = False


        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'SE AGREGO EL 20 DE SEPTIEMBRE DE 2010
                        mUMA_SUELDO = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        mNOMINAS = mPERIODO.Dias
                        mSALARIO = 0

                        ' Clears Total first, so a run that pays nothing leaves 13 at 0 rather
                        ' than a previous value.
                        .Item("13").Total = mSALARIO

                        If mCONCEPTOS.Item("13").Capturado Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                mSALARIO = mCONCEPTOS.Item("13").Total
                            ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                                Capturado = True
                            Else
                                mSALARIO = 0
                                mCONCEPTOS.Item("13").Total = mSALARIO
                            End If
                        Else
                            Capturado = True
                        End If

                        If Capturado Then
                            ' Doubles single quotes in the worker key so it stays valid inside the
                            ' DataTable.Select filter expression.
                            Dim mWHERE As String = "CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'"
                            Dim mROW() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select(mWHERE)

                            Dim PAGA_COMP_EJEC As Boolean = False

                            If mROW.Length > 0 Then
                                ' A missing row or a DBNull COMP_EJECUTIVA both mean no payment.
                                PAGA_COMP_EJEC = IIf(IsDBNull(mROW(0).Item("COMP_EJECUTIVA")) = False, mROW(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            If PAGA_COMP_EJEC Then
                                ' InStr treats the parameter as one text, so any occurrence of the
                                ' trimmed department or position code inside it excludes the
                                ' worker. GoTo SALTAR jumps past End Try, so Exento and Gravado of
                                ' 13 are not reset on this path.
                                If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                    GoTo SALTAR
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                    GoTo SALTAR
                                End If

                                Dim FondoAhorro As Double
                                ' Workers whose TipoTrabajador starts with "S" use FondoAhorroSp
                                ' as the factor; all others use FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    FondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    FondoAhorro = gPARAMS02.FondoAhorroCp
                                End If

                                '.Item("DVIG").Total: Días Vigencia
                                '.Item("DVAC").Total: Días de Vacaciones
                                SalarioAg = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                FondoPendientes = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                FondoAusencias = .Item("DAUS").Total

                                ' This assignment replaces the one just above. The counted days
                                ' are DVIG plus the pending days (DVAC, DIASC, DPEND) minus DAUS,
                                ' plus DIASO. Negative results are clamped to 0.
                                SalarioAg = .Item("DVIG").Total + FondoPendientes - FondoAusencias
                                SalarioAg += .Item("DIASO").Total

                                If SalarioAg <= 0 Then
                                    SalarioAg = 0
                                End If


                                ' Works out to mUMA_SUELDO * 1.3 per day. With a base of 100 that
                                ' is 130, so for 15 days FondoAgts is 1950.
                                Dim FondoAhorro13MXN As Double = (mUMA_SUELDO * 10 * 30 * 0.13) / 30

                                FondoAgts = (FondoAhorro13MXN * SalarioAg)

                                ' Example: SueldoDiario 1000, a factor of 0.1 and 15 days give
                                ' 1500. Because 1500 < 1950, 13 pays the difference of 450,
                                ' written to both Cap2 and Total.
                                mSALARIO = mTRABAJADOR.SueldoDiario * FondoAhorro * SalarioAg

                                If mSALARIO < FondoAgts Then
                                    mSALARIO = FondoAgts - mSALARIO
                                    .Item("13").Cap2 = mSALARIO
                                    .Item("13").Total = mSALARIO
                                End If
                            End If
                        End If
                        .Item("13").Exento = 0
                        ' Gravado takes mSALARIO as it stands here, rather than reading Total
                        ' back.
                        .Item("13").Gravado = mSALARIO
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)

        End Try
SALTAR:
    End Function

    ''' <summary>
    ''' Concept 13A takes Cap1 when captured and is fully taxed. It is not added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)

        End Try

    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                ' Unlike most concepts, 14 is selected by a nonzero Cap1 rather than by Capturado.
                ' A zero Cap1 keeps the existing Total.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices Cap1 double shifts at SueldoDiario * 2 each, then adds Cap2 as an extra amount.
    ''' Example: Cap1 1 and SueldoDiario 400 give 800 plus Cap2. The whole amount is taxed and added
    ''' into PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 16 is fully exempt and is not added to PGR1. When captured, it is Cap1 days at
    ''' SueldoDiario, or Cap2 as a fixed amount when Cap1 is 0. When not captured, the existing
    ''' Total is kept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Cap1 replaces Total only when captured, but Cap2 is added in every case. Running this twice
    ''' therefore adds Cap2 twice. The result is fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)

        End Try
    End Function

    ''Compensación Temporal.
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same Cap1 and Cap2 handling as 16B, but concept 17B is not added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Always recomputes 17 from Cap1 days at double SueldoDiario plus Cap2, whether or not it is
    ''' captured. Half of the total is exempt, capped at five times the daily base for fewer than 2
    ''' days and at ten times the base otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mUMA_DIARIO As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0


                    If .Item("17").Cap1 < 2 Then
                        ' Example: Cap1 1, SueldoDiario 600, Cap2 0 and a base of 100 give Total
                        ' 1200. Half is 600 > 500, so Exento is 500 and Gravado is 700.
                        If .Item("17").Total / 2 > mUMA_DIARIO * 5 Then
                            .Item("17").Exento = mUMA_DIARIO * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mUMA_DIARIO * 10 Then
                            .Item("17").Exento = mUMA_DIARIO * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If


                    ' EX17 is assigned with = rather than +=, so it holds only this concept's
                    ' exempt amount. p_10C_HORAS_EXTRAS_FIJAS_ reads 17's Exento directly.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same pricing and half-exempt caps as p_17_FESTIVOTRABAJADO_, applied to concept 18.
    ''' Its Exento also feeds the combined limit check in p_10C_HORAS_EXTRAS_FIJAS_.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mUMA_DIARIO As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mUMA_DIARIO * 5 Then
                            .Item("18").Exento = mUMA_DIARIO * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        ' Example: Cap1 3, SueldoDiario 400 and a base of 100 give Total 2400.
                        ' Half is 1200 > 1000, so Exento is 1000 and Gravado is 1400.
                        If .Item("18").Total / 2 > mUMA_DIARIO * 10 Then
                            .Item("18").Exento = mUMA_DIARIO * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If


                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)

        End Try
    End Function

#End Region

#End Region

End Class
