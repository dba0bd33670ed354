' Computes per-worker payroll concept values: several deduction amounts, a cash rounding
' adjustment and several counts of absence, leave and incapacity days. Each method receives the
' worker, the period and the concept collection and writes its results into that collection by
' concept key, such as "67B", "TOTA" or "DIASJ". Later concepts read values that earlier ones
' stored there. The rounding method reads TOTA and changes DEDU, so both must already hold their
' computed amounts when it runs. Each day-count method keeps a captured value when Capturado is
' set. Otherwise it counts matching rows in a global DataTable over a date window. Every method
' catches its own exceptions and shows them in a message box, so the remaining assignments of a
' failing method are skipped and the caller's calculation goes on.
Option Strict Off
Option Explicit On

Imports LORVAVEX.Data
Imports System.Math
Imports LORVAVEX.Negocios
Imports LORVAVEX.Data.Modelos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_EXTENDER_TABLAS

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept "67B" is a pass-through: the captured amount Cap1 becomes the Total. Unlike DAGU and
    ''' DPTU, it does not check Capturado first. With Option Strict Off and no declared type or
    ''' Return, the function returns Nothing as Object.
    ''' </summary>
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            ' The method name is put before the message so the user can tell which concept failed.
            ' Total keeps whatever value it had before the failure.
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through as 67B for concept "69": Total copies Cap1.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for concept "73": Total copies Cap1.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for concept "85": Total copies Cap1.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for concept "86": Total copies Cap1.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The overdraft amount is looked up rather than captured. Any captured Cap1 is replaced before
    ''' being copied to Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                ' The lookup is keyed by the trimmed worker key, the period's current sequence and
                ' the period key. These are the same three values that identify the payroll run
                ' elsewhere in this class.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash-paid workers, this moves the fractional part of the net total TOTA into REDO and
    ''' adds it to DEDU, so TOTA becomes a whole amount. It must run after TOTA and DEDU are final.
    ''' On a second call, TOTA is already whole: REDO is reset to 0 while DEDU keeps the earlier
    ''' adjustment.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                ' Trimming and upper-casing make "efectivo " and "Efectivo" match as well. For any
                ' other payment type, REDO, TOTA and DEDU are left as they were.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim tota As Double = 0
                    Dim redo As Double = 0
                    Dim difa As Double = 0
                    ' Math.Round without a mode uses banker's rounding: 1234.56 becomes 1235,
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    tota = Math.Round(Conceptos.Item("TOTA").Total, 0)
                    ' The difference is signed. For 1234.56 it is 1234.56 - 1235 = -0.44, and for
                    ' 1234.40 it is 1234.40 - 1234 = 0.40.
                    difa = (Conceptos.Item("TOTA").Total - tota)
                    ' Rounding to two decimals removes binary floating-point noise, such as
                    ' -0.43999999, before the value is stored.
                    redo = Math.Round(difa, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota
                    ' DEDU receives the same signed amount as REDO. In the 1234.56 example, DEDU
                    ' goes down by 0.44 while TOTA goes up to 1235.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aguinaldo days are taken only from a captured value. When DAGU was not captured, its Total
    ''' is left unchanged here.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PTU days follow the same rule: Total copies Cap1 only when DPTU was captured, and is
    ''' otherwise left unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            With Conceptos
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absence days. A captured DIASF value wins. Otherwise the count is made
    ''' only when gPARAMS02.PagoVigencia is "NO"; with any other value, neither Cap1 nor Total is
    ''' touched. Unlike the justified and solidarity counts, this count is not capped for "S"
    ''' categories.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            Dim previa As Boolean = False
            If Conceptos.Item("DIASF").Capturado Then
                Conceptos.Item("DIASF").Total = Conceptos.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    ' A TipoCorteAusentismo of "A" selects the period's cut dates. Any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    ' When the worker's last movement date falls inside the window, the window
                    ' starts there instead. Example: with a window of 01/03 to 15/03 and a
                    ' movement on 10/03, only 10/03 to 15/03 is counted. A movement on 20/02 lies
                    ' outside, so the window is unchanged.
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov

                    Dim strsql As String
                    ' This is a DataTable.Select filter expression. It matches the trimmed worker
                    ' key in cve146, dates in fha194 between both bounds inclusive, and tipo 'F'.
                    ' The bounds are written as dd/MM/yyyy strings.
                    strsql = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' Each matching row counts as one day, so two rows on the same date count as
                    ' two. When nothing matches, the count is zero.
                    Dias = gdtFALTAS.Select(strsql).Length
                    previa = (Mid(periodo.Categoria, 1, 1) = "S" And Dias > 6)
                    ' Both Cap1 and Total receive the computed count, so later readers of either
                    ' field see the same number.
                    Conceptos.Item("DIASF").Cap1 = Dias
                    Conceptos.Item("DIASF").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the unjustified-absence count, but it counts rows of tipo 'U' in gdtFALTAS into
    ''' DIASU, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIASU").Capturado Then
                Conceptos.Item("DIASU").Total = Conceptos.Item("DIASU").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov

                    Dim strsql As String
                    ' The filter is identical to the DIASF one apart from the tipo letter.
                    strsql = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='U')"
                    Dias = gdtFALTAS.Select(strsql).Length
                    Conceptos.Item("DIASU").Cap1 = Dias
                    Conceptos.Item("DIASU").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow for DIASZ, but rows come from gdtAUSENTISMOSc rather than gdtFALTAS, with tipo 'Z'
    ''' and no cap.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIASZ").Capturado Then
                Conceptos.Item("DIASZ").Total = Conceptos.Item("DIASZ").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov

                    Dim strsql As String
                    strsql = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='Z')"
                    ' gdtAUSENTISMOSc is queried with the same cve146 and fha194 column names used
                    ' for gdtFALTAS.
                    Dias = gdtAUSENTISMOSc.Select(strsql).Length
                    Conceptos.Item("DIASZ").Cap1 = Dias
                    Conceptos.Item("DIASZ").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave days differ from the other counts: there is no PagoVigencia check. When DPXP
    ''' is not captured, the count always runs over gdtAUSENTISMOSc rows of tipo 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DPXP").Capturado Then
                Conceptos.Item("DPXP").Total = Conceptos.Item("DPXP").Cap1
            Else
                Dim Fi As Date
                Dim Ff As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = periodo.FechaCorteInicial
                    Ff = periodo.FechaCorteFinal
                Else
                    Fi = periodo.FechaInicial
                    Ff = periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov

                Dim strsql As String
                ' The tipo value here is two letters, 'PP', while the other absence filters use
                ' one.
                strsql = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Dias = gdtAUSENTISMOSc.Select(strsql).Length
                Conceptos.Item("DPXP").Cap1 = Dias
                Conceptos.Item("DPXP").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts justified absence days from gdtFALTAS rows of tipo 'J', under the same captured-value
    ''' and PagoVigencia rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIASJ").Capturado Then
                Conceptos.Item("DIASJ").Total = Conceptos.Item("DIASJ").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov
                    Dim stringsObtenerdatos As String
                    stringsObtenerdatos = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='J')"
                    Dias = gdtFALTAS.Select(stringsObtenerdatos).Length
                    ' Only periods whose category starts with "S" are capped, at 6 days. Example:
                    ' 8 matching rows in an "S" category give 6, while the same 8 rows in another
                    ' category stay 8. An empty category never matches "S", so it is never capped.
                    If Mid(periodo.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    Conceptos.Item("DIASJ").Cap1 = Dias
                    Conceptos.Item("DIASJ").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES. The window choice uses
    ''' TipoCorteIncapacidades rather than the absence cut parameter.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DINCAP").Capturado Then
                Conceptos.Item("DINCAP").Total = Conceptos.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    ' A value of "A" again selects the cut dates; anything else uses the period's
                    ' start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov
                    Dim stringsObtenerdatos As String
                    ' This table uses other column names, CLAVE_TRABAJADOR and FECHA. Rows must
                    ' match both tipo 'I' and clasificacion 'E'.
                    stringsObtenerdatos = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    Dias = gdtINCAPACIDADES.Select(stringsObtenerdatos).Length
                    ' Here the cap is 7 days, not 6, and Categoria is trimmed before its first
                    ' letter is read. A category with leading spaces such as " S" is therefore
                    ' still capped here, while the other capped counts would not cap it.
                    If Mid(periodo.Categoria.Trim, 1, 1) = "S" And Dias > 7 Then Dias = 7
                    Conceptos.Item("DINCAP").Cap1 = Dias
                    Conceptos.Item("DINCAP").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity incapacity days: gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'M',
    ''' using the incapacity cut parameter.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIASM").Capturado Then
                Conceptos.Item("DIASM").Total = Conceptos.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov
                    Dim stringsObtenerdatos As String
                    stringsObtenerdatos = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    Dias = gdtINCAPACIDADES.Select(stringsObtenerdatos).Length
                    ' "S" categories are capped at 6 days, and the category is read without
                    ' trimming.
                    If Mid(periodo.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    Conceptos.Item("DIASM").Cap1 = Dias
                    Conceptos.Item("DIASM").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts work-risk incapacity days: rows with tipo 'I' and clasificacion 'T', under the same
    ''' rules as DIASM.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIAST").Capturado Then
                Conceptos.Item("DIAST").Total = Conceptos.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov
                    Dim stringsObtenerdatos As String
                    stringsObtenerdatos = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Dias = gdtINCAPACIDADES.Select(stringsObtenerdatos).Length
                    ' The cap of 6 applies only when the untrimmed category starts with "S".
                    ' Example: 9 rows in an "S" category give 6.
                    If Mid(periodo.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    Conceptos.Item("DIAST").Cap1 = Dias
                    Conceptos.Item("DIAST").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts solidarity permission days from gdtFALTAS rows of tipo 'O', using the absence cut
    ''' parameter and the same movement-date clipping as the other counts.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim periodo As CLS_PERIODO
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            periodo = mPERIODO
            Dim Dias As Integer = 0
            If Conceptos.Item("DIASO").Capturado Then
                Conceptos.Item("DIASO").Total = Conceptos.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fi As Date
                    Dim Ff As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fi = periodo.FechaCorteInicial
                        Ff = periodo.FechaCorteFinal
                    Else
                        Fi = periodo.FechaInicial
                        Ff = periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= Fi And Trabajador.FechaUltimoMov <= Ff Then Fi = Trabajador.FechaUltimoMov

                    Dim strsql As String
                    strsql = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dias = gdtFALTAS.Select(strsql).Length
                    ' This cap matches DIASJ: "S" categories are limited to 6 days, and other
                    ' categories keep the full row count.
                    If Mid(periodo.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    Conceptos.Item("DIASO").Cap1 = Dias
                    Conceptos.Item("DIASO").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
End Class
