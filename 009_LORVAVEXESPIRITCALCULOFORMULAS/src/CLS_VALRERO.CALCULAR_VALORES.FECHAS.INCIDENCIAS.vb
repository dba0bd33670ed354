' Computes one payroll run's day counts, seventh-day charges and employer provisions for a single
' worker. It reads and writes entries of the concept collection keyed by code strings such as
' "DVAC" or "PIMSP". Each method takes the worker, the period and the collection, and stores its
' result in an entry's Total; some also set Cap1, Exento and Gravado, so the collection is the
' shared state that carries values from one method to the next. Call order matters:
' c_DVIG_DiasTrabajados reads DVAC.Cap1 and the incident-day totals, c_SEPD_SeptimoDia tests DAUS
' and then overwrites it, and the IMSS, Infonavit, aguinaldo and vacation provisions read DNOM,
' SEPD, DPEND, DAUS and the incapacity totals, which must already be filled. Rates and reference
' rows come from shared DataTables filtered with DataTable.Select, and switches come from
' gPARAMS02. Every method catches its own exceptions and shows them in a MessageBox, so a failure
' leaves unwritten entries at their previous values.
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


    ' NOTA MUY IMPORTANTE : RECORDAR QUE CON PROBLEMAS DE REDONDEO , LO MEJOR ES GENERAR LOS CALCULOS 
    ' OBTENER EL REDONDEO CON EL FORMATO DE CELDA DE EXCEL 

    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =R11C12
    ''' Descripcion
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Fills DVAC.Total from Cap1 when the entry is marked Capturado, otherwise from the
        ' worker's DiasVacaciones. In both branches a zero, or for the worker value a negative,
        ' leaves Total untouched, so it keeps whatever it held before this call rather than being
        ' reset to 0.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then

                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If

                    Else

                        Dim Dias_ As Integer = mTRABAJADOR.DiasVacaciones

                        If Dias_ > 0 Then
                            .Item("DVAC").Total = Dias_
                        End If

                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =G11-G10-G12-H12-G13-(G25+D41+D34+D48+D46+D47)
    ''' Descripcion :  DIAS MENOS LO PENDIENTE DE PAGO DEL PERIODO ANTERIOR
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDIAS_DESCUENTO As Double = 0
        Dim mDIAS_DER As Double = 0

        ' Computes DVIG. A captured Cap1 wins outright. Otherwise the result is worked days minus
        ' discount days, capped for weekly categories, reduced by the incident days when
        ' PagoVigencia is "NO", and floored at 0.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else

                            ' Vacations enter through DVAC.Cap1, the captured figure, not
                            ' DVAC.Total, so vacation days filled in by c_DIAS_DiasVacaciones from
                            ' the worker record do not reduce DVIG here.
                            mDIAS_DESCUENTO = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                            ' mDIAS_DER adds the nine incident-day totals DIASF, DINCAP, DIASM,
                            ' DIAST, DIASO, DIASP, DIASR, DIASS and DIASU; it only takes effect
                            ' below when PagoVigencia is "NO".
                            mDIAS_DER = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total


                            ' Example: DiasTrabajados 7 and DVAC.Cap1 1, with the other discount
                            ' totals at 0, gives 6.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDIAS_DESCUENTO

                            ' Only the first character of the trimmed category is tested; a
                            ' category starting with "S" cannot exceed 6 days here, e.g. 7 worked
                            ' days with no discount becomes 6.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And .Item("DVIG").Total > 6 Then
                                .Item("DVIG").Total = 6
                            End If


                            ' With PagoVigencia "NO" the incident days decide the result. A weekly
                            ' "S" period with at least 6 such days is set to a flat 6, even if
                            ' discounts had lowered it, e.g. 4 becomes 6. A "Q" period with at
                            ' least 15 and PagoConfianza on is set to a flat 15. Anything else
                            ' subtracts the incident days, e.g. "S", 6 after the cap and 2
                            ' incident days leaves 4.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' SI SOLO CONCEPTOS PENDIENTE  SUMA 6 DIAS
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And mDIAS_DER >= 6 Then
                                    .Item("DVIG").Total = 6
                                Else
                                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And mDIAS_DER >= 15 And gPARAMS02.PagoConfianza Then
                                        .Item("DVIG").Total = 15
                                    Else
                                        .Item("DVIG").Total -= mDIAS_DER
                                    End If


                                End If
                            End If

                            Dim dtVacaciones As DataTable
                            Dim StrFiltro As String
                            Dim CantidadDias As Integer
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            ' The vacation lookup window is the period's cut dates when
                            ' TipoCorteVacaciones is "A", otherwise its regular start and end
                            ' dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement falls inside the window, the window
                            ' starts there instead, so vacation rows before that movement fall
                            ' outside the filter.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Filters by worker key, the date range and absence code 'V'; single
                            ' quotes in the key are doubled so the key stays one string literal
                            ' inside the Select expression.
                            StrFiltro = String.Format("(CLAVE_TRABAJADOR = '{0}') and (fecha >= '{1}' and fecha <='{2}') and (CLAVE_AUSENTISMO ='V')", _
                                                      mTRABAJADOR.Clave.Trim.Replace("'", "''"), _
                                                      Format(FechaInicial, "dd/MM/yyyy"), _
                                                      Format(FechaFinal, "dd/MM/yyyy"))

                            dtVacaciones = gdtVACACIONES
                            CantidadDias = dtVacaciones.Select(StrFiltro).Length

                            ' The subtractions above can push DVIG below zero, e.g. 3 worked days
                            ' minus 5 incident days; such results are floored at 0.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If
                        End If

                    End With

                End With

            End With

        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =ROUND(G17/6*1,7,0)*G15
    ''' Descripcion : SEPTIMO DIA
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' SEPD itself ends at 0. When PagoVigencia is "NO" and DAUS is under 7, the method writes
        ' a charge for each incident-day concept into its paired entry: DIASF to 02A, DIASJ to
        ' 02L, DIASM to 02C and so on. Each charge is based on the days times SueldoDiario, and
        ' most first multiply the days by Factor and pass them through TruncaDecimalesDos with 2.
        ' It then replaces DAUS with a sum of incident days.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Importe As Double
                    Dim Factor As Double = 0
                    ' Example: DIASF 2 gives 2 × 1.16 = 2.32; with SueldoDiario 300 the 02A Total
                    ' and Gravado become −696, and Exento is 0.
                    Factor = 1.16

                    .Item("SEPD").Total = 0

                    Dim ImporteConcepto As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ImporteConcepto = .Item("DNOM").Total / 6   ' En la nomina se debe calcular con los dias del sueldo normal
                    Else
                        ImporteConcepto = .Item("DVIG").Total / 6   ' En el ajuste se debe calcular con los dias pendientes de pago
                    End If

                    .Item("SEPD").Cap1 = 0
                    .Item("SEPD").Total = 0

                    ' DAUS must already hold this run's absence count from c_DAUS_DiasAusentismos,
                    ' because it gates the whole block; with 7 or more absence days no charge
                    ' entries are written and DAUS is left as is. Each concept's block only runs
                    ' for at least 1 day, so entries of concepts with fewer days keep their
                    ' previous values.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then

                        If .Item("DIASF").Total >= 1 Then
                            Importe = .Item("DIASF").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02A").Cap1 = .Item("DIASF").Total
                            .Item("02A").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02A").Exento = 0
                            .Item("02A").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASJ").Total >= 1 Then
                            Importe = .Item("DIASJ").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02L").Cap1 = .Item("DIASJ").Total
                            .Item("02L").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02L").Exento = 0
                            .Item("02L").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASM").Total >= 1 Then
                            Importe = .Item("DIASM").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02C").Cap1 = .Item("DIASM").Total
                            .Item("02C").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02C").Exento = 0
                            .Item("02C").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIAST").Total >= 1 Then
                            Importe = .Item("DIAST").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02D").Cap1 = .Item("DIAST").Total
                            .Item("02D").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02D").Exento = 0
                            .Item("02D").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASO").Total >= 1 Then
                            ' DIASO is charged at plain days × SueldoDiario with no factor or
                            ' truncation, e.g. 1 day at 300 gives −300.
                            Importe = .Item("DIASO").Total

                            .Item("02E").Cap1 = .Item("DIASO").Total
                            .Item("02E").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02E").Exento = 0
                            .Item("02E").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASP").Total >= 1 Then
                            Importe = .Item("DIASP").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02F").Cap1 = .Item("DIASP").Total
                            .Item("02F").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02F").Exento = 0
                            .Item("02F").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASR").Total >= 1 Then
                            Importe = .Item("DIASR").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02G").Cap1 = .Item("DIASR").Total
                            .Item("02G").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02G").Exento = 0
                            .Item("02G").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASS").Total >= 1 Then
                            Importe = .Item("DIASS").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02H").Cap1 = .Item("DIASS").Total
                            .Item("02H").Total = Importe * mTRABAJADOR.SueldoDiario * -1
                            .Item("02H").Exento = 0
                            .Item("02H").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If


                        If .Item("DIASC").Total >= 1 Then
                            Importe = .Item("DIASC").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02I").Cap1 = .Item("DIASC").Total
                            .Item("02I").Total = Importe * mTRABAJADOR.SueldoDiario
                            .Item("02I").Exento = 0
                            .Item("02I").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If .Item("DIASX").Total >= 1 Then
                            Importe = .Item("DIASX").Total * Factor
                            Importe = CLS_TRABAJADORc.TruncaDecimalesDos(Importe, 2)

                            .Item("02J").Cap1 = .Item("DIASX").Total
                            .Item("02J").Total = Importe * mTRABAJADOR.SueldoDiario
                            .Item("02J").Exento = 0
                            .Item("02J").Gravado = Importe * mTRABAJADOR.SueldoDiario * -1
                        End If

                        ' Actualiza DAUS para proteccion de ISR
                        If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                            ' DAUS becomes the sum of nine incident-day totals, including DINCAP
                            ' and DIASJ but not DIASC or DIASX, e.g. DIASF 1 and DINCAP 2 give 3.
                            ' c_PIMSP_PROVISION_IMSS_ and c_PINFP_PROVISION_INFONAVIT_ read DAUS
                            ' as their absence count, so running them after this method makes them
                            ' use this sum.
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                                    .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                        End If


                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =MIN(I17,D18)
    ''' Descripcion : DIAS DE AUSENTISMOS
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured entry, meaning Capturado set or any nonzero Cap1, overrides the worker's
        ' DiasAusentismo. A Capturado entry with Cap1 0 therefore forces DAUS to 0, whereas
        ' c_DIAS_DiasVacaciones keeps the previous Total in that case.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =MIN(I17,D18)
    ''' Descripcion : DIAS DE PERMISOS ESPECIAL
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' DPE is the number of the worker's absence rows of type "PE" dated within the period's
        ' start and end dates.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'DIAS DE PE
                    With mPERIODO
                        ' Dias_ starts at 0, so if GetAusentismos returns Nothing, DPE is still
                        ' written, as 0.
                        Dim Dias_ As Integer
                        Dim Tabla As DataTable
                        Dim StrFiltro As String
                        Tabla = mTRABAJADOR.GetAusentismos
                        If Not Tabla Is Nothing Then
                            ' DataTable expressions read #...# date literals in month/day/year
                            ' order regardless of culture, so MM/dd/yyyy is used here; the {0}
                            ' slot places "PE" inside the IN list.
                            StrFiltro = String.Format("(fecha_ausentismo>=#{1}#) AND (fecha_ausentismo<=#{2}#) AND (tipo_ausentismo IN ('{0}'))", _
                                                      "PE", _
                                                      Format(.FechaInicial, "MM/dd/yyyy"), _
                                                      Format(.FechaFinal, "MM/dd/yyyy"))

                            Dias_ = Tabla.Select(StrFiltro).Length
                        End If
                        mCONCEPTOS.Item("DPE").Total = Dias_
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =IF(D34>D19,CONICIDENCIA B33=0,0,D19) 
    ''' Descripcion : Dias Descanso
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mTRABAJADOR
                ' Copies the worker's DiasDescanso into DDESC with no capture override;
                ' mCONCEPTOS("DDESC") is the same default-property access as .Item.
                mCONCEPTOS("DDESC").Total = .DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =IF(D41>D19,COINCIDENCIA B40,0,D19)
    ''' Descripcion : Dias  de Incapacidad
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same rule as c_DAUS_DiasAusentismos: Capturado or a nonzero Cap1 wins, otherwise the
        ' worker's DiasIncapacidad is used. DINCAP feeds DVIG's incident days, the DAUS sum in
        ' c_SEPD_SeptimoDia and the incapacity days of the IMSS provision.
        Try
            With mCONCEPTOS

                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' Celda 1
    ''' Etiqueta : -
    ''' Formula : =(+(((J37*(G28-J33)*(J10/100))+(+IF(J37>=I23,IF(J37>$D$1,$D$1,J37),J37)*(G28-J33)*(J11/100))+(J37*(G28-J33)*(J12/100)))+((J37*(G28-(J36+J33)*(J41/100)))+(J37*(G28-(J36+J33))*(J4/100))+(J37*(G28-(J36+J33))*(D25/100))))+IF(J38/100=0,J37*(G28-J33)*(J40/100),J37*(G28-J33)*(J39/100)))
    ''' Descripcion : Provision IMSS
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Builds the employer IMSS provision as the sum of eight terms, each a base wage × a day
        ' count × a percentage from the newest matching rate row. It also stores the p_IVP term in
        ' PROIV and the p_CV term in PROCV.
        Try
            With mCONCEPTOS
                Dim dtPorcIMSS As DataTable
                Dim drPorcIMSS As DataRow
                ' The reference wage is UMA_Diario when PIMSP.AplicaUma is "SI", otherwise
                ' SalarioMinimoDf. SalMin3 and SalMin25 are the 3× and 25× thresholds used below,
                ' e.g. SalMin 100 gives 300 and 2500.
                Dim SalMin As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SalMin25 As Double = SalMin * 25
                Dim SalMin3 As Double = SalMin * 3

                ' Recupera Porcentajes del IMSS_PVA
                dtPorcIMSS = dbPORCIMSS
                Dim Filas_ As DataRow()
                ' The newest rate row with FECHA up to the period's end is used. If no row
                ' matches, every rate stays 0 and only the work-risk term p_iv can be nonzero.
                Filas_ = dtPorcIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")


                Dim cfp As Double
                Dim cpp As Double
                Dim pdp As Double
                Dim crpp As Double
                Dim ivp As Double
                Dim guard As Double
                Dim ivst As Double
                Dim retiro As Double


                Dim cvp As Double
                Dim APINF As Double
                If Filas_.Length > 0 Then
                    drPorcIMSS = Filas_(0)
                    ' The columns cfp through ivst are read straight from the row, so a DBNull in
                    ' any of them raises an exception that the Catch reports, leaving PIMSP, PROIV
                    ' and PROCV unchanged. retiro, cvp and APINF instead fall back to 0.
                    cfp = drPorcIMSS("cfp")
                    cpp = drPorcIMSS("cpp")
                    pdp = drPorcIMSS("pdp")
                    crpp = drPorcIMSS("crpp")
                    ivp = drPorcIMSS("ivp")
                    guard = drPorcIMSS("guard")
                    ivst = drPorcIMSS("ivst")
                    retiro = IIf(Not IsDBNull(drPorcIMSS("retiro")), drPorcIMSS("retiro"), 0)
                    cvp = IIf(Not IsDBNull(drPorcIMSS("cvp")), drPorcIMSS("cvp"), 0)
                    APINF = IIf(Not IsDBNull(drPorcIMSS("APINF")), drPorcIMSS("APINF"), 0)
                End If

                ' obtener Dias de Ausentismo -DAUS  32
                ' obtener Dias de Incacapcidad - DINCAP -  36 , IF MATERNIDAD - DIASM - 48 y DIAST  49
                ' obtener Dias Normal - DNOM - 25, sistema de pago  SEPD - 66 , vacaciones - DVAC . pendientes pago- DPEND - 64 y premio puntualidad- DIASC 42 y falta en sabados antes de 92  - DIASZ 94

                Dim Dias_Faltas As Integer = .Item("DAUS").Total ' CANTIDAD DE FALTAS  DEL BENEFICIARIO
                Dim Dias_Incapacidad As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total ' CANTIDAD DE INCAPACIDAD
                ' DVAC.Total counts here, not Cap1 as in c_DVIG_DiasTrabajados; all these concept
                ' totals must already be computed when this method runs.
                Dim Dias_Nominales As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                Dim Riesgo As Double


                ' Obtiene Riesgo de trabajo
                Filas_ = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
                If Filas_.Length > 0 Then
                    drPorcIMSS = Filas_(0)
                    Riesgo = drPorcIMSS("RIESGO_TRABAJO")
                Else
                    Riesgo = 0
                End If


                ' The fixed quota is charged on the reference wage, not the worker's wage, over
                ' nominal days minus incapacity days. Example: SalMin 100, 15 nominal days, 0
                ' incapacity days and cfp 20 give 100 × 15 × 0.20 = 300.
                Dim p_cfp As Double = SalMin * (Dias_Nominales - Dias_Incapacidad) * (cfp / 100)              'Cuota Fija

                Dim p_CPP As Double
                ' Only the part of SueldoIntegrado above three reference wages is charged. With
                ' SalMin 100 and SueldoIntegrado 500 it is (500 − 300) × 15 × cpp/100, e.g. cpp
                ' 1.1 gives 33; at or below 300 the term is 0.
                If mTRABAJADOR.SueldoIntegrado > SalMin3 Then
                    p_CPP = (mTRABAJADOR.SueldoIntegrado - SalMin3) * (Dias_Nominales - Dias_Incapacidad) * (cpp / 100)
                Else
                    p_CPP = 0
                End If

                Dim p_pdp As Double = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - Dias_Incapacidad) * (pdp / 100)
                Dim p_crpp As Double = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - Dias_Incapacidad) * (crpp / 100)
                ' From here the day base also removes absences: 15 nominal days, 1 absence and 0
                ' incapacity days give 14 days, so Riesgo 0.5 yields 500 × 14 × 0.005 = 35.
                Dim p_iv As Double = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (Riesgo / 100)

                Dim p_IVP As Double

                ' At or above 25 reference wages the base switches from SueldoIntegrado to SalMin
                ' × ivst, so the term stops growing with the worker's wage; below that the
                ' worker's own integrated wage is used.
                If mTRABAJADOR.SueldoIntegrado >= SalMin25 Then
                    p_IVP = SalMin * ivst * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (ivp / 100)
                Else
                    p_IVP = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (ivp / 100)
                End If


                Dim p_GUARD As Double = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (guard / 100)
                Dim p_CV As Double
                Dim p_INF As Double
                ' p_CV uses the same 25-wage switch, with cvp as its percentage.
                If mTRABAJADOR.SueldoIntegrado >= SalMin25 Then
                    p_CV = SalMin * ivst * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (cvp / 100)
                    p_INF = (APINF / 100)
                Else
                    p_CV = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - (Dias_Faltas + Dias_Incapacidad)) * (cvp / 100)
                    p_INF = mTRABAJADOR.SueldoIntegrado

                    p_INF = (APINF / 100)
                End If

                ' PIMSP adds all eight terms, while PROIV and PROCV hold two of those terms
                ' separately.
                .Item("PROIV").Total = p_IVP
                .Item("PROCV").Total = p_CV
                .Item("PIMSP").Total = p_cfp + p_CPP + p_pdp + p_crpp + p_iv + p_IVP + p_GUARD + p_CV

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' Celda 
    ''' Etiqueta : -
    ''' Formula : = ROUND(((G28-(G30+J33))*0.05),2)
    ''' Descripcion : Provision de Infonavit
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' The Infonavit provision is 5 % of SueldoIntegrado over nominal days minus
                    ' DAUS, with no incapacity deduction. Example: 500 × (15 − 1) × 0.05 = 350.
                    ' DAUS here is whatever c_SEPD_SeptimoDia left if it ran first.
                    Dim Faltas As Integer = .Item("DAUS").Total
                    Dim Dias_Nominales As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (Dias_Nominales - Faltas) * 0.05
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' For the aguinaldo provision, antiguedad is DateDiff in years plus 1. DateDiff counts
    ''' calendar-year boundaries crossed, so a hire in December and a period ending the next January
    ''' already count as year 2. That value selects the dbTIPOSINTEGRACION row for the worker's
    ''' TipoTrabajador. The row's dias_aguinaldo / 365 is then applied to DNOM + DPEND + SEPD days
    ''' at SueldoDiario.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasAguinaldo As Double
                Dim Filas_ As DataRow()

                ' antiguedad is compared as a quoted string, and quotes in the worker type key are
                ' doubled to keep the filter valid.
                Filas_ = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")

                ' Example: dias_aguinaldo 15, 15 paid days and SueldoDiario 365 give 15/365 × 15 ×
                ' 365 = 225. With no matching row mDiasAguinaldo stays 0, and PROAG is still
                ' overwritten with 0.
                If Filas_.Length > 0 Then
                    mDiasAguinaldo = (CInt(Filas_(0)("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = mDiasAguinaldo

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but antiguedad comes from
    ''' AniosCumplidos instead of DateDiff, and the result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasAguinaldo As Double
                Dim Filas_ As DataRow()

                Filas_ = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If Filas_.Length > 0 Then
                    mDiasAguinaldo = (CInt(Filas_(0)("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If

                ' AGUI is written even when no row matched, as 0.
                .Item("AGUI").Total = mDiasAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision on the same pattern, using the row's dias_vacaciones. Example: 12 days,
    ''' 15 paid days and SueldoDiario 365 give 12/365 × 15 × 365 = 180. A missing row writes 0 to
    ''' PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasVacaciones As Double
                Dim Filas_ As DataRow()

                Filas_ = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")


                If Filas_.Length > 0 Then

                    mDiasVacaciones = (CInt(Filas_(0)("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = mDiasVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function


End Class
