' Fills the day-count and amount entries of a concept collection, keyed by short codes, for one
' worker in one pay period. Each function takes the worker, the period and the collection and
' writes its results into entries' Total, Cap1, Exento or Gravado fields. None of them returns a
' value, so the collection is the only channel between them. The DNOM, DVIG and SEPD calculations
' read each other's entries and the DVAC, DIAS*, DINCAP and DAUS entries, so the calling order
' decides which values each one sees. Settings in gPARAMS02 choose between variants, and vacation
' rows from global data tables are subtracted from the day counts.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DNOM.Total, and sometimes DVIG.Total, from the worker's DiasTrabajados, DVAC.Cap1,
    ''' SEPD.Total and the absence entries already present in CONCEPTOS. It also copies each absence
    ''' Total into its Cap1 and rebuilds DAUS, so it must run after the functions that fill those
    ''' entries.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim DiasVacaciones As Double = 0
            Dim diasClInc As Double = 0
            Dim DiasDePago As Double = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            'Calcula dias de pago ( son = a Dias trabajados)
            Dim FechaIni As Date
            Dim FechaFin As Date
            ' With TipoCorteVacaciones "A" the vacation count uses the period's cut-off dates; any
            ' other value uses its ordinary start and end dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaIni = PERIODO.FechaCorteInicial
                FechaFin = PERIODO.FechaCorteFinal
            Else
                FechaIni = PERIODO.FechaInicial
                FechaFin = PERIODO.FechaFinal
            End If
            ' A last movement date inside the range moves the start to it. For example, with a
            ' range of 01/03 to 15/03 and a movement on 10/03, only vacation rows from 10/03
            ' onward are counted.
            If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                FechaIni = TRABAJADOR.FechaUltimoMov
            End If

            'Linea agregada por que realmente si se pagan dias de vacaciones si asi son los dias de alta...
            Dim WHERE As String
            Dim TOTAL As Integer = 0
            ' Apostrophes in the worker key are doubled so that the filter string stays valid. The
            ' dates are written as quoted dd/MM/yyyy text inside the expression.
            WHERE = "(CLAVE_TRABAJADOR = '" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fecha >= '" + Format(FechaIni, "dd/MM/yyyy") + "' and fecha <='" + Format(FechaFin, "dd/MM/yyyy") + "') and (CLAVE_AUSENTISMO ='V')"
            ' TOTAL is the number of matching rows, one per vacation day, and it is subtracted
            ' from DNOM in both calculation branches below.
            TOTAL = gdtVACACIONESPERANT.Select(WHERE).Length

            'DNOM
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                'Se obtienen los dias de pago de acuerdo al tipo de calculo Semanal o Quincenal
                If gPARAMS02.PagoVigencia = "SI" Then
                    CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Cap1
                    DiasDePago = CONCEPTOS("DNOM").Total
                    ' In this branch DiasVacaciones and diasClInc are still 0, so the line only
                    ' adds SEPD.Total to DiasTrabajados minus DVAC.Cap1. For example, 7 - 1 + 1 =
                    ' 7, and after subtracting 2 vacation rows the result is 5.
                    CONCEPTOS("DNOM").Total = DiasDePago - (DiasVacaciones + diasClInc) + CONCEPTOS("SEPD").Total
                    CONCEPTOS("DNOM").Total -= TOTAL
                Else
                    ' For a period category starting with "S" and a DVIG above 6, the base is
                    ' fixed at 6 plus SEPD. For example, a DVIG of 7 and an SEPD of 1 give 7.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS("DVIG").Total > 6 Then
                        DiasDePago = 6 + CONCEPTOS("SEPD").Total
                    Else
                        DiasDePago = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                    End If

                    ' Only DVAC.Cap1, not DVAC.Total, is subtracted here, so a DVAC total computed
                    ' by c_DIAS_DiasVacaciones without a capture does not reduce DNOM.
                    DiasVacaciones = CONCEPTOS("DVAC").Cap1 + CONCEPTOS("DIASC").Total
                    diasClInc = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                    ' diasClInc is summed but not subtracted. Continuing the example, 7 - 2
                    ' vacation days gives 5, and the cap of 6 for "S" categories does not apply.
                    CONCEPTOS("DNOM").Total = DiasDePago - DiasVacaciones
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS("DNOM").Total > 6 Then
                        CONCEPTOS("DNOM").Total = 6
                    End If

                    If CONCEPTOS("DNOM").Total < 0 Then
                        CONCEPTOS("DNOM").Total = 0
                    End If

                    ' Copying each Total into Cap1 makes the absence entries carry the same value
                    ' in both fields after this call.
                    CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                    CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                    CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                    CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                    CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                    CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                    CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                    CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                    ' This first DAUS sum leaves out DINCAP, DIASM and DIAST. The sum on the later
                    ' line includes them and overwrites DAUS.Total.
                    CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1 + CONCEPTOS("DIASJ").Cap1

                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total

                    ' When DVIG was captured it replaces DNOM. Otherwise DVIG receives DNOM before
                    ' the vacation rows are subtracted, so the two can end up different. For
                    ' example, DVIG stays 5 while DNOM drops to 4 after 1 vacation row.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'Si captura dias de pago de vigencia se le da perferencia
                        If CONCEPTOS("DVIG").Capturado Then
                            CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                        Else
                            CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Total
                        End If
                    End If
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total
                    CONCEPTOS("DNOM").Total -= TOTAL
                End If
                ' This final clamp keeps DNOM at zero or above in both branches, including after
                ' the vacation-row subtraction.
                If CONCEPTOS("DNOM").Total < 0 Then
                    CONCEPTOS("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the concepts listed in gPARAMS02.ConceptosPrevisionSocial into concept
    ''' 49. It then splits that sum into an exempt part, capped at the daily minimum salary times
    ''' the DNOM plus DPEND days, and a taxed part. The exempt part is added to EXEN and the taxed
    ''' part to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ConceptosPrevisionSocial As String

            Dim TotalConceptos As Double
            Dim Concepto As Object
            Dim ExentoLegal As Double
            Dim TopeLegal As Integer

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' TopeLegal is an Integer, so the day sum is rounded on assignment, with halves going
            ' to the even number: 6.5 becomes 6 and 7.5 becomes 8.
            TopeLegal = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ExentoLegal = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO)) * TopeLegal

            ' The cap is cut to whole units. For example, a salary of 100.5 over 7 days gives
            ' 703.5, which becomes 703.
            ExentoLegal = Decimal.Truncate(ExentoLegal)

            ConceptosPrevisionSocial = gPARAMS02.ConceptosPrevisionSocial
            ' Iterating a String yields its characters, so each single character of the setting is
            ' used as a concept key. The sum is added with += onto whatever 49.Total already
            ' holds, so a second call in the same calculation counts the concepts again.
            For Each Concepto In ConceptosPrevisionSocial
                CONCEPTOS("49").Total += CONCEPTOS(Concepto).Total
            Next

            ' The exempt amount is the smaller of the sum and the cap. For example, a sum of 800
            ' with a cap of 703 gives EX49 703, a taxed 97, and PGR1 rises by 97.
            TotalConceptos = IIf(CONCEPTOS("49").Total <= ExentoLegal, CONCEPTOS("49").Total, ExentoLegal)
            CONCEPTOS("EX49").Total = TotalConceptos

            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += (CONCEPTOS("49").Total - CONCEPTOS("EX49").Total)
            CONCEPTOS("49").Exento = TotalConceptos
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. In some cases it
    ''' leaves the previous Total as it was.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            'DVAC
            If CONCEPTOS("DVAC").Capturado = True Then
                ' A captured DVAC with a Cap1 of 0 leaves DVAC.Total unchanged instead of setting
                ' it to zero.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                Dim DiasVacaciones As Integer
                DiasVacaciones = TRABAJADOR.DiasVacaciones
                ' DiasVacaciones is held as an Integer, so a fractional day count is rounded. A
                ' result of zero or less leaves DVAC.Total untouched.
                If DiasVacaciones > 0 Then
                    CONCEPTOS("DVAC").Total = DiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG.Total to the worker's DiasTrabajados minus vacation-type days and, when
    ''' PagoVigencia is "NO", minus the absence days. It then subtracts vacation rows counted from
    ''' gdtVACACIONES, not from the table that c_DNOM_DiasDeNomina uses.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim DiasVacaciones As Double = 0
            Dim diasClInc As Double = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' DIASX and DPXP are subtracted here, but the DNOM calculation does not include
                ' them.
                DiasVacaciones = CONCEPTOS("DVAC").Cap1 + CONCEPTOS("DIASC").Total + CONCEPTOS("DIASX").Total + CONCEPTOS("DPXP").Total
                diasClInc = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                ' For example, 7 worked days minus 1 vacation day gives 6, which already meets the
                ' cap of 6 for "S" categories.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasVacaciones
                If Mid(PERIODO.Categoria.Trim, 1, 1) = "S" And CONCEPTOS("DVIG").Total > 6 Then
                    CONCEPTOS("DVIG").Total = 6
                End If
                Dim FechaIni As Date
                Dim FechaFin As Date

                Dim WHERE As String
                Dim TOTAL As Integer
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When the absences fill the whole week (6 or more for "S") or fortnight (15
                    ' or more for "Q"), DVIG is set to the full 6 or 15 rather than reduced.
                    ' Otherwise each absence day is subtracted: with 2 absence days, 6 becomes 4.
                    If Mid(PERIODO.Categoria.Trim, 1, 1) = "S" And diasClInc >= 6 Then
                        CONCEPTOS("DVIG").Total = 6
                    ElseIf Mid(PERIODO.Categoria.Trim, 1, 1) = "Q" And diasClInc >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    Else
                        CONCEPTOS("DVIG").Total -= diasClInc
                    End If
                End If

                'Excluye vacaciones
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaIni = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaIni = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                    FechaIni = TRABAJADOR.FechaUltimoMov
                End If

                WHERE = "(CLAVE_TRABAJADOR = '" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fecha >= '" + Format(FechaIni, "dd/MM/yyyy") + "' and fecha <='" + Format(FechaFin, "dd/MM/yyyy") + "') and (CLAVE_AUSENTISMO ='V')"
                TOTAL = gdtVACACIONES.Select(WHERE).Length
                CONCEPTOS("DVIG").Total -= TOTAL

                ' The clamp keeps DVIG at zero or above after both subtractions.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For periods whose category starts with "S", sets SEPD from DNOM and DVIG divided by 6. When
    ''' PagoVigencia is "NO" and DAUS is below 7, it also multiplies each absence-type day entry by
    ''' sdEx, writes a matching pay entry per type, and rebuilds DAUS. Each call scales the day
    ''' entries again, so it must run once per calculation.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim sdEx As Double = 1.16666
            ' SEPD starts at 0, so periods of any other category end with no SEPD.
            CONCEPTOS("SEPD").Total = 0
            If Mid(PERIODO.Categoria, 1, 1) = "S" Then
                Dim SEPD As Double = 0

                If gPARAMS02.PagoVigencia = "NO" Then
                    SEPD = CONCEPTOS("DNOM").Total / 6
                Else
                    SEPD = CONCEPTOS("DVIG").Total / 6
                End If

                ' Cap1 takes DNOM / 6 and Total takes DVIG / 6 whatever PagoVigencia is. For
                ' example, a DVIG of 6 gives an SEPD.Total of 1.
                CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
                CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

                ' The DAUS value tested here is the one present before this call, because DAUS is
                ' only rebuilt at the end of this block.
                If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUS").Total < 7 Then

                    Dim Septimo As Double
                    ' For example, 3 DIASF days give 3 * 1.16666 = 3.49998 before the two-decimal
                    ' helper. The amount is then the helper's result times SueldoDiario, made
                    ' negative. The scaled value also replaces DIASF.Total, so later readers see
                    ' the scaled days.
                    If CONCEPTOS("DIASF").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASF").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02A").Cap1 = Septimo
                        CONCEPTOS("02A").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02A").Exento = 0
                        CONCEPTOS("02A").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASF").Total = Septimo
                    End If

                    If CONCEPTOS("DIASJ").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASJ").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02L").Cap1 = Septimo
                        CONCEPTOS("02L").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02L").Exento = 0
                        CONCEPTOS("02L").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASJ").Total = Septimo
                    End If

                    If CONCEPTOS("DIASM").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASM").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02C").Cap1 = Septimo
                        CONCEPTOS("02C").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02C").Exento = 0
                        CONCEPTOS("02C").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASM").Total = Septimo
                    End If


                    If CONCEPTOS("DIAST").Total >= 1 Then
                        Septimo = CONCEPTOS("DIAST").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02D").Cap1 = Septimo
                        CONCEPTOS("02D").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02D").Exento = 0
                        CONCEPTOS("02D").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIAST").Total = Septimo

                    End If
                    If CONCEPTOS("DIASO").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASO").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02E").Cap1 = Septimo
                        CONCEPTOS("02E").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02E").Exento = 0
                        CONCEPTOS("02E").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASO").Total = Septimo
                    End If

                    If CONCEPTOS("DIASP").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASP").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02F").Cap1 = Septimo
                        CONCEPTOS("02F").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02F").Exento = 0
                        CONCEPTOS("02F").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASP").Total = Septimo

                    End If

                    If CONCEPTOS("DIASR").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASR").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02G").Cap1 = Septimo
                        CONCEPTOS("02G").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02G").Exento = 0
                        CONCEPTOS("02G").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASR").Total = Septimo
                    End If

                    If CONCEPTOS("DIASS").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASS").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02H").Cap1 = Septimo
                        CONCEPTOS("02H").Total = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("02H").Exento = 0
                        CONCEPTOS("02H").Gravado = Septimo * mTRABAJADOR.SueldoDiario * -1
                        CONCEPTOS("DIASS").Total = Septimo
                    End If

                    ' DIASC and DIASX are scaled the same way, but their amounts stay positive,
                    ' and they are not part of the DAUS sum below.
                    If CONCEPTOS("DIASC").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASC").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02I").Cap1 = Septimo
                        CONCEPTOS("02I").Total = Septimo * mTRABAJADOR.SueldoDiario
                        CONCEPTOS("02I").Exento = 0
                        CONCEPTOS("02I").Gravado = Septimo * mTRABAJADOR.SueldoDiario
                        CONCEPTOS("DIASC").Total = Septimo
                    End If


                    If CONCEPTOS("DIASX").Total >= 1 Then
                        Septimo = CONCEPTOS("DIASX").Total * sdEx
                        Septimo = CLS_TRABAJADORc.TruncaDecimalesDos(Septimo, 2)
                        CONCEPTOS("02J").Cap1 = Septimo
                        CONCEPTOS("02J").Total = Septimo * mTRABAJADOR.SueldoDiario
                        CONCEPTOS("02J").Exento = 0
                        CONCEPTOS("02J").Gravado = Septimo * mTRABAJADOR.SueldoDiario
                        CONCEPTOS("DIASX").Total = Septimo
                    End If

                    ' DDESC is scaled without the two-decimal helper, and any value below 1,
                    ' including fractions, becomes 0.
                    CONCEPTOS("DDESC").Total = IIf(CONCEPTOS("DDESC").Total >= 1, CONCEPTOS("DDESC").Total * sdEx, 0)

                    ' DAUS is rebuilt from the scaled totals. DINCAP is the only term in the sum
                    ' that was not scaled.
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DAUS.Total from the captured Cap1, or from the worker's DiasAusentismo when nothing was
    ''' captured.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A capture flag with a Cap1 of 0 still wins, giving a DAUS of 0. A nonzero Cap1
            ' counts as captured even when the flag is off.
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado = True Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, start and end dates
    ''' included, and stores the count in DPE.Total.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' The Debug output goes only to an attached debug listener and does not affect the
            ' result.
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal)

            Dim dt As DataTable = TRABAJADOR.GetAusentismos
            Dim total As Integer
            ' Without an absence table, total keeps its default of 0, so DPE is set to 0.
            If Not dt Is Nothing Then
                Dim where As String
                ' The # delimiters make DataTable.Select compare the bounds as dates, written
                ' month first.
                where = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                total = dt.Select(where).Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal & "  total: " & total)

            CONCEPTOS("DPE").Total = total
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total with no capture check. c_SEPD_SeptimoDia
    ''' may later scale this value.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP.Total from Cap1 when it is nonzero or captured, otherwise from the worker's
    ''' DiasIncapacidad. This follows the same rule as the DAUS function, so a capture with a Cap1
    ''' of 0 gives 0.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function
End Class
