' Day-count formulas for the payroll calculation. Each method takes a worker, a period and the
' worker's concept collection, and writes day totals into concepts keyed by short codes such as
' DIAST, DIASO or DNOM. The absence methods count the worker's rows in shared global DataTables
' over a date window that gPARAMS02 selects. If a concept was captured by hand, its Cap1 is copied
' to Total and no rows are counted. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina read totals
' that the counting methods wrote, so they must run after them, and c_49_PREVISION_SOCIAL_ reads
' DNOM in turn. No method returns a value: results live only in the concept collection, and an
' exception is only shown in a message box, which leaves whatever was already written.
Imports LORVAVEX.ESPIRIT.ENTIDAD
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.UTILERIAS
Imports LORVAVEX.ESPIRIT.CALCULO.UTILERIAS
Imports LORVAVEX.ESPIRIT.LOGIC.DBESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.ENUM
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        ' A captured value always wins over the table count, so a manual
                        ' correction is never overwritten by recalculation.
                        If mCONCEPTOS("DIAST").Capturado Then
                            mCONCEPTOS("DIAST").Total = mCONCEPTOS("DIAST").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            ' With TipoCorteIncapacidades "A" the window is the period's cut
                            ' dates, otherwise its own start and end dates. Members written with a
                            ' leading dot resolve to mPERIODO, because that is the innermost With
                            ' block.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            ' The window start moves up to the worker's last movement date when
                            ' that date falls inside the window. For example, with a window of
                            ' 01/03 to 15/03 and a last movement on 10/03, only rows from 10/03 to
                            ' 15/03 are counted. A movement date outside the window leaves the
                            ' start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Both date bounds are inclusive and are written into the filter as
                            ' dd/MM/yyyy text. The worker key is trimmed before it is compared.
                            ffuerzas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(gfechaa, "dd/MM/yyyy") & "' and FECHA<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            ' Each matching row adds one day, so two rows on the same date add
                            ' two.
                            mDia = gdtINCAPACIDADES.Select(ffuerzas).Length
                            ' Categoria here is the period's member, because of the innermost
                            ' With. When its first character is "S", more than 6 days are cut to
                            ' 6, so a count of 8 becomes 6.
                            If Mid(.Categoria, 1, 1) = "S" And mDia > 6 Then mDia = 6
                            ' A second cap of 15 applies only when the category starts with "Q",
                            ' the worker's CategoriaFactor is "C" and PagoConfianza is set. All
                            ' conditions use non-short-circuit And, so every one of them is
                            ' evaluated.
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDia > 15 Then mDia = 15
                            ' The count is written to Cap1 as well as Total so that later sums
                            ' over Cap1, such as DAUS, see the computed days.
                            mCONCEPTOS("DIAST").Cap1 = mDia
                            mCONCEPTOS("DIAST").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same captured-or-count scheme as DIAST, but counts gdtFALTAS rows with tipo O,
    ''' using the columns cve146 and fha194 and the window rule from TipoCorteAusentismo. The result
    ''' goes into DIASO Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASO").Capturado Then
                            mCONCEPTOS("DIASO").Total = mCONCEPTOS("DIASO").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Dates are inclusive dd/MM/yyyy bounds, and each matching row counts
                            ' as one day.
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='O')"
                            mDia = gdtFALTAS.Select(ffuerzas).Length
                            ' The cap depends on the worker's payroll type, not on the category.
                            ' Only when ClaveTipoNomina trims to "1" are counts above 6 cut to 6,
                            ' so 9 becomes 6 and 4 stays 4.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDia > 6 Then mDia = 6
                            mCONCEPTOS("DIASO").Cap1 = mDia
                            mCONCEPTOS("DIASO").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same scheme as DIASO, counting gdtFALTAS rows with tipo P into DIASP Cap1 and Total, with
    ''' the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASP").Capturado Then
                            mCONCEPTOS("DIASP").Total = mCONCEPTOS("DIASP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only the tipo letter differs from the other gdtFALTAS filters in
                            ' this file.
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='P')"
                            mDia = gdtFALTAS.Select(ffuerzas).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDia > 6 Then mDia = 6
                            mCONCEPTOS("DIASP").Cap1 = mDia
                            mCONCEPTOS("DIASP").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as DIASO, counting gdtFALTAS rows with tipo R into DIASR Cap1 and Total, with
    ''' the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASR").Capturado Then
                            mCONCEPTOS("DIASR").Total = mCONCEPTOS("DIASR").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='R')"
                            mDia = gdtFALTAS.Select(ffuerzas).Length
                            ' Counts above 6 are cut to 6 only for payroll type "1"; other payroll
                            ' types keep the raw row count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDia > 6 Then mDia = 6
                            mCONCEPTOS("DIASR").Cap1 = mDia
                            mCONCEPTOS("DIASR").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as DIASO, counting gdtFALTAS rows with tipo S into DIASS Cap1 and Total, with
    ''' the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASS").Capturado Then
                            mCONCEPTOS("DIASS").Total = mCONCEPTOS("DIASS").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='S')"
                            mDia = gdtFALTAS.Select(ffuerzas).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDia > 6 Then mDia = 6
                            mCONCEPTOS("DIASS").Cap1 = mDia
                            mCONCEPTOS("DIASS").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately
    ''' for Cap1 and for Total. It only runs when PagoVigencia is "NO", and those concepts must
    ''' already hold their values. c_DNOM_DiasDeNomina later rewrites DAUS with a wider sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The counting methods store their count in Cap1 too, so this sum
                            ' reflects computed days as well as captured ones. For example, DIASF
                            ' 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give 4.
                            mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 +
                                                      mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1
                            ' Total is summed separately from Cap1, because a captured concept may
                            ' have a Total that differs from a stale Cap1.
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total +
                                                       mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo C over the TipoCorteAusentismo window into DIASC
    ''' Total. Unlike the gdtFALTAS counters, it writes only Total, so Cap1 keeps its prior value,
    ''' and no day cap applies. DNOM subtracts this Total in its default branch.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASC").Capturado Then
                            mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The column names match the gdtFALTAS filters, but the rows come from
                            ' gdtAUSENTISMOSc.
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='C')"
                            mDia = gdtAUSENTISMOSc.Select(ffuerzas).Length
                            mCONCEPTOS("DIASC").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo D over the TipoCorteAusentismo window into DDESC
    ''' Total, with no cap and no Cap1 update. A captured DDESC copies its Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DDESC").Capturado Then
                            mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='D')"
                            mDia = gdtAUSENTISMOSc.Select(ffuerzas).Length
                            mCONCEPTOS("DDESC").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo X over the TipoCorteAusentismo window into DIASX
    ''' Total, with no cap and no Cap1 update. A captured DIASX copies its Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DIASX").Capturado Then
                            mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If

                            ffuerzas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gfechaa, "dd/MM/yyyy") & "' and fha194<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (tipo ='X')"
                            mDia = gdtAUSENTISMOSc.Select(ffuerzas).Length
                            mCONCEPTOS("DIASX").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's gdtVACACIONES rows with CLAVE_AUSENTISMO V into DVAC Total. Unlike the
    ''' other counters, it ignores PagoVigencia and runs whenever DVAC is not captured, and it takes
    ''' its window from TipoCorteVacaciones. c_DIAS_DiasVacaciones also writes DVAC Total, so the
    ''' method called last decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDia As Integer = 0
                        If mCONCEPTOS("DVAC").Capturado Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        Else
                            Dim ffuerzas As String
                            Dim gfechaa As Date, gfechaf As Date
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                gfechaa = .FechaCorteInicial
                                gfechaf = .FechaCorteFinal
                            Else
                                gfechaa = .FechaInicial
                                gfechaf = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= gfechaa And mTRABAJADOR.FechaUltimoMov <= gfechaf Then
                                gfechaa = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table uses its own column names, CLAVE_TRABAJADOR and FECHA,
                            ' with the same inclusive dd/MM/yyyy bounds as the other filters.
                            ffuerzas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(gfechaa, "dd/MM/yyyy") & "' and FECHA<='" & Format(gfechaf, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mDia = gdtVACACIONES.Select(ffuerzas).Length
                            mCONCEPTOS("DVAC").Total = mDia
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from days worked minus vacations, paid permissions and absences.
    ''' It reads totals that the counting methods wrote, so they must run first. Four paths are
    ''' tried in order: captured DNOM, captured DVIG, PagoVigencia "SI", and otherwise a full
    ''' deduction. Every path ends by clamping DNOM at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gconcepto As CLS_COLLECTION_CONCEPTOS
        Dim AusentismosFaltas As Double = 0
        Dim DiasN As Double = 0
        Dim DiasNT As Double = 0
        Try
            gTRABAJADOR = mTRABAJADOR
            gconcepto = mCONCEPTOS
            ' A captured DNOM drives both DNOM and DVIG, so the two stay equal.
            If gconcepto("DNOM").Capturado Then
                gconcepto("DNOM").Total = gconcepto("DNOM").Cap1
                gconcepto("DVIG").Total = gconcepto("DNOM").Cap1
            ElseIf gconcepto("DVIG").Capturado Then
                gconcepto("DNOM").Total = gconcepto("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                gconcepto("DNOM").Total = gTRABAJADOR.DiasTrabajados - gconcepto("DVAC").Total
                DiasNT = gconcepto("DNOM").Total
                gconcepto("DNOM").Total = DiasNT - (AusentismosFaltas + DiasN) + gconcepto("SEPD").Total
            Else
                ' Default branch: start from days worked plus the SEPD total.
                DiasNT = gTRABAJADOR.DiasTrabajados + gconcepto("SEPD").Total

                ' Vacations and paid permissions are subtracted first, and the result is clamped
                ' at zero before absences are taken off.
                AusentismosFaltas = gconcepto("DVAC").Total + gconcepto("DIASC").Total
                ' DiasN gathers the same eight absence totals that DAUS receives below.
                DiasN = gconcepto("DIASF").Total + gconcepto("DINCAP").Total + gconcepto("DIASM").Total + gconcepto("DIAST").Total + gconcepto("DIASO").Total + gconcepto("DIASP").Total + gconcepto("DIASR").Total + gconcepto("DIASS").Total

                ' For example, DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 12 at this
                ' point.
                gconcepto("DNOM").Total = DiasNT - AusentismosFaltas
                If gconcepto("DNOM").Total < 0 Then
                    gconcepto("DNOM").Total = 0
                End If
                ' Each absence Total is copied back into its Cap1, so captured and computed
                ' concepts agree before DAUS is summed.
                gconcepto("DIASF").Cap1 = gconcepto("DIASF").Total
                gconcepto("DINCAP").Cap1 = gconcepto("DINCAP").Total
                gconcepto("DIASM").Cap1 = gconcepto("DIASM").Total
                gconcepto("DIAST").Cap1 = gconcepto("DIAST").Total
                gconcepto("DIASO").Cap1 = gconcepto("DIASO").Total
                gconcepto("DIASP").Cap1 = gconcepto("DIASP").Total
                gconcepto("DIASR").Cap1 = gconcepto("DIASR").Total
                gconcepto("DIASS").Cap1 = gconcepto("DIASS").Total

                ' Unlike c_DAUS_DiasDeAusentismos, this DAUS also includes DINCAP and DIASM, and
                ' it replaces whatever that method stored.
                gconcepto("DAUS").Cap1 = gconcepto("DINCAP").Cap1 + gconcepto("DIASM").Cap1 + gconcepto("DIAST").Cap1 + gconcepto("DIASF").Cap1 _
                     + gconcepto("DIASO").Cap1 + gconcepto("DIASP").Cap1 + gconcepto("DIASR").Cap1 + gconcepto("DIASS").Cap1

                gconcepto("DAUS").Total = gconcepto("DINCAP").Total + gconcepto("DIASM").Total + gconcepto("DIAST").Total + gconcepto("DIASF").Total _
                     + gconcepto("DIASO").Total + gconcepto("DIASP").Total + gconcepto("DIASR").Total + gconcepto("DIASS").Total

                gconcepto("DAUS").Total = gconcepto("DIASF").Total + gconcepto("DINCAP").Total + gconcepto("DIASM").Total + gconcepto("DIAST").Total + gconcepto("DIASO").Total + gconcepto("DIASP").Total + gconcepto("DIASR").Total + gconcepto("DIASS").Total

                ' Continuing the example, absences DIASF 1 and DIAST 2 make DAUS 3, so DNOM
                ' becomes 12 minus 3, which is 9.
                gconcepto("DNOM").Total = gconcepto("DNOM").Total - gconcepto("DAUS").Total

            End If
            ' The final clamp covers every branch. For example, 12 payroll days with 14 absence
            ' days would give -2, which becomes 0.
            If gconcepto("DNOM").Total < 0 Then
                gconcepto("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the Total of every concept of type "P" listed in ConceptosPrevisionSocial into concept
    ''' 49. It then writes to EX49 the smaller of that sum and a limit equal to the daily UMA or
    ''' minimum wage times payroll days. It relies on DNOM already having been computed.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim gconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Payroll days here include the DPEND total as well as DNOM.
            Dim dnom As Integer = gconcepto("DNOM").Total + gconcepto("DPEND").Total

            ' Which daily base is used follows concept 49's AplicaUma flag: "SI" selects
            ' UMA_Diario, anything else selects SalarioMinimoDf. The product is truncated, not
            ' rounded, so a daily base of 100.81 over 15 days gives 1512.15, which becomes 1512.
            Dim limite As Double = Convert.ToDouble(Decimal.Truncate(CDec(CDbl(IIf(gconcepto("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * dnom)))
            ' Every concept in the collection is checked, including 49 itself.
            For Each gconceptoi As CLS_CONCEPTO In mCONCEPTOS
                Dim gconcepto_b As String = "," & gconceptoi.Clave.Trim & ","
                ' Keys are matched whole: the key, enclosed in commas, is searched for in
                ' ConceptosPrevisionSocial with a comma put in front. Every key in the list therefore
                ' needs a trailing comma, the last one included. Only concepts of type "P" are summed.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), gconcepto_b) And gconceptoi.TipoConcepto.Trim = "P" Then
                    ' The amounts are added onto 49's existing Total rather than into a fresh sum.
                    gconcepto("49").Total += gconceptoi.Total
                End If
            Next
            ' The accumulated amount is copied as exempt, capped at the daily limit times
            ' payroll days.
            gconcepto("EX49").Total = Math.Min(CDbl(gconcepto("49").Total), limite)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC Total from a nonzero captured Cap1, or else from the worker's DiasVacaciones when
    ''' that is positive. In every other case DVAC Total is left as it was. It competes with
    ''' c_DVAC_DiasDeVacaciones for DVAC, so call order decides the final value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim miLimite As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("DVAC").Capturado Then
                        ' A captured DVAC whose Cap1 is zero does not clear the Total, so a value
                        ' already written, for instance by c_DVAC_DiasDeVacaciones, survives.
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        miLimite = mTRABAJADOR.DiasVacaciones
                        ' A zero or negative vacation balance leaves DVAC Total unchanged, so a
                        ' worker with 0 days keeps whatever count was already there.
                        If miLimite > 0 Then
                            .Item("DVAC").Total = miLimite
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
