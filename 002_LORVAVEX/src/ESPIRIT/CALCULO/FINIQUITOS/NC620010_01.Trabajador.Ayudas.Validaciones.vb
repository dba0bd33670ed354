' Loads a worker's payroll and kardex data into the severance form, fills in the company,
' department and position names, and shows the seniority brackets for the chosen integration
' factor. The label texts act as shared state: LoadTrabajador fills the key labels, and later
' queries read them back as parameters. CalculaAnioMesDia_ takes the two date pickers, writes
' years, months and days into labels, and then SetDatosFactorIntegracion_ uses lblAnios as its
' threshold. SetCatalogosGenerales_ must run before the lookup helpers, because they read the
' cached DataTables it fills. The calculate button validates, saves, logs to the bitácora,
' calculates, checks integrity and then shows the result.
Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

#Region "DATOS DEL TRABAJADOR"
    ''' <summary>
    ''' Sets the worker key on mTRABAJADOR, loads its kardex and payroll data, and copies the values
    ''' into the labels. Any exception is reported in a message box, so the labels may be left only
    ''' partly filled.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            Me.mTRABAJADOR.Clave = ClaveTrabajador
            ' The kardex is read as of the date currently in dtpFechaBaja, so that picker must
            ' already hold the wanted leaving date before this call.
            Me.mTRABAJADOR.LoadKardexBasicoByFecha(Me.dtpFechaBaja.Value)
            Me.mTRABAJADOR.GetTrabajadorDatosNomina()
            With mTRABAJADOR
                Me.lblNombreTrabajador.Text = .Paterno.Trim() + " " + .Materno.Trim() + " " + .Nombre.Trim()
                Me.lblRFC.Text = .RFC
                Me.lblClaveCompania.Text = .ClaveCompania
                Me.lblClaveSucursal.Text = .ClaveSucursal
                Me.lblClaveDepto.Text = .ClaveDepartamento
                Me.lblClavePuesto.Text = .ClavePuesto
                Me.lblClaveIntegracion.Text = .TipoFactor
                Me.lblFactor.Text = Format(.FactorIntegracion, "#0.0000")
                Me.dtpFechaIngreso.Value = .FechaAntiguedad
                Me.lblSueldoDiario.Text = Format(.SueldoDiario, "#,###,##0.00")
                ' The Tag holds the formatted integrated salary, which the bitácora descriptions
                ' later read back.
                Me.lblSueldoDiario.Tag = Format(.SueldoIntegrado, "#,###,##0.00")
                ' A DateTimePicker throws when a value falls outside its MinDate/MaxDate range.
                ' That error is swallowed here, so the picker keeps the date that was used for the
                ' kardex lookup.
                Try : Me.dtpFechaBaja.Value = .FechaBaja : Catch : End Try
                Me.txtCheque.Text = "0"
                Me.chkAplicaSubs.Checked = .AplicaPagoSubs
                Me.picFoto.Image = .GetFotografia()
            End With
            ' This must come after the key labels are filled, because the name lookups read those
            ' labels as query parameters.
            Me.GetDescripcionesDatos_()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the worker, severance and calculation fields. Numeric labels get the same zero
    ''' formats that LoadTrabajador uses ("0.00" and "0.0000"), and the dates go to the current
    ''' time.
    ''' </summary>
    Private Sub LimpiaCampos_()
        Me.dtpFechaBaja.Value = Now
        Me.dtpFechaIngreso.Value = Now
        Me.dtpFiniquito.Value = Now
        Me.dtpFechaPago.Value = Now
        Me.lblNombreTrabajador.Text = ""
        Me.lblRFC.Text = ""
        Me.lblClaveCompania.Text = ""
        Me.lblClaveSucursal.Text = ""
        Me.lblNombreCompania.Text = ""
        Me.lblClaveDepto.Text = ""
        Me.lblNombreDepto.Text = ""
        Me.lblClavePuesto.Text = ""
        Me.lblNombrePuesto.Text = ""
        Me.lblClaveIntegracion.Text = ""
        Me.lblNombreIntegracion.Text = ""
        Me.lblSueldoDiario.Text = "0.00"
        Me.lblSueldoDiario.Tag = "0.00"
        Me.lblPercepcion.Text = "0.00"
        Me.lblISPT.Text = "0.00"
        Me.lblFactor.Text = "0.0000"
        Me.lblDiasAguinaldo.Text = ""
        Me.lblDiasVacaciones.Text = ""
        Me.lblPorcentajePrima.Text = ""
        Me.lblAnios.Text = ""
        Me.lblMeses.Text = ""
        Me.lblDias.Text = ""
        Me.lblTotalDias.Text = ""
        Me.txtClaveFiniquito.Text = ""
        Me.lblNombreFiniquito.Text = ""
        Me.txtClaveCausa.Text = ""
        Me.txtCheque.Text = "0"
        Me.chkConsideraNomina.Checked = False
        Me.picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Caches the severance-type catalog, the resignation-cause catalog and the workers of
    ''' _ClaveEmpresa in form fields. The ayuda methods read these tables, so a failure here leaves
    ''' those helpers without data.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        Try
            'LIQUIDACIONES
            Me.dtLIQUIDACIONES = CLS_CATALOGOS.GetCatalogoLiquidaciones()
            'CAUSAS
            Me.dtCAUSAS = CLS_CATALOGOS.GetCatalogoCausasRenuncia()
            'TRABAJADORES
            Me.dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(_ClaveEmpresa.Trim())
        Catch ex As Exception
            MessageBox.Show("SetCatalogosGenerales_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves descriptive names for the company, department and position keys shown in the
    ''' labels. Each name defaults to an empty string when no row matches. The labels are assigned
    ''' only after all three queries succeed, so any failure leaves all three name labels unchanged.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Dim tbl As DataTable
        Dim _empresa As String = ""
        Dim _depto As String = ""
        Dim _puesto As String = ""

        Try
            tbl = EjecutaConsulta_("SELECT txt204 AS empresa FROM dbo.dbENC102 WHERE (NUM_DOC>0) AND (cve153 = @p0)", gCONFIG.CONN_STRING_BOOK, Me.lblClaveCompania.Text.Trim())
            If tbl.Rows.Count > 0 Then
                ' Assigning a DBNull value to the String raises an exception, which the catch
                ' below reports.
                _empresa = tbl.Rows(0)("empresa")
            End If
            ' Departments are looked up by department key and company key together, so the company
            ' label must be correct first.
            tbl = EjecutaConsulta_("SELECT txt2 AS depto FROM dbo.dbENC2 WHERE (cve3 = @p0) AND (NUM_DOC > 0) AND (clave_empresa = @p1)", gCONFIG.CONN_STRING_BOOK, Me.lblClaveDepto.Text.Trim(), Me.lblClaveCompania.Text.Trim())
            If tbl.Rows.Count > 0 Then
                _depto = tbl.Rows(0)("depto")
            End If
            ' Positions are keyed by position, company and department together, which makes them
            ' depend on both earlier keys.
            tbl = EjecutaConsulta_("SELECT txt6 AS puesto FROM dbo.dbENC5 WHERE (cve10 = @p0) AND (NUM_DOC > 0) AND (clave_empresa = @p1) AND (CLAVE_DEPTO = @p2)", gCONFIG.CONN_STRING_BOOK, Me.lblClavePuesto.Text.Trim(), Me.lblClaveCompania.Text.Trim(), Me.lblClaveDepto.Text.Trim())
            If tbl.Rows.Count > 0 Then
                _puesto = tbl.Rows(0)("puesto")
            End If
            Me.lblNombreCompania.Text = _empresa
            Me.lblNombreDepto.Text = _depto
            Me.lblNombrePuesto.Text = _puesto
        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " + ex.Message)
        End Try

    End Sub

    Private Function EjecutaConsulta_(ByVal consulta As String, ByVal conexion As String, ByVal ParamArray valores() As String) As DataTable
        Dim tbl As New DataTable()
        Using conn As New SqlConnection(conexion)
            Using cmd As New SqlCommand(consulta, conn)
                For i As Integer = 0 To valores.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString(), valores(i))
                Next
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(tbl)
                End Using
            End Using
        End Using
        Return tbl
    End Function

#End Region

    ''' <summary>
    ''' Reads the detail rows of the worker's integration factor whose seniority bracket is strictly
    ''' greater than the completed years in lblAnios. It sorts them by the bracket as an integer and
    ''' takes the first one, which is the next bracket up. For example, with 3 years and brackets 1
    ''' to 5, rows 4 and 5 come back and bracket 4 is used.
    ''' </summary>
    Private Sub SetDatosFactorIntegracion_()
        Try
            Dim antdiga As String
            Dim tbl As DataTable
            Dim tblrow As DataRow
            antdiga = Me.lblAnios.Text
            tbl = EjecutaConsulta_("SELECT FIE.cve6 AS CLAVE_FACTOR, FIE.txt4 AS descripcion, FID.cve9 AS antiguedad, FID.num2 AS dias_aguinaldo, FID.num3 AS dias_vacaciones, FID.num4 AS porcentaje_prima FROM dbo.dbENC4 FIE INNER JOIN dbo.dbDET4 FID ON FIE.NUM_DOC = FID.NUM_DOC WHERE (FIE.cve6 = @p0) AND " + _
                                             "      (FIE.clave_empresa = @p1) AND " + _
                                             "      (CONVERT (int,FID.cve9) > @p2)" + _
                                             "ORDER BY FIE.cve6, FIE.clave_empresa, CONVERT (int,FID.cve9)", gCONFIG.CONN_STRING_BOOK, Me.lblClaveIntegracion.Text.Trim(), Me.lblClaveCompania.Text.Trim(), antdiga)
            ' When no bracket lies above the years, the description, aguinaldo, vacation and
            ' premium labels keep their previous values.
            If tbl.Rows.Count > 0 Then

                tblrow = tbl.Rows(0)
                ' IIf evaluates both branches, but that is harmless here because neither branch
                ' has side effects. DBNull columns fall back to an empty string or "0".
                Me.lblNombreIntegracion.Text = IIf(Not IsDBNull(tblrow("descripcion")), tblrow("descripcion"), "")
                Me.lblDiasAguinaldo.Text = IIf(Not IsDBNull(tblrow("dias_aguinaldo")), tblrow("dias_aguinaldo").ToString(), "0")
                Me.lblDiasVacaciones.Text = IIf(Not IsDBNull(tblrow("dias_vacaciones")), tblrow("dias_vacaciones").ToString(), "0")
                Me.lblPorcentajePrima.Text = IIf(Not IsDBNull(tblrow("porcentaje_prima")), tblrow("porcentaje_prima"), "0")
            End If

        Catch ex As Exception

            MessageBox.Show("SetDatosFactorIntegracion_ : " + ex.Message)
        End Try

    End Sub

#Region "FUNCIONES DE AYUDA"
    ''' <summary>
    ''' Passes the cached worker table and its name and key columns to Funciones.ayudaF4x_, with an
    ''' empty starting text. A returned row puts its trimmed key into txtClaveTrabajador, and
    ''' Nothing leaves the text box as it was.
    ''' </summary>
    Private Sub ayudaTrabajadores_()
        Try

            Dim DReg As DataRow
            DReg = Funciones.ayudaF4x_(Me.dtTRABAJADORES, "", "Ayuda trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not DReg Is Nothing Then
                Me.txtClaveTrabajador.Text = Trim(DReg("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaLiquidaciones_()
        Try
            Dim DReg As DataRow
            ' The current severance key is passed as the starting text. Both the key and the
            ' description are copied from the chosen row, which keeps txtClaveFiniquito and
            ' lblNombreFiniquito in step.
            DReg = Funciones.ayudaF4x_(Me.dtLIQUIDACIONES, Me.txtClaveFiniquito.Text, "Ayuda trabajadores", "CLAVE_FINIQUITO", "Tipo", "descripcion", "Descripcion", "", "", "", "")

            If Not DReg Is Nothing Then
                Me.txtClaveFiniquito.Text = Trim(DReg("CLAVE_FINIQUITO"))
                Me.lblNombreFiniquito.Text = Trim(DReg("descripcion"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaLiquidaciones_ : " + ex.Message)
        End Try
    End Sub

    Private Sub ayudaCausas_()
        Try
            Dim DReg As DataRow
            ' Only the cause key is written back. No description label is updated here.
            DReg = Funciones.ayudaF4x_(Me.dtCAUSAS, Me.txtClaveCausa.Text, "Ayuda trabajadores", "CLAVE_CAUSA", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not DReg Is Nothing Then
                Me.txtClaveCausa.Text = Trim(DReg("CLAVE_CAUSA"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaCausas_ : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "VALIDACIONES Y CALCULOS"
    ''' <summary>
    ''' Checks the worker key, severance key and cause key in that order. The first empty one gets a
    ''' warning and the focus, and the method returns False.
    ''' </summary>
    Private Function ValidaCampos_() As Boolean
        If Me.txtClaveTrabajador.Text.Trim() = String.Empty Then
            MessageBox.Show("Ingrese clave trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtClaveTrabajador.Focus()
            Return False
        ElseIf Me.txtClaveFiniquito.Text.Trim() = String.Empty Then
            MessageBox.Show("Ingrese clave de finiquito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtClaveFiniquito.Focus()
            Return False
        ElseIf Me.txtClaveCausa.Text.Trim() = String.Empty Then
            MessageBox.Show("Ingrese clave de causa retiro", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtClaveCausa.Focus()
            Return False
        ElseIf Me.txtCheque.Text.Trim() = String.Empty Then
            ' An empty cheque number does not block the calculation. It is set to "0" and passes,
            ' unlike in ValidaCamposCierre_.
            Me.txtCheque.Text = "0"
            Return True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Asks the stored procedure whether a payroll calculation exists for the worker and converts
    ''' the scalar result to Boolean. Both return paths give True, including after an exception or a
    ''' "No" answer, so the caller's check always goes on to ValidaCampos_.
    ''' </summary>
    Private Function ValidaCalculoNomina_() As Boolean
        Dim tbl As New DataTable()
        Dim existe As Boolean


        Try

            Dim conn As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            ' The connection and command are not wrapped in Using, so they are not disposed in
            ' this method.
            Dim cmd As SqlCommand = New SqlCommand With {
                .Connection = conn,
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_FIN_FiniquitoValidaCalculoNomina_"
            }
            ' ==============================
            '  Parametros del procedimiento 
            ' ------------------------------
            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", Me.txtClaveTrabajador.Text.Trim())

            ' ==============================
            '  Ejecuta el procedimiento 
            ' ------------------------------
            existe = cmd.ExecuteScalar()

            If existe Then

                ' The deletion needs two separate "Yes" answers. Button2 ("No") is the default, so
                ' pressing Enter on either prompt keeps the records.
                If System.Windows.Forms.MessageBox.Show("¿Existe Calculo De Nomina ... Desea borrar los registros del Trabajador?     " + Me.txtClaveTrabajador.Text.Trim(), "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    If System.Windows.Forms.MessageBox.Show("¿Realmente desea borrar el calculo de la nomina actual del trabajador  " + Me.txtClaveTrabajador.Text.Trim(), "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        Call CLS_TRABAJADORc.FiniquitoBorraCalculoNomina(Me.txtClaveTrabajador.Text.Trim())
                        System.Windows.Forms.MessageBox.Show("Registros Eliminados Exitosamente")
                        ' _descripcion is filled with a comma-separated summary of the form's
                        ' current fields just before CreaBitacora is called, recording which
                        ' worker's payroll was deleted.
                        _descripcion = "FINIQUITOS Operacion : BORRAR NOMINA"
                        _descripcion &= ", Empresa: " + Me.lblClaveCompania.Text.Trim()
                        _descripcion &= ", ID : " & Me.mFINIQUITO.Id
                        _descripcion &= ", Trabajador : " + Me.txtClaveTrabajador.Text.Trim()
                        _descripcion &= ", Sucursal : " + Me.lblClaveSucursal.Text.Trim()
                        _descripcion &= ", Departamento : " + Me.lblClaveDepto.Text.Trim()
                        _descripcion &= ", Puesto : " + Me.lblClavePuesto.Text.Trim()
                        _descripcion &= ", Tipo Factor : " + Me.lblClaveIntegracion.Text.Trim()
                        _descripcion &= ", Factor : " + Me.lblFactor.Text.Trim()
                        _descripcion &= ", Sueldo Diario : " + Me.lblSueldoDiario.Text.Trim()
                        _descripcion &= ", Sueldo Integrado : " & Me.lblSueldoDiario.Tag
                        _descripcion &= ", Fecha Ingreso : " + Me.dtpFechaIngreso.Value.ToShortDateString()
                        _descripcion &= ", Fecha Baja : " + Me.dtpFechaBaja.Value.ToShortDateString()
                        _descripcion &= ", Clave Finiquito : " + Me.txtClaveFiniquito.Text.Trim()
                        _descripcion &= ", Causa Finiquito : " + Me.txtClaveCausa.Text.Trim()
                        _descripcion &= ", Concidera Nomina : " & IIf(Me.chkConsideraNomina.Checked, "SI", "NO")
                        _descripcion &= ", Fecha Aplicacion : " + Me.dtpFiniquito.Value.ToShortDateString()
                        Call CreaBitacora()

                    End If
                End If

            End If
            Return True

        Catch ex As Exception
            MessageBox.Show("ValidaCalculoNomina_ : " + ex.Message)
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Requires a cheque number. On success it disables txtCheque, so the number cannot be edited
    ''' after this validation passes.
    ''' </summary>
    Private Function ValidaCamposCierre_() As Boolean
        If Me.txtCheque.Text.Trim() = String.Empty Then
            MessageBox.Show("Ingrese número de cheque", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtCheque.Focus()
            Return False
        Else
            Me.txtCheque.Enabled = False
            Return True
        End If
    End Function

    ''' <summary>
    ''' Splits the days between entry and leaving into years of 365 days and months of 30 days, plus
    ''' leftover days, with no calendar months or leap years. For example, 800 days gives 800\365 =
    ''' 2 years, a remainder of 70, 70\30 = 2 months and 10 days.
    ''' </summary>
    Private Sub CalculaAnioMesDia_()
        Dim fechaIngreso As DateTime = Me.dtpFechaIngreso.Value
        Dim fechaBaja As DateTime = Me.dtpFechaBaja.Value
        Dim tdays As Integer
        Dim TAnios As Integer, TMeses As Integer

        ' The +1 counts both the entry day and the leaving day, so the same date for both gives 1
        ' day.
        tdays = DateDiff(DateInterval.Day, fechaIngreso, fechaBaja) + 1
        Me.lblTotalDias.Text = tdays.ToString()

        TAnios = tdays \ 365 'Parte Entera
        tdays = tdays Mod 365
        TMeses = tdays \ 30  'Parte Entera
        tdays = tdays Mod 30
        Me.lblAnios.Text = TAnios.ToString()
        Me.lblMeses.Text = TMeses.ToString()
        Me.lblDias.Text = tdays.ToString()

        ' This must run after lblAnios is set, because the factor query uses those years as its
        ' bracket threshold.
        Me.SetDatosFactorIntegracion_()
    End Sub

#End Region

    ''' <summary>
    ''' Runs the payroll check, which may delete an existing payroll calculation, and then the field
    ''' validation. It sets the state combo to index 1, saves with grabar_finiquito and logs a
    ''' CALCULAR entry. Then it calculates and checks integrity for mFINIQUITO.Id. If a field is
    ''' missing, it returns before anything is saved or shown.
    ''' </summary>
    Private Sub btnCalcularFiniquito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcularFiniquito.Click
        Try
            If Me.ValidaCalculoNomina_() Then
                If Me.ValidaCampos_() Then
                    Me._mostrarmensaje = False
                    Me.cmbEstadoCalculo.SelectedIndex = 1
                    Me.grabar_finiquito()
                    Me._descripcion = "FINIQUITOS Operacion : CALCULAR"
                    Me._descripcion &= ", Empresa: " + Me.lblClaveCompania.Text.Trim()
                    ' The Id logged is whatever mFINIQUITO holds after grabar_finiquito has run.
                    Me._descripcion &= ", ID : " & Me.mFINIQUITO.Id
                    Me._descripcion &= ", Trabajador : " + Me.txtClaveTrabajador.Text.Trim()
                    Me._descripcion &= ", Sucursal : " + Me.lblClaveSucursal.Text.Trim()
                    Me._descripcion &= ", Departamento : " + Me.lblClaveDepto.Text.Trim()
                    Me._descripcion &= ", Puesto : " + Me.lblClavePuesto.Text.Trim()
                    Me._descripcion &= ", Tipo Factor : " + Me.lblClaveIntegracion.Text.Trim()
                    Me._descripcion &= ", Factor : " + Me.lblFactor.Text.Trim()
                    Me._descripcion &= ", Sueldo Diario : " + Me.lblSueldoDiario.Text.Trim()
                    Me._descripcion &= ", Sueldo Integrado : " & Me.lblSueldoDiario.Tag
                    Me._descripcion &= ", Fecha Ingreso : " + Me.dtpFechaIngreso.Value.ToShortDateString()
                    Me._descripcion &= ", Fecha Baja : " + Me.dtpFechaBaja.Value.ToShortDateString()
                    Me._descripcion &= ", Clave Finiquito : " + Me.txtClaveFiniquito.Text.Trim()
                    Me._descripcion &= ", Causa Finiquito : " + Me.txtClaveCausa.Text.Trim()
                    Me._descripcion &= ", Concidera Nomina : " & IIf(Me.chkConsideraNomina.Checked, "SI", "NO")
                    Me._descripcion &= ", Fecha Aplicacion : " + Me.dtpFiniquito.Value.ToShortDateString()
                    Me._descripcion &= ", Con. Fijos : " + Me.cmbConcFijos.Text.Trim()
                    Me._descripcion &= ", Aplica Pago Subs : " & IIf(Me.chkAplicaSubs.Checked, "SI", "NO")
                    Call CreaBitacora()


                    Dim proceso As Boolean = True
                    Call mFINIQUITO.CalculoFiniquito(proceso, Me.lblClaveCompania.Text.Trim())
                    ' Any row in the integrity-error table opens NC560012 as a modal dialog with
                    ' operation "RI", empty keys and that table. ShowDialog does not dispose a
                    ' form when it closes, so Dispose is called afterwards.
                    Dim dtErroresIntegridad As DataTable = ExecutaValidaIntegridadFiniquito_(Me.mFINIQUITO.Id)
                    If dtErroresIntegridad.Rows.Count > 0 Then
                        MessageBox.Show("ERRORES DE INTEGRIDAD", "Presiona el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Dim NC560012 As New NC560012()
                        NC560012.Operacion = "RI"
                        NC560012.CveEmp = ""
                        NC560012.CveNom = ""
                        NC560012.FilSuc = ""
                        NC560012.CvePer = ""
                        NC560012.dtDatatable = dtErroresIntegridad
                        NC560012.ShowDialog()
                        NC560012.Dispose()
                    End If
                    Me.Label26.Visible = False
                    Me.btnImprimir1.Enabled = True
                Else
                    Return
                End If
            End If

            ' This is reached after the calculation even when integrity errors were found. It
            ' displays the result and switches to the payment tab.
            Me.ShowFiniquitoCalculado()
            Me.tabControl.SelectedTab = Me.tpPago
            MessageBox.Show("Finiquito calculado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' An exception anywhere in the chain skips the result display and the tab switch.
            MessageBox.Show("btnCalcularFiniquito_Click : " + ex.Message)
        End Try
    End Sub

End Class
End Namespace
