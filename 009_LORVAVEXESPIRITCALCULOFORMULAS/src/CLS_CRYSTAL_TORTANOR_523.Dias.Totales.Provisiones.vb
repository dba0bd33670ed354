' Computes one worker's payroll day counts, exemptions and employer provisions for a period, with
' every function reading and writing entries of the shared concept collection by key. Most
' functions first check Capturado and, if set, take Cap1 as the Total and skip the calculation.
' Results pass between functions only through those Totals, so call order matters: DVIG and DNOM
' read DVAC, SEPD reads DNOM or DVIG while DNOM also reads SEPD, SEPVA reads DVAA, EXDED reads
' EXEN, and the IMSS, INFONAVIT and aguinaldo provisions read DAUS, DNOM, SEPD and DPEND. Global
' parameters in gPARAMS02 and the global data tables supply dates, rates and switches. Errors are
' caught and shown in a message box, leaving whatever Totals were already written.
Imports LORVAVEX.ESPIRIT.BDA.DATOS
Imports LORVAVEX.ESPIRIT.BDA.LOGICA
Imports Evrera.BDA.COMUN.DATOS
Imports Evrera.BDA.COMUN.LOGICA
Imports LORVAVEX.ESPIRIT.CORE
Imports LORVAVEX.ESPIRIT.CORE.MSGBOX
Imports LORVAVEX.ESPIRIT.CORE.ENUMERACION
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.OTROS
Imports LORVAVEX.ESPIRIT.OTROS.OTROS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

