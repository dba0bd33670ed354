' Works out several payroll perceptions for one worker (concepts 30, 31, 40, 41, 42, 44, 44A and
' 44Z) and splits each amount into an exempt part and a taxable part. Every method reads and
' writes entries of the shared mCONCEPTOS collection, keyed by concept code, and takes its limits
' and rates from the global gPARAMS02. No method sets a return value; results exist only as
' changes to those entries. The call order matters: 42 must run before 44 and 44A, 44 must run
' before 44A because both write the shared "EX44", and 44Z must run last because it sums 44, 44A
' and 28 and then zeroes them. Any error is shown in a message box and the run goes on with
' whatever had already been written.
Imports System.Windows.Forms

Partial Public Class CLS_PM_BAQ : Implements I_FORMULARIO

#Region "Conceptos de Percepciones Gravadas y Exentas"

    ''' <summary>
    ''' Sets the amount of concept "30" and splits it into exempt and taxable parts. All results are
    ''' written into the "30", "EX30" and "PGR2" entries, so callers read them from there. Being
    ''' Overridable, a derived class can replace the whole rule.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '*************************************************************************
            '*
            '* NOMBRE:CALCULO DE Concepto "30"-AGUINALDO
            '*
            '* CALCULO : 
            '*
            '* DESCRIPCION : Se calcula el prorrateo o los dias reales 
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************

            '*************************************************************************
            '*
            '*  PAGO DE AGUINALDO
            '*
            '*************************************************************************

            If mCONCEPTOS("30").Capturado Then
                ' When the entry is captured, Cap1 is read as a number of days paid at
                ' SueldoDiario and takes priority. Cap2 is used as a ready amount only when Cap1
                ' is zero. Example: Cap1 = 15 and SueldoDiario = 400 give 6000, whatever Cap2
                ' holds.
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' An uncaptured entry still uses Cap1 as days, so a zero Cap1 gives a zero Total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt ceiling is 30 daily units of either gPARAMS02.UMA_Diario or
            ' gPARAMS02.SalarioMinimoDf, chosen by the concept's Exento_UMA flag.
            Dim mDiarioExcentoPercepcion As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The ceiling is reduced by what "EX30" has already accumulated this year. The
            ' equality test compares the two numbers as text, so only an exact textual match
            ' zeroes the remainder here; every other case goes through the subtraction. Example: a
            ' ceiling of 3000 with 1200 accumulated leaves 1800.
            If CStr(mDiarioExcentoPercepcion) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mDiarioExcentoPercepcion = 0
            Else
                mDiarioExcentoPercepcion = mDiarioExcentoPercepcion - mANUALES("EX30").AcumuladoAnual
            End If

            ' A negative remainder, meaning the accumulated amount is above the ceiling, is
            ' clamped to zero so the whole amount becomes taxable.
            mDiarioExcentoPercepcion = IIf(mDiarioExcentoPercepcion <= 0, 0, mDiarioExcentoPercepcion)
            ' Example: a Total of 2500 against a remaining 1800 puts 1800 in "EX30" and in Exento,
            ' puts 700 in Gravado and adds 700 to "PGR2".
            If mCONCEPTOS("30").Total > mDiarioExcentoPercepcion Then
                mCONCEPTOS("EX30").Total = mDiarioExcentoPercepcion
                ' "PGR2" is accumulated with +=, not assigned, so it gathers taxable amounts from
                ' several concepts, and a second call adds this taxable part again.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mDiarioExcentoPercepcion
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' Within the ceiling everything is exempt, and zero is added to "PGR2".
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            ' On any error the message is shown and execution continues; entries written before
            ' the failure keep their new values.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "31" takes its amount only from captured values. When the entry is not captured,
    ''' Total keeps whatever it already held and is still split below.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "31"- PTU por pagar
            '*
            '* CALCULO : Lo que indique el IJP
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    ' The first nonzero value among Cap1, Cap2 and Cap3 wins, so a leftover Cap1
                    ' hides later captures.
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' Unlike concept 30, the exempt limit is a fixed 15 daily units, with no
                ' subtraction of amounts exempted earlier in the year. Example: a daily unit of
                ' 100 gives 1500, and a Total of 2000 leaves 500 taxable, which is added to
                ' "PGR2".
                Dim mDiarioExcentoPercepcion As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > mDiarioExcentoPercepcion Then
                    .Item("EX31").Total = mDiarioExcentoPercepcion
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mDiarioExcentoPercepcion
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "40" is taken from Cap1 when captured. Otherwise it is computed from the worker's
    ''' category and the gPARAMS02 premium settings and then capped. The whole amount is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '*************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "40"-Premio puntualidad
            '*
            '* CALCULO :se multiplica el 10% de un SMZ o UMA * los dias trabajados el mes
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************

            Dim mUMA_SMG As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim pct As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' This is the number of days in the calendar month of FechaInicial, so a monthly fixed
            ' premium is prorated over 28 to 31 days depending on the month.
            Dim mDiasMes As Integer = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

            'DIAS DE NOMINA = DIAS DEL PERIODO - DIAS NO PAGABLES - FALTAS
            Dim DiasNomina As Double = mCONCEPTOS("DNOM").Total
            ' Upper limit for the computed premium: one daily unit per "DNOM" day. Example: a unit
            ' of 100 and 15 days cap the premium at 1500.
            Dim mMontoTotalDia As Double = mUMA_SMG * DiasNomina

            Dim DiasVigencia As Double, mBaseCalculo As Double
            Dim mDiasDepto As Double
            With mCONCEPTOS("40")
                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' InStr returns a position, which counts as true when nonzero. The worker key
                    ' is wrapped in commas so that "12" does not match "123", which means the list
                    ' needs commas at both ends for its first and last keys to match. A match
                    ' jumps to FINE and leaves Total, Exento and Gravado of "40" as they were.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then GoTo FINE

                    ' "DAUS" days are subtracted only when PagoVigencia is "NO"; any other value
                    ' pays those days.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        DiasVigencia = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        DiasVigencia = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If

                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mDiasDepto = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mDiasDepto = 7
                    End If

                    mBaseCalculo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' Category factor "C" reads the Cp/Cc pair, and every other factor reads the
                    ' Sp/Sc pair. The first value of each pair is a rate applied to the sum of
                    ' concepts "01" and "02"; the second is a monthly amount prorated by
                    ' DiasVigencia. Exactly one must be positive and the other zero; otherwise
                    ' neither branch runs and Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                            .Total = mBaseCalculo * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' Example: Cc = 600 in a 30-day month with 14 DiasVigencia gives 600 /
                            ' 30 * 14 = 280.
                            .Total = (gPARAMS02.PremioPuntualidadCc / mDiasMes) * DiasVigencia
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                            .Total = mBaseCalculo * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadSc / mDiasMes) * DiasVigencia
                        End If
                    End If
                    ' The cap applies only to the computed path; a captured Cap1 is used uncapped.
                    If .Total >= mMontoTotalDia Then .Total = mMontoTotalDia
                End If

                ' No part of this premium is exempt, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

