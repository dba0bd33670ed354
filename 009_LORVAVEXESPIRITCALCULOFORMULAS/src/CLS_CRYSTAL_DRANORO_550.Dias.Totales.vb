' Computes day counts for one worker in one payroll period, plus the payable days and the
' social-welfare total, and writes every result into the concept collection instead of returning
' it. Each counting method lets a manually captured value win. Otherwise it picks a date window,
' either the cutoff dates or the period dates, and moves the window start up to the worker's last
' movement date when that date falls inside. It then counts matching rows in a global DataTable.
' c_DAUS and c_DNOM read the Total and Cap1 values those counters leave, so the counters must run
' first; c_49 reads DNOM and DPEND. Errors are shown in a message box and swallowed, so a failed
' step leaves earlier values in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "Metodods para Conceptos"
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIAST"

            ' The nested With blocks supply no implicit target that the code uses, because every
            ' member is written fully qualified; removing or reordering them changes nothing.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' The count starts at 0 but is stored only in the computed branch, so it
                        ' never overwrites a captured value.
                        Dim DIAST As Integer = 0
                        ' A captured (manually entered) value takes precedence: Cap1 is copied to
                        ' Total and nothing is counted, so changes to the filter below have no
                        ' effect for captured workers.
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            ' TipoCorteIncapacidades "A" selects the period's cutoff dates; any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement date lies inside the window, counting
                            ' starts on that date and earlier days are ignored. Both bounds are
                            ' inclusive. Example: a window of 01/03 to 15/03 with a last movement
                            ' on 10/03 becomes 10/03 to 15/03.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter is a DataTable.Select expression. Dates are written as
                            ' dd/MM/yyyy text, and the worker key is trimmed before it is quoted.
                            FILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='I') and " & _
                                     "(clasificacion = 'T')"

                            ' Each matching row counts as one day, so the result is a row count
                            ' and not a sum of any day column; two rows on the same date count
                            ' twice.
                            DIAST = gdtINCAPACIDADES.Select(FILTRO).Length


                            ' For periods whose category starts with "S", the count is capped at
                            ' 6; for example, 8 matching rows become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And DIAST > 6 Then
                                DIAST = 6
                            End If
                            ' For categories starting with "Q", the cap of 15 applies only when
                            ' CategoriaFactor is "C" and PagoConfianza is on; other Q workers keep
                            ' the raw count. VB's And evaluates every operand here, without
                            ' short-circuiting.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And _
                                gPARAMS02.PagoConfianza = True Then
                                If DIAST > 15 Then DIAST = 15
                            End If
                            ' Both Cap1 and Total receive the count, so sums over Cap1 in c_DAUS
                            ' and c_DNOM also see computed days.
                            mCONCEPTOS.Item(CONCEPTO).Cap1 = DIAST
                            mCONCEPTOS.Item(CONCEPTO).Total = DIAST
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception, such as a missing concept key or a filter that Select rejects, is
            ' reported and swallowed, and the concept keeps whatever values it had before the
            ' failure.
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as c_DIAST_DiasIncapacidadRT but counts type O rows of gdtFALTAS,
    ''' whose worker key and date columns are cve146 and fha194. The window comes from
    ''' TipoCorteAusentismo rather than the incapacity setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASO"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASO As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The gdtFALTAS rows are selected by the tipo letter alone, with no
                            ' classification condition as in the incapacity filter.
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='O')"
                            DIASO = gdtFALTAS.Select(FILTRO).Length
                            ' Here the cap depends on the worker's ClaveTipoNomina, not on the
                            ' period category: payroll type "1" caps the count at 6, and other
                            ' types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASO > 6 Then
                                DIASO = 6
                            End If
                            mCONCEPTOS.Item(CONCEPTO).Cap1 = DIASO
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type P rows of gdtFALTAS with the same window, cap and storage as
    ''' c_DIASO_DiasPermisoSolidario; only the tipo letter differs.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASP"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASP As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='P')"
                            DIASP = gdtFALTAS.Select(FILTRO).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASP > 6 Then
                                DIASP = 6
                            End If
                            mCONCEPTOS.Item(CONCEPTO).Cap1 = DIASP
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type R rows of gdtFALTAS with the same window, payroll-type cap of 6 and Cap1/Total
    ''' storage as the other faltas counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASR"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASR As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='R')"
                            DIASR = gdtFALTAS.Select(FILTRO).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASR > 6 Then
                                DIASR = 6
                            End If
                            mCONCEPTOS.Item(CONCEPTO).Cap1 = DIASR
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASR
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type S rows of gdtFALTAS with the same window, payroll-type cap of 6 and Cap1/Total
    ''' storage as the other faltas counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASS"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASS As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='S')"
                            DIASS = gdtFALTAS.Select(FILTRO).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASS > 6 Then
                                DIASS = 6
                            End If
                            mCONCEPTOS.Item(CONCEPTO).Cap1 = DIASS
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, computing Cap1 and Total separately,
    ''' and does so only when PagoVigencia is "NO". It reads whatever those concepts hold, so their
    ''' calculations must run first. DIAST, DINCAP and DIASM are not part of this sum, and c_DNOM
    ''' later overwrites DAUS with a wider one.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 and Total are summed independently, so any concept whose two
                            ' fields differ makes the two DAUS values differ.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type C rows of gdtAUSENTISMOSc in the absence window. Unlike the faltas counters, it
    ''' applies no cap and writes only Total. c_DNOM deducts this Total from the worked days before
    ''' the absence concepts.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASC"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASC As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='C')"

                            ' gdtAUSENTISMOSc uses the same cve146/fha194 column names as
                            ' gdtFALTAS, so the filter shape is shared.
                            DIASC = gdtAUSENTISMOSc.Select(FILTRO).Length
                            ' Only Total is written; Cap1 keeps whatever it held before.
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASC
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type D rows of gdtAUSENTISMOSc in the absence window and writes the count to DDESC
    ''' Total only, with no cap. c_DNOM does not read DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DDESC"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DDESC As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='D')"
                            ' The row count is stored without a cap, regardless of payroll type or
                            ' category.
                            DDESC = gdtAUSENTISMOSc.Select(FILTRO).Length
                            mCONCEPTOS.Item(CONCEPTO).Total = DDESC
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type X rows of gdtAUSENTISMOSc in the absence window and writes the count to DIASX
    ''' Total only, with no cap. c_DNOM does not read DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DIASX"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASX As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo ='X')"
                            DIASX = gdtAUSENTISMOSc.Select(FILTRO).Length
                            mCONCEPTOS.Item(CONCEPTO).Total = DIASX
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows (CLAVE_AUSENTISMO "V") in gdtVACACIONES for the worker and writes the
    ''' count to DVAC Total. Unlike the other counters, it runs regardless of PagoVigencia, and its
    ''' window comes from TipoCorteVacaciones. c_DIAS_DiasVacaciones also writes DVAC Total, so
    ''' whichever of the two is called later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Const CONCEPTO As String = "DVAC"

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DVAC As Integer = 0
                        If mCONCEPTOS.Item(CONCEPTO).Capturado Then
                            mCONCEPTOS.Item(CONCEPTO).Total = mCONCEPTOS.Item(CONCEPTO).Cap1
                        Else
                            Dim FILTRO As String
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            FILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                     "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(CLAVE_AUSENTISMO ='V')"
                            ' This table's columns are CLAVE_TRABAJADOR and FECHA, not the
                            ' cve146/fha194 pair used by gdtFALTAS.
                            DVAC = gdtVACACIONES.Select(FILTRO).Length
                            mCONCEPTOS.Item(CONCEPTO).Total = DVAC
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM. Four cases are checked in priority order: captured DNOM,
    ''' captured DVIG, PagoVigencia "SI", and otherwise the full deduction of vacation, paid leave
    ''' and absences. It must run after DVAC, DIASC, SEPD and the eight absence concepts have their
    ''' Totals. In the last case it also rewrites Cap1 of those absence concepts and both fields of
    ''' DAUS.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim t As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DIAS_LABORADOS As Double = 0
        Dim TOTAL_DIAS_AUSENTISMOS As Double = 0
        Dim TOTAL_DIAS_TABLA_FALTAS As Double = 0
        Try
            t = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM also sets DVIG Total to the same Cap1, which keeps the two concepts
            ' in step.
            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
            ElseIf CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                CONCEPTOS.Item("DNOM").Total = t.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                DIAS_LABORADOS = CONCEPTOS.Item("DNOM").Total
                CONCEPTOS.Item("DNOM").Total = DIAS_LABORADOS - (TOTAL_DIAS_AUSENTISMOS + TOTAL_DIAS_TABLA_FALTAS) + CONCEPTOS.Item("SEPD").Total
            Else
                ' SEPD is added to the worked days before any deduction, and the first subtraction
                ' takes only DVAC and DIASC.
                DIAS_LABORADOS = t.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                TOTAL_DIAS_AUSENTISMOS = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                TOTAL_DIAS_TABLA_FALTAS = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total +
                                          CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                ' Example: 15 worked, SEPD 0, DVAC 2 and DIASC 1 give 12. A negative result is
                ' raised to 0 before the absences are deducted.
                CONCEPTOS.Item("DNOM").Total = DIAS_LABORADOS - TOTAL_DIAS_AUSENTISMOS
                If CONCEPTOS.Item("DNOM").Total < 0 Then
                    CONCEPTOS.Item("DNOM").Total = 0
                End If
                ' Each absence Total is copied into its Cap1, so Cap1 matches the value actually
                ' deducted even where a counter left Cap1 stale.
                CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total

                ' DAUS now covers eight concepts, including DINCAP, DIASM and DIAST, and replaces
                ' the narrower sum c_DAUS may have stored.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 +
                                            CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total +
                                             CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total +
                                                CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total +
                                                CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                ' Continuing the example, DIASF 1 and DIAST 2 make DAUS 3, so DNOM becomes 12 - 3
                ' = 9.
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total

            End If

            ' This final clamp covers every branch, for example a negative captured Cap1 or a DAUS
            ' larger than the remaining days, so DNOM is never below 0 on exit.
            If CONCEPTOS.Item("DNOM").Total < 0 Then
                CONCEPTOS.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker's key is added to the message so the failing worker can be identified.
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & t.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds to concept 49 the Total of every perception (TipoConcepto "P") whose key appears in the
    ''' comma-separated ConceptosPrevisionSocial list, then copies the result to EX49. The amounts
    ''' are added to whatever Total 49 already holds, so running this twice without resetting 49
    ''' doubles the sum.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' CInt rounds to the nearest whole number and sends halves to the even neighbour, so
            ' 12.5 days becomes 12 and 13.5 becomes 14.
            Dim DNOM_DPEnd As Integer = CInt(CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total)
            ' AplicaUma "SI" on concept 49 selects UMA_Diario; any other value selects
            ' SalarioMinimoDf.
            Dim UMA_Diario As Double = IIf(CONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Decimal.Truncate drops the fraction toward zero; for example, a daily amount of
            ' 100.5 times 9 days gives 904.5, which becomes 904.
            Dim PrevisionSocial As Double = Decimal.Truncate(UMA_Diario * DNOM_DPEnd)

            Dim _CONCEPTO As CLS_CONCEPTO
            Dim _codigo_concepto As String

            For Each _CONCEPTO In mCONCEPTOS
                ' The search text is the key between commas, matched against the list with a
                ' leading comma added and spaces removed, so every key in
                ' ConceptosPrevisionSocial, including the last, needs a trailing comma to be
                ' found.
                _codigo_concepto = "," + _CONCEPTO.Clave.Trim + ","
                ' InStr returns the match position, or 0 when the key is absent, and And combines
                ' it with the type test, so a concept qualifies only when its key is found and its
                ' type is "P". Example: the list "A1, B2," becomes ",A1,B2,", which contains
                ' ",B2,".
                If InStr("," + Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), _codigo_concepto) And _CONCEPTO.TipoConcepto.Trim = "P" Then
                    CONCEPTOS.Item("49").Total += _CONCEPTO.Total
                End If
            Next
            ' EX49 receives the full accumulated Total of 49 on every run.
            CONCEPTOS.Item("EX49").Total = CONCEPTOS.Item("49").Total
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC Total either from the captured Cap1 or from the worker's DiasVacaciones. A zero
    ''' value never overwrites Total, so a captured 0, or a worker with no vacation days, keeps
    ''' whatever Total is already there, such as one counted by c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim t = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVAC").Capturado Then
                ' A captured value of 0 is skipped rather than applied, so Total is not forced to
                ' 0.
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                Dim I_DiasVacaciones As Integer
                ' If DiasVacaciones is not already an Integer, this assignment converts it,
                ' rounding any fraction. A zero or negative result leaves Total unchanged.
                I_DiasVacaciones = t.DiasVacaciones
                If I_DiasVacaciones > 0 Then
                    CONCEPTOS.Item("DVAC").Total = I_DiasVacaciones
                End If
            End If

        Catch ex As Exception
            ' The message label differs from the method's name, so search for this exact text when
            ' tracing errors.
            System.Windows.Forms.MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function


#End Region


End Class
