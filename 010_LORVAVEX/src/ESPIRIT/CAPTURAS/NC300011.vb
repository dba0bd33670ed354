' Shows a worker's accumulated-amounts report for a chosen company, fiscal year and period. On
' load, the companies available to the logged-in user fill the company list, and the years for the
' selected company are then loaded. After that, the preset ClaveEmp and Anio values are selected.
' Accept turns the period choice into a table type and month text, then sends the same five
' parameters to the report and its detalles_acumulados subreport before opening the viewer.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CAPTURAS
Public Class NC300011

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtEJERCICIOS As DataTable
    ''' <summary>
    ''' Stays False until the company list is bound, so SelectedIndexChanged events raised while
    ''' binding do not reload years too early.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Company key used to load years; reused later as the report's company parameter.
    ''' </summary>
    Dim FiltroEmpresa As String

    Private _TabAcum, _MesSelect, _claveTrab, _claveEmp As String
    Private _anio As Integer

    Public Property ClaveTrab() As String
        Get
            Return _claveTrab
        End Get
        Set(ByVal Value As String)
            _claveTrab = Value
        End Set
    End Property

    Public Property ClaveEmp() As String
        Get
            Return _claveEmp
        End Get
        Set(ByVal Value As String)
            _claveEmp = Value
        End Set
    End Property

    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property


    ''' <summary>
    ''' ClaveEmp must be set before the form loads. Choosing the company after lContinua is True
    ''' reloads that company's years before Anio is selected.
    ''' </summary>
    Private Sub NC300011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'CARGA CATALOGO DE COMPAÑIAS
        SetCatalogosGenerales_()
        cmbEmpresa.SelectedValue = _claveEmp.Trim()
        cmbEjercicio.SelectedValue = _anio

    End Sub

    Private Sub SetCatalogosGenerales_()

        cmbMeses.SelectedIndex = 0

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' With no companies, the company list and Accept stay disabled and lContinua stays False.
        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then

                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

                cmbEmpresa.SelectedIndex = 0
                HabilitaDesa(True)
                lContinua = True
                ' Called directly because the SelectedIndexChanged handler was skipped during
                ' binding.
                FiltraPorEmpresa()
            Else
                HabilitaDesa(False)
            End If
        Else
            HabilitaDesa(False)
        End If

    End Sub


    Private Sub NC300011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, like Tab.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim FilAdcTrab As String
        Dim rptACUMTrab As NC300011_R2
        Dim objReporte As CR_VISOR
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            _MesSelect = cmbMeses.Text.ToUpper.Trim

            ' Indexes 0–11 give "M" with the full month text, 12–17 give "B" with the text cut to
            ' 10 characters, and 18 gives "A".
            If cmbMeses.SelectedIndex >= 0 And cmbMeses.SelectedIndex <= 11 Then
                _TabAcum = "M"
            ElseIf cmbMeses.SelectedIndex >= 12 And cmbMeses.SelectedIndex <= 17 Then
                _TabAcum = "B"
                _MesSelect = Mid(cmbMeses.Text.ToUpper.Trim, 1, 10)
            ElseIf cmbMeses.SelectedIndex = 18 Then
                _TabAcum = "A"
            End If


            ' For example, key 0042 gives (CLAVE_TRABAJADOR IN ('0042')). Doubling quotes turns
            ' O'X into 'O''X'.
            FilAdcTrab = "(CLAVE_TRABAJADOR IN ('" & _claveTrab.Trim.Replace("'", "''") & "'))"

            rptACUMTrab = New NC300011_R2

            rptACUMTrab.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
            rptACUMTrab.SetParameterValue("@EJERCICIO", CInt(cmbEjercicio.Text.Trim))
            rptACUMTrab.SetParameterValue("@FILTRO_TRAB", FilAdcTrab.Trim)
            rptACUMTrab.SetParameterValue("@MES", _MesSelect)
            rptACUMTrab.SetParameterValue("@TABACUM", _TabAcum.Trim)

            'SE PASS LOS PARAMETROS A LAS TABLAS QUE ESTAN CONFIGURADAS CON QUERY EN EL OBJETO REPORTE DE CR
            rptACUMTrab.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim, "detalles_acumulados")
            rptACUMTrab.SetParameterValue("@EJERCICIO", CInt(cmbEjercicio.Text.Trim), "detalles_acumulados")
            rptACUMTrab.SetParameterValue("@FILTRO_TRAB", FilAdcTrab.Trim, "detalles_acumulados")
            rptACUMTrab.SetParameterValue("@MES", _MesSelect, "detalles_acumulados")
            rptACUMTrab.SetParameterValue("@TABACUM", _TabAcum.Trim, "detalles_acumulados")

            objReporte = New CR_VISOR
            ' Logon runs before the source is assigned. ShowDialog blocks until the viewer closes,
            ' and only then does Finally dispose both objects.
            objReporte.ReporteLogon(rptACUMTrab)
            objReporte.crvVisor.ReportSource = rptACUMTrab
            objReporte.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            ' Runs on success or error and re-enables both buttons.
            If Not objReporte Is Nothing Then objReporte.Dispose()
            If Not rptACUMTrab Is Nothing Then rptACUMTrab.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        ' SelectedValue holds CLAVE_COMPANIA because of the ValueMember set when binding.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtEJERCICIOS = CLS_GENERAL.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Cancel is not affected.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

End Class
End Namespace
