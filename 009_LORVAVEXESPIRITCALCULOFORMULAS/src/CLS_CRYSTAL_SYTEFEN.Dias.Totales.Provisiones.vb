' Payroll formula routines that fill concept entries in a shared concept collection for one worker
' and period: day counts (vacations, days in force, payroll days, seventh day), exempt-income
' sums, and employer provisions for IMSS, INFONAVIT and the aguinaldo. Most routines first honour
' a captured value by copying Cap1 into Total, and otherwise derive the Total from other concepts'
' Totals, the global parameters in gPARAMS02 and global DataTables. Because the concepts read each
' other, the call order matters: DVAC feeds DVIG and DNOM, DNOM or DVIG feeds SEPD, EXEN feeds the
' EXDED/EXNDE split, and DAUS, DNOM and SEPD feed the provisions. Each routine catches its own
' errors and shows them in a message box unless EXCFORMULAS is defined, and a concept keeps
' whatever it had been given when the error occurred.
Imports System.Data.OleDb
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

#Region "Condicionales"
#End Region

#Region "Percepciones"


    ''' <summary>
    ''' Sets DVAC.Total to the number of vacation rows for this worker inside the vacation window,
    ''' unless the concept was captured by hand.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oDATE_INICIAL_, oDATE_FINAL_ As DateTime

                    Dim mDiasVac As Integer = 0
                    ' A captured concept wins: its Cap1 becomes the Total and no table lookup is
                    ' done.
                    If .Item("DVAC").Capturado Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else

                        ' When TipoCorteVacaciones is "A", the window is the period's cut-off
                        ' dates; any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            oDATE_INICIAL_ = mPERIODO.FechaCorteInicial
                            oDATE_FINAL_ = mPERIODO.FechaCorteFinal
                        Else
                            oDATE_INICIAL_ = mPERIODO.FechaInicial
                            oDATE_FINAL_ = mPERIODO.FechaFinal
                        End If
                        ' A last movement date that falls inside the window moves the start
                        ' forward to it. For example, a window of 01/06–15/06 with FechaUltimoMov
                        ' 10/06 counts only 10/06–15/06.
                        If mTRABAJADOR.FechaUltimoMov >= oDATE_INICIAL_ And mTRABAJADOR.FechaUltimoMov <= oDATE_FINAL_ Then
                            oDATE_INICIAL_ = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Both date bounds are inclusive and are written as dd/MM/yyyy text in the
                        ' Select expression. Only rows with absence key V for the trimmed worker
                        ' key match.
                        Dim FILTRO As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(oDATE_INICIAL_, "dd/MM/yyyy") & "' and FECHA<='" & Format(oDATE_FINAL_, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"


                        ' Each matching row adds one day, so no rows gives a Total of 0.
                        mDiasVac = gdtVACACIONES.Select(FILTRO).Length
                        .Item("DVAC").Total = mDiasVac
                    End If

                End With
            End With
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
#End If
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAA.Cap1 and DVAA.Total from the rows in gdtVACACIONESANTI, unless the concept was
    ''' captured.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim oDATE_INICIAL_, oDATE_FINAL_ As DateTime

                    Dim mDiasVac As Integer = 0

                    If .Item("DVAA").Capturado Then
                        .Item("DVAA").Total = .Item("DVAA").Cap1
                    Else
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            oDATE_INICIAL_ = mPERIODO.FechaCorteInicial
                            oDATE_FINAL_ = mPERIODO.FechaCorteFinal
                        Else
                            oDATE_INICIAL_ = mPERIODO.FechaInicial
                            oDATE_FINAL_ = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= oDATE_INICIAL_ And mTRABAJADOR.FechaUltimoMov <= oDATE_FINAL_ Then
                            oDATE_INICIAL_ = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The count depends only on the worker key and absence key V. The window
                        ' dates computed above are not part of this filter.
                        Dim FILTRO As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"


                        mDiasVac = gdtVACACIONESANTI.Select(FILTRO).Length
                        ' Unlike DVAC, the computed count is also written into Cap1, so Cap1 and
                        ' Total hold the same value afterwards.
                        .Item("DVAA").Cap1 = mDiasVac
                        .Item("DVAA").Total = mDiasVac
                    End If

                End With
            End With
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
#End If
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as the worker's days worked minus vacation and other excepted days, then
    ''' clamps the result at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TMP As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dterminado As Double = 0
        Dim diaX As Double = 0
        Try
            TMP = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured value returns early, so the zero clamp below does not apply to it.
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
                Exit Function
            End If
            ' Example: DiasTrabajados 15, DVAC 2, DIASC 1 and DPXP 0 give DVIG = 12.
            Dim DIASTotalExcepcion As Double = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total

            'Variables para evluar los dias ausentismo en vigencia
            Dim DAUS As Double = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total +
                                 +CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            CONCEPTOS("DVIG").Total = TMP.DiasTrabajados - DIASTotalExcepcion
            ' When vigencia is not paid and the period category starts with Q, absences that
            ' exceed the days worked restore DVIG to the full days worked. Example: 15 days worked
            ' with DIASF+DIASO+DIASP+DIASR+DIASS = 16 gives DVIG = 15.
            If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And DAUS > TMP.DiasTrabajados) Then
                CONCEPTOS("DVIG").Total = TMP.DiasTrabajados
            End If
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TMP.Clave.Trim & "): " & ex.Message)
#End If
        End Try
    End Function

    ''' <summary>
    ''' Computes DNOM, the payroll days. The branch taken depends on capture flags and on
    ''' gPARAMS02.PagoVigencia, and the routine reads DVAC and SEPD, which must already hold their
    ''' values.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TMP As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASDesc As Double = 0
        Dim DIASAus As Double = 0
        Dim DIASLab As Double = 0
        Try
            TMP = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' A captured DNOM also overwrites DVIG.Total, so both concepts carry the same figure.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' In the SI mode, DIASDesc and DIASAus are still 0, so DNOM = DiasTrabajados −
                ' DVAC + SEPD. Example: 15 − 2 + 2 = 15. Whatever SEPD holds at this moment is
                ' what gets added.
                CONCEPTOS("DNOM").Total = TMP.DiasTrabajados - mCONCEPTOS("DVAC").Total
                DIASLab = CONCEPTOS("DNOM").Total
                CONCEPTOS("DNOM").Total = DIASLab - (DIASDesc + DIASAus) + mCONCEPTOS("SEPD").Total
            Else
                ' c_SEPD reads DNOM, so the seventh day is not added to the days here.
                DIASLab = TMP.DiasTrabajados
                ' Example: 15 days worked with DVAC 2 and DIASC 1 gives DNOM = 12 before absences
                ' are taken off.
                DIASDesc = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                DIASAus = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DNOM").Total = DIASLab - DIASDesc 'Total en nómina

                ' The first clamp stops a negative base when excepted days exceed the days worked.
                If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                ' Each absence Total is mirrored into its Cap1, and DAUS is then built as the sum
                ' of the eight absence concepts in both Cap1 and Total.
                CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1

                CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                ' Example: DNOM 12 with DIASF 1 and DINCAP 2 gives DAUS 3, so DNOM becomes 9.
                CONCEPTOS("DNOM").Total -= CONCEPTOS("DAUS").Total

            End If
            ' The final clamp covers every branch. For example, absences of 14 against a base of
            ' 12 give 0, not −2.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TMP.Clave.Trim & "): " & ex.Message)
#End If
        End Try
    End Function

    ''' <summary>
    ''' Computes SEPD as one day for every six payroll days. A weekly period of exactly 7 days gets
    ''' no extra seventh day. In NO mode the routine also refreshes DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TMP As CLS_TRABAJADORc
        Try
            TMP = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPD").Capturado Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else
                Dim dia As Object
                ' The base is DNOM when vigencia is not paid and DVIG otherwise. Example: DNOM 12
                ' gives SEPD 2, and DNOM 9 gives 1.5.
                If gPARAMS02.PagoVigencia = "NO" Then
                    dia = CONCEPTOS("DNOM").Total / 6
                Else
                    dia = CONCEPTOS("DVIG").Total / 6
                End If
                CONCEPTOS("SEPD").Cap1 = dia
                CONCEPTOS("SEPD").Total = dia
                ' For a period with Dias = 7, the computed value is replaced by 0 in both Cap1 and
                ' Total.
                If PERIODO.Dias = 7 Then
                    CONCEPTOS("SEPD").Cap1 = 0
                    CONCEPTOS("SEPD").Total = 0
                End If
            End If
            ' DAUS is recomputed here from the eight absence Totals, even when SEPD was captured.
            ' The IMSS and INFONAVIT provisions read this DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_SEPD_SeptimoDia (" & TMP.Clave.Trim & "): " & ex.Message)
