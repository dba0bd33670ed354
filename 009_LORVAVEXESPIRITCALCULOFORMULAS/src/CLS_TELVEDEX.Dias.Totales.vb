' Works out day counts and a related amount for one worker in one pay period, and writes them into
' the Total, Cap1 and Cap2 fields of a keyed concept collection. Most methods count matching rows
' in global DataTables through DataTable.Select over a date window built from the period, global
' parameters in gPARAMS02 and the worker's last movement date. The remaining methods combine
' totals that other methods have already written. Call order therefore matters: DAUS, DNOM, DVIG
' and 49 read concepts such as DIASF, DIASR, DVAC, DVIG, SEPD and DPEND, so those must be filled
' first. A concept flagged Capturado normally keeps its Cap1 value as Total instead of being
' recomputed.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.datos
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts one day for each gdtFALTAS row of type 'R' that belongs to the worker and falls
    ''' inside the period window. For a period category starting with "S" the count is capped at 6.
    ''' The result goes to both Cap1 and Total of DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' RESULT_ is never assigned, so the function returns Nothing; callers get their results
        ' only through the concept fields it writes.
        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0

                        ' A captured concept keeps its Cap1 value as Total.
                        If .Item("DIASR").Capturado Then
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                        Else
                            ' When PagoVigencia is anything other than exactly "NO", neither Cap1
                            ' nor Total is written, so DIASR keeps whatever value it already held.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                ' With TipoCorteAusentismo "A" the window runs over the period's
                                ' cut-off dates; any other value uses the period's start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = mPERIODO.FechaCorteInicial
                                    dFF = mPERIODO.FechaCorteFinal
                                Else
                                    dFI = mPERIODO.FechaInicial
                                    dFF = mPERIODO.FechaFinal
                                End If
                                ' If the last movement date lies inside the window, the window
                                ' starts there instead. For example, with a window of 01/03 to
                                ' 07/03 and a movement on 04/03, only rows from 04/03 to 07/03 are
                                ' counted.
                                If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Each matching row counts as one day, so the result is a number
                                ' of rows, not the sum of a column. The worker key is trimmed and
                                ' wrapped in single quotes inside the filter expression.
                                mQUERY = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='R')"
                                mCUANTOS = gdtFALTAS.Select(mQUERY).Length
                                ' Example: a category of "SEM" with 8 matching rows gives 6; a
                                ' category of "Q" with 8 matching rows keeps 8.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mCUANTOS > 6 Then
                                    mCUANTOS = 6
                                End If
                                ' Cap1 is also set so that c_DAUS_DiasDeAusentismos, which sums
                                ' the Cap1 values, sees the count from this run.
                                .Item("DIASR").Cap1 = mCUANTOS 'Paso a c1 el valor real obtenido de la tabla de faltas
                                .Item("DIASR").Total = mCUANTOS
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is shown and swallowed. Fields written before the failure stay as they
            ' are, so a concept can be left half-updated, for example with Cap1 set but Total not.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

        Return RESULT_
    End Function
    ''' <summary>
    ''' Works the same way as the DIASR calculation, but counts gdtFALTAS rows of type 'S' and
    ''' writes them to DIASS, with the same cap of 6 for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0

                        If .Item("DIASS").Capturado Then
                            .Item("DIASS").Total = .Item("DIASS").Cap1

                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = mPERIODO.FechaCorteInicial
                                    dFF = mPERIODO.FechaCorteFinal
                                Else
                                    dFI = mPERIODO.FechaInicial
                                    dFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mQUERY = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='S')"
                                mCUANTOS = gdtFALTAS.Select(mQUERY).Length
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mCUANTOS > 6 Then
                                    mCUANTOS = 6
                                End If
                                .Item("DIASS").Cap1 = mCUANTOS 'Paso a c1 el valor real obtenido de la tabla de faltas
                                .Item("DIASS").Total = mCUANTOS
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Only when PagoVigencia is "NO", sets DAUS to the sum of six concepts: DIASF, DIASO, DIASP,
    ''' DIASR, DIASS and DIASJ. Cap1 values are summed into DAUS.Cap1 and Total values into
    ''' DAUS.Total. There is no Capturado check, so DAUS is overwritten every time this branch runs.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim dFI As Date
                            Dim dFF As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFI = mPERIODO.FechaCorteInicial
                                dFF = mPERIODO.FechaCorteFinal
                            Else
                                dFI = mPERIODO.FechaInicial
                                dFF = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                dFI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This sum reads whatever the six concepts hold at this moment, so
                            ' their own calculations must run first. Example: DIASF 2, DIASR 1 and
                            ' the rest 0 give 3.
                            .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 + .Item("DIASJ").Cap1
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'C' for the worker inside the window and writes the
    ''' count to DIASC.Total only. Cap1 is left unchanged and no cap of 6 is applied.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0

                        If .Item("DIASC").Capturado Then
                            .Item("DIASC").Total = .Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = mPERIODO.FechaCorteInicial
                                    dFF = mPERIODO.FechaCorteFinal
                                Else
                                    dFI = mPERIODO.FechaInicial
                                    dFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mQUERY = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='C')"
                                mCUANTOS = gdtAUSENTISMOSc.Select(mQUERY).Length
                                .Item("DIASC").Total = mCUANTOS
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'D' for the worker inside the window and writes the
    ''' count to DDESC.Total only, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0

                        If .Item("DDESC").Capturado Then
                            .Item("DDESC").Total = .Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = mPERIODO.FechaCorteInicial
                                    dFF = mPERIODO.FechaCorteFinal
                                Else
                                    dFI = mPERIODO.FechaInicial
                                    dFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mQUERY = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFF, "dd/MM/yyyy") & "') and (tipo ='D')"
                                mCUANTOS = gdtAUSENTISMOSc.Select(mQUERY).Length
                                .Item("DDESC").Total = mCUANTOS
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Writes to DIASX.Total the number of gdtDESCANSOSANTI rows with this worker's key and
    ''' CLAVE_AUSENTISMO 'X'.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0

                        If .Item("DIASX").Capturado Then
                            .Item("DIASX").Total = .Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dFI As Date
                                Dim dFF As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFI = mPERIODO.FechaCorteInicial
                                    dFF = mPERIODO.FechaCorteFinal
                                Else
                                    dFI = mPERIODO.FechaInicial
                                    dFF = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                    dFI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter has no date condition, so every matching row in the
                                ' table is counted, whatever the period.
                                mQUERY = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                                mCUANTOS = gdtDESCANSOSANTI.Select(mQUERY).Length
                                .Item("DIASX").Total = mCUANTOS
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Not gated by PagoVigencia. Cap1 counts vacation rows ('V') from gdtVACACIONES inside the
    ''' window. Cap2 counts every 'V' row for the worker in gdtVACACIONESANTI. Total is their sum.
    ''' Example: 3 rows in the window and 2 in the second table give Cap1 3, Cap2 2 and Total 5.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mQUERY As String
                        Dim mCUANTOS As Integer = 0
                        Dim mCUANTOSa As Integer = 0

                        If .Item("DVAC").Capturado Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        Else
                            'Este concepto solo captura las vacaciones que se ganaron en el trabajo actual
                            'Cap1 Se utiliza para mostrar (DVAC)
                            'Cap2 Se utiliza para mostrar (DVACA)
                            Dim dFI As Date
                            Dim dFF As Date
                            ' The window here follows TipoCorteVacaciones, not
                            ' TipoCorteAusentismo, so the two settings can give different windows
                            ' for the same period.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                dFI = mPERIODO.FechaCorteInicial
                                dFF = mPERIODO.FechaCorteFinal
                            Else
                                dFI = mPERIODO.FechaInicial
                                dFF = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dFI And mTRABAJADOR.FechaUltimoMov <= dFF Then
                                dFI = mTRABAJADOR.FechaUltimoMov
                            End If
                            mQUERY = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(dFI, "dd/MM/yyyy") & "' and fecha <='" & Format(dFF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mCUANTOS = gdtVACACIONES.Select(mQUERY).Length
                            ' This second count has no date bounds.
                            mQUERY = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                            mCUANTOSa = gdtVACACIONESANTI.Select(mQUERY).Length
                            .Item("DVAC").Cap1 = mCUANTOS
                            .Item("DVAC").Cap2 = mCUANTOSa

                            .Item("DVAC").Total = mCUANTOS + mCUANTOSa
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Computes DNOM. A captured DNOM copies Cap1 into both DNOM and DVIG. Otherwise the method
    ''' starts from the worked days plus SEPD and subtracts vacation-type days, with the "S"
    ''' category cap and a floor of 0. In every non-captured case it finally subtracts the count of
    ''' 'V' rows for the worker within the window in gdtVACACIONESPERANT. Not Overridable, unlike
    ''' the counting methods above.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing
        ' lTRABAJADOR is read in the Catch message so the error names the worker's key.
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTotalC, mTotalNC, mTotalNETO As Double
        mTotalC = 0
        mTotalNC = 0
        mTotalNETO = 0


        Try 'Vuelve a recalcular solo un concepto
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            With lTRABAJADOR
                With lPERIODO
                    With lCONCEPTOS
                        Dim dFI As Date
                        Dim dFF As Date
                        ' The window for the vacation count follows TipoCorteVacaciones.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            dFI = lPERIODO.FechaCorteInicial
                            dFF = lPERIODO.FechaCorteFinal
                        Else
                            dFI = lPERIODO.FechaInicial
                            dFF = lPERIODO.FechaFinal
                        End If
                        If lTRABAJADOR.FechaUltimoMov >= dFI And lTRABAJADOR.FechaUltimoMov <= dFF Then
                            dFI = lTRABAJADOR.FechaUltimoMov
                        End If
                        Dim mQUERY = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(dFI, "dd/MM/yyyy") & "' and fecha <='" & Format(dFF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        ' The count is taken before the Capturado check, but it is used only when
                        ' DNOM is not captured.
                        Dim mCUANTOS = gdtVACACIONESPERANT.Select(mQUERY).Length


                        If .Item("DNOM").Capturado Then
                            .Item("DNOM").Total = .Item("DNOM").Cap1
                            ' A captured DNOM also overwrites DVIG.Total, which
                            ' c_DVIG_DiasTrabajados may already have set.
                            .Item("DVIG").Total = .Item("DNOM").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "SI" Then
                                ' Example for "SI": DiasTrabajados 15, DVAC.Cap1 3, SEPD 1 and a
                                ' vacation count of 2 give 12, then 13, then 11.
                                .Item("DNOM").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS.Item("DVAC").Cap1
                                mTotalNETO = lCONCEPTOS.Item("DNOM").Total

                                ' mTotalC and mTotalNC are still 0 at this point, so this step
                                ' only adds SEPD.Total.
                                .Item("DNOM").Total = mTotalNETO - (mTotalC + mTotalNC) + lCONCEPTOS.Item("SEPD").Total

                                .Item("DNOM").Total -= mCUANTOS
                            Else

                                ' Reads DVIG.Total, so c_DVIG_DiasTrabajados must already have
                                ' run. Example: category "S", DVIG 7 and SEPD 0 give a base of 6;
                                ' any other case uses DiasTrabajados + SEPD.
                                If Mid(lPERIODO.Categoria, 1, 1) = "S" And lCONCEPTOS.Item("DVIG").Total > 6 Then
                                    mTotalNETO = 6 + lCONCEPTOS.Item("SEPD").Total
                                Else
                                    mTotalNETO = lTRABAJADOR.DiasTrabajados + lCONCEPTOS.Item("SEPD").Total
                                End If


                                ' DVAC.Cap1 is the windowed vacation count from
                                ' c_DVAC_DiasDeVacaciones; its Cap2 part does not enter here.
                                mTotalC = lCONCEPTOS.Item("DVAC").Cap1 + lCONCEPTOS.Item("DIASC").Total + lCONCEPTOS.Item("DIASZ").Total
                                mTotalNC = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total + lCONCEPTOS.Item("DIASU").Total
                                ' Example: base 7, DVAC.Cap1 2, DIASC 1 and DIASZ 0 give 4.
                                .Item("DNOM").Total = mTotalNETO - mTotalC
                                ' Caps DNOM at 6 for "S" categories and then floors it at 0,
                                ' before the absence fields are copied.
                                If Mid(lPERIODO.Categoria, 1, 1) = "S" And lCONCEPTOS.Item("DNOM").Total > 6 Then
                                    .Item("DNOM").Total = 6
                                End If
                                If .Item("DNOM").Total < 0 Then
                                    .Item("DNOM").Total = 0
                                End If
                                ' Copies each absence Total into Cap1 so that later reads of Cap1,
                                ' including the DAUS sum just below, match the values computed in
                                ' this run.
                                .Item("DIASF").Cap1 = .Item("DIASF").Total 'Paso a c1 el valor real obtenido de la tabla de faltas
                                .Item("DINCAP").Cap1 = .Item("DINCAP").Total 'Paso a c1 el valor real obtenido de la tabla de faltas
                                .Item("DIASM").Cap1 = .Item("DIASM").Total
                                .Item("DIAST").Cap1 = .Item("DIAST").Total
                                .Item("DIASO").Cap1 = .Item("DIASO").Total
                                .Item("DIASP").Cap1 = .Item("DIASP").Total
                                .Item("DIASR").Cap1 = .Item("DIASR").Total
                                .Item("DIASS").Cap1 = .Item("DIASS").Total
                                .Item("DIASU").Cap1 = .Item("DIASU").Total
                                .Item("DIASZ").Cap1 = .Item("DIASZ").Total
                                ' This DAUS sum has seven terms, including DIASU, unlike the
                                ' six-term sum in c_DAUS_DiasDeAusentismos. Whichever of the two
                                ' runs last decides DAUS.
                                .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 + .Item("DIASJ").Cap1 + .Item("DIASU").Cap1
                                .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total + .Item("DIASU").Total

                                ' Only an exact "NO" reaches this. With DVIG captured, DNOM takes
                                ' DVIG.Total and discards the result computed above, but the
                                ' vacation count is still subtracted below.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    'pONENR cuando es la vigencia vd. lavalor real de dnom
                                    If .Item("DVIG").Capturado Then
                                        .Item("DNOM").Total = .Item("DVIG").Total
                                    End If
                                End If
                                .Item("DNOM").Total -= mCUANTOS
                            End If
                            ' This floor also covers the "SI" branch, where subtracting the
                            ' vacation count can go below 0.
                            If .Item("DNOM").Total < 0 Then
                                .Item("DNOM").Total = 0
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

        Return RESULT_

    End Function

    ''' <summary>
    ''' Adds to concept 49 the Total of every concept whose key appears in the comma list
    ''' ConceptosPrevisionSocial and whose TipoConcepto is "P". It then sets EX49 to that sum plus
    ''' the Exento value of concept 45. 49.Total is added to, not reset, so its value before the
    ''' call carries into the result.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing
        Dim mCOL As CLS_COLLECTION_CONCEPTOS

        Try 'Vuelve a recalcular solo un concepto
            mCOL = mCONCEPTOS
            Dim mPREVISION As Double
            Dim mDiasPrevision As Integer
            ' With Option Strict Off, the Double sum is converted implicitly to Integer, which
            ' rounds to the nearest whole number and sends halves to the even one: 4.5 becomes 4
            ' and 5.5 becomes 6.
            mDiasPrevision = mCOL.Item("DNOM").Total + mCOL.Item("DPEND").Total

            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise; it is multiplied by the day count.
            mPREVISION = CDbl(IIf(mCOL.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDiasPrevision
            ' Decimal.Truncate drops the fraction, so 651.42 becomes 651.
            mPREVISION = Decimal.Truncate(CDec(mPREVISION))
            Dim mCONPRE As String

            For Each mCONC As CLS_CONCEPTO In mCONCEPTOS
                mCONPRE = mCONC.Clave.Trim & ","
                ' Spaces are removed and a comma is put in front, then ",KEY," is searched for so
                ' that one key cannot match inside a longer one. Example: the list "45, 49,10,"
                ' becomes ",45,49,10,"; key "49" matches as ",49," while key "4" does not match.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCONPRE) > 0 And mCONC.TipoConcepto.Trim = "P" Then
                    mCOL.Item("49").Total += mCONC.Total
                End If
            Next

            ' EX49 uses the 49 total accumulated in the loop above.
            mCOL.Item("EX49").Total = mCOL.Item("49").Total + mCOL.Item("45").Exento


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

        Return RESULT_
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 only when that Cap1 is non-zero, or from the worker's
    ''' DiasVacaciones only when it is positive. In every other case DVAC.Total is left unchanged.
    ''' DVAC.Cap1 is never written here, and the DNOM and DVIG calculations read Cap1.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim RESULT_ = Nothing

        Try 'Vuelve a recalcular solo un concepto
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDVAC As Integer
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mDVAC = mTRABAJADOR.DiasVacaciones
                        If mDVAC > 0 Then
                            .Item("DVAC").Total = mDVAC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

        Return RESULT_
    End Function

    ''' <summary>
    ''' Computes DVIG. A captured DVIG takes its Cap1. Otherwise DVIG starts from the worked days
    ''' minus the vacation and leave days in mTotalC, and is capped at 6 for "S" categories. When
    ''' PagoVigencia is "NO", the absence days in mTotalNC are either subtracted or replaced by a
    ''' fixed full value. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim RESULT_ = Nothing
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTotalC, mTotalNC As Double
        mTotalC = 0
        mTotalNC = 0

        Try 'Vuelve a recalcular solo un concepto
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            With lTRABAJADOR
                With lPERIODO
                    With lCONCEPTOS

                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                            'Si tiene vacaciones se deduce del total
                        Else
                            ' mTotalC also includes DIASX and DPXP, which the DNOM calculation
                            ' does not subtract.
                            mTotalC = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                            mTotalNC = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total + lCONCEPTOS.Item("DIASU").Total

                            ' Example: DiasTrabajados 15 with DVAC.Cap1 2, DIASC 1 and the others
                            ' 0 gives 12.
                            .Item("DVIG").Total = lTRABAJADOR.DiasTrabajados - mTotalC 'Se restan los dias de vacaciones
                            ' Here the category is trimmed before its first letter is tested,
                            ' unlike in the other methods.
                            If Mid(lPERIODO.Categoria.Trim, 1, 1) = "S" And .Item("DVIG").Total > 6 Then
                                .Item("DVIG").Total = 6
                            End If

                            If gPARAMS02.PagoVigencia = "NO" Then   'Checa la variable global en ABC para determinar el tipo de pago
                                ' An "S" category with 6 or more absence days is set to 6. A "Q"
                                ' category with 15 or more absence days is set to 15, but only if
                                ' PagoConfianza is true. Otherwise the absence days are
                                ' subtracted; for example, 12 minus 3 gives 9.
                                If Mid(lPERIODO.Categoria.Trim, 1, 1) = "S" And mTotalNC >= 6 Then
                                    .Item("DVIG").Total = 6
                                ElseIf Mid(lPERIODO.Categoria.Trim, 1, 1) = "Q" And mTotalNC >= 15 And gPARAMS02.PagoConfianza Then
                                    .Item("DVIG").Total = 15
                                Else
                                    .Item("DVIG").Total -= mTotalNC
                                End If
                            End If

                            Dim dFIt As Date
                            Dim dFFt As Date
                            Dim mQUERY As String
                            Dim mFALTAS As Integer

                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                dFIt = lPERIODO.FechaCorteInicial
                                dFFt = lPERIODO.FechaCorteFinal
                            Else
                                dFIt = lPERIODO.FechaInicial
                                dFFt = lPERIODO.FechaFinal
                            End If
                            If lTRABAJADOR.FechaUltimoMov >= dFIt And lTRABAJADOR.FechaUltimoMov <= dFFt Then
                                dFIt = lTRABAJADOR.FechaUltimoMov
                            End If
                            mQUERY = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(dFIt, "dd/MM/yyyy") & "' and fecha <='" & Format(dFFt, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mFALTAS = gdtVACACIONES.Select(mQUERY).Length

                            ' Keeps DVIG from going negative after the subtractions, for example 5
                            ' minus 7 becomes 0.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The message names the worker's key so the failing row can be found.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

        Return RESULT_
    End Function


End Class
