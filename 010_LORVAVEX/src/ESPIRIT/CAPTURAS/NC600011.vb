' A Windows form for adding or editing one cost center of a company, linked to a trust chosen from
' a combo box. On load it fills the trust list, and when Operacion is "E" it reads the existing
' record into the fields, locks the key and writes a log entry. Accept reads the company's
' replica_cat flag, validates the fields, saves them through a new CLS_GENERAL with
' ActualizaCentroCosto and logs the save. Leaving the key box checks whether that key already
' exists. The caller must set CveEmpresa, usuario, Operacion and, for editing, cveCcosto before
' the form loads, because Load reads them.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPTURAS
Public Class NC600011
    ''' <summary>
    ''' Holds the record loaded for editing; dtCENTROCOSTOS2 holds the lookup done by the existence
    ''' check.
    ''' </summary>
    Dim dtCENTROCOSTOS As New DataTable
    Dim dtCENTROCOSTOS2 As New DataTable

    Dim dtFIDEICOMISOS As New DataTable

    Private _operacion As String
    Private _usuario As String
    Private _cveempresa As String
    Private _cveCcosto As String
    ''' <summary>
    ''' Log text built just before each CreaBitacora call, which cuts it to 2000 characters.
    ''' </summary>
    Private _descripcionBITA As String


    Dim mCENTROCOSTO As CLS_GENERAL

#Region "PROPIEDADES"

    Public Property usuario() As String
        Get
            usuario = _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Operacion = _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            CveEmpresa = _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property cveCcosto() As String
        Get
            cveCcosto = _cveCcosto
        End Get
        Set(ByVal Value As String)
            _cveCcosto = Value
        End Set
    End Property

#End Region

    Private Sub NC600011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Any failure while loading the catalogs, such as an unset CveEmpresa or an empty
            ' trust list, ends here in a message box and leaves the form open.
            Show()

            SetCatalogosGenerales()

            txtcveCcosto.Focus()

        Catch ex As Exception
            MessageBox.Show("NC600011_Load : " + ex.Message)

        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' A modal caller reads Cancel to tell a close from a save; only a modeless form is
        ' disposed here.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()

        dtFIDEICOMISOS = CLS_GENERAL.GetCatFideicomisos(_cveempresa.Trim(), "*", "N")
        cmbFideicomiso.DataSource = dtFIDEICOMISOS
        cmbFideicomiso.DisplayMember = "DESCRIPCION2"
        cmbFideicomiso.ValueMember = "CLAVE"
        ' An empty trust table makes index 0 invalid, so this throws and Load reports it.
        cmbFideicomiso.SelectedIndex = 0

        ' Any other value, such as "A", leaves the fields blank for a new entry.
        If Operacion = "E" Then
            TomaDatos()
        End If

    End Sub

    Private Sub TomaDatos()
        Dim cveFID As String

        ' The key is locked in edit mode, so the save keeps the same cost center key.
        txtcveCcosto.Enabled = False
        dtCENTROCOSTOS = CLS_GENERAL.GetCatCentroCosto(_cveempresa.ToUpper.Trim, _cveCcosto.ToUpper.Trim)
        ' Takes the first row whose cve1 matches the trimmed, upper-cased key; with no match,
        ' index 0 throws and Load reports it.
        Dim Ren As DataRow = dtCENTROCOSTOS.Select("cve1 = '" & _cveCcosto.ToUpper.Trim & "'")(0)
        txtcveCcosto.Text = IIf(IsDBNull(Ren("cve1")) = False, Trim(Ren("cve1")), "")
        txtDescripcion.Text = IIf(IsDBNull(Ren("txt1")) = False, Trim(Ren("txt1")), "")
        txtCuenta.Text = IIf(IsDBNull(Ren("cve2")) = False, Trim(Ren("cve2")), "")
        ' A null trust key falls back to "0" before it is matched against the combo's CLAVE
        ' values.
        cveFID = IIf(IsDBNull(Ren("CVE_FIDEICOMISO")) = False, Trim(Ren("CVE_FIDEICOMISO")), "0")
        cmbFideicomiso.SelectedValue = cveFID.Trim()
        ' Only "A" gives ALTA; this method runs only for "E", so the label here is EDITAR.
        _descripcionBITA = "CATALOGO CENTROS DE COSTO, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA += ", Centro de Costo: " & txtcveCcosto.Text.Trim & "-" & txtDescripcion.Text.Trim
        _descripcionBITA += ", Cuenta: " & txtCuenta.Text.Trim
        _descripcionBITA += ", Fideicomiso: " & cmbFideicomiso.Text.Trim

        ' Logs that an existing record was opened, before any change is made.
        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim dtEmpresa As New DataTable
        Dim consulta As String
        Dim sqlConn As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand

        consulta = "select replica_cat from dbENC102 where (cve153 = @cve153)"
        Dim ReplicaDB As String = "NO"
        Try
        sqlConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        sqlConn.Open()
        sqlCmd = New SqlClient.SqlCommand
        sqlCmd.Connection = sqlConn
        ' The timeout is in seconds, so 30000 allows over eight hours.
        sqlCmd.CommandTimeout = 30000
        sqlCmd.CommandType = CommandType.Text
        sqlCmd.CommandText = consulta
        sqlCmd.Parameters.AddWithValue("@cve153", CveEmpresa.Trim)
        Dim da As New SqlDataAdapter(sqlCmd)
        da.Fill(dtEmpresa)
        If Not dtEmpresa Is Nothing Then
            If dtEmpresa.Rows.Count > 0 Then
                ' The first row's replica_cat replaces the default "NO"; with no row, "NO" stays.
                ReplicaDB = dtEmpresa.Rows(0)("replica_cat")
            End If
        End If
        sqlConn.Close()
        sqlCmd.Dispose()
        dtEmpresa.Dispose()
        da.Dispose()
        sqlConn.Dispose()
        Catch ex As Exception
            ' A failed lookup stops the method before validation or saving.
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
            Exit Sub
        End Try

        mCENTROCOSTO = New CLS_GENERAL

        ' Validation runs after the replica lookup, so an empty key still costs one query.
        If (ValidaCapturas() = False) Then
            Exit Sub
        End If

        Try
            With mCENTROCOSTO
                .CveCentroCosto = txtcveCcosto.Text.Trim
                .CveEmpresa = _cveempresa.Trim
                .Descripcion = txtDescripcion.Text.Trim
                .Cuenta = txtCuenta.Text.Trim
                .Usuario = _usuario.Trim
                ' SelectedValue is the CLAVE column of the chosen trust.
                .CveFideicomiso = cmbFideicomiso.SelectedValue
            End With

            ' The same call saves both new and edited records; Operacion changes only the log
            ' text.
            mCENTROCOSTO.ActualizaCentroCosto()

            _descripcionBITA = "CATALOGO CENTROS DE COSTO, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Centro de Costo: " & txtcveCcosto.Text.Trim & "-" & txtDescripcion.Text.Trim
            _descripcionBITA += ", Cuenta: " & txtCuenta.Text.Trim
            ' The replica flag is used only in this log text.
            _descripcionBITA += ", Replica Cat.: " & ReplicaDB.Trim
            CreaBitacora()

            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub ValidaExiste()
        Dim cveCcosto As String = txtcveCcosto.Text.Trim

        dtCENTROCOSTOS2 = CLS_GENERAL.GetCatCentroCosto(_cveempresa.ToUpper.Trim, txtcveCcosto.Text.Trim)
        ' Apostrophes are doubled for the filter expression, so key O'1 becomes 'O''1'. On a match
        ' the box is cleared and focused again.
        If dtCENTROCOSTOS2.Select("cve1='" & txtcveCcosto.Text.Trim.Replace("'", "''") & "'").Length > 0 Then
            MessageBox.Show("El Centro de Costo ya Existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveCcosto.Text = ""
            txtcveCcosto.Focus()
            Exit Sub

        End If
    End Sub

    Private Function ValidaCapturas() As Boolean
        ' Checks the key, then the description, and stops at the first empty one, focusing that
        ' box.
        ValidaCapturas = True

        If txtcveCcosto.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtcveCcosto.Focus()
            Exit Function
        End If

        If txtDescripcion.Text.Trim = "" Then
            ValidaCapturas = False
            MessageBox.Show("Debe capturar : Descripcion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDescripcion.Focus()
            Exit Function
        End If

        Return ValidaCapturas
    End Function

    ''' <summary>
    ''' In WinForms, LostFocus fires before a click on Accept, so an existing key is cleared first
    ''' and ValidaCapturas then rejects the empty key.
    ''' </summary>
    Private Sub txtcveCcosto_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcveCcosto.LostFocus
        ValidaExiste()
    End Sub

    Private Sub CreaBitacora()
        Dim mbita As CLS_PARAMETROS
        Try
            mbita = New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters of the text.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            mbita.Bita_Fecha = Now.Date
            ' Date and time are stored separately, with the time in 24-hour format.
            mbita.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            mbita.Bita_Usuario = gUSUARIO.Login.Trim
            mbita.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mbita.Bita_Descripcion = _descripcionBITA
            ' The machine name is read from the COMPUTERNAME environment variable.
            mbita.Bita_NombrePc = Environ("COMPUTERNAME")
            mbita.InsertBitacoraUsuarios()
        Catch ex As Exception
            ' A logging failure only shows a message, so a save that has already happened is kept.
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

End Class
End Namespace