' Reached both by the skip-list jump and by falling through; in neither case does the function set
' a return value.
FINE:
    End Function

    ''' <summary>
    ''' Follows the same structure as concept 40 for concept "41", using the Trab_p_asis skip list,
    ''' the PremioAsistencia parameters and the same per-"DNOM"-day cap. The result is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '*************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "41"-Premio Asistencia
            '*
            '* CALCULO : (1/30) con las faltas del mes  * 10% * todos los dias capturados en nomina (incluyendo faltas)
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************

            Dim mUMA_SMG As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim pct As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasMes As Integer = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

            Dim DiasOrdinarios As Double = mCONCEPTOS("DNOM").Total
            Dim ImporteOrdinarios As Double = mUMA_SMG * DiasOrdinarios

            Dim DiasVigencia As Double, mBaseCalculo As Double
            Dim mDiasDepto As Double
            With mCONCEPTOS("41")

                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' Uses the same comma-wrapped lookup as concept 40; a listed worker leaves
                    ' "41" unchanged.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then GoTo FINE

                    If gPARAMS02.PagoVigencia = "NO" Then
                        DiasVigencia = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        DiasVigencia = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If

                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mDiasDepto = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mDiasDepto = 7
                    End If

                    mBaseCalculo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' Example of the rate path: "01" plus "02" = 3000 and Sp = 0.1 give 300, which
                    ' is then capped by ImporteOrdinarios.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                            .Total = mBaseCalculo * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaCc / mDiasMes) * DiasVigencia
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                            .Total = mBaseCalculo * gPARAMS02.PremioAsistenciaSp
                        ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / mDiasMes) * DiasVigencia
                        End If
                    End If
                    ' Captured amounts skip this cap, as in concept 40.
                    If .Total >= ImporteOrdinarios Then .Total = ImporteOrdinarios

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

FINE:
    End Function

    ''' <summary>
    ''' Concept "42" produces a savings-fund amount, its exempt share in "EX42" and a taxable
    ''' remainder added to "PSGR". MOD_CALCULO = "F" changes both the vacation days counted and
    ''' whether the concept is kept at all.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            '*************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "42"-Fondo de Ahorro (10% mensual)
            '*
            '* CALCULO : Para el Sector Central, al 50% del fondo empresa
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '*
            '* FECHA:17-09-2015
            '* DESCRIPCION:Se agrego la clave del Departamento que no paga Fondo de Ahorro
            '**************************************************************************
            Dim BaseVigencia, DiasVigencia As Double
            Dim DiasVacacionesOrdinarios As Double
            Dim DiasVacacionesAdicionales As Double
            Dim mBaseCalculo As Double
            Dim mDiasMes As Integer

            Dim mCONCEPTOS_AGUINALDO As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_AGUINALDO As CLS_PERIODO


            mPERIODO_AGUINALDO = mPERIODO
            Dim mDiasDepto As Double
            Dim mTrabFina As CLS_TRABAJADORc = mTRABAJADOR

            mCONCEPTOS_AGUINALDO = mCONCEPTOS
            Dim mCONCEPTOSDEV30 = mANUALES

            '*************************************************************************
            '*
            '*  FONDO DE AHORRO
            '*
            '*************************************************************************
            Dim mUMA_SMG As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The two limits can use different daily units: AplicaUma chooses the base for the
            ' per-period limit, and Exento_UMA chooses the base for the monthly exempt limit.
            Dim mUMA_SMG_Exento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            DiasVacacionesOrdinarios = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total


            mDiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

            ' In "F" mode, vacation days count toward neither the limit nor the days worked.
            If MOD_CALCULO = "F" Then DiasVacacionesOrdinarios = 0

            Dim mExentoMensual As Double
            ' Per-period upper limit: base × 30.4 × 10 × 0.13 gives a monthly figure, which is
            ' divided by 30 and multiplied by the paid days counted on the next line. Example: a
            ' base of 100 gives 3952 a month, about 131.73 a day, so 15 days allow about 1976.
            Dim mGravadoMensual As Double = (mUMA_SMG * 30.4) * 10 * 0.13
            mGravadoMensual = (mGravadoMensual / 30) * (mCONCEPTOS("DNOM").Total + DiasVacacionesOrdinarios + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)


            ' The monthly exempt limit uses 30 instead of 30.4, is reduced by what "EX42" has
            ' already accumulated this month, and is then clamped at zero. Example: a base of 100
            ' gives 3900; with 1000 accumulated, 2900 remain.
            mExentoMensual = (mUMA_SMG_Exento * 30) * 10 * 0.13
            mExentoMensual = mExentoMensual - mANUALES("EX42").AcumuladoMensual
            mExentoMensual = IIf(mExentoMensual <= 0, 0, mExentoMensual)

            Dim mDiasDepto42 = mPERIODO.Dias



            '*************************************************************************
            '*
            '*  PAGO DE FONDO DE AHORRO
            '*
            '*************************************************************************
            Dim mTOT42 As Double
            ' A captured amount comes from Cap1 and is split against the exempt limit only; the
            ' per-period limit mGravadoMensual is not applied on this path.
            If mCONCEPTOS("42").Capturado Then
                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                mTOT42 = mCONCEPTOS("42").Total

                ' In "F" mode, a concept not flagged IsFiniquito is wiped: all captures and the
                ' Total are zeroed and Capturado is cleared, so the entry no longer counts as
                ' captured.
                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    mTOT42 = 0
                    mCONCEPTOS("42").Cap1 = mTOT42
                    mCONCEPTOS("42").Cap2 = mTOT42
                    mCONCEPTOS("42").Cap3 = mTOT42
                    mCONCEPTOS("42").Total = mTOT42
                    mCONCEPTOS("42").Capturado = False
                End If

                If mTOT42 > mExentoMensual Then
                    mCONCEPTOS("42").Exento = mExentoMensual
                Else
                    mCONCEPTOS("42").Exento = mTOT42
                End If
            Else
                ' The department and position skip lists use the same comma-wrapped match as
                ' concepts 40 and 41. A match jumps to FINE and leaves "42", "EX42" and "PSGR"
                ' untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTrabFina.ClaveDepartamento.Trim & ",") Then GoTo FINE
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTrabFina.ClavePuesto.Trim & ",") Then GoTo FINE

                BaseVigencia = mCONCEPTOS("DVIG").Total + DiasVacacionesOrdinarios + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                DiasVacacionesAdicionales = DiasVacacionesOrdinarios + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                mDiasDepto = DiasVacacionesAdicionales

                mBaseCalculo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                ' Days are "DVIG" plus vacation, "DIASC", "DPEND" and "SEPD", minus absences net
                ' of "DIASO". Example: DVIG 15, DAUS 2 and DIASO 1 give 15 - (2 - 1) = 14.
                ' Negative results clamp to zero.
                DiasVigencia = (mCONCEPTOS("DVIG").Total + mDiasDepto) - (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)

                If DiasVigencia <= 0 Then DiasVigencia = 0

                ' A worker type starting with "S" uses the Sp/Sc pair and any other type uses the
                ' Cp/Cc pair, with the same rate-or-monthly-amount rule as the premiums. If
                ' neither pattern holds, mTOT42 stays zero.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                        mTOT42 = mBaseCalculo * gPARAMS02.FondoAhorroSp
                    ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                        mTOT42 = (gPARAMS02.FondoAhorroSc / mDiasMes) * DiasVigencia
                    End If
                Else
                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                        mTOT42 = mBaseCalculo * gPARAMS02.FondoAhorroCp
                    ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                        mTOT42 = (gPARAMS02.FondoAhorroCc / mDiasMes) * DiasVigencia
                    End If
                End If

                ' Cap1 records the DiasVigencia used, not an amount; in "F" mode the zeroing below
                ' clears it again.
                mCONCEPTOS("42").Cap1 = DiasVigencia
                mCONCEPTOS("42").Total = mTOT42

                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    mTOT42 = 0
                    mCONCEPTOS("42").Cap1 = mTOT42
                    mCONCEPTOS("42").Cap2 = mTOT42
                    mCONCEPTOS("42").Cap3 = mTOT42
                    mCONCEPTOS("42").Total = mTOT42
                    mCONCEPTOS("42").Capturado = False
                End If

                ' The computed amount is limited to the per-period limit before the exempt split,
                ' and this limited value then replaces Total.
                If mTOT42 > mGravadoMensual Then mTOT42 = mGravadoMensual

                If mTOT42 > mExentoMensual Then
                    mCONCEPTOS("42").Exento = mExentoMensual
                Else
                    mCONCEPTOS("42").Exento = mTOT42
                End If
            End If

            'Los dias prorrateables no se toman como faltas y deben ser remunerados

            mCONCEPTOS("42").Total = mTOT42
            ' "EX42" mirrors the exempt share. Only the taxable remainder is added to "PSGR", with
            ' +=, so repeated calls add it again.
            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
            mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

FINE:
    End Function


    ''' <summary>
    ''' Concept "44" is fully exempt. When uncaptured, it starts from the balance of "54" and adds
    ''' the current "42" Total, so p_42_FondoAhorro must run first for this period's contribution to
    ''' be included.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '*************************************************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "44"- Devolucion del Fdo Ahorro por Trabajador Egresado
            '*
            '* CALCULO : se obtiene del saldo del concepto "54"
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************************************************

            With mCONCEPTOS("44")
                If .Capturado Then
                    ' The first nonzero capture wins; if all are zero, Total is zero and still
                    ' fully exempt.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' "EX44" is assigned here but added to by p_44A_DevolucionFondoAhorroEmpresa,
                    ' so this method must run before that one or the employer part is overwritten.
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Total and Exento are reset from the balance only when the lookup yields an
                    ' object. Otherwise the existing Total and Exento are kept and the "42" amount
                    ' is added on top of them.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "44A" mirrors concept 44 using the balance of "54A", again adds the "42" Total, and
    ''' accumulates its exempt amount into the shared "EX44".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '*************************************************************************************************************
            '*
            '* NOMBRE: Calculo de Percepciones Exentas y Gravadas "44a"- Devolucion Parte Patronal
            '*
            '* CALCULO : se obtiene del saldo del concepto "54a"
            '*
            '* DESCRIPCION :  
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '**************************************************************************************************************
            With mCONCEPTOS("44A")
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
                    .Exento = .Total
                    ' Added rather than assigned, so "EX44" ends as the sum of both refunds.
                    ' Example: 44 exempt at 5000 and 44A exempt at 4800 leave 9800.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "44Z" consolidates 44, 44A and 28 into one amount and then zeroes those three, so it
    ''' must run after all of them; anything reading their Totals afterwards sees zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' mCONCEPTO holds the "44Z" entry so that its Exento and Gravado can be cleared at the
            ' end.
            Dim mCONCEPTO As CLS_CONCEPTO

            '*************************************************************************
            '*
            '* NOMBRE:TX : Liquidación de Fondo de Ahorro (Trab y Empre) (C44Z / C44 / C44A)
            '*
            '* CALCULO : es la suma de los conceptos (C44 + C44A + C28 )
            '*
            '* DESCRIPCION :  se suman los conceptos: 44, 44a y 28 
            '*
            '* FECHA: 09-ENE-2014
            '*
            '* ACTUALIZACIONES:  
            '*                  
            '* FECHA:
            '* DESCRIPCION:
            '*
            '**************************************************************************
            mCONCEPTO = mCONCEPTOS("44Z")

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' If all three captures are zero, no branch runs and Total keeps its previous
                    ' value.
                    If mCONCEPTOS("44Z").Cap1 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap1
                    ElseIf mCONCEPTOS("44Z").Cap2 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap2
                    ElseIf mCONCEPTOS("44Z").Cap3 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 5000, 44A = 4800 and 28 = 200 give 10000.
                    mCONCEPTOS("44Z").Total = mCONCEPTOS("44").Total + mCONCEPTOS("44A").Total + mCONCEPTOS("28").Total
                End If

                ' The zeroing runs on both paths, including when 44Z was captured, so the
                ' components' own totals are discarded either way. "EX44" is not touched here and
                ' keeps the exempt amounts recorded by 44 and 44A.
                mCONCEPTOS("44").Total = 0
                mCONCEPTOS("44A").Total = 0
                mCONCEPTOS("28").Total = 0

                ' 44Z carries no exempt or taxable split of its own.
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = 0
            End With

        Catch ex As Exception
            ' As in the other methods, an error is only shown; components zeroed before the
            ' failure stay zero.
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
