' Captures the parameters for generating a payroll period calendar: payroll type, days per period,
' start and end dates and fiscal year. On load the form fills the year combo, loads the
' payroll-type catalog and attaches digit-only key filters to the text boxes. A payroll type can
' be typed or picked from an F4/double-click lookup. Leaving the box checks the key against the
' catalog and shows its description. The Generar button runs the field and date checks and then
' opens NC460011 modally with the collected values, including the company key taken from the
' matching catalog row.
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Namespace ESPIRIT.CAPTURAS
Public Class NC450010
    Dim mPERIODO As CLS_CALENDARIOS
    Private dsCATALOGOS As DataSet
    Private dtEXTRA As DataTable
    ''' <summary>
    ''' Payroll-type catalog read by the lookup, the LostFocus check and the company key in
    ''' btnGenerar_Click; the code reads columns CLAVE_NOMINA, descripcion and CLAVE_EMPRESA.
    ''' </summary>
    Private dtCATALOGO_TIPO_NOMINA As DataTable
    ''' <summary>
    ''' Cleared while the lookup dialog is open so that the focus loss it causes does not run the
    ''' catalog check in txtTipoNomina_LostFocus on a half-entered key.
    ''' </summary>
    Private lContinua As Boolean = True

    Private Sub NC450010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CargaEjercicios()
            dtpFechaInicial.Value = Date.Now
            dtpFechaFinal.Value = Date.Now
            ' The catalog must be loaded before any lookup or LostFocus check, since both read
            ' dtCATALOGO_TIPO_NOMINA directly.
            SetCatalogosGenerales()
            LimpiaCampos_()
            SetValidDataEntryEvents()
        Catch ex As Exception
            MessageBox.Show("NC450010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub NC450010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Enter acts like Tab and moves focus to the next control in tab order.
            ProcessTabKey(True)
            Exit Sub
        End If

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        dtCATALOGO_TIPO_NOMINA = GetCatalogoTiposNomina()
    End Sub

    Private Sub LimpiaCampos_()
        txtTipoNomina.Text = ""
        txtDiasPeriodo.Text = ""
    End Sub

    Private Function validaDatos() As Boolean

        Return True
    End Function

    Private Sub ayudaTiposNomina_()
        Dim renglon As DataRow
        Try
            ' Returns the chosen catalog row, or Nothing when the lookup is dismissed, in which
            ' case the box keeps its text.
            renglon = ayudaF4x_(dtCATALOGO_TIPO_NOMINA, "", "Catálogo de Nominas", "descripcion", "Descripcion", "CLAVE_NOMINA", "Clave", "", "", "", "")
            If Not renglon Is Nothing Then
                txtTipoNomina.Text = Trim(renglon("CLAVE_NOMINA"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTiposNomina_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtTipoNomina_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.DoubleClick
        lContinua = False
        ayudaTiposNomina_()
        lContinua = True
    End Sub

    Private Sub txtTipoNomina_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.GotFocus
        sbpMensaje.Text = "<F4>Ayuda Tipo De Nominas"
    End Sub

    Private Sub txtTipoNomina_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTipoNomina.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTiposNomina_()
            lContinua = True
            Exit Sub
        End If
    End Sub

    Private Sub SetValidDataEntryEvents()
        AddHandler txtTipoNomina.KeyPress, AddressOf ValidaNumerosEnteros
        AddHandler txtDiasPeriodo.KeyPress, AddressOf ValidaNumerosEnteros
    End Sub

    Private Sub ValidaNumerosEnteros(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim txtTMP As TextBox = sender
        Try
            ' Backspace and other control characters pass so the user can still edit; any other
            ' non-numeric key is swallowed.
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show("ValidaNumerosEnteros : " & ex.Message)
        End Try
    End Sub

    Private Sub txtTipoNomina_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipoNomina.LostFocus
        Dim rowSelected() As DataRow
        Try
            If lContinua Then
                If txtTipoNomina.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' Single quotes are doubled so the key cannot break the DataTable.Select
                    ' filter expression.
                    rowSelected = dtCATALOGO_TIPO_NOMINA.Select("CLAVE_NOMINA='" & txtTipoNomina.Text.Trim.Replace("'", "''") & "'")
                    If rowSelected.Length > 0 Then
                        Label6.Text = rowSelected(0)("descripcion").trim
                    Else
                        ' An unknown key is rejected: the box and description are cleared and
                        ' focus returns so a valid type must be entered.
                        MessageBox.Show("Clave de Nomina no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtTipoNomina.Text = ""
                        txtTipoNomina.Focus()
                        Label6.Text = ""
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtTipoNomina_LostFocus : " & ex.Message)
        End Try
        ' Runs on every exit, so the F4 hint set on GotFocus never lingers after leaving the box.
        sbpMensaje.Text = ""
    End Sub

    Private Sub btnGenerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Try
            If ValidaCampos() And validaFechas() Then
                ' The form is disabled while the generation dialog is open; the Finally block
                ' re-enables it even when a conversion or the dialog throws.
                Me.Enabled = False
                Using M460010 As New NC460011
                With M460010
                    .tiponomina = CInt(txtTipoNomina.Text)
                    .fechainicial = dtpFechaInicial.Value
                    .fechafinal = dtpFechaFinal.Value
                    .dias = CInt(txtDiasPeriodo.Text)
                    .ejercicio = CInt(cmbEjercicio.Text.Trim)
                    ' Guardar keeps the calendars for the payroll type's company and the user, as NC450011 passes them.
                    .CveEmpresa = dtCATALOGO_TIPO_NOMINA.Select("CLAVE_NOMINA='" & txtTipoNomina.Text.Trim.Replace("'", "''") & "'")(0)("CLAVE_EMPRESA")
                    .usuario = gUSUARIO.Login
                    .ShowDialog()
                End With
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Function ValidaCampos() As Boolean
        If txtTipoNomina.Text.Trim = String.Empty Then
            MessageBox.Show("Indique el Tipo de Nomina", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtTipoNomina.Focus()
            Return False

        ElseIf txtDiasPeriodo.Text.Trim.Trim = String.Empty Then
            MessageBox.Show("Indique los Dias por Periodo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDiasPeriodo.Focus()
            Return False
        End If
        ' For payroll type 2 (biweekly) the start day must be 1 or 16. For example, 16 passes, but
        ' 10 shows the message and returns False.
        If txtTipoNomina.Text = "2" And dtpFechaInicial.Value.Day <> 1 Then
            If dtpFechaInicial.Value.Day = 16 Then
            Else
                MessageBox.Show("EN NOMINA QUINCENAL la FECHA de INICIO el DIA debe ser 1 'o' 16", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaInicial.Focus()
                Return False
            End If
        End If
        ' For type 2 the end day must be 15 or a possible month end (28, 29, 30 or 31). For
        ' example, 28 passes, and 20 is rejected. The code does not check that the end day matches
        ' the actual last day of that month.
        If txtTipoNomina.Text = "2" And dtpFechaFinal.Value.Day <> 15 Then
            If dtpFechaFinal.Value.Day = 31 Then
            ElseIf dtpFechaFinal.Value.Day = 28 Then
            ElseIf dtpFechaFinal.Value.Day = 29 Then
            ElseIf dtpFechaFinal.Value.Day = 30 Then
            Else
                MessageBox.Show("FECHA FINAL INCORRECTA", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFechaFinal.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    Public Function validaFechas() As Boolean
        ' The comparison uses the full picker values. On failure the end date is reset to now and
        ' focus moves there before the warning.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            dtpFechaFinal.Focus()
            dtpFechaFinal.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub CargaEjercicios()
        'Limpiar combo de Ejercicios
        Me.cmbEjercicio.Items.Clear()

        'Cargar el ejercicio actual y los 2 siguientes
        Dim intEjercicio As Integer
        ' If the current year is Y, the loop adds Y, Y+1 and Y+2, and index 0 selects Y.
        ' btnGenerar_Click later converts that text with CInt.
        intEjercicio = Date.Now.Year
        Dim intCarga As Integer
        For intCarga = 1 To 3
            cmbEjercicio.Items.Add(intEjercicio)
            intEjercicio += 1
        Next
        cmbEjercicio.SelectedIndex = 0
    End Sub


End Class
End Namespace