#End If
        End Try
    End Function

    ''' <summary>
    ''' Computes SEPVA as one day for every six early-vacation days. Example: DVAA 3 gives 0.5. A
    ''' captured value is used instead when present.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TMP As CLS_TRABAJADORc
        Try
            TMP = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPVA").Capturado Then
                CONCEPTOS("SEPVA").Total = CONCEPTOS("SEPVA").Cap1
            Else
                CONCEPTOS("SEPVA").Total = CONCEPTOS("DVAA").Total / 6
            End If
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & TMP.Clave.Trim & "): " & ex.Message)
#End If
        End Try
    End Function

#End Region

#Region "Impuestos"

    ''' <summary>
    ''' Adds the Total of every perception (type P) concept listed in
    ''' gPARAMS02.ConceptosPrevisionSocial onto concept 49, then copies the result to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TMP As CLS_COLLECTION_CONCEPTOS
        Dim _CC As CLS_CONCEPTO
        Dim cConceptos As String

        Try
            TMP = mCONCEPTOS


            'Suma los conceptos de la clave
            For Each _CC In mCONCEPTOS

                cConceptos = _CC.Clave.Trim & ","

                ' Spaces are removed from the list, and both the list and the key are wrapped in
                ' commas so that P1 cannot match P10. Example: the list "P01, P05," becomes
                ' ",P01,P05,", which contains ",P05,".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & cConceptos) > 0 And _CC.TipoConcepto.Trim = "P" Then
                    TMP.Item("49").Total += _CC.Total
                End If

            Next

            ' EX49 receives the same amount as 49, so the whole social-welfare sum is treated as
            ' exempt.
            TMP.Item("EX49").Total = TMP.Item("49").Total

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Sums the Exento amounts into EXEN. The sum takes every perception with a non-zero Total,
    ''' plus concept 49 whatever its type or Total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim _CC As CLS_CONCEPTO
        Dim ACUM As Double

        Try

            ACUM = 0

            For Each _CC In mCONCEPTOS

                ' And binds tighter than Or, so this reads (type P and Total ≠ 0) or key = 49.
                If _CC.TipoConcepto.Trim = "P" And _CC.Total <> 0 Or _CC.Clave.Trim = "49" Then
                    ACUM += _CC.Exento
                End If

            Next

            mCONCEPTOS.Item("EXEN").Total = ACUM

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible part (EXNDE) using
    ''' FactorSubcidio as a percentage. When the factor is 0, neither concept is written and both
    ''' keep their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim Porcentaje As Double
        Dim SubCon49 As Double
        Dim SubSin49 As Double

        Try
            CONCEPTOS = mCONCEPTOS

            With gPARAMS02

                'Si aplica subcidio

                If .FactorSubcidio <> 0 Then

                    ' Example: a factor of 60 with EXEN 1000 gives EXDED 600 and EXNDE 400. The
                    ' two parts always add back up to EXEN.
                    Porcentaje = .FactorSubcidio / 100

                    SubCon49 = CONCEPTOS.Item("EXEN").Total * Porcentaje
                    SubSin49 = CONCEPTOS.Item("EXEN").Total - SubCon49

                    CONCEPTOS.Item("EXDED").Total = SubCon49
                    CONCEPTOS.Item("EXNDE").Total = SubSin49

                End If

            End With

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Passes the same three arguments to GENERA_PERCEPCION_GRAVADA_, and reports any error under
    ''' this routine's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from the latest rate row and the worker's risk premium.
    ''' Each branch is a rate percentage times a salary base times a day count. The result is
    ''' written to PIMSP, and the IV and variable-fee parts are also stored separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim wReg As DataRow()
        Dim dtReg As DataRow

        Dim UMA As Double                               'UMA o salario minimo diario
        Dim MitadSalarioMax As Double                   'UMA * 25
        Dim UMAxTres As Double                          'UMA * 3

        Dim cfp_ As Double = 0
        Dim cpp_ As Double = 0
        Dim pdp_ As Double = 0
        Dim crpp_ As Double = 0
        Dim RIESGO_TRABAJO_PATRONAL_ As Double = 0
        Dim ivp_ As Double = 0
        Dim guard_ As Double = 0
        Dim ivst_ As Double = 0

        'PATRON
        Dim PIMSS As Double = 0
        Dim PINF As Double = 0
        Dim PDP As Double = 0
        Dim CEVYR As Double = 0
        Dim RT As Double = 0
        Dim IV As Double = 0
        Dim CV As Double = 0
        Dim cvp_ As Double = 0
        Dim apinf_ As Double = 0

        Try
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The daily base is the UMA when the PIMSP concept's AplicaUma flag is "SI", and the
            ' minimum wage otherwise. The caps of 3 and 25 times this base follow from that
            ' choice.
            UMA = IIf(CONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            MitadSalarioMax = UMA * 25
            UMAxTres = UMA * 3

            Dim CuotaVarPatron As Double
            Dim DiasMes_, DiasImssPatron_, DiasExtras As Integer
            ' Categories starting with S add one day to every day count.
            Dim QUINCENA As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim DiasDelMes As Integer = Date.DaysInMonth((Year(PERIODO.FechaInicial)), Month(PERIODO.FechaInicial))
            ' DiasExtras stays 0 in this routine, so it never changes any of the sums below.
            DiasExtras = 0
            ' Uses the newest rate row dated on or before the period's final date. If the table
            ' is empty, every rate stays 0.
            wReg = dbPORCIMSS.Select("FECHA<='" & PERIODO.FechaFinal & "'", "FECHA DESC")
            If wReg.Length > 0 Then
                dtReg = wReg(0)
                cfp_ = dtReg("cfp")
                cpp_ = dtReg("cpp")
                pdp_ = dtReg("pdp")
                crpp_ = dtReg("crpp")
                ivp_ = dtReg("ivp")
                guard_ = dtReg("guard")
                ivst_ = dtReg("ivst")
                cvp_ = IIf(IsDBNull(dtReg("retiro")), 0, dtReg("retiro"))

                cvp_ = IIf(IsDBNull(dtReg("cvp")), 0, dtReg("cvp"))
                apinf_ = IIf(IsDBNull(dtReg("APINF")), 0, dtReg("APINF"))
            End If

            ' DiasMes_ counts the absences other than incapacity, and incapacity days go to
            ' DiasImssPatron_. Example: DAUS 5 with DINCAP 2 gives 3 and 2.
            DiasMes_ = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            DiasImssPatron_ = CInt(CONCEPTOS("DINCAP").Total)
            ' The risk premium comes from the first row for the worker's untrimmed key. With no
            ' row, RT is 0.
            wReg = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If wReg.Length > 0 Then
                dtReg = wReg(0)
                RIESGO_TRABAJO_PATRONAL_ = dtReg("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO_PATRONAL_ = 0
            End If

            'Formula de PIMSS_ (PROVISION IMSS)
            PIMSS = UMA * (PERIODO.Dias + QUINCENA + DiasExtras - DiasImssPatron_) * (cfp_ / 100)

            'Si el Salario integrado es mayor que 3 UMA
            If (mTRABAJADOR.SueldoIntegrado > UMAxTres) Then
                ' Only the salary above 3 UMA is charged. Example: UMA 100, SueldoIntegrado 500,
                ' Dias 15, category Q, DINCAP 2 and cpp 1.1 give (500−300)×13×0.011 = 28.6.
                PINF = (mTRABAJADOR.SueldoIntegrado - UMAxTres) * (PERIODO.Dias + QUINCENA + DiasExtras - DiasImssPatron_) * (cpp_ / 100)
            Else
                PINF = 0
            End If

            ' PDP and CEVYR charge the full integrated salary over the period days minus
            ' incapacity only. Other absences still count toward these two.
            PDP = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + QUINCENA + DiasExtras - DiasImssPatron_) * (pdp_ / 100)
            CEVYR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + QUINCENA + DiasExtras - DiasImssPatron_) * (crpp_ / 100)
            ' RT, IV, CV and the variable fee also subtract the other absences. In the example
            ' above with 3 more absent days, they are based on 10 days, not 13.
            RT = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + QUINCENA + DiasExtras - (DiasImssPatron_ + DiasMes_)) * (RIESGO_TRABAJO_PATRONAL_ / 100)
            ' From 25 times the base upward, IV and the variable fee use UMA × ivst_ as the salary
            ' instead of SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= MitadSalarioMax Then
                IV = UMA * ivst_ * (PERIODO.Dias + QUINCENA - (DiasImssPatron_ + DiasMes_)) * (ivp_ / 100)
            Else
                IV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + QUINCENA + DiasExtras - (DiasImssPatron_ + DiasMes_)) * (ivp_ / 100)
            End If

            CV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + QUINCENA + DiasExtras - (DiasImssPatron_ + DiasMes_)) * (guard_ / 100)
            'Cuota Variable Patron
            If mTRABAJADOR.SueldoIntegrado >= MitadSalarioMax Then
                CuotaVarPatron = UMA * ivst_ * (PERIODO.Dias + QUINCENA + DiasExtras - (DiasImssPatron_ + DiasMes_)) * (cvp_ / 100)
            Else
                CuotaVarPatron = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias + QUINCENA + DiasExtras - (DiasImssPatron_ + DiasMes_)) * (cvp_ / 100)
            End If
            ' PIMSP is the sum of all eight parts. IV and CuotaVarPatron are additionally kept in
            ' PROIV and PROCV.
            CONCEPTOS("PROIV").Total = IV
            CONCEPTOS("PROCV").Total = CuotaVarPatron
            CONCEPTOS("PIMSP").Total = PIMSS + PINF + PDP + CEVYR + RT + IV + CV + CuotaVarPatron
        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Provisions INFONAVIT as 5% of the integrated salary over the period days, adjusted for S
    ''' categories and month-end extras, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim TMP As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim df As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim DiasDelMes As Integer = Date.DaysInMonth((Year(PERIODO.FechaInicial)), Month(PERIODO.FechaInicial))
            Dim DiasExtras As Integer = 0

            ' The extra day applies only when all of these hold: the start month has 31 days, the
            ' category starts with Q, the period closes the month, the worker type starts with C,
            ' and PagoConfianza is set.
            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TMP.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasExtras = 1
            End If

            ' DAUS is converted to Integer here, so fractional absence totals are rounded before
            ' use.
            Dim DAUS As Integer = CONCEPTOS("DAUS").Total

            ' Example: SueldoIntegrado 400, Dias 15 plus one extra day and DAUS 1 give 400×15×0.05
            ' = 300.
            CONCEPTOS("PINFP").Total = TMP.SueldoIntegrado * (PERIODO.Dias + df + DiasExtras - DAUS) * 0.05

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
#End If
        End Try

    End Function

    ''' <summary>
    ''' Provisions the aguinaldo as the yearly aguinaldo days prorated over the days paid this
    ''' period, times the daily salary.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim AGUINALDO As Double

        Dim wReg As DataRow()
        Dim dtReg As DataRow
        Dim dias_aguinaldo As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim df As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim DiasDelMes As Integer = Date.DaysInMonth((Year(PERIODO.FechaInicial)), Month(PERIODO.FechaInicial))
            Dim DiasExtras As Integer = 0

            If DiasDelMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasExtras = 1
            End If

            Dim _ANTIGUEDAD As Integer
            ' Full years completed by the end of the period, plus one.
            _ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The integration row is matched on the trimmed worker type and on seniority, and the
            ' seniority value is compared as quoted text.
            wReg = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _ANTIGUEDAD & "'")

            ' With no matching row, AGUINALDO keeps its initial 0, so AGUI.Total becomes 0.
            If wReg.Length > 0 Then
                dtReg = wReg(0)
                dias_aguinaldo = dtReg("dias_aguinaldo")
                ' Example: 15 aguinaldo days, DNOM 12, SEPD 2, DPEND 1 and no extra day give
                ' 15/365×15 ≈ 0.6164 days, which at a daily salary of 300 is about 184.93.
                AGUINALDO = ((dias_aguinaldo / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + DiasExtras)) * TRABAJADOR.SueldoDiario

            End If

            CONCEPTOS("AGUI").Total = AGUINALDO

        Catch ex As Exception
#If Not EXCFORMULAS Then
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
#End If
        End Try

    End Function

#End Region

End Class
