' A Windows form for capturing and editing one minimum-salary catalog record, with daily amounts
' for zones A, B and C, a cap and a border zone, plus an effective date. On load, the fields are
' reset to zero. When Operacion is "E", the record identified by RegID is read and shown.
' Accepting sends every field to CLS_GENERAL.ActualizaCatSalarioMinimo. Both the read and the save
' compose a text in _descripcionBITA, which CreaBitacora then writes as a user audit entry, so
' that field must be filled before each CreaBitacora call.
Namespace ESPIRIT.CAPTURAS
Public Class NC860011
    Inherits System.Windows.Forms.Form
    Dim dtUMA As New System.Data.DataTable
    Dim _operacion As String
    Dim _RegID As Integer
    ''' <summary>
    ''' Shared audit text: TomaDatos and btnAceptar_Click build it, and CreaBitacora cuts it to 2000
    ''' characters and stores it.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' "E" makes the load fetch an existing record; "A" labels audit texts as ALTA, and any other
    ''' value labels them EDITAR.
    ''' </summary>
    Public Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property
    Public Property RegID() As Integer
        Get
            Return _RegID
        End Get
        Set(ByVal Value As Integer)
            _RegID = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NC860011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim res As String
            Call Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim()
            res = "20.1.13.1531"
            sbpMensaje.Text = res.Trim
            ' The form is shown before the catalog is loaded. A failure in TomaDatos, such as an
            ' empty result table where Rows(0) throws, surfaces here as a message box while the
            ' form stays open.
            Me.Show()
            Call SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC860011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Cancel is returned to a caller that opened the form with ShowDialog; a modeless instance
        ' is disposed explicitly after closing.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub
    Private Sub SetCatalogosGenerales()
        dtpFecha.Value = Now.Date
        txtSalarioA.Text = "0"
        txtSalarioB.Text = "0"
        txtSalarioC.Text = "0"
        txtTope.Text = "0"
        txtSalarioF.Text = "0"
        If Operacion = "E" Then
            Call TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()
        dtUMA = CLS_GENERAL.GetCatSalarioMinimo(_RegID)
        ' Only the first returned row is used.
        With dtUMA.Rows(0)
            dtpFecha.Value = IIf(Not IsDBNull(.Item("FECHA")), Trim(.Item("FECHA")), "")
            txtSalarioA.Text = IIf(Not IsDBNull(.Item("SALARIO_A")), Trim(.Item("SALARIO_A")), "")
            txtSalarioB.Text = IIf(Not IsDBNull(.Item("SALARIO_B")), Trim(.Item("SALARIO_B")), "")
            txtSalarioC.Text = IIf(Not IsDBNull(.Item("SALARIO_C")), Trim(.Item("SALARIO_C")), "")
            txtTope.Text = IIf(Not IsDBNull(.Item("SALARIO_TOPE")), Trim(.Item("SALARIO_TOPE")), "")
            txtSalarioF.Text = IIf(Not IsDBNull(.Item("ZONAF")), Trim(.Item("ZONAF")), "")
            ' This runs only for Operacion "E", so the label is always EDITAR here; the load
            ' itself is recorded in the audit trail.
            _descripcionBITA = "Salario Minimo, Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", fecha : " & dtpFecha.Value.ToShortDateString
            _descripcionBITA &= ", Zona A : " & txtSalarioA.Text.Trim
            _descripcionBITA &= ", Zona B : " & txtSalarioB.Text.Trim
            _descripcionBITA &= ", Zona C : " & txtSalarioC.Text.Trim
            _descripcionBITA &= ", Tope : " & txtTope.Text.Trim
            _descripcionBITA &= ", Zona Fronteriza : " & txtSalarioF.Text.Trim
            CreaBitacora()
        End With
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim cSalMin As String
        Try
            cSalMin = IIf(chkSalMin.Checked = True, "SI", "NO")
            ' CDbl throws on blank or non-numeric text such as "" or "1.2.3". The catch then skips
            ' the audit entry and the confirmation, so a log is written only after the update call
            ' returns.
            Call CLS_GENERAL.ActualizaCatSalarioMinimo(_RegID, dtpFecha.Value, CDbl(txtSalarioA.Text.Trim), CDbl(txtSalarioB.Text.Trim), CDbl(txtSalarioC.Text.Trim), CDbl(txtTope.Text.Trim), cSalMin.Trim, CDbl(txtSalarioF.Text.Trim))
            _descripcionBITA = "Salario Minimo, GRABAR Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", fecha : " & dtpFecha.Value.ToShortDateString
            _descripcionBITA &= ", Zona A : " & txtSalarioA.Text.Trim
            _descripcionBITA &= ", Zona B : " & txtSalarioB.Text.Trim
            _descripcionBITA &= ", Zona C : " & txtSalarioC.Text.Trim
            _descripcionBITA &= ", Tope : " & txtTope.Text.Trim
            _descripcionBITA &= ", Zona Fronteriza : " & txtSalarioF.Text.Trim
            _descripcionBITA &= ", Afecta Salarios : " & cSalMin.Trim
            CreaBitacora()
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim beccPA As New CLS_PARAMETROS

            ' Mid is 1-based, so this keeps at most the first 2000 characters.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            beccPA.Bita_Fecha = Now.Date
            beccPA.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            beccPA.Bita_Usuario = gUSUARIO.Login.Trim
            beccPA.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            beccPA.Bita_Descripcion = _descripcionBITA
            beccPA.Bita_NombrePc = Environ("COMPUTERNAME")
            beccPA.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' One handler filters key presses for all five amount boxes; a key mapped to 0 by SoloNumeros
    ''' is swallowed.
    ''' </summary>
    Private Sub txtDiario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSalarioA.KeyPress, txtSalarioB.KeyPress, txtSalarioC.KeyPress, txtTope.KeyPress, txtSalarioF.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, System.Windows.Forms.TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Backspace (8) passes. Otherwise only digits and '.' survive: '5' returns 53, 'a' returns 0.
    ''' The texto argument is not consulted, so repeated dots still get through.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If

        If InStr("1234567890.", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function
    ''' <summary>
    ''' Leaving zone A copies its text to B and C and sets the cap to 25 times A: 100 gives 2500. If
    ''' A does not parse, the cap keeps its previous text while B and C are still overwritten.
    ''' </summary>
    Private Sub txtSalarioA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSalarioA.LostFocus
        txtSalarioB.Text = txtSalarioA.Text
        txtSalarioC.Text = txtSalarioA.Text
        Dim dSalarioA As Double
        If Double.TryParse(txtSalarioA.Text.Trim, dSalarioA) Then
            txtTope.Text = CStr(dSalarioA * 25)
        End If

    End Sub
End Class
End Namespace
