' A Windows form that creates or edits a company's payment-frequency record: its code,
' description, current period, category, ISPT table, calendar-lock flags and absence-notice
' settings. The caller sets the public properties before showing the form, and Load reads
' Operacion: "E" loads the existing row through TomaDatos, while any other value starts a blank
' entry. Accept validates the inputs, saves through CLS_PERIODO.ActualizaFrecuenciasPago and
' writes an audit entry via CreaBitacora. _tope_ause (the absence cap) is recomputed whenever the
' category changes, and lcontinua stays False until Load finishes so the period-change check does
' not run while combos are being filled. Separate modal dialogs handle calendar generation,
' confirmation of a period change and receipt setup.
Imports System.Data.OleDb
Imports Procnasa.CLASES.CONEXION
Imports Procnasa.CLASES.GLOBALES

Namespace ESPIRIT.CAPTURAS
Public Class NC520011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the frequency rows read in TomaDatos; the row for the current TipoNomina supplies
    ''' every edit-mode value.
    ''' </summary>
    Private dtFRECUENCIAS As New DataTable
    ''' <summary>
    ''' Holds the lookup result that ValidaExiste uses to detect a duplicate frequency code.
    ''' </summary>
    Private dtFRECUENCIAS2 As New DataTable
    Private dtTABLASISPT As New DataTable
    ''' <summary>
    ''' The caller must set these properties before Show, because Load and TomaDatos call Trim on
    ''' _CveEmpresa and _tiponomina without checking for Nothing.
    ''' </summary>
    Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
    End Property
    Property DesEmpresa() As String
        Get
            Return _DesEmpresa
        End Get
        Set(ByVal value As String)
            _DesEmpresa = value
        End Set
    End Property
    ''' <summary>
    ''' "E" means edit an existing frequency; audit text records "A" as ALTA and any other value as
    ''' EDITAR.
    ''' </summary>
    Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property
    Property TipoNomina() As String
        Get
            Return _tiponomina
        End Get
        Set(ByVal value As String)
            _tiponomina = value
        End Set
    End Property
    Private _operacion As String
    Private _tiponomina As String
    Private _PeriodoActual As String
    Private cve_concepto As String
    Private _usuario As String
    Private _DiasPeriodo As Integer
    Private _CveEmpresa As String
    Private _DesEmpresa As String
    ''' <summary>
    ''' Stays False until Load finishes, so SelectedIndex and SelectedValue changes made while
    ''' combos are filled do not call ValidaDatosPeriodo.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' The period shown when the form opened; ValidaDatosPeriodo compares each new selection
    ''' against it.
    ''' </summary>
    Private _periodoActualSeleccionado As String
    Private RespuestaPer As String
    Private _descripcionBITA As String
    ''' <summary>
    ''' The highest absence count txtTopeAuse may hold for the current category, for example 6 for
    ''' SEMANAL or 30 for MENSUAL.
    ''' </summary>
    Private _tope_ause As Integer

    'Descripción: Crea una instancia de la clase
    'Inputs     :
    'Returns    :
    'Modifica   :
    'LLamada    : Ninguno
    Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NC520011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Mensaje As String
        Try
            Mensaje = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Mensaje = "19.10.1.1018"
            sbpMensaje.Text = Mensaje.Trim
            btnGenerarCal.Visible = False



            chkBloquea.Checked = False
            cmbTipoBloquea.Enabled = False
            cmbTipoBloquea.SelectedIndex = 0
            ChkAplicaAvisoAuse.Checked = False
            chkAplicaSepD.Checked = True
            chkAplicaSubs.Checked = True
            chkAplicaDiasN.Checked = False
            chkAplicaSDaño.Checked = False

            ' The form is shown before the catalogs load, so it is visible while the queries run.
            Me.Show()

            SetCatalogosGenerales()
            ' Turned on only after SetCatalogosGenerales, so the period combo's programmatic
            ' selections made in TomaDatos never start a period-change confirmation.
            lcontinua = True
            txtFrecuencia.Focus()
        Catch ex As Exception
            MessageBox.Show("NC520011_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Non-modal instances are disposed here; callers that use ShowDialog dispose the form
        ' themselves, as this form does with its own child dialogs.
        DialogResult = DialogResult.Cancel
        Close()
        If Not Modal Then Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        dtTABLASISPT = CLS_PERIODO.GetTablasISPT()
        cmbTablaISPT.DataSource = dtTABLASISPT
        cmbTablaISPT.DisplayMember = "DESCRIPCION"
        cmbTablaISPT.ValueMember = "CLAVE"
        ' Selecting index 0 assumes GetTablasISPT returned at least one row; an empty table would
        ' throw here and Load's handler would show the message.
        cmbTablaISPT.SelectedIndex = 0

        ' Hides the SepD checkbox in edit mode, but cmbCategoria_SelectedIndexChanged later sets
        ' its visibility again from the category.
        chkAplicaSepD.Visible = CBool(IIf(Operacion = "E", False, True))
        If Operacion = "E" Then
            TomaDatos()
        Else
            cmbPeriodos.Visible = False
            Label4.Visible = False
            _PeriodoActual = ""
            ' In create mode this assignment raises cmbCategoria_SelectedIndexChanged, which sets
            ' _DiasPeriodo to 7 and _tope_ause to 6 for the first entry.
            cmbCategoria.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Edit-mode loader: fills the combos and check boxes from the stored frequency row, then
    ''' records the values as loaded in the audit log.
    ''' </summary>
    Private Sub TomaDatos()
        txtFrecuencia.Enabled = False
        Dim dtPeriodos As DataTable
        Dim dr As DataRow
        Dim lperiodos As Boolean = True

        dtFRECUENCIAS = CLS_PERIODO.GetFrecuenciasPago(_CveEmpresa.Trim, _tiponomina.Trim)
        dtPeriodos = CLS_PERIODO.GetFrecuenciasPeriodos(_CveEmpresa.Trim, _tiponomina.Trim)
        ' A frequency that already has periods shows the period combo and hides the category; one
        ' without periods hides the combo and offers calendar generation.
        If dtPeriodos.Rows.Count > 0 Then
            cmbPeriodos.DataSource = dtPeriodos
            cmbPeriodos.DisplayMember = "Periodo"
            cmbPeriodos.ValueMember = "Periodo"
            cmbPeriodos.SelectedIndex = 0
            Label5.Visible = False
            cmbCategoria.Visible = False
        Else
            lperiodos = False
            btnGenerarCal.Visible = True
            Label4.Visible = False
            cmbPeriodos.Visible = False
            Label5.Visible = True
            cmbCategoria.Visible = True
        End If
        ' Takes the first row whose code matches TipoNomina; if none matches, indexing (0) throws
        ' and Load's handler shows the error.
        dr = dtFRECUENCIAS.Select("frecuencia = '" + _tiponomina.ToUpper.Trim() + "'")(0)

        txtFrecuencia.Text = IIf(Not IsDBNull(dr("frecuencia")), Trim(dr("frecuencia")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(dr("DESCRIPCION")), Trim(dr("DESCRIPCION")), "")

        If lperiodos Then
            ' Only runs when periods exist, because the combo was never bound otherwise.
            cmbPeriodos.SelectedValue = IIf(Not IsDBNull(dr("PeriodoActual")), Trim(dr("PeriodoActual")), "")
        End If

        ' A null ISPT table falls back to the value "99" for the combo selection.
        cmbTablaISPT.SelectedValue = If(Not IsDBNull(dr("tabla_ispt")), Trim(dr("tabla_ispt")), "99")

        ' Read after the SelectedValue assignment, so it holds the stored current period, or an
        ' empty string when no periods exist.
        _periodoActualSeleccionado = cmbPeriodos.Text

        ' Setting SelectedIndex also raises cmbCategoria_SelectedIndexChanged, which sets the same
        ' cap through ValidachkAplicaAviso; an unknown category leaves both the combo and the cap
        ' unchanged.
        If Trim(dr("CATEGORIA")) = "SEMANAL" Then
            cmbCategoria.SelectedIndex = 0
            _tope_ause = 6
        ElseIf Trim(dr("CATEGORIA")) = "DECENAL" Then
            cmbCategoria.SelectedIndex = 1
            _tope_ause = 10
        ElseIf Trim(dr("CATEGORIA")) = "CATORCENAL" Then
            cmbCategoria.SelectedIndex = 2
            _tope_ause = 14
        ElseIf Trim(dr("CATEGORIA")) = "QUINCENAL" Then
            cmbCategoria.SelectedIndex = 3
            _tope_ause = 16
        ElseIf Trim(dr("CATEGORIA")) = "MENSUAL" Then
            cmbCategoria.SelectedIndex = 4
            _tope_ause = 30
        End If

        ' Null lock columns default to "NO" for the lock flags and to "P" for the lock type, the
        ' same values a new record starts with.
        Dim Bloquea As String = If(Not IsDBNull(dr("BLOQUEACAL")), Trim(dr("BLOQUEACAL")), "NO")
        Dim BloqueaTipo As String = If(Not IsDBNull(dr("BLOQUEATIPO")), Trim(dr("BLOQUEATIPO")), "P")
        Dim BloqueaAN As String = If(Not IsDBNull(dr("BLOQUEAAANT")), Trim(dr("BLOQUEAAANT")), "NO")

        chkBloquea.Checked = IIf(Bloquea = "SI", True, False)
        chkBloqueaAnteriores.Checked = IIf(BloqueaAN = "SI", True, False)
        ChkAplicaAvisoAuse.Checked = IIf(dr("APLICA_AVISO_AUSE") = "SI", True, False)
        txtTopeAuse.Text = dr("TOPE_AVISO_AUSE")
        chkAplicaSubs.Checked = IIf(dr("APLICA_SUBS") = "SI", True, False)
        chkAplicaDiasN.Checked = IIf(dr("APLICA_MES_NAT") = "SI", True, False)
        chkAplicaSDaño.Checked = IIf(dr("APLICA_SD_AIA") = "SI", True, False)
        ' Called after the aviso checkbox is set, so txtTopeAuse is enabled or disabled to match
        ' the loaded value.
        Call ValidachkAplicaAviso()

        ' Lock types map to combo positions: P→0, C→1, A→2; btnAceptar_Click reverses this mapping
        ' when saving.
        If BloqueaTipo = "P" Then
            cmbTipoBloquea.SelectedIndex = 0
        ElseIf BloqueaTipo = "C" Then
            cmbTipoBloquea.SelectedIndex = 1
        ElseIf BloqueaTipo = "A" Then
            cmbTipoBloquea.SelectedIndex = 2
        End If


        _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, Operacion: " + IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
        _descripcionBITA += ", Tipo Nomina: " + txtFrecuencia.Text.Trim + "-" + txtDescripcion.Text.Trim
        _descripcionBITA += ", Periodo Actual: " + cmbPeriodos.Text.Trim
        _descripcionBITA += ", Categoria: " + cmbCategoria.Text.Trim
        _descripcionBITA += ", Tabla ISPT: " + cmbTablaISPT.Text.Trim
        _descripcionBITA += ", Bloquea Calendario : " + Bloquea.Trim()
        _descripcionBITA += ", Tipo Bloquea : " + BloqueaTipo.Trim
        _descripcionBITA += ", Bloquea Cal. Anteriores : " + BloqueaAN.Trim
        _descripcionBITA += ", Aplica Ausentismos : " & IIf(ChkAplicaAvisoAuse.Checked, "SI", "NO")
        _descripcionBITA += ", Tope Ausentismo : " + txtTopeAuse.Text.Trim
        _descripcionBITA += ", Aplica Subsidio  : " & IIf(chkAplicaSubs.Checked, "SI", "NO")
        _descripcionBITA += ", Aplica Dias Naturales : " & IIf(chkAplicaDiasN.Checked, "SI", "NO")
        _descripcionBITA += ", Aplica SD Actual Inicio Año  : " & IIf(chkAplicaSDaño.Checked, "SI", "NO")

        Call CreaBitacora()
    End Sub
    ''' <summary>
    ''' Saves only when ValidaCapturas passes; any exception from the save or from building the
    ''' audit text is shown and the form stays open.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim lBloquea As String
        Dim lBloqueaAn As String
        Dim ltipoBloquea As String
        If ValidaCapturas() Then
            Try

                ' The period is sent only when its combo is visible, so in create mode an empty
                ' period is saved.
                _PeriodoActual = ""
                If cmbPeriodos.Visible Then
                    If cmbPeriodos.Text.Trim <> "" Then _PeriodoActual = cmbPeriodos.Text.Trim
                End If

                lBloquea = IIf(chkBloquea.Checked, "SI", "NO")
                lBloqueaAn = IIf(chkBloqueaAnteriores.Checked, "SI", "NO")

                If cmbTipoBloquea.SelectedIndex = 0 Then
                    ltipoBloquea = "P"
                ElseIf cmbTipoBloquea.SelectedIndex = 1 Then
                    ltipoBloquea = "C"
                ElseIf cmbTipoBloquea.SelectedIndex = 2 Then
                    ltipoBloquea = "A"
                End If

                ' An empty cap saves as 0; otherwise the digits are converted, for example "12"
                ' becomes 12.
                Dim ltope_ause As Integer = If(txtTopeAuse.Text.Trim = String.Empty, 0, CDbl(txtTopeAuse.Text))
                CLS_PERIODO.ActualizaFrecuenciasPago(_CveEmpresa.Trim, txtFrecuencia.Text.Trim, txtDescripcion.Text.Trim, _PeriodoActual.Trim,
                                                     cmbCategoria.Text.Trim, _usuario, cmbTablaISPT.SelectedValue, lBloquea.Trim,
                                                     ltipoBloquea.Trim, lBloqueaAn.Trim, IIf(ChkAplicaAvisoAuse.Checked, "SI", "NO"), ltope_ause, IIf(chkAplicaSepD.Checked, "SI", "NO"),
                                                     IIf(chkAplicaSubs.Checked, "SI", "NO"), IIf(chkAplicaDiasN.Checked, "SI", "NO"), IIf(chkAplicaSDaño.Checked, "SI", "NO"))

                _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, GRABAR Operacion: " + IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
                _descripcionBITA += ", Tipo Nomina: " + txtFrecuencia.Text.Trim + "-" + txtDescripcion.Text.Trim
                _descripcionBITA += ", Periodo Actual: " + cmbPeriodos.Text.Trim
                _descripcionBITA += ", Categoria: " + cmbCategoria.Text.Trim
                _descripcionBITA += ", Tabla ISPT: " + cmbTablaISPT.Text.Trim
                _descripcionBITA += ", Bloquea Calendario : " + lBloquea.Trim()
                _descripcionBITA += ", Tipo Bloquea : " + ltipoBloquea.Trim
                _descripcionBITA += ", Bloquea Cal. Anteriores : " + lBloqueaAn.Trim
                _descripcionBITA += ", Aplica Ausentismos : " & IIf(ChkAplicaAvisoAuse.Checked, "SI", "NO")
                _descripcionBITA += ", Tope Ausentismo : " + txtTopeAuse.Text.Trim
                _descripcionBITA += ", Aplica SepD: " & IIf(chkAplicaSepD.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Subsidio  : " & IIf(chkAplicaSubs.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica Dias Naturales : " & IIf(chkAplicaDiasN.Checked, "SI", "NO")
                _descripcionBITA += ", Aplica SD Actual Inicio de Año : " & IIf(chkAplicaSDaño.Checked, "SI", "NO")

                ' CreaBitacora handles its own exceptions, so a logging failure still shows the
                ' confirmation message below.
                Call CreaBitacora()
                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' After a new frequency is saved, the calendar button appears so periods can be
                ' generated for it.
                If Operacion = "A" Then
                    btnGenerarCal.Visible = True
                End If

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " + ex.Message)
            End Try
        End If
    End Sub

    Private Sub txtFrecuencia_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrecuencia.LostFocus
        ValidaExiste()
    End Sub
    ''' <summary>
    ''' Reads the rows for the typed code, escaping single quotes so a code such as O'X stays valid
    ''' in the Select filter, and clears the field if the code already exists.
    ''' </summary>
    Private Sub ValidaExiste()
        Dim lfrecuencia As String = txtFrecuencia.Text.Trim
        dtFRECUENCIAS2 = CLS_PERIODO.GetFrecuenciasPago(_CveEmpresa.Trim, txtFrecuencia.Text.Trim)
        If dtFRECUENCIAS2.Select("frecuencia='" + txtFrecuencia.Text.Trim.Replace("'", "''") + "'").Length > 0 Then
            MessageBox.Show("Frecuencia de Pago ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtFrecuencia.Text = ""
            txtFrecuencia.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Checks every rule without stopping at the first failure, so several messages can appear and
    ''' focus ends on the last field that failed.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        ValidaCapturas = True
        If txtFrecuencia.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Frecuencia", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtFrecuencia.Focus()
        End If
        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
        End If


        ' Compares the cap against _tope_ause; with SEMANAL, for example, 7 fails because the
        ' limit is 6.
        If txtTopeAuse.Text.Trim <> "" AndAlso CDbl(txtTopeAuse.Text) > _tope_ause Then
            ValidaCapturas = False
            MessageBox.Show("No puede capturar mas de " & _tope_ause & " ausentismos.")
            txtTopeAuse.Focus()
        End If

    End Function

    ''' <summary>
    ''' Opens the calendar generator modally with the current inputs, then logs the request once the
    ''' dialog closes, whatever happened inside it.
    ''' </summary>
    Private Sub btnGenerarCal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGenerarCal.Click
        Dim f_NC450011 As New NC450011
        With f_NC450011
            .TipoNomina = txtFrecuencia.Text.Trim
            .Descripcion = txtDescripcion.Text.Trim
            .Categoria = cmbCategoria.Text.Trim
            .usuario = _usuario
            .CveEmpresa = _CveEmpresa.Trim
            .AplicaSepD = chkAplicaSepD.Checked
            .AplicaMesN = chkAplicaDiasN.Checked
            .ShowDialog()
            .Dispose()
        End With
        _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, Operacion: GENERAR PERIODOS"
        _descripcionBITA += ", Empresa: " + CveEmpresa.Trim
        _descripcionBITA += ", Tipo Nomina: " + txtFrecuencia.Text.Trim + "-" + txtDescripcion.Text.Trim
        _descripcionBITA += ", Periodo Actual: " + cmbPeriodos.Text.Trim
        _descripcionBITA += ", Categoria: " + cmbCategoria.Text.Trim
        _descripcionBITA += ", Aplica SepD: " & IIf(chkAplicaSepD.Checked, "SI", "NO")
        _descripcionBITA += ", Aplica Mes Nat.: " & IIf(chkAplicaDiasN.Checked, "SI", "NO")

        Call CreaBitacora()
    End Sub
    ''' <summary>
    ''' Resets the optional checkboxes on every change: SepD and SD Año are shown only for SEMANAL
    ''' and Días Naturales only for MENSUAL. Hidden boxes keep their checked state, and that state
    ''' is still saved.
    ''' </summary>
    Private Sub cmbCategoria_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCategoria.SelectedIndexChanged

        chkAplicaSepD.Visible = False
        chkAplicaSDaño.Visible = False
        chkAplicaDiasN.Visible = False

        If cmbCategoria.Text.Trim = "SEMANAL" Then
            _DiasPeriodo = 7
            chkAplicaSepD.Visible = True
            chkAplicaSDaño.Visible = True
        ElseIf cmbCategoria.Text.Trim = "DECENAL" Then
            _DiasPeriodo = 10
        ElseIf cmbCategoria.Text.Trim = "CATORCENAL" Then
            _DiasPeriodo = 14
        ElseIf cmbCategoria.Text.Trim = "QUINCENAL" Then
            _DiasPeriodo = 15
        ElseIf cmbCategoria.Text.Trim = "MENSUAL" Then
            _DiasPeriodo = 30
            chkAplicaDiasN.Visible = True
        End If
        Call ValidachkAplicaAviso()


    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        If lcontinua Then ValidaDatosPeriodo()
    End Sub

    ''' <summary>
    ''' Only when the selection differs from the period loaded at open does it query the calculation
    ''' status of that original period, and it opens NC52A011 for confirmation if the status is
    ''' "SI".
    ''' </summary>
    Private Sub ValidaDatosPeriodo()
        Dim f_NC52A011 As NC52A011
        If _periodoActualSeleccionado.Trim <> cmbPeriodos.Text.Trim Then
            Dim dt_valida As DataTable = CLS_CALENDARIOS.ValidaCalculoPeriodo(_CveEmpresa.Trim, txtFrecuencia.Text.Trim, _periodoActualSeleccionado.Trim)
            ' Takes the first row with a non-empty CALCULO; if no such row exists, indexing (0)
            ' throws an exception that this handler does not catch.
            Dim dr As DataRow = dt_valida.Select("CALCULO <> ''")(0)
            Dim lcalculo As String = IIf(Not IsDBNull(dr("CALCULO")), Trim(dr("CALCULO")), "NO")
            If lcalculo = "SI" Then
                f_NC52A011 = New NC52A011
                With f_NC52A011
                    .TipoNomina = txtFrecuencia.Text.Trim
                    .CveEmpresa = _CveEmpresa.Trim
                    .PeriodoActual = _periodoActualSeleccionado.Trim
                    .PeriodoNuevo = cmbPeriodos.Text.Trim
                    .ShowDialog()
                    ' The text typed in the confirmation dialog is read before Dispose and stored
                    ' in RespuestaPer.
                    RespuestaPer = .txtConfirmar.Text.Trim
                    .Dispose()
                End With
            End If
        End If


    End Sub
    ''' <summary>
    ''' Appends one row to the user audit log with date, time, login, executable path plus form name
    ''' and machine name. It reports its own errors rather than passing them back to the caller.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim Cat_Reg As New CLS_PARAMETROS

            ' Cuts the description to its first 2000 characters before storing it.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            Cat_Reg.Bita_Fecha = Now.Date
            Cat_Reg.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            Cat_Reg.Bita_Usuario = gUSUARIO.Login.Trim
            Cat_Reg.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            Cat_Reg.Bita_Descripcion = _descripcionBITA
            Cat_Reg.Bita_NombrePc = Environ("COMPUTERNAME")
            Cat_Reg.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Opens receipt configuration for the company and the TipoNomina property value, and the
    ''' labels show the codes with their descriptions.
    ''' </summary>
    Private Sub btnConfigRecibos_Click(sender As Object, e As EventArgs) Handles btnConfigRecibos.Click
        Dim objForma As New NC520012
        With objForma
            .CveEmp = _CveEmpresa.Trim
            .CveNom = _tiponomina.Trim
            .Label7.Text = _CveEmpresa.Trim + " - " + _DesEmpresa.Trim
            .Label8.Text = txtFrecuencia.Text.Trim + " - " + txtDescripcion.Text.Trim
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Private Sub chkBloquea_CheckedChanged(sender As Object, e As EventArgs) Handles chkBloquea.CheckedChanged
        cmbTipoBloquea.Enabled = chkBloquea.Checked
    End Sub

    ''' <summary>
    ''' Passes each key through SoloNumeros; a result of 0 marks the key handled, so it never
    ''' reaches the text box.
    ''' </summary>
    Private Sub txtTopeAuse_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopeAuse.KeyPress

        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        Keyascii = CShort(SoloNumeros(Keyascii, CType(sender, TextBox).Text))
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Lets backspace (8) and the digits 0–9 through unchanged and returns 0 for anything else; for
    ''' example "5" returns 53 and "a" returns 0.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                SoloNumeros = 0
            Else
                SoloNumeros = Keyascii
            End If
        End If

    End Function

    Private Sub ChkAplicaAvisoAuse_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAplicaAvisoAuse.CheckedChanged
        Call ValidachkAplicaAviso()
    End Sub
    ''' <summary>
    ''' Enables the cap field with its checkbox and maps category positions 0–4 to caps 6, 10, 14,
    ''' 16 and 30; an index outside 0–4, such as -1, keeps the previous cap.
    ''' </summary>
    Private Sub ValidachkAplicaAviso()
        Label7.Enabled = CBool(IIf(ChkAplicaAvisoAuse.Checked, True, False))
        txtTopeAuse.Enabled = CBool(IIf(ChkAplicaAvisoAuse.Checked, True, False))

        If cmbCategoria.SelectedIndex = 0 Then
            _tope_ause = 6
        ElseIf cmbCategoria.SelectedIndex = 1 Then
            _tope_ause = 10
        ElseIf cmbCategoria.SelectedIndex = 2 Then
            _tope_ause = 14
        ElseIf cmbCategoria.SelectedIndex = 3 Then
            _tope_ause = 16
        ElseIf cmbCategoria.SelectedIndex = 4 Then
            _tope_ause = 30
        End If
    End Sub
End Class
End Namespace
