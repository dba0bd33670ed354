' Captures one payroll discount per worker and concept, spread over several pay periods, and
' stores it as a single dbENC197 row keyed by Cve314 (worker) and Cve315 (concept). On load the
' active-worker table is fetched. Leaving the worker box checks the key against that table and
' fills in name, department, post and photo. Leaving the concept box checks the concept in
' dbENC49, records both keys and, if a row already exists for the pair, fills the amount fields
' from it. Saving rewrites that row from the fields, so both keys must be set before saving.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.Funciones

Namespace ESPIRIT.CAPTURAS

#Region " Ventana NC0100 - DESCUENTOS QUE APLICARAN EN LA NOMINA EMPEZANDO DEL DIA COMO PRIMER DESCUENTO, SEGUNDO DESCUENTO, TERCERO DEPENDE DEL NUMERO DE PAGOS O DESCUENTOS "

Public Class NC390010
#Region " Variables private  "
    ''' <summary>
    ''' Filled once by SetCatalogosGenerales on load; the worker-key check and both lookups read
    ''' dtTRABAJADORES.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable, dtCONCEPTOS As DataTable
    Dim mCONCEPTOS As CLS_CONCEPTO, mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' These keys identify the dbENC197 row; the LostFocus handlers set them and btnGrabar_Click
    ''' reads them, throwing and showing an error if they are still Nothing.
    ''' </summary>
    Private _CLAVE_TRABAJADOR As String, _CLAVE_CONCEPTO As String
    ''' <summary>
    ''' While False, txtClaveTrabajador_LostFocus skips validation, so moving focus into the lookup
    ''' window does not reject a half-typed key.
    ''' </summary>
    Dim lContinua As Boolean = True
#End Region
#Region " Propiedades "
    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property
    Public Property ClaveConcepto() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#Region " Cargar Inicio del Form "
    Private Sub NC390010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales()
    End Sub
#End Region
#Region " Procedimientos para la pantalla  "
    Private Sub NC390010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control as Tab does, which also fires the LostFocus
        ' checks.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' While none of its discounts is applied, the balance is the whole total.
            If CInt(lblAplicados.Text) = 0 Then lblSaldo.Text = Format(CDbl(txtMontoTotal.Text), "0.00")
            ' The batch deletes and then inserts, replacing any saved row for the pair; when none
            ' exists the DELETE matches nothing, so one command covers both new and existing
            ' discounts.
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand("DELETE FROM dbENC197 WHERE Cve314=@Cve314 and Cve315=@Cve315; " &
                    "INSERT INTO dbENC197 (Cve314, Cve315, MONTO_TOTAL, PERIODOS, DESCUENTO, PERIODO_INICIO, APLICAR, SALDO, APLICADOS) " &
                    "VALUES (@Cve314, @Cve315, @MONTO_TOTAL, @PERIODOS, @DESCUENTO, @PERIODO_INICIO, @APLICAR, @SALDO, @APLICADOS)", cn)
                ' Both keys are trimmed only here, so stray spaces typed in the boxes never reach
                ' the saved row.
                cmd.Parameters.AddWithValue("@Cve314", _CLAVE_TRABAJADOR.Trim())
                cmd.Parameters.AddWithValue("@Cve315", _CLAVE_CONCEPTO.Trim())
                cmd.Parameters.AddWithValue("@MONTO_TOTAL", CDbl(txtMontoTotal.Text))
                cmd.Parameters.AddWithValue("@PERIODOS", CInt(txtPeriodos.Text))
                cmd.Parameters.AddWithValue("@DESCUENTO", CDbl(txtDescuento.Text))
                cmd.Parameters.AddWithValue("@PERIODO_INICIO", txtPeriodoInicio.Text.Trim())
                ' APLICAR is stored as the text SI or NO, which LoadConcepto_ compares against
                ' when reading it back.
                cmd.Parameters.AddWithValue("@APLICAR", IIf(chkAplicarDeduccion.Checked, "SI", "NO"))
                cmd.Parameters.AddWithValue("@SALDO", CDbl(lblSaldo.Text))
                cmd.Parameters.AddWithValue("@APLICADOS", CInt(lblAplicados.Text))
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' An empty or non-numeric amount, period or counter box fails conversion before the
            ' command runs, so nothing is written.
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub
    Private Sub txtClaveTrabajador_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub
#Region " Teclas para Pantalla "
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Validation is suppressed only while the lookup is open and switched back on
            ' afterwards.
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub
    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lContinua Then
                If txtClaveTrabajador.Text.Trim() <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' Single quotes are doubled for DataTable.Select filter syntax; a key typed as
                    ' A'1 becomes the literal 'A''1'.
                    If dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClaveTrabajador.Text.Trim().Replace("'", "''") & "'").Length > 0 Then
                        _CLAVE_TRABAJADOR = txtClaveTrabajador.Text.Trim()
                        LoadTrabajador_(txtClaveTrabajador.Text.Trim())
                    Else
                        ' An unknown key is cleared and focus returns to the box, so the worker
                        ' must be valid before moving on.
                        MessageBox.Show("Clave del Trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtClaveTrabajador.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub
#End Region
    Private Sub SetCatalogosGenerales()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosTabla()
    End Sub
    ''' <summary>
    ''' The data comes from the ClaveTrabajador argument, but the photo path uses _CLAVE_TRABAJADOR,
    ''' which the caller sets to the same key just before.
    ''' </summary>
    Private Sub LoadTrabajador_(ByVal ClaveTrabajador As String)
        Dim mTRABAJADOR As CLS_TRABAJADOR, sRuta As String
        Try
            mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexBasico(ClaveTrabajador)
            With mTRABAJADOR
                txtClaveTrabajador.Text = .Clave
                lblPaterno.Text = .Paterno
                lblMaterno.Text = .Materno
                lblNombre.Text = .Nombre
                lblDepto.Text = .ClaveDepartamento
                lblPuesto.Text = .ClavePuesto
                ' The photo is expected as FOTO plus the worker key with a .bmp extension under
                ' the application's startup folder; if the file is missing, the picture is
                ' cleared.
                sRuta = Application.StartupPath & "\" & sRuta & "FOTO" & _CLAVE_TRABAJADOR & ".bmp"
                ' The old image is kept until the new one is shown and only then disposed;
                ' Image.FromFile keeps its file open until the image is disposed.
                Dim imgAnterior As Image = picFoto.Image
                If System.IO.File.Exists(sRuta) Then
                    picFoto.Image = Image.FromFile(sRuta)
                Else
                    picFoto.Image = Nothing
                End If
                If imgAnterior IsNot Nothing Then imgAnterior.Dispose()
            End With
            mTRABAJADOR = Nothing
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub
    Private Sub ayudaTrabajadores_()
        Try
            Dim dr As DataRow
            ' Unlike ayudaTrabajadoresByNombre_, this lookup starts from the key already typed in
            ' the box.
            dr = ayudaF4x_(dtTRABAJADORES, Me.txtClaveTrabajador.Text, "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not dr Is Nothing Then Me.txtClaveTrabajador.Text = dr("CLAVE_TRABAJADOR")
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
    Private Sub txtClaveConcepto_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveConcepto.LostFocus
        Try
            ' An empty concept only shows a warning; the keys and fields stay as they were.
            If txtClaveConcepto.Text = String.Empty Then
                MessageBox.Show("Favor de teclear un concepto valido")
            Else
                Dim dt As DataTable, dr As DataRow

                dt = New DataTable
                ' The concept must exist in dbENC49 under Cve93; its txt79 column supplies the
                ' description shown.
                Using da As New SqlDataAdapter("Select * from dbENC49 where Cve93=@Cve93", gCONFIG.CONN_STRING_SIST)
                    da.SelectCommand.Parameters.AddWithValue("@Cve93", txtClaveConcepto.Text)
                    da.Fill(dt)
                End Using
                If dt.Rows.Count > 0 Then
                    dr = dt.Rows(0)
                    _CLAVE_CONCEPTO = txtClaveConcepto.Text
                    ' Both keys are recorded together here, so the worker key used on save is
                    ' whatever the worker box holds at this moment.
                    _CLAVE_TRABAJADOR = txtClaveTrabajador.Text
                    lblDescConcepto.Text = dr("txt79")
                    dt = New DataTable
                    Using da As New SqlDataAdapter("Select * from dbENC197 where Cve314=@Cve314 and Cve315=@Cve315", gCONFIG.CONN_STRING_SIST)
                        da.SelectCommand.Parameters.AddWithValue("@Cve314", txtClaveTrabajador.Text)
                        da.SelectCommand.Parameters.AddWithValue("@Cve315", ClaveConcepto)
                        da.Fill(dt)
                    End Using
                    ' A saved row for this worker and concept is loaded into the fields; when
                    ' there is none, the fields keep their current contents for a new entry.
                    If dt.Rows.Count > 0 Then
                        LoadConcepto_(_CLAVE_CONCEPTO, _CLAVE_TRABAJADOR)
                    End If
                Else
                    MessageBox.Show("La clave del concepto no existe")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus_ : " & ex.Message)
        End Try
    End Sub
    Private Sub LoadConcepto_(ByVal ClaveConcepto As String, ByVal ClaveTrabajador As String)
        Try
            Dim dt As New DataTable
            Using da As New SqlDataAdapter("Select * from dbENC197 where Cve314=@Cve314 and Cve315=@Cve315", gCONFIG.CONN_STRING_SIST)
                da.SelectCommand.Parameters.AddWithValue("@Cve314", ClaveTrabajador)
                da.SelectCommand.Parameters.AddWithValue("@Cve315", ClaveConcepto)
                da.Fill(dt)
            End Using
            With dt.Rows(0)
                txtMontoTotal.Text = Format(.Item("MONTO_TOTAL"), "0.00")
                txtPeriodos.Text = .Item("PERIODOS")
                txtDescuento.Text = Format(.Item("DESCUENTO"), "0.00")
                txtPeriodoInicio.Text = .Item("PERIODO_INICIO")
                ' The checkbox is ticked only when APLICAR is exactly SI; any other stored text
                ' leaves it unticked.
                chkAplicarDeduccion.Checked = (.Item("APLICAR") = "SI")
                lblSaldo.Text = Format(.Item("SALDO"), "0.00")
                ' The applied count comes back as saved, so a later save keeps the stored balance
                ' unless the count is zero.
                lblAplicados.Text = .Item("APLICADOS")
            End With
        Catch ex As Exception
            MessageBox.Show("LoadConcepto_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' An empty search text makes the lookup start from the whole catalog, and the chosen key is
    ''' trimmed before it is placed in the box.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim dr As DataRow
            dr = ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not dr Is Nothing Then Me.txtClaveTrabajador.Text = Trim(dr("CLAVE_TRABAJADOR"))
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region

End Class

#End Region

End Namespace
