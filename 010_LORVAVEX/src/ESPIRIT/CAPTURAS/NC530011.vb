' A Windows Forms capture screen for one integration factor of a company. When Operacion is "E" it
' loads the stored factor into the controls; otherwise it starts blank with default combo choices.
' Saving checks that key and description are filled, writes the factor through
' CLS_CATALOGOS.ActualizaFactoresIntegracion and logs the action. The calculation button opens
' NC530012 for the same key, company and integra value. Load, save and calculation each fill the
' shared _descripcionBITA text before calling CreaBitacora, so the caller must set ClaveEmpresa,
' and ClaveFactor in "E" mode, before the form loads.
Imports MinetraPresentation


Namespace ESPIRIT.CAPTURAS
Public Class NC530011

    ''' <summary>
    ''' dtFACTORES receives the rows read in TomaDatos for the edited key, and dtFACTORES2 the rows
    ''' read by ValidaExiste for the duplicate check.
    ''' </summary>
    Private dtFACTORES As New DataTable
    Private dtFACTORES2 As New DataTable
    ''' <summary>
    ''' "E" loads an existing factor and "A" makes a successful save reveal the calculation button;
    ''' any other value just starts blank.
    ''' </summary>
    Private _operacion As String
    Private _ClaveFactor As String
    Private _ClaveEmpresa As String
    Private _usuario As String

    ''' <summary>
    ''' Each caller fills this text right before CreaBitacora, which trims it and writes it.
    ''' </summary>
    Private _descripcionBITA As String

#Region "Propiedades"
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal value As String)
            _usuario = value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    Public Property ClaveFactor() As String
        Get
            Return _ClaveFactor
        End Get
        Set(ByVal value As String)
            _ClaveFactor = value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(ByVal value As String)
            _ClaveEmpresa = value
        End Set
    End Property
#End Region


#Region "Inicializacion"
    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

    End Sub
#End Region

    Private Sub NC530011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The button starts hidden; only TomaDatos (with no detail rows) or a save in "A" mode
            ' shows it.
            btnGenerarCal.Visible = False
            ' The form is made visible before data loads so the later txtClave.Focus call acts on
            ' a visible control.
            Me.Show()
            SetCatalogosGenerales()

            txtClave.Focus()
        Catch ex As Exception
            MessageBox.Show("NC530011_Load : " & ex.Message)
        End Try
    End Sub


    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        DialogResult = DialogResult.Cancel
        Close()
        If Not Modal Then Dispose(True)
    End Sub


#Region "Eventos Forma"

    Private Sub SetCatalogosGenerales()
        ' Default integra choice; in edit mode TomaDatos replaces it with the stored value.
        cmbIntegra.SelectedIndex = 0

        If Operacion = "E" Then
            TomaDatos()
        Else
            cmbCategoria.SelectedIndex = 0
        End If

    End Sub

    Private Sub TomaDatos()
        txtClave.Enabled = False

        ' The detail rows only decide whether the calculation button appears; the key is
        ' upper-cased and trimmed as in the header lookup below.
        Dim dtFACTOR_det As DataTable = CLS_CATALOGOS.GetFactoresIntegracionDetalle(_ClaveFactor.ToUpper.Trim)
        dtFACTORES = CLS_CATALOGOS.GetFactoresIntegracion(_ClaveEmpresa.Trim, _ClaveFactor.ToUpper.Trim)


        ' Single quotes are doubled so the key fits inside the Select filter. Index (0) throws
        ' when no row matches, and the load handler's Try reports it.
        Dim lrDatos As DataRow = dtFACTORES.Select("clave = '" & _ClaveFactor.ToUpper.Trim.Replace("'", "''") & "'")(0)
        txtClave.Text = IIf(Not IsDBNull(lrDatos("clave")), Trim(lrDatos("clave")), "")
        txtDescripcion.Text = IIf(Not IsDBNull(lrDatos("descripcion")), Trim(lrDatos("descripcion")), "")
        Dim lsIntegra As String = lrDatos("INTEGRA").ToString
        ' FindStringExact returns -1 for a value not in the list, which leaves the combo with no
        ' selection.
        cmbIntegra.SelectedIndex = cmbIntegra.FindStringExact(lsIntegra.Trim)

        ' Any other category, including an empty one, selects the second item.
        If lrDatos("categoria").ToString.Trim = "CONFIANZA" Then
            cmbCategoria.SelectedIndex = 0
        Else
            cmbCategoria.SelectedIndex = 1
        End If

        ' Existing detail rows hide the calculation; zero rows offer it.
        If dtFACTOR_det.Rows.Count > 0 Then
            btnGenerarCal.Visible = False
        Else
            btnGenerarCal.Visible = True
        End If

        ' On this path Operacion is "E", so the text always reads EDITAR.
        _descripcionBITA = "CATALOGO FACTORES DE INTEGRACION, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & _ClaveEmpresa.Trim
        _descripcionBITA &= ", Factor: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA &= ", Categoria: " & cmbCategoria.Text.Trim
        _descripcionBITA &= ", Integra Prestaciones: " & cmbIntegra.Text.Trim
        'Bitacora
        CreaBitacora()


    End Sub

#End Region


#Region "Validaciones"

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        'VALIDAR CAPTURAS
        If ValidaCapturas() = True Then

            Try
                ' No Operacion check is made here; the same call runs for new and edited factors.
                CLS_CATALOGOS.ActualizaFactoresIntegracion(ClaveEmpresa.Trim _
                                                                               , txtClave.Text.Trim _
                                                                               , txtDescripcion.Text.Trim _
                                                                               , cmbCategoria.Text.Trim _
                                                                               , _usuario _
                                                                               , cmbIntegra.Text.Trim)

                _descripcionBITA = "CATALOGO FACTORES DE INTEGRACION, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA &= ", Empresa: " & _ClaveEmpresa.Trim
                _descripcionBITA &= ", Factor: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim
                _descripcionBITA &= ", Categoria: " & cmbCategoria.Text.Trim
                _descripcionBITA &= ", Integra Prestaciones: " & cmbIntegra.Text.Trim
                ' Bitacora
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' After a save in "A" mode the new factor becomes available for the calculation.
                If Operacion = "A" Then
                    btnGenerarCal.Visible = True
                End If

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' In edit mode the key box is disabled, so in practice this check applies to new keys.
    ''' </summary>
    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        ValidaExiste()

    End Sub

    Private Sub ValidaExiste()

        dtFACTORES2 = CLS_CATALOGOS.GetFactoresIntegracion(_ClaveEmpresa.Trim, txtClave.Text.Trim)
        ' Unlike TomaDatos, the key is not upper-cased here. A match clears the box, so
        ' ValidaCapturas then rejects the empty key.
        If dtFACTORES2.Select("CLAVE='" & txtClave.Text.Trim.Replace("'", "''") & "'").Length > 0 Then

            MessageBox.Show("Factor de Integracion ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            txtClave.Text = ""
            txtClave.Focus()

        End If

    End Sub

    ''' <summary>
    ''' Both checks run even when the first fails, so two messages can appear, and focus ends on the
    ''' last failing box.
    ''' </summary>
    Private Function ValidaCapturas() As Boolean
        Dim flagOK As Boolean = True

        If txtClave.Text.Trim = "" Then
            flagOK = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            txtClave.Focus()
        End If


        If txtDescripcion.Text.Trim = "" Then
            flagOK = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            txtDescripcion.Focus()
        End If



        Return flagOK

    End Function

#End Region


#Region "Generar CALCULO"
    Private Sub btnGenerarCal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerarCal.Click


        ' The form is shown modally and disposed afterwards. The log entry is written once the
        ' dialog closes, whatever happened inside it.
        Dim frmNC530012 As New NC530012
        With frmNC530012
            .clave = txtClave.Text.Trim
            .claveEmpresa = _ClaveEmpresa.Trim
            .usuario = _usuario
            .integra = cmbIntegra.Text.Trim
            .ShowDialog()
            .Dispose()
        End With

        ' Bitacora
        _descripcionBITA = "CATALOGO FACTORES DE INTEGRACION, Operacion: GENERAR INTEGRACION"
        _descripcionBITA &= ", Empresa: " & _ClaveEmpresa.Trim
        _descripcionBITA &= ", Factor: " & txtClave.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA &= ", Categoria: " & cmbCategoria.Text.Trim
        _descripcionBITA &= ", Integra Prestaciones: " & cmbIntegra.Text.Trim
        CreaBitacora()

    End Sub
#End Region


#Region "BITACORA"
    Private Sub CreaBitacora()

        Try

            Dim oParam As New CLS_PARAMETROS

            ' Keeps at most 2000 characters; shorter text passes unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            oParam.Bita_Fecha = Now.Date
            oParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' The logged user comes from gUSUARIO, not from the usuario property.
            oParam.Bita_Usuario = gUSUARIO.Login.Trim
            oParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            oParam.Bita_Descripcion = _descripcionBITA
            oParam.Bita_NombrePc = Environ("COMPUTERNAME")
            oParam.InsertBitacoraUsuarios()

        Catch ex As Exception
            ' A logging failure is only shown, and the calling action still goes on.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
End Namespace
