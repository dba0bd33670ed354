' Computes the payroll amounts for perception concepts 18, 19, 20, 20F, 20C, 21, 22 and 29, each
' method reading and writing entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code.
' Each method turns the captured fields (Capturado, Cap1, Cap2, Cap3) or a companion concept's
' Total into a Total. It then splits that Total into Exento and Gravado, capping the exempt part
' at multiples of MOD_GLOBAL.gPARAMS02.UMA_Diario or SalarioMinimoDf and usually mirroring it into
' the matching EX concept. p_21_PRIMA_VACACIONAL_ dispatches to a proportional, anniversary or
' captured variant by TipoPrimaVacacional; those variants subtract the year-to-date EX21 of an
' annual collection and add EX21 into EXEN. Concepts read from others (20 and 20A, DVAC, DVAA,
' SEPVA) need those filled first, and every method shows any exception in a MessageBox prefixed
' with its name, keeping what it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "IMPORTACIONES"

Imports System
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_PM_NF : Implements I_FORMULARIO


#Region "PERCECPIONES"

    ''' <summary>
    ''' Computes concept 18 from captured days or amount and exempts half of it, capped at five
    ''' daily bases when Cap1 is under 2 and ten otherwise. Example with a daily base of 100 and
    ''' SueldoDiario 300: Cap1 = 1 gives Total 600, half is 300, under the 500 cap, so Exento 300
    ''' and Gravado 300; Cap1 = 3 gives Total 1800, half 900, under the 1000 cap, so Exento 900.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                ' The daily base uses UMA_Diario only when AplicaUma is exactly the text "SI"; any
                ' other value falls back to SalarioMinimoDf.
                With mCONCEPTOS
                    'SE APLICA LA UMA O EL SALARIO MINIMO DE LA ZONA ECONOMICA DE TRABAJO
                    Dim vSalario As Double = IIf(.Item("18").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                    ' Cap1 counts days paid at double SueldoDiario and wins over Cap2, which is a
                    ' flat amount; with neither, Total is zeroed. When not Capturado, the Total
                    ' already held is kept and is still split below.
                    If .Item("18").Capturado Then

                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If

                    .Item("18").Exento = 0
                    ' A Cap2-only capture leaves Cap1 at 0, so it always takes the five-base cap.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (vSalario * 5) Then
                            .Item("18").Exento = vSalario * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (vSalario * 10) Then
                            .Item("18").Exento = vSalario * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 mirrors Exento, and Gravado takes the rest of Total.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With

            End With



        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 19 as days × SueldoDiario × PrimaDominical and exempts up to one daily base
    ''' per day. Cap2 is taken first and skips every exclusion check; Cap1 is used only when Cap2 is
    ''' zero and the worker passes the exclusion lists and the rest-day test. Example: Cap1 = 2,
    ''' SueldoDiario 500, PrimaDominical 0.25 and a base of 100 give Total 250 against a cap of 200,
    ''' so Exento 200 and Gravado 50.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' When no capture field or flag is set, concept 19 is left untouched.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' ESTE SISTEMA NO CABE en MYSQL, NO PUEDE DESDETALLAR 34543535 registros de faltas, asi que la prima dominical vendra capturada
                            'la prima dominical se calcula exclusivamente en respuesta al numero de faltas de aistencia
                            'de lo que es'  NO HAY PRIMA DOMINICAL POR RETARDOS O CIERRE DE ACCESOS
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical

                            'IMPOREXENTO ES MANEJADO POR EL USUARIO desde captura
                            Dim vSalario As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                            ' Exento_UMA is treated as a boolean here, unlike the "SI" text test
                            ' in concept 18; the cap scales with the Cap2 day count.
                            If .Item("19").Total > (vSalario * .Item("19").Cap2) Then
                                .Item("EX19").Total = vSalario * .Item("19").Cap2
                                .Item("19").Exento = vSalario * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else

                            ' Each exclusion list is searched for ",key," so the parameter strings
                            ' must begin and end with a comma and separate keys with commas; the
                            ' worker fields are trimmed first. A match, or a DOMINGO rest day,
                            ' clears Capturado and leaves the function with Total, Exento and EX19
                            ' as they were.
                            If .Item("19").Cap1 <> 0 Then
                                'no se paga domingo cuando se labora en :
                                '1.-PROFESIONISTA, CONTRATO O ASIMILABLES
                                '2.-DE2 DEDICACION O MENOS
                                '3.-DIRECTORES
                                If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical
                                'IMPOREXENTO ES MANEJADO POR EL USUARIO desde captura
                                Dim vSalario As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


                                ' A Total at or below the per-day cap is wholly exempt, so Gravado
                                ' comes out zero.
                                If .Item("19").Total > (vSalario * .Item("19").Cap1) Then
                                    .Item("EX19").Total = vSalario * .Item("19").Cap1
                                    .Item("19").Exento = vSalario * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 20 is fully taxed. A Cap1 capture pays days × SueldoDiario and copies the days into
    ''' DVAC.Cap1; otherwise a capture takes Cap2 as a flat amount. Uncaptured, a positive
    ''' DVAC.Total supplies the days and is written back into Cap1, else the existing Total is kept.
    ''' Example: DVAC.Total 6 and SueldoDiario 300 give Total 1800, Cap1 6 and Gravado 1800.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("20").Capturado Then

                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If

                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as concept 20, paired with DVAA instead of DVAC: captured days go to DVAA.Cap1,
    ''' and uncaptured runs take their days from a positive DVAA.Total. Exento is always zero.
    ''' </summary>
    Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("20F").Capturado Then

                        If .Item("20F").Cap1 <> 0 Then
                            .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAA").Cap1 = .Item("20F").Cap1
                        Else
                            .Item("20F").Total = .Item("20F").Cap2
                        End If

                    ElseIf .Item("DVAA").Total > 0 Then
                        .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                        .Item("20F").Cap1 = .Item("DVAA").Total
                    End If
                    .Item("20F").Exento = 0
                    .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When concept 20C is captured, Cap1 is taken as the amount itself, not as days. Otherwise the
    ''' day count comes from SEPVA.Total, is stored in Cap1 and paid at SueldoDiario, so SEPVA must
    ''' be filled before this runs; for example 2 days at 300 give 600. The whole Total is Gravado.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("20C").Capturado Then

                    .Item("20C").Total = .Item("20C").Cap1

                Else
                    Dim vSEPTIMO_DIA As Double = .Item("SEPVA").Total
                    .Item("20C").Cap1 = vSEPTIMO_DIA
                    .Item("20C").Total = vSEPTIMO_DIA * vTRABAJADOR.SueldoDiario

                End If
                .Item("20C").Exento = 0
                .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for concept 21. A captured value is computed here and exempted up to a fixed
    ''' allowance of 15 daily bases, with no year-to-date check and without touching EXEN.
    ''' Uncaptured runs go to one variant picked by TipoPrimaVacacional: "P" proportional, "A"
    ''' anniversary, "C" captured; any other value leaves concept 21 as it is.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' 15 DIAS
                Dim vImporteExento As Double = IIf(.Item("21").Exento_UMA, (MOD_GLOBAL.gPARAMS02.UMA_Diario * 15), (MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)) 'UMA! O S.M.D.F!

                ' Cap1 days are paid at SueldoDiario times the worker's f_pvaca percentage, e.g. 6
                ' days at 300 with f_pvaca 25 give 450; Cap2 is a flat amount; with neither the
                ' Total is 0.
                If .Item("21").Capturado Then

                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' EX21 is reset first, so a zero Total leaves EX21 at 0 and skips the split,
                    ' keeping the prior Exento and Gravado of 21. With 15 bases of 100 the
                    ' allowance is 1500, so a 450 Total is all exempt, while a 2000 Total splits
                    ' into 1500 exempt and 500 taxed.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If vImporteExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = vImporteExento
                            .Item("21").Exento = vImporteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, mCONCEPTOS, vANUALES)

                ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, mCONCEPTOS, vANUALES)

                ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, vPERIODO, mCONCEPTOS, vANUALES)

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional concept 21: the premium is a percentage of the vacation pay already in concepts
    ''' 20 and 20A, so those must be computed first. The exempt part is what is left of the yearly
    ''' 15-base allowance after the EX21 amount accumulated for the year in the annual collection.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim ISR As CLS_CONCEPTO
                Dim nvPRIMA_VACACIONAL As Double
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim vImporteExento As Double = IIf(.Item("21").Exento_UMA, (MOD_GLOBAL.gPARAMS02.UMA_Diario * 15), (MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)) 'UMA! O S.M.D.F!


                ' Captured options in order: Cap1 days at SueldoDiario × f_pvaca/100, Cap2 as a
                ' flat amount, Cap3 as a percentage of the 20 + 20A totals. Uncaptured: f_pvaca
                ' percent of 20 + 20A, with Cap1 recording their combined day counts; e.g. 1800 +
                ' 0 at 25 percent gives 450.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else
                        .Item("21").Total = 0
                    End If
                Else

                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (vTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                'LA PARTE exenta NO DEPENDE DEL PERIODO PORQUE YA SE CALCULO EN EL PRIMER PERIODO PAGADO
                'PERO EL GRAVADO, SI DEPENDE!!!!!


                'CUANDO LA ENTIDAD FINANCIERA TIENE LPS EXENTOS CONTABILIZADOS
                'ENTONCES CONSULTAMOS ESOS LIQCUIDS

                If Not vANUALES Is Nothing Then
                    ' In the first period of the year the whole allowance is available; later, the
                    ' remainder is the allowance minus EX21's AcumuladoAnual, with equality tested
                    ' on the string forms and a negative remainder clamped to 0. Example:
                    ' allowance 1500 and 1200 accumulated leave 300; against a Total of 450,
                    ' Exento and EX21 become 300, Gravado 150, and PGR1 grows by 150.
                    ISR = vANUALES.Item("EX21")

                    If vPERIODO.IsAnioInicio Then
                        nvPRIMA_VACACIONAL = vImporteExento
                    Else
                        If vImporteExento.ToString() = ISR.AcumuladoAnual.ToString() Then
                            nvPRIMA_VACACIONAL = 0
                        Else
                            'SALDO EXENTO
                            nvPRIMA_VACACIONAL = vImporteExento - ISR.AcumuladoAnual
                        End If
                    End If
                    If nvPRIMA_VACACIONAL < 0 Then nvPRIMA_VACACIONAL = 0

                    ' A remainder larger than Total exempts all of it; a zero remainder makes the
                    ' whole Total taxed and EX21 zero.
                    If nvPRIMA_VACACIONAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento


                    Else

                        If nvPRIMA_VACACIONAL > 0 Then
                            .Item("EX21").Total = nvPRIMA_VACACIONAL
                            .Item("PGR1").Total += (.Item("21").Total - nvPRIMA_VACACIONAL)
                            .Item("21").Exento = nvPRIMA_VACACIONAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    End If
                Else

                    ' Without an annual collection the full allowance applies, with no
                    ' year-to-date reduction.
                    If vImporteExento > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - vImporteExento)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = vImporteExento
                        .Item("21").Exento = vImporteExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' EXEN accumulates with +=, so each call adds the current EX21 again.
                .Item("EXEN").Total += .Item("EX21").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary concept 21: pays the premium only in the period chosen by Frecuencia_PrimaVac
    ''' that contains the worker's hiring anniversary. Vacation days and the premium percentage come
    ''' from the dbTIPOSINTEGRACION row for the worker's TipoTrabajador and years of service. The
    ''' exempt split follows the same year-to-date rule as the proportional variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vARR_VACA As DataRow()
            Dim vAntiguedad As Date
            Dim vAntiguedadNum As Double
            Dim vDIAS_VACACIONES As Integer = 0
            Dim vPORCENTAJE As Integer = 0

            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim ISR As CLS_CONCEPTO
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim vDivide As Double
                Dim vAnualIni As String
                Dim vFechaInicio As Date, vFechaFin As Date
                Dim vPaga As Boolean = False

                Dim vImporteExento As Double = IIf(.Item("21").Exento_UMA, (MOD_GLOBAL.gPARAMS02.UMA_Diario * 15), (MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)) 'UMA! O S.M.D.F!
                ' An unset FechaIngreso (the Date default) falls back to FechaAlta. A 29 February
                ' start is moved back one day in non-leap periods so the anniversary text built
                ' next stays a valid date.
                vAntiguedad = IIf(vTRABAJADOR.FechaIngreso = Nothing, vTRABAJADOR.FechaAlta, vTRABAJADOR.FechaIngreso)
                'Valido el 29 de febrero
                If vPERIODO.IsBisiesto = False And vAntiguedad.Day.ToString() = "29" And vAntiguedad.Month.ToString() = "2" Then
                    'Modifico el aniversario
                    vAntiguedad = vAntiguedad.AddDays(-1)
                End If

                'Se guarda el aniversario de la fecha de ingreso
                vAnualIni = vAntiguedad.Day.ToString() & "/" & vAntiguedad.Month.ToString() & "/" & vPERIODO.Ejercicio.ToString().Trim()

                ' vAnualIni is day/month/year text read later with CDate under the current
                ' culture. "PA" makes the window the period itself and allows payment in every
                ' period; "IM" and "FM" widen it to the whole MesAcumula month, day 1 to Dias_Mes,
                ' paying only in its first or last period. Any other setting leaves vPaga False,
                ' so nothing is computed.
                If Gparams02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    vFechaInicio = vPerIodo.FechaInicial
                    vFechaFin = vPerIodo.FechaFinal
                    vPaga = True
                End If

                If Gparams02.Frecuencia_PrimaVac.Trim() = "IM" Or Gparams02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    vFechaInicio = CDate("1/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    vFechaFin = CDate(vPERIODO.Dias_Mes & "/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    If (vPERIODO.IsMesInicio And Gparams02.Frecuencia_PrimaVac.Trim() = "IM") Then vPaga = True
                    If (vPERIODO.IsMesFin And Gparams02.Frecuencia_PrimaVac.Trim() = "FM") Then vPaga = True
                End If

                ' Pays only when the hire date precedes the window start and this year's
                ' anniversary falls inside the window.
                If vPaga And (vAntiguedad < vFechaInicio And vFechaInicio <= CDate(vAnualIni) And vFechaFin >= CDate(vAnualIni)) Then 'Pago en el mes que me pertenece
                    ' Service years run from the hire date to two months before the period start,
                    ' are divided by 365, truncated and increased by one. Example: 1900 days gives
                    ' 5.2, truncated to 5, so the row for antiguedad 6 is looked up.
                    vAntiguedadNum = DateDiff(DateInterval.Day, vAntiguedad, vPerIodo.FechaInicial.AddMonths(-2)) / 365

                    Dim aniosCompletos As Decimal = vAntiguedadNum
                    vAntiguedadNum = Convert.ToDouble(Decimal.Truncate(aniosCompletos))
                    vAntiguedadNum += 1
                    ' Single quotes in TipoTrabajador are doubled for the DataTable filter. With
                    ' no matching row, days and percentage stay 0, so Total becomes 0. Example: 12
                    ' days, SueldoDiario 300 and 25 percent give 900 with Cap1 = 12.
                    vARR_VACA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & vAntiguedadNum & "'")
                    If vARR_VACA.Length > 0 Then
                        'OBTENER el porcentaje de PRIMA
                        vDIAS_VACACIONES = CInt(vARR_VACA(0)("dias_vacaciones"))
                        vPORCENTAJE = CInt(vARR_VACA(0)("porcentaje_prima"))
                    End If
                    .Item("21").Total = vDIAS_VACACIONES * vTRABAJADOR.SueldoDiario * (vPORCENTAJE / 100)
                    .Item("21").Cap1 = vDIAS_VACACIONES

                    ' The remainder is worked out as in the proportional variant, but compares
                    ' trimmed strings; after the clamp, a zero remainder makes the whole Total
                    ' taxed.
                    If Not vANUALES Is Nothing Then
                        ISR = vANUALES.Item("EX21")

                        If vPERIODO.IsAnioInicio Then
                            vDivide = vImporteExento
                        Else
                            If vImporteExento.ToString().Trim() = ISR.AcumuladoAnual.ToString().Trim() Then
                                vDivide = 0
                            Else
                                'SALDO EXENTO
                                vDivide = vImporteExento - ISR.AcumuladoAnual
                            End If
                        End If
                        If vDivide < 0 Then vDivide = 0

                        If vDivide > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If vDivide > 0 Then
                                .Item("EX21").Total = vDivide
                                .Item("21").Exento = vDivide
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If vDivide = 0 Then
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                    Else
                        ' Without an annual collection, the whole 15-base allowance caps the
                        ' exemption.
                        If vImporteExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - vImporteExento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = vImporteExento
                            .Item("21").Exento = vImporteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when no payment was due, adding whatever EX21 already holds into EXEN.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured concept 21: Cap1 days and a Cap2 percentage are used only when both are nonzero,
    ''' e.g. 10 days at 300 with Cap2 = 30 give 900; otherwise Cap3 is the flat amount. Entry
    ''' requires Capturado or a nonzero Cap3, else the existing Total is split.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim ISR As CLS_CONCEPTO
                Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim vImporteExento As Double = IIf(.Item("21").Exento_UMA, (MOD_GLOBAL.gPARAMS02.UMA_Diario * 15), (MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)) 'UMA! O S.M.D.F!

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then

                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * vTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)

                    Else
                        .Item("21").Total = .Item("21").Cap3

                    End If
                End If

                Dim vDivide As Double
                ' The remainder here is a plain subtraction with no string equality test, clamped
                ' at 0. Example: 1500 less 600 accumulated leaves 900, so a 1000 Total gives 900
                ' exempt and 100 taxed.
                If Not vANUALES Is Nothing Then
                    ISR = vANUALES.Item("EX21")

                    If vPERIODO.IsAnioInicio Then
                        vDivide = vImporteExento
                    Else
                        vDivide = vImporteExento - ISR.AcumuladoAnual
                    End If
                    If vDivide < 0 Then vDivide = 0

                    If vDivide > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vDivide
                        .Item("21").Exento = vDivide
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If vImporteExento > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vImporteExento
                        .Item("21").Exento = vImporteExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EX21 is added into EXEN on every call, whichever branch ran.
                .Item("EXEN").Total += .Item("EX21").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When not Capturado, the Total already held is kept and all of it becomes Gravado.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'solo se captura
                If .Item("22").Capturado Then .Item("22").Total = .Item("22").Cap1
                'no hay exentos
                .Item("22").Exento = 0
                'todo es gravado
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 22: when captured, Cap1 is the amount itself, and an uncaptured
    ''' Total is kept as it is.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'solo se captura
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                'no hay exentos
                .Item("29").Exento = 0
                'todo es gravado
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
