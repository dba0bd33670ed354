' Records an employee termination in a Windows Forms control. On load, the group combo fills the
' company combo, and each company change reloads the per-company tables: active workers,
' supervisors, branches, departments and positions. When the key box loses focus, the key is
' checked against the active list and the worker's in-use record is read; if another user holds
' the worker, the form is cleared, otherwise the kardex data and the reason and classification
' combos are filled. The terminate button validates, runs settlement, termination and payroll
' effects, writes the user log, releases the in-use record and reloads the company data.
Imports LORVAVEX.PROCNASA.Componentes
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CAPTURAS
Public Class CTRL_BAJAS
	''' <summary>
	''' Created in Load and reused for every lookup. SetDescripcionesFromCatalgoos and
	''' FiltraClasificacionBaja read its ClaveCompania, so they depend on LoadKardexBasico having
	''' run first.
	''' </summary>
	Dim mTRABAJADOR As CLS_TRABAJADOR
	Dim dtTRABAJADORES As DataTable
	Dim dtMOTIVOS As DataTable
	Dim dtSUCURSALES As DataTable
	Dim dtDEPTOS As DataTable
	Dim dtPUESTOS As DataTable
	Dim dtCLASIFICACION As DataTable
	Dim dtCOMPANIAS As DataTable
    Dim dtGRUPOS As DataTable
    Dim dtSUPERVISORES As DataTable
    Dim lContinua As Boolean = True
	''' <summary>
	''' Stays False until the first SetDescripcionesFromCatalgoos completes. This keeps
	''' cmbTipoBaja_SelectedIndexChanged from reloading classifications while the reason combo is
	''' first bound.
	''' </summary>
	Dim lContinua2 As Boolean = False
	''' <summary>
	''' Set True only at the end of Load. Binding and selecting index 0 on the group and company
	''' combos during load raise SelectedIndexChanged, and this flag makes those handlers ignore it,
	''' because SetCatalgosoGenerales already calls the filters itself.
	''' </summary>
	Dim lContinua3 As Boolean = False
	Dim _TipoBaja, _ClasificacionBaja As String
	Dim _ClaveEmpresa As String
	Dim FiltroEmpresa As String
    Dim FiltroGrupo As String
    Dim dtTRABABC As DataTable
    Dim _ABCcveemp As String
    Dim _ABCcvetra As String
    Dim _ABCusuario As String
    Dim _ABCopcion As String
    Dim _ABCenLinea As Boolean
    ''' <summary>
    ''' Key and company whose in-use record this form currently holds. An empty key means none is
    ''' held, and LiberaTrabajadorenLinea then does nothing.
    ''' </summary>
    Dim _ClaveEnLinea As String = ""
    Dim _EmpresaEnLinea As String = ""

#Region "propiedades"

    ''' <summary>
    ''' Passed as the option name to GetTrabajadorenLinea when a worker is looked up, so the host
    ''' must set it before a key is entered.
    ''' </summary>
    Private _Operacion As String
    Public Property Operacion() As String
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As String)
            _Operacion = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Fields are cleared before the catalogs load, and lContinua3 is raised last, so combo events
    ''' during the initial binding are ignored.
    ''' </summary>
    Private Sub CTRL_BAJAS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbOperacionNomina.SelectedIndex = 0
        LimpiaCampos()
		SetCatalgosoGenerales()
		mTRABAJADOR = New CLS_TRABAJADOR
		lContinua3 = True
        txtClave.Focus()
    End Sub

	''' <summary>
	''' With no groups, every input is disabled and no company tables are loaded, so FiltroEmpresa
	''' and dtTRABAJADORES stay unset.
	''' </summary>
	Private Sub SetCatalgosoGenerales()
        dtGRUPOS = CLS_CATALOGOS.GetCatalogoGrupo("")
        If Not dtGRUPOS Is Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            cmbGrupo.Enabled = True
            cmbGrupo.DataSource = dtGRUPOS
            cmbGrupo.DisplayMember = "DESCRIPCION"
            cmbGrupo.ValueMember = "CLAVE"
            cmbGrupo.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorGrupo()
        Else
            HabilitaDesa(False)
        End If
    End Sub

    ''' <summary>
    ''' Switches only the input controls; btnBaja is governed separately by LimpiaCampos and a
    ''' successful lookup.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbGrupo.Enabled = Valor
        cmbEmpresa.Enabled = Valor
        txtClave.Enabled = Valor
        cmbTipoBaja.Enabled = Valor
        cmbClasificacion.Enabled = Valor
        dtpFechaBaja.Enabled = Valor
        dtpFechaBajaIMSS.Enabled = Valor
        cmbOperacionNomina.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Lists the companies of the selected group that the current user's profile allows. It then
    ''' loads the first company's tables directly. When the group has no companies, the inputs are
    ''' disabled but the previous company tables remain in memory.
    ''' </summary>
    Private Sub FiltraPorGrupo()
        FiltroGrupo = cmbGrupo.SelectedValue
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasByGrupoPfl(gUSUARIO.Login.Trim, FiltroGrupo.Trim, "")
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "descripcion_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbEmpresa.Enabled = True
            txtClave.Enabled = True
            cmbTipoBaja.Enabled = True
            cmbClasificacion.Enabled = True
            dtpFechaBaja.Enabled = True
            dtpFechaBajaIMSS.Enabled = True
            cmbOperacionNomina.Enabled = True
            FiltraPorEmpresa()
        Else
            cmbEmpresa.Enabled = False
            txtClave.Enabled = False
            cmbTipoBaja.Enabled = False
            cmbClasificacion.Enabled = False
            dtpFechaBaja.Enabled = False
            dtpFechaBajaIMSS.Enabled = False
            cmbOperacionNomina.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Every table here is keyed by the selected company. dtTRABAJADORES drives key validation and
    ''' the F4 search, dtSUPERVISORES drives the supervisor warning, and the three catalogs turn the
    ''' worker's keys into descriptions.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresa(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtSUPERVISORES = CLS_TRABAJADOR.GetSupervisoresByEmpresa(FiltroEmpresa.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa.Trim)
    End Sub
    Private Sub CTRL_BAJAS_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Enter acts like Tab, so pressing it in txtClave moves focus away and triggers the
        ' txtClave_LostFocus lookup.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)

    End Sub
    ''' <summary>
    ''' F4 and double-click open the same search; the chosen key is only looked up once focus leaves
    ''' the box.
    ''' </summary>
    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown

        If e.KeyCode = Keys.F4 Then

            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True

        End If

    End Sub
    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick

        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True

    End Sub
    ''' <summary>
    ''' Releases the worker held before the key was changed before the new one is checked. For
    ''' example, if "123" is held and "456" is typed, the record for "123" is freed first. Empty
    ''' text only releases and loads nothing.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus

        Try

            If txtClave.Text.Trim <> _ClaveEnLinea Then LiberaTrabajadorenLinea()

            If txtClave.Text.Trim <> "" Then

                If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'").Length > 0 Then

                    ' The first row is read unconditionally, so this call must return at least one
                    ' row for a worker in the active list.
                    dtTRABABC = CLS_TRABAJADOR.GetTrabajadorenLinea(FiltroEmpresa.Trim, txtClave.Text.Trim, gUSUARIO.Login.Trim, _Operacion)
                    _ABCcveemp = dtTRABABC.Rows(0)("CLAVE_EMPRESA")
                    _ABCcvetra = dtTRABABC.Rows(0)("CLAVE_TRABAJADOR")
                    _ABCusuario = dtTRABABC.Rows(0)("USUARIO")
                    _ABCopcion = dtTRABABC.Rows(0)("OPCION")
                    _ABCenLinea = dtTRABABC.Rows(0)("ENLINEA")
                    ' When another session holds the worker, the form is cleared and _ClaveEnLinea
                    ' is not set, so this form never releases that other session's record.
                    If _ABCenLinea Then
                        MessageBox.Show("El Registro del empleado " & _ABCcvetra.Trim & " se Encuentra Ocupado por el Usuario " & _ABCusuario.Trim & " en la Opcion " & _ABCopcion.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        LimpiaCampos()
                        Exit Sub
                    End If
                    ' Recorded before the kardex loads, so a later key change, termination or
                    ' cancel releases this worker.
                    _ClaveEnLinea = txtClave.Text.Trim
                    _EmpresaEnLinea = FiltroEmpresa.Trim
                    mTRABAJADOR.Clave = txtClave.Text.Trim
                    mTRABAJADOR.LoadKardexBasico()

                    With mTRABAJADOR

                        lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                        ' Kept only for the text written by CreaBitacora.
                        _ClaveEmpresa = .ClaveCompania
                        lblClaveSucursal.Text = .ClaveSucursal
                        lblClaveDepto.Text = .ClaveDepartamento.Trim
                        lblClavePuesto.Text = .ClavePuesto.Trim
                        picFoto.Image = .GetFotografia

                    End With

                    ' Must follow the kardex load, because it reads the key labels just filled and
                    ' mTRABAJADOR.ClaveCompania. btnBaja becomes usable only after this succeeds.
                    SetDescripcionesFromCatalgoos()
                    btnBaja.Enabled = True

                    ' Only a warning; the termination can still go ahead.
                    If dtSUPERVISORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'").Length > 0 Then
                        MessageBox.Show("El Empleado es Supervisor de Area." & vbCrLf & "Debe Asignar el Personal a otro Supervisor. ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                Else
                    ' Keys not in the loaded active list of the selected company are rejected, and
                    ' focus returns to the key box.
                    MessageBox.Show("No existe la clave del Trabajador o no se encuentra vigente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    LimpiaCampos()
                    txtClave.Focus()
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try

    End Sub
	Private Sub btnBaja_Click(sender As Object, e As EventArgs) Handles btnBaja.Click

		Dim mDAT As New CLS_DATA
		Dim dtAFECTADA, dtPERIODOACTUAL As DataTable
		Dim rCurrTRABAJADOR() As DataRow

		Try

			' Nothing is validated or written unless the user answers Yes to a prompt that repeats
			' the chosen payroll option.
			If MessageBox.Show("A seleccionado la opcion de " & vbCrLf & " " & vbCrLf & cmbOperacionNomina.Text.Trim & vbCrLf & " " & vbCrLf & "Desea continuar con la baja ...", "Afectar Nomina en Baja", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

				' AndAlso stops at the first failure, so validaUltimoMovimiento_ runs its query
				' only when validaDatos_ has passed.
				If validaDatos_() AndAlso validaUltimoMovimiento_() Then
					' Requires the worker to have a row in dbENC89 before anything is written.
					dtAFECTADA = SqlHelper.ExecuteDatatable("SELECT * FROM dbENC89 WHERE cve139 = '" & txtClave.Text.Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)
					dtPERIODOACTUAL = SqlHelper.ExecuteDatatable("SELECT txt61 AS PERIODO FROM dbENC46 WHERE NUM_DOC = 1", gCONFIG.CONN_STRING_BOOK)

					rCurrTRABAJADOR = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text & "'")
					' The termination runs only when the employee has a row in dbENC89 and is
					' still in the loaded active list. CreaBitacora and the success message run
					' only then.
					If (Not dtAFECTADA Is Nothing AndAlso dtAFECTADA.Rows.Count > 0) And rCurrTRABAJADOR.Length > 0 Then
						' The classification is taken from the combo only when the current
						' reason's classification catalog has rows; otherwise an empty value is
						' sent.
						If Not (dtCLASIFICACION Is Nothing OrElse dtCLASIFICACION.Rows.Count = 0) Then
							_ClasificacionBaja = cmbClasificacion.SelectedValue
						Else
							_ClasificacionBaja = ""
						End If

						' A fresh object is built from the form values, so the data read by the
						' lookup in mTRABAJADOR is not sent with it.
						Dim mTRAB As New CLS_TRABAJADOR With {.Clave = txtClave.Text.Trim,
														  .FechaBaja = dtpFechaBaja.Value,
														  .FechaImss = dtpFechaBajaIMSS.Value,
														  .MotivoBaja = _TipoBaja.Trim,
														  .ClasificacionBaja = _ClasificacionBaja.Trim,
														  .ClaveCompania = FiltroEmpresa.Trim}

						' Settlement runs before the termination. The row is then deleted from the
						' in-memory active list so the key no longer validates on this form.
						mTRAB.FiniquitoBaja()
						mTRAB.Baja()
                        rCurrTRABAJADOR(0).Delete()

						' Passes the position of the selected payroll option, not its text,
						' together with the termination date.
						CLS_GENERAL.AfectaNominaBaja(txtClave.Text.Trim, cmbOperacionNomina.SelectedIndex, dtpFechaBaja.Value)

                        ' Runs before LimpiaCampos because the log text is read from the labels
                        ' and combos that are cleared afterwards.
                        CreaBitacora()

                        MessageBox.Show("Movimiento de BAJA actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If

                    ' Runs whenever validation passed, even if the dbENC89 check skipped the
                    ' termination, and uses the fixed option name "BAJAS".
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(FiltroEmpresa.Trim, txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                    _ClaveEnLinea = ""

                    ' Reloads the company tables so the active list and supervisors reflect the
                    ' termination.
                    FiltraPorEmpresa()
					LimpiaCampos()
					txtClave.Text = ""
					txtClave.Focus()
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("btnBaja_Click : " & ex.Message)
		End Try

	End Sub
	''' <summary>
	''' Looks first for a bitmap in the startup folder named "FOTO" plus the worker key, then falls
	''' back to the foto column of dbENC77.
	''' </summary>
	Private Sub LoadPicture_(ByVal ClaveTrabajador As String)

		Dim dtFOTO As DataTable
		Dim CadenaPicture As String

		Try

			CadenaPicture = Application.StartupPath & "\" & CadenaPicture & "FOTO" & ClaveTrabajador & ".bmp"

			If System.IO.File.Exists(CadenaPicture) = True Then
				picFoto.Image = System.Drawing.Image.FromFile(CadenaPicture)
			Else

				dtFOTO = SqlHelper.ExecuteDatatable("SELECT foto FROM dbENC77 WHERE cve107='" & ClaveTrabajador.Trim.Replace("'", "''") & "';", gCONFIG.CONN_STRING_BOOK)

				' No row or a null column leaves the current image unchanged.
				If dtFOTO.Rows.Count > 0 AndAlso Not IsDBNull(dtFOTO.Rows(0)("foto")) Then
					Dim byteBLOBData() As Byte = DirectCast(dtFOTO.Rows(0)("foto"), Byte())
					If Not byteBLOBData Is Nothing Then
						Dim stmBLOBData As New System.IO.MemoryStream(byteBLOBData)
						picFoto.Image = System.Drawing.Image.FromStream(stmBLOBData)
					Else
						picFoto.Image = Nothing
					End If
				End If

			End If

		Catch ex As Exception
			MessageBox.Show("LoadPicture_ : " & ex.Message)
		End Try
	End Sub
	''' <summary>
	''' A disabled classification combo means the chosen reason has no classifications. The
	''' termination is refused, and focus goes to the reason combo so another reason can be picked.
	''' </summary>
	Private Function validaDatos_() As Boolean
		If txtClave.Text.Trim = String.Empty Then
			MessageBox.Show("Indique clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			txtClave.Focus()
			Return False

		ElseIf cmbClasificacion.Enabled = False Then
			MessageBox.Show("Indique clasificacion de baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			cmbTipoBaja.Focus()
			Return False
		Else
			Return True
		End If

	End Function
	''' <summary>
	''' Compares against the movement with the latest fha188 for this worker. The termination date
	''' must be strictly later, so a date on the same day as the last movement is rejected and the
	''' next day is accepted.
	''' </summary>
	Private Function validaUltimoMovimiento_() As Boolean
		Dim dtCurrMOVIMIENTO As DataTable
		Dim rCurrMOVIMIENTO As DataRow
		Dim _TipoAnterior As String
		Dim _FechaAnterior, _FechaImssAnterior As Date
		Dim lResultado As Boolean

		Try

			dtCurrMOVIMIENTO = SqlHelper.ExecuteDatatable("SELECT E.cve139 as CLAVE_TRABAJADOR, D.fha188 As fecha_movimiento, D.fha189 AS fecha_imss, D.cve144 AS tipo_movimiento FROM dbENC89 E INNER JOIN dbDET89 D ON E.NUM_DOC=D.NUM_DOC WHERE (E.NUM_DOC>0) AND (cve139='" & txtClave.Text.Trim.Replace("'", "''") & "') ORDER BY fha188 DESC ", gCONFIG.CONN_STRING_BOOK)

			' A worker with no movements passes.
			If dtCurrMOVIMIENTO.Rows.Count > 0 Then

				rCurrMOVIMIENTO = dtCurrMOVIMIENTO.Rows(0)
				_TipoAnterior = Trim(rCurrMOVIMIENTO("tipo_movimiento"))
				_FechaAnterior = rCurrMOVIMIENTO("fecha_movimiento")
				_FechaImssAnterior = rCurrMOVIMIENTO("fecha_imss")

				If dtpFechaBaja.Value <= _FechaAnterior Then
					MessageBox.Show("No es posible registrar BAJA anterior al movimiento del " _
									& _FechaAnterior.ToShortDateString, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					dtpFechaBaja.Focus()
					lResultado = False
					' Exit Function skips the Return below, so the function's default of False is
					' returned; the Finally block still disposes the table.
					Exit Function
				End If

			End If

			lResultado = True

		Catch ex As Exception
			' An error leaves lResultado False, so a failed query blocks the termination.
			MessageBox.Show("validaUltimoMovimiento_ : " & ex.Message)
		Finally
			If Not dtCurrMOVIMIENTO Is Nothing Then dtCurrMOVIMIENTO.Dispose()
		End Try

		Return lResultado

	End Function
	''' <summary>
	''' Does not clear the combos or release the in-use record; callers release it first when
	''' needed.
	''' </summary>
	Private Sub LimpiaCampos()
		txtClave.Text = ""
		lblNombre.Text = ""
		lblClaveSucursal.Text = ""
		lblDescSucursal.Text = ""
		lblClaveDepto.Text = ""
		lblDescDepto.Text = ""
		lblClavePuesto.Text = ""
		lblDescPuesto.Text = ""
		dtpFechaBaja.Value = Date.Now
		dtpFechaBajaIMSS.Value = Date.Now
		picFoto.Image = Nothing
		btnBaja.Enabled = False
	End Sub
	''' <summary>
	''' The reason catalog is loaded for the worker's own company and its first entry is selected,
	''' then the classifications for that reason are loaded.
	''' </summary>
	Private Sub SetDescripcionesFromCatalgoos()

		Dim rCurrSUCURSAL(), rCurrDEPTO(), rCurrPUESTO() As DataRow
		Dim DescSucursal As String = ""
		Dim DescDepto As String = ""
		Dim DescPuesto As String = ""

		Try

			dtMOTIVOS = CLS_CATALOGOS.GetCatalogoMotivoBaja2(mTRABAJADOR.ClaveCompania.Trim)
			cmbTipoBaja.DataSource = dtMOTIVOS
			cmbTipoBaja.DisplayMember = "descripcion"
			cmbTipoBaja.ValueMember = "clave"
			cmbTipoBaja.SelectedIndex = 0
			_TipoBaja = cmbTipoBaja.SelectedValue

			FiltraClasificacionBaja()
			_ClasificacionBaja = cmbClasificacion.SelectedValue

			' Keys missing from a catalog leave that description blank rather than raising an
			' error.
			rCurrSUCURSAL = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
			If rCurrSUCURSAL.Length > 0 Then DescSucursal = rCurrSUCURSAL(0)("nombre_sucursal")

			rCurrDEPTO = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
			If rCurrDEPTO.Length > 0 Then DescDepto = rCurrDEPTO(0)("nombre_depto")

			rCurrPUESTO = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
			If rCurrPUESTO.Length > 0 Then DescPuesto = rCurrPUESTO(0)("nombre_puesto")

			lblDescSucursal.Text = DescSucursal
			lblDescDepto.Text = DescDepto
			lblDescPuesto.Text = DescPuesto

			' From here on, user changes of reason reload the classifications.
			lContinua2 = True

		Catch ex As Exception
			MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
		End Try

	End Sub
	Private Sub ayudaTrabajadoresByNombre_()

		Dim rCurrTRAB As DataRow

		Try

			' Shows the active workers loaded for the selected company and returns the chosen row,
			' or Nothing when cancelled; only the key box is filled.
			rCurrTRAB = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")

			If Not rCurrTRAB Is Nothing Then
				txtClave.Text = Trim(rCurrTRAB("CLAVE_TRABAJADOR"))
			End If

		Catch ex As Exception
			MessageBox.Show("ayudaTrabajadoresByNombre_ : " & ex.Message)
		End Try

	End Sub
	Private Sub cmbTipoBaja_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoBaja.SelectedIndexChanged
		If lContinua2 Then
			_TipoBaja = cmbTipoBaja.SelectedValue
			FiltraClasificacionBaja()
		End If
	End Sub
	''' <summary>
	''' Classifications depend on both the company and the reason. An empty result disables the
	''' combo, which validaDatos_ then reports.
	''' </summary>
	Private Sub FiltraClasificacionBaja()

		dtCLASIFICACION = CLS_CATALOGOS.GetCatalogoClasificacionBaja2(mTRABAJADOR.ClaveCompania.Trim, _TipoBaja.Trim)
		If Not dtCLASIFICACION Is Nothing AndAlso dtCLASIFICACION.Rows.Count > 0 Then
			cmbClasificacion.DataSource = dtCLASIFICACION
			cmbClasificacion.DisplayMember = "descripcion"
			cmbClasificacion.ValueMember = "clave"
			cmbClasificacion.SelectedIndex = 0
			cmbClasificacion.Enabled = True
		Else
			cmbClasificacion.DataSource = Nothing
			cmbClasificacion.Enabled = False
			_ClasificacionBaja = ""
		End If

	End Sub
	Private Sub CreaBitacora()

		Try
			Dim mPARA As New CLS_PARAMETROS
			' Builds one line describing the termination from the current control values.
			Dim BitaDescripcion As String = "ABC TRABAJADORES, Operacion: " & "BAJA" & ", Trabajador : " & txtClave.Text.Trim

			BitaDescripcion = BitaDescripcion & ", Empresa : " & _ClaveEmpresa.Trim & ", Sucursal : " & lblClaveSucursal.Text.Trim
			BitaDescripcion = BitaDescripcion & ", Departamento : " & lblClaveDepto.Text.Trim & ", Puesto : " & lblClavePuesto.Text.Trim
			BitaDescripcion = BitaDescripcion & ", Motivo Baja : " & cmbTipoBaja.Text.Trim & ", Clasificacion : " & cmbClasificacion.Text.Trim
			BitaDescripcion = BitaDescripcion & ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString.Trim & ", Fecha IMSS : " & dtpFechaBajaIMSS.Value.ToShortDateString.Trim
			BitaDescripcion = BitaDescripcion & ", Afecta Nomina : " & cmbOperacionNomina.Text.Trim

			' Mid is 1-based, so this keeps at most the first 4000 characters and leaves shorter
			' text unchanged.
			BitaDescripcion = Mid(BitaDescripcion, 1, 4000)

			With mPARA
				.Bita_Fecha = Now().Date
				.Bita_Hora = Format(Date.Now, "HH:mm:ss")
				.Bita_Usuario = gUSUARIO.Login.Trim
				.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
				.Bita_Descripcion = BitaDescripcion
				' The machine name comes from the COMPUTERNAME environment variable.
				.Bita_NombrePc = Environ("COMPUTERNAME")
				.InsertBitacoraUsuarios()
			End With
		Catch ex As Exception
			MessageBox.Show("CreaBitacora : " & ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Ignored until Load finishes; after that, picking a company reloads its tables.
	''' </summary>
	Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
		If lContinua3 Then FiltraPorEmpresa()
	End Sub

    ''' <summary>
    ''' Ignored until Load finishes; after that, picking a group reloads its companies, which in
    ''' turn reloads the first company's tables.
    ''' </summary>
    Private Sub cmbGrupo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGrupo.SelectedIndexChanged
        If lContinua3 Then
            FiltraPorGrupo()
        End If
    End Sub

    ''' <summary>
    ''' Releases the in-use record for the key currently typed, then disposes the control.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        If txtClave.Text.Trim <> String.Empty Then
            CLS_TRABAJADOR.ExitTrabajadorenLinea(FiltroEmpresa.Trim, txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
        End If
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Clears the held key after releasing it, so a second call does nothing.
    ''' </summary>
    Private Sub LiberaTrabajadorenLinea()
        If _ClaveEnLinea <> "" Then
            CLS_TRABAJADOR.ExitTrabajadorenLinea(_EmpresaEnLinea, _ClaveEnLinea, gUSUARIO.Login.Trim, "BAJAS")
            _ClaveEnLinea = ""
        End If
    End Sub

    Private _Cerrar As Boolean = False

End Class
End Namespace