#Region "FUNCIONES DE CALCULO"
    ''' <summary>
    ''' Counts the worker's vacation ('V') rows in gdtVACACIONES inside a date window and stores the
    ''' count in DVAC.Total, one day per matching row. The window uses the period's cut-off dates
    ''' when TipoCorteVacaciones is "A" and the period dates otherwise. Nothing is returned; the
    ''' result lives only in the collection.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Dim Condicion As String
            Dim Fila() As DataRow
            Dim Vacaciones As Integer = 0
            Dim Inicio As Date
            Dim Fin As Date
            Trabajador = mTRABAJADOR
            ConceptosTrab = mCONCEPTOS
            Periodo = mPERIODO

            ' A captured value replaces the calculation: Cap1 becomes the Total and the table is
            ' not read.
            If ConceptosTrab("DVAC").Capturado Then
                ConceptosTrab("DVAC").Total = ConceptosTrab("DVAC").Cap1
                Exit Function
            End If

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                Inicio = Periodo.FechaCorteInicial
                Fin = Periodo.FechaCorteFinal
            Else
                Inicio = Periodo.FechaInicial
                Fin = Periodo.FechaFinal
            End If

            ' A last movement inside the window moves its start forward. With a window of the 1st
            ' to the 15th and FechaUltimoMov on the 10th, only rows from the 10th to the 15th
            ' count; a movement on the 20th leaves the window unchanged.
            If Trabajador.FechaUltimoMov >= Inicio And Trabajador.FechaUltimoMov <= Fin Then
                Inicio = Trabajador.FechaUltimoMov
            End If

            ' Both date bounds are inclusive, and the worker key is trimmed before it is put into
            ' the filter text.
            Condicion = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim _
                        & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") _
                        & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") _
                        & "') and (CLAVE_AUSENTISMO ='V')"
            Fila = gdtVACACIONES.Select(Condicion)
            Vacaciones = Fila.Length

            ConceptosTrab("DVAC").Total = Vacaciones

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts every 'V' row for the worker in gdtVACACIONESANTI, with no date condition in the
    ''' filter. The count goes into DVAA, where SEPVA later reads it.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Dias Vacaciones anticipadas
            Dim Trabajador As CLS_TRABAJADORc
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Dim Condicion As String
            Dim Fila() As DataRow
            Dim VacacionesA As Integer = 0
            Dim Inicio As Date
            Dim Fin As Date
            Trabajador = mTRABAJADOR
            ConceptosTrab = mCONCEPTOS
            Periodo = mPERIODO

            If ConceptosTrab("DVAA").Capturado Then
                ConceptosTrab("DVAA").Total = ConceptosTrab("DVAA").Cap1
                Exit Function
            End If

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                Inicio = Periodo.FechaCorteInicial
                Fin = Periodo.FechaCorteFinal
            Else
                Inicio = Periodo.FechaInicial
                Fin = Periodo.FechaFinal
            End If

            If Trabajador.FechaUltimoMov >= Inicio And Trabajador.FechaUltimoMov <= Fin Then
                Inicio = Trabajador.FechaUltimoMov
            End If

            Condicion = "(CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim _
                        & "') and (CLAVE_AUSENTISMO ='V')"
            Fila = gdtVACACIONESANTI.Select(Condicion)
            VacacionesA = Fila.Length

            ' Unlike DVAC, both Cap1 and Total receive the count.
            ConceptosTrab("DVAA").Cap1 = VacacionesA
            ConceptosTrab("DVAA").Total = VacacionesA

        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days in force equal the worker's DiasTrabajados minus vacation, DIASC and DPXP days, so DVAC
    ''' must already be computed. Example: 15 worked, 3 vacation, 0 DIASC and 1 DPXP give 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
        Dim HSuma As Double = 0
        Dim DSuma As Double = 0
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            ConceptosTrab = mCONCEPTOS
            If ConceptosTrab("DVIG").Capturado Then
                ConceptosTrab("DVIG").Total = ConceptosTrab("DVIG").Cap1
                Exit Function
            End If

            ' DSuma adds only the F, O, P, R and S absence concepts. Incapacity, M and T days are
            ' not included here, unlike the sums in DNOM.
            HSuma = ConceptosTrab("DVAC").Total + ConceptosTrab("DIASC").Total + ConceptosTrab("DPXP").Total 'H
            DSuma = ConceptosTrab("DIASF").Total + ConceptosTrab("DIASO").Total + ConceptosTrab("DIASP").Total + ConceptosTrab("DIASR").Total + ConceptosTrab("DIASS").Total 'D

            ConceptosTrab("DVIG").Total = Trabajador.DiasTrabajados - HSuma
            If gPARAMS02.PagoVigencia = "NO" Then
                ' The first letter of the category selects the case. For a "Q" period with 15
                ' worked days and DSuma of 16, DVIG becomes 15 and the vacation subtraction is
                ' dropped.
                If Mid(Periodo.Categoria, 1, 1) = "Q" And DSuma > Trabajador.DiasTrabajados Then
                    ConceptosTrab("DVIG").Total = Trabajador.DiasTrabajados
                End If
            End If

            ' Clamps negatives. Example: 5 worked days and 7 vacation days give -2, stored as 0.
            If ConceptosTrab("DVIG").Total < 0 Then
                ConceptosTrab("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payroll days are chosen in priority order: a captured DNOM, then a captured DVIG, then a
    ''' formula that depends on PagoVigencia. A final clamp keeps the result at 0 or above in every
    ''' branch. Example for the last branch: 15 worked days plus 2.5 seventh-day days minus 2
    ''' vacation days is 15.5, and after subtracting 3 absence days the result is 12.5.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
        Dim HSuma As Double = 0
        Dim DSuma As Double = 0
        Dim DiasTrabajados As Double = 0
        Dim DiasdeNOm As Integer = 0
        Dim TotalD As Double = 0
        Try
            Trabajador = mTRABAJADOR
            ConceptosTrab = mCONCEPTOS

            If ConceptosTrab("DNOM").Capturado Then
                ConceptosTrab("DNOM").Total = ConceptosTrab("DNOM").Cap1
                ' A captured DNOM also overwrites DVIG.Total, so any later reader of DVIG sees the
                ' captured figure.
                ConceptosTrab("DVIG").Total = ConceptosTrab("DNOM").Cap1
            ElseIf ConceptosTrab("DVIG").Capturado Then
                ' This copies DVIG.Total, which holds the captured value only if DVIG's own
                ' function ran earlier.
                ConceptosTrab("DNOM").Total = ConceptosTrab("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' In this branch the locals DiasTrabajados and DSuma still hold 0, so the result
                ' is the worker's DiasTrabajados minus DVAC plus SEPD. Example: 15 - 2 + 2.5 gives
                ' 17.5.
                ConceptosTrab("DNOM").Total = Trabajador.DiasTrabajados - ConceptosTrab("DVAC").Total
                TotalD = ConceptosTrab("DNOM").Total
                ConceptosTrab("DNOM").Total = TotalD - (DiasTrabajados + DSuma) + ConceptosTrab("SEPD").Total
            Else
                ' Here the local DiasTrabajados is reused for vacation plus DIASC days, not for
                ' the worker's worked days.
                TotalD = Trabajador.DiasTrabajados + ConceptosTrab("SEPD").Total
                DiasTrabajados = ConceptosTrab("DVAC").Total + ConceptosTrab("DIASC").Total
                DSuma = ConceptosTrab("DIASF").Total + ConceptosTrab("DINCAP").Total + ConceptosTrab("DIASM").Total + ConceptosTrab("DIAST").Total + ConceptosTrab("DIASO").Total + ConceptosTrab("DIASP").Total + ConceptosTrab("DIASR").Total + ConceptosTrab("DIASS").Total
                'casos
                ConceptosTrab("DNOM").Total = TotalD - DiasTrabajados

                ' This intermediate clamp runs before absences are subtracted. A negative value
                ' becomes 0 first, and absences can then push it below zero again until the final
                ' clamp.
                If ConceptosTrab("DNOM").Total < 0 Then ConceptosTrab("DNOM").Total = 0

                ' The absence Totals are mirrored into Cap1, and DAUS gets the same eight-concept
                ' sum in both Cap1 and Total.
                ConceptosTrab("DIASF").Cap1 = ConceptosTrab("DIASF").Total
                ConceptosTrab("DINCAP").Cap1 = ConceptosTrab("DINCAP").Total
                ConceptosTrab("DIASM").Cap1 = ConceptosTrab("DIASM").Total
                ConceptosTrab("DIAST").Cap1 = ConceptosTrab("DIAST").Total
                ConceptosTrab("DIASO").Cap1 = ConceptosTrab("DIASO").Total
                ConceptosTrab("DIASP").Cap1 = ConceptosTrab("DIASP").Total
                ConceptosTrab("DIASR").Cap1 = ConceptosTrab("DIASR").Total
                ConceptosTrab("DIASS").Cap1 = ConceptosTrab("DIASS").Total
                ConceptosTrab("DAUS").Cap1 = ConceptosTrab("DINCAP").Cap1 + ConceptosTrab("DIASM").Cap1 + ConceptosTrab("DIAST").Cap1 + ConceptosTrab("DIASF").Cap1 + ConceptosTrab("DIASO").Cap1 + ConceptosTrab("DIASP").Cap1 + ConceptosTrab("DIASR").Cap1 + ConceptosTrab("DIASS").Cap1
                ConceptosTrab("DAUS").Total = ConceptosTrab("DINCAP").Total + ConceptosTrab("DIASM").Total + ConceptosTrab("DIAST").Total + ConceptosTrab("DIASF").Total + ConceptosTrab("DIASO").Total + ConceptosTrab("DIASP").Total + ConceptosTrab("DIASR").Total + ConceptosTrab("DIASS").Total
                ConceptosTrab("DAUS").Total = ConceptosTrab("DIASF").Total + ConceptosTrab("DINCAP").Total + ConceptosTrab("DIASM").Total + ConceptosTrab("DIAST").Total + ConceptosTrab("DIASO").Total + ConceptosTrab("DIASP").Total + ConceptosTrab("DIASR").Total + ConceptosTrab("DIASS").Total
                ' Absences are subtracted last. Example: 15.5 minus a DAUS of 3 leaves 12.5.
                ConceptosTrab("DNOM").Total = ConceptosTrab("DNOM").Total - ConceptosTrab("DAUS").Total
            End If
            ' The final clamp also covers a negative captured Cap1 copied in the first two
            ' branches.
            If ConceptosTrab("DNOM").Total < 0 Then
                ConceptosTrab("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay equals one sixth of DNOM when PagoVigencia is "NO", and one sixth of DVIG
    ''' otherwise; the value is written to both Cap1 and Total. DNOM also reads SEPD, so each
    ''' function sees whatever the other holds when it is called. Example: a DNOM of 12 gives 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR

            Dim Periodo As CLS_PERIODO
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim SeptimoDia As Object

            Periodo = mPERIODO
            ConceptosTrab = mCONCEPTOS

            If ConceptosTrab("SEPD").Capturado Then
                ConceptosTrab("SEPD").Total = ConceptosTrab("SEPD").Cap1
            Else


                If gPARAMS02.PagoVigencia = "NO" Then

                    SeptimoDia = ConceptosTrab("DNOM").Total / 6

                Else
                    SeptimoDia = ConceptosTrab("DVIG").Total / 6
                End If
                ConceptosTrab("SEPD").Cap1 = SeptimoDia
                ConceptosTrab("SEPD").Total = SeptimoDia

                ' Weekly periods of exactly 7 days get no separate seventh day. The one-sixth
                ' value is replaced by 0 in Cap1 and Total.
                If Periodo.Dias = 7 Then
                    ConceptosTrab("SEPD").Cap1 = 0
                    ConceptosTrab("SEPD").Total = 0
                End If
            End If


            ' This runs even when SEPD was captured, refreshing DAUS.Total from the eight absence
            ' concepts for the "NO" setting.
            If gPARAMS02.PagoVigencia = "NO" Then
                ConceptosTrab("DAUS").Total = ConceptosTrab("DIASF").Total + ConceptosTrab("DINCAP").Total + ConceptosTrab("DIASM").Total + ConceptosTrab("DIAST").Total + ConceptosTrab("DIASO").Total + ConceptosTrab("DIASP").Total + ConceptosTrab("DIASR").Total + ConceptosTrab("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' One sixth of the anticipated vacation days, so DVAA must already be set. Example: 6 days
    ''' give 1 and 9 days give 1.5.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS

            ConceptosTrab = mCONCEPTOS


            If ConceptosTrab("SEPVA").Capturado Then
                ConceptosTrab("SEPVA").Total = ConceptosTrab("SEPVA").Cap1
                Exit Function
            End If

            ConceptosTrab("SEPVA").Total = ConceptosTrab("DVAA").Total / 6
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim Concepto As CLS_CONCEPTO
            Dim Clave As String
            Dim PrevisionSocial As Double = 0

            ConceptosTrab = mCONCEPTOS


            ' Adds onto whatever 49's Total already holds, since it is not reset here; only type
            ' "P" concepts whose key appears as a whole comma-ended entry in
            ' ConceptosPrevisionSocial count.
            For Each Concepto In mCONCEPTOS

                ' Wrapping the key in commas, and prefixing the list with one after spaces are
                ' removed, makes only whole keys match. The list "10, 12," becomes ",10,12,", so
                ' key 12 matches ",12," while key 1 (",1,") does not.
                Clave = "," & Concepto.Clave.Trim & ","
                ' Any nonzero InStr position counts as found, and only type "P" concepts pass.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Clave) And Concepto.TipoConcepto.Trim = "P" Then

                    ConceptosTrab("49").Total += Concepto.Total

                End If
            Next
            ' EX49 mirrors the accumulated 49 Total.
            ConceptosTrab("EX49").Total = ConceptosTrab("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over type "P" concepts with a nonzero Total, plus concept "49" whatever its type
    ''' or Total, into EXEN.Total. It must run after those concepts have their Exento and after 49
    ''' is accumulated.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim Concepto As CLS_CONCEPTO
            Dim Exento As Double = 0
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or Concepto.Clave.Trim = "49" Then
                    Exento += Concepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into deductible and non-deductible parts.
    ''' Example: EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700. A factor of 0 leaves
    ''' both concepts as they were.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Exento As Double = 0
            Dim Pct As Double = 0
            Dim mConTrab As CLS_COLLECTION_CONCEPTOS
            Dim Deducible As Double = 0
            Dim NDeducible As Double = 0
            mConTrab = mCONCEPTOS
            If Not gPARAMS02.FactorSubcidio = 0 Then
                Pct = gPARAMS02.FactorSubcidio / 100
                Deducible = mConTrab("EXEN").Total * Pct
                NDeducible = mConTrab("EXEN").Total - Deducible
                mConTrab("EXDED").Total = Deducible
                mConTrab("EXNDE").Total = NDeducible
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates with the same three arguments. Errors raised there are caught and reported under
    ''' this function's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the employer IMSS provision as a sum of per-branch amounts, each a daily base times a
    ''' day count times a percentage rate. Rates come from dbPORCIMSS and work risk from
    ''' gdtREgPATRONALES. Day counts start from the period days, add one for an "S" category, and
    ''' subtract incapacity days; some branches also subtract other absences. PROIV and PROCV keep
    ''' two of the branches separately, and both are also included in PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ''USO GENERAL
            Dim Periodo As CLS_PERIODO
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Periodo = mPERIODO
            ConceptosTrab = mCONCEPTOS

            ''USO PARTICULAR DE ESTA FUNCION
            Dim Vsm As Double
            Dim Vsm25 As Double
            Dim Vsm3 As Double

            ' The concept's AplicaUma flag picks the daily UMA or the minimum wage as the base.
            ' Example: a base of 100 gives a 25x cap of 2500 and a 3x threshold of 300.
            Vsm = IIf(ConceptosTrab("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Vsm25 = Vsm * 25
            Vsm3 = Vsm * 3

            Dim SeptimoDia As Integer = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim RetMesQuincenal As Integer = 0

            Dim DiasIncapacidad As Integer = 0
            ' Rates come from the latest row dated no later than the period's end; with no row
            ' every rate stays 0 and only the work-risk term can be nonzero.
            Dim Rows() As DataRow = dbPORCIMSS.Select("FECHA<='" & Periodo.FechaFinal & "'", "FECHA DESC")
            Dim Fila As DataRow
            Dim DiasPagados As Integer = 0
            Dim DiasFaltas As Integer = 0
            Dim DiasImss As Integer = 0
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RiesgoTrab As Double
            Dim IVP As Double
            Dim GUARD As Double
            Dim IVST As Double
            Dim RET As Double
            Dim FONACOT As Double
            Dim INFONAV As Double
            Dim ASPINF As Double
            If Rows.Length > 0 Then
                Fila = Rows(0)
                ' The cfp through ivst columns are read as they are, while retiro, cvp and APINF
                ' fall back to 0 when null. INFONAV takes its rate from the cvp column.
                CFP = Fila("cfp")
                CPP = Fila("cpp")
                PDP = Fila("pdp")
                CRPP = Fila("crpp")
                IVP = Fila("ivp")
                GUARD = Fila("guard")
                IVST = Fila("ivst")
                RET = IIf(Not IsDBNull(Fila("retiro")), Fila("retiro"), 0)
                INFONAV = IIf(Not IsDBNull(Fila("cvp")), Fila("cvp"), 0)
                ASPINF = IIf(Not IsDBNull(Fila("APINF")), Fila("APINF"), 0) 'FEBRERO

            End If
            ' DAUS includes DINCAP, so this leaves absences other than incapacity, and DAUS must
            ' already be set. Example: DAUS 3 and DINCAP 1 give 2. Assigning to Integer rounds
            ' fractional totals, so 2.5 becomes 2.
            DiasFaltas = ConceptosTrab("DAUS").Total - ConceptosTrab("DINCAP").Total

            DiasIncapacidad = ConceptosTrab("DINCAP").Total

            ' The first row for the worker supplies the work-risk rate; with no row the rate is 0.
            Rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If Rows.Length > 0 Then
                Fila = Rows(0)
                RiesgoTrab = Fila("RIESGO_TRABAJO")
            Else
                RiesgoTrab = 0
            End If

            Dim ProV As Double

            Dim IMPSS1 As Double '(1)
            Dim IMPSS2 As Double '(2) 
            Dim IMPSS3 As Double '(3) 
            Dim IMPSS4 As Double '(4) 
            Dim IMPSS5 As Double '(5) 
            Dim IMPSS6 As Double '(6) 
            Dim IMPSS7 As Double '(7) 
            Dim IMPSS8 As Double '(8) 
            Dim IMPSS9 As Double '(9) 
            Dim IMPSS10 As Double '(10) 
            Dim IMPSS11 As Double '(11) 
            Dim IMPSS12 As Double '(12) 


            ' The fixed fee uses the base, not the worker's salary. Example: base 100, a 7-day "S"
            ' period with 1 incapacity day gives 7 days, and a CFP of 20 yields 100 × 7 × 0.20 =
            ' 140.
            IMPSS1 = Vsm * (Periodo.Dias + SeptimoDia + RetMesQuincenal - DiasIncapacidad) * (CFP / 100)
            ' Only the part of SueldoIntegrado above three times the base is charged. With 500
            ' against 300, the charge is 200 × days × CPP%.
            If mTRABAJADOR.SueldoIntegrado > Vsm3 Then
                IMPSS2 = (mTRABAJADOR.SueldoIntegrado - Vsm3) * (Periodo.Dias + SeptimoDia + RetMesQuincenal - DiasIncapacidad) * (CPP / 100)
            Else
                IMPSS2 = 0
            End If

            IMPSS3 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - DiasIncapacidad) * (PDP / 100)
            IMPSS4 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - DiasIncapacidad) * (CRPP / 100)
            ' Work risk, unlike the three terms above, also excludes the non-incapacity absence
            ' days.
            IMPSS5 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - (DiasIncapacidad + DiasFaltas)) * (RiesgoTrab / 100)

            ' At or above 25 times the base, the salary is replaced by base × IVST. This branch's
            ' day count has no RetMesQuincenal term, which is 0 here anyway.
            If mTRABAJADOR.SueldoIntegrado >= Vsm25 Then
                IMPSS6 = Vsm * IVST * (Periodo.Dias + SeptimoDia - (DiasIncapacidad + DiasFaltas)) * (IVP / 100)
            Else
                IMPSS6 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - (DiasIncapacidad + DiasFaltas)) * (IVP / 100)
            End If

            IMPSS7 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - (DiasIncapacidad + DiasFaltas)) * (GUARD / 100)
            Dim ProvCVac As Double
            ' The same 25x cap applies to the INFONAV-rate provision stored in PROCV.
            If mTRABAJADOR.SueldoIntegrado >= Vsm25 Then
                ProvCVac = Vsm * IVST * (Periodo.Dias + SeptimoDia + RetMesQuincenal - (DiasIncapacidad + DiasFaltas)) * (INFONAV / 100)
                IMPSS8 = (ConceptosTrab("DNOM").Total + ConceptosTrab("SEPD").Total + ConceptosTrab("DPEND").Total) * (ASPINF / 100)

            Else
                ProvCVac = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + SeptimoDia + RetMesQuincenal - (DiasIncapacidad + DiasFaltas)) * (INFONAV / 100)
                IMPSS8 = (mTRABAJADOR.SueldoIntegrado) * (ConceptosTrab("DNOM").Total + ConceptosTrab("SEPD").Total + ConceptosTrab("DPEND").Total) * (ASPINF / 100)
            End If

            ConceptosTrab("PROIV").Total = IMPSS6
            ConceptosTrab("PROCV").Total = ProvCVac
            ' PIMSP adds branches 1 to 7 and the PROCV amount. PROIV and PROCV are also kept
            ' separately, so they are part of this total.
            ConceptosTrab("PIMSP").Total = IMPSS1 + IMPSS2 + IMPSS3 + IMPSS4 + IMPSS5 + IMPSS6 + IMPSS7 + ProvCVac

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is SueldoIntegrado × (period days + one for an "S" category + one
    ''' extra month-end day − the full DAUS total) × 5%. Example: salary 400, a 15-day "Q" period
    ''' closing a 31-day month for a "C" worker, and DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim Preiodo As CLS_PERIODO

            Trabajador = mTRABAJADOR
            ConceptosTrab = mCONCEPTOS
            Preiodo = mPERIODO
            Dim SabadoIn As Integer
            Dim DiasMes As Integer
            Dim MesCompleto As Integer
            Dim DiasIncapacidad As Integer
            Dim Suma As Double
            SabadoIn = IIf(Mid(Preiodo.Categoria, 1, 1) = "S", 1, 0)
            DiasMes = Date.DaysInMonth(Year(Preiodo.FechaInicial), Month(Preiodo.FechaInicial))
            MesCompleto = 0
            ' The extra day applies only when all five conditions hold: a 31-day month, a "Q"
            ' category, the month-end period, a worker type starting with "C", and PagoConfianza
            ' enabled.
            If DiasMes = 31 And Mid(Preiodo.Categoria, 1, 1) = "Q" And Preiodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MesCompleto = 1
            End If

            DiasIncapacidad = ConceptosTrab("DAUS").Total
            ConceptosTrab("PINFP").Total = Trabajador.SueldoIntegrado * (Preiodo.Dias + SabadoIn + MesCompleto - DiasIncapacidad) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the aguinaldo as the annual aguinaldo days divided by 365, times the paid days
    ''' (DNOM + SEPD + DPEND + the extra month-end day), times SueldoDiario. With no matching table
    ''' row, AGUI.Total becomes 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim ConceptosTrab As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Dim Preiodo As CLS_PERIODO
            Dim DiasAgui As Double
            Dim Rows() As DataRow
            Dim Fila As DataRow
            Dim DiasTrabajados As Integer
            Dim Antig As Integer

            ConceptosTrab = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Preiodo = mPERIODO
            Dim SabadoIn As Integer = IIf(Mid(Preiodo.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(Preiodo.FechaInicial), Month(Preiodo.FechaInicial))
            Dim MesCompleto As Integer = 0
            If DiasMes = 31 And Mid(Preiodo.Categoria, 1, 1) = "Q" And Preiodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MesCompleto = 1
            End If

            ' Seniority counts full anniversaries reached by the period's end, plus one: hired in
            ' the last month of one year with the period ending in the first month of the next
            ' gives 1.
            Antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup key is the trimmed worker type plus the seniority, and the first matching
            ' row is used.
            Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")
            If Rows.Length > 0 Then

                ' CInt rounds the table value before the floating division. Example: 15 days, 12 +
                ' 2 + 0 paid days and a SueldoDiario of 300 give 15 / 365 × 14 × 300 ≈ 172.60.
                DiasAgui = CInt(Rows(0).Item("dias_aguinaldo")) / 365 * (ConceptosTrab("DNOM").Total + ConceptosTrab("SEPD").Total + ConceptosTrab("DPEND").Total + MesCompleto) * mTRABAJADOR.SueldoDiario
            End If
            ConceptosTrab("AGUI").Total = DiasAgui
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
