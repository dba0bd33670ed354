' Windows form that records hours against a class for a company key and a CveMaestro key in the
' period shown in txtPeriodo, and computes the total as class cost times hours. On load it asks
' CLS_GENERAL for the class list, binds it to cmbClases and shows the selected class's cost. In
' edit mode ("E") it then loads the stored record by idReg. btnAceptar saves through
' CLS_GENERAL.ActualizaCapturasMaestros and writes a log entry. The caller must set Operacion,
' CveEmpresa and CveMaestro, plus idReg for editing, before the form loads.
Namespace ESPIRIT.CAPTURAS
Public Class NC850011

    Private _operacion As String
    Private _cveempresa As String
    Private _Maestro As String
    Private _CveMaestro As String
    ''' <summary>
    ''' Log text, rebuilt before each CreaBitacora call.
    ''' </summary>
    Private _descripcionBITA As String
    Private _idReg As Integer
    Private dtCLASES As DataTable = New DataTable
    Private dtREGISTRO As DataTable = New DataTable
    ''' <summary>
    ''' Stays False until loading ends, so combo selection changes made while binding or filling the
    ''' record do not overwrite the cost or the total.
    ''' </summary>
    Private _lcontinua As Boolean = False
    ''' <summary>
    ''' Class filter passed to the catalog query: "C" when adding, "T" for any other operation.
    ''' </summary>
    Private _consultaClases As String

    Public Property idReg() As Integer
        Get
            Return _idReg
        End Get
        Set(ByVal Value As Integer)
            _idReg = Value
        End Set
    End Property

    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property CveMaestro() As String
        Get
            Return _CveMaestro
        End Get
        Set(ByVal Value As String)
            _CveMaestro = Value
        End Set
    End Property

    Public Property Maestro() As String
        Get
            Return _Maestro
        End Get
        Set(ByVal Value As String)
            _Maestro = Value
        End Set
    End Property

    Private Sub NC850011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            _consultaClases = IIf(Operacion = "A", "C", "T")
            SetCatalogosGenerales()
            ' If anything above throws, this stays False and changing the class never
            ' recalculates.
            _lcontinua = True
        Catch ex As Exception
            MessageBox.Show("NC850011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal form is left for its caller to dispose; only a modeless one is disposed here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()

        ' _cveempresa and _CveMaestro must be set, or Trim throws and Load reports the error.
        dtCLASES = CLS_GENERAL.GetClasesCapturasMaestros(_cveempresa.Trim, _CveMaestro.Trim, txtPeriodo.Text.Trim, _consultaClases.Trim)
        If Not dtCLASES Is Nothing AndAlso dtCLASES.Rows.Count > 0 Then
            cmbClases.DataSource = dtCLASES
            cmbClases.DisplayMember = "NOM_COMPLETO"
            cmbClases.ValueMember = "CLAVE_CLASE"
            ' The change event this raises is ignored while _lcontinua is False, so the cost is
            ' loaded explicitly on the next line.
            cmbClases.SelectedIndex = 0
            TomaCostoClase()
        Else
            cmbClases.DataSource = Nothing
        End If

        ' Runs after the list is bound, so the stored class can be matched against the combo
        ' values.
        If Operacion = "E" Then
            TomaDatos()
        End If

    End Sub

    Private Sub TomaDatos()
        dtREGISTRO = CLS_GENERAL.GetMovimientosMaestrosID(_idReg)
        ' Takes the first row with that ID and throws if none exists. Null columns default to an
        ' empty string or 0.
        Dim Registro As DataRow = dtREGISTRO.Select("ID = " & _idReg)(0)
        Dim CveClase As String = If(Not IsDBNull(Registro.Item("CLAVE_CLASE")), Trim(Registro.Item("CLAVE_CLASE")), "")
        Dim Costo As Double = If(Not IsDBNull(Registro.Item("COSTO")), CDbl(Registro.Item("COSTO")), 0.0)
        Dim Horas As Double = If(Not IsDBNull(Registro.Item("NUM_HORAS")), CDbl(Registro.Item("NUM_HORAS")), 0.0)
        Dim Total As Double = If(Not IsDBNull(Registro.Item("TOTAL")), CDbl(Registro.Item("TOTAL")), 0.0)
        ' Because _lcontinua is still False here, the stored COSTO and TOTAL are kept rather than
        ' replaced by the class's current cost.
        cmbClases.SelectedValue = CveClase.Trim
        ' For example, 1234.5 is shown as "1,234.50".
        txtCosto.Text = Format(Costo, "###,##0.00")
        txtHoras.Text = Format(Horas, "###,##0.00")
        txtTotal.Text = Format(Total, "###,##0.00")

        ' An EDITAR log entry is written just for opening a record, before any save.
        _descripcionBITA = "CAPTURA MAESTROS - HORAS, Operacion: EDITAR"
        _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
        _descripcionBITA &= ", Maestro: " & txtMaestro.Text.Trim
        _descripcionBITA &= ", Nomina: " & txtNomina.Text.Trim
        _descripcionBITA &= ", Periodo: " & txtPeriodo.Text.Trim
        _descripcionBITA &= ", Clase: " & cmbClases.SelectedValue.ToString.Trim & " - " & cmbClases.Text.Trim
        _descripcionBITA &= ", Costo: " & txtCosto.Text.Trim
        _descripcionBITA &= ", Horas: " & txtHoras.Text.Trim
        _descripcionBITA &= ", Total: " & txtTotal.Text.Trim
        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            ' Saves the total as shown in txtTotal. It is recalculated when txtHoras loses
            ' focus or the class changes.
            CLS_GENERAL.ActualizaCapturasMaestros(CveEmpresa.Trim, _CveMaestro.Trim, txtPeriodo.Text.Trim, cmbClases.SelectedValue.ToString.Trim, CDbl(txtHoras.Text.Trim), CDbl(txtCosto.Text.Trim), CDbl(txtTotal.Text.Trim))
            ' Any operation other than "A" is logged as EDITAR.
            _descripcionBITA = "CAPTURA MAESTROS - HORAS, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA &= ", Maestro: " & txtMaestro.Text.Trim
            _descripcionBITA &= ", Nomina: " & txtNomina.Text.Trim
            _descripcionBITA &= ", Periodo: " & txtPeriodo.Text.Trim
            _descripcionBITA &= ", Clase: " & cmbClases.SelectedValue.ToString.Trim & " - " & cmbClases.Text.Trim
            _descripcionBITA &= ", Costo: " & txtCosto.Text.Trim
            _descripcionBITA &= ", Horas: " & txtHoras.Text.Trim
            _descripcionBITA &= ", Total: " & txtTotal.Text.Trim
            CreaBitacora()
            MessageBox.Show("Registro Actualizado", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Returns Cancel, the same result btnCerrar gives.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            If Not Me.Modal Then Me.Dispose(True)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim _DatosParametros As New CLS_PARAMETROS
            ' Keeps at most the first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            _DatosParametros.Bita_Fecha = Now.Date
            _DatosParametros.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            _DatosParametros.Bita_Usuario = gUSUARIO.Login.Trim
            _DatosParametros.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
            _DatosParametros.Bita_Descripcion = _descripcionBITA
            _DatosParametros.Bita_NombrePc = Environ("COMPUTERNAME")
            ' A failure here is only shown, so a save already made in btnAceptar stays in place.
            _DatosParametros.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbClases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbClases.SelectedIndexChanged
        If _lcontinua Then
            TomaCostoClase()
            ' The total is recalculated only once some hours have been entered.
            If txtHoras.Text.Trim <> String.Empty Then
                CalculaTotal()
            End If
        End If
    End Sub

    Private Sub TomaCostoClase()
        Dim foundRows() As DataRow
        Dim CveClase As String = cmbClases.SelectedValue

        ' Finds the selected class's row in the bound table. It throws if nothing is bound or no
        ' row matches.
        foundRows = CType(cmbClases.DataSource, DataTable).Select("CLAVE_CLASE = '" & CveClase.Trim & "'")
        txtCosto.Text = Format(foundRows(0).Item("COSTO"), "###,##0.00")
    End Sub

    Private Sub txtHoras_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtHoras.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))

        ' The selected text is left out, since the key typed replaces it.
        Keyascii = SoloNumeros(Keyascii, CType(sender, TextBox).Text.Remove(CType(sender, TextBox).SelectionStart, CType(sender, TextBox).SelectionLength))
        ' SoloNumeros returns 0 to reject the key.
        If Keyascii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        ' Backspace (8) always passes.
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
        Else
            ' Only digits and one decimal point are allowed. With texto "12.5", typing "." returns
            ' 0 and typing "7" returns 55 unchanged.
            If InStr("1234567890.", Chr(Keyascii)) = 0 Then
                Keyascii = 0
            ElseIf Chr(Keyascii) = "." AndAlso InStr(texto, ".") > 0 Then
                Keyascii = 0
            End If
            SoloNumeros = Keyascii
        End If
    End Function

    Private Sub txtHoras_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHoras.LostFocus
        If txtHoras.Text.Trim = String.Empty Then
            ' An empty value becomes "0" so the conversion in CalculaTotal does not fail.
            txtHoras.Text = "0"
        End If
        CalculaTotal()
    End Sub

    Private Sub CalculaTotal()
        Dim Total As Double
        ' CDbl accepts the grouped text that Format produces. Cost "1,250.00" times hours "3.5"
        ' gives 4375, which is shown as "4,375.00".
        Total = CDbl(txtCosto.Text.Trim) * CDbl(txtHoras.Text.Trim)
        txtTotal.Text = Format(Total, "###,##0.00")
    End Sub

End Class
End Namespace
