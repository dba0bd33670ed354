' A dialog for capturing or editing one dated entry with daily, monthly and annual amounts, which
' it stores through CLS_GENERAL and logs to a user audit table. The caller sets Operacion and
' RegID before the form loads. On load, every entry starts with today's date and zero amounts;
' when Operacion is "E", TomaDatos instead fills the controls from the stored row. Leaving the
' daily or monthly box recalculates the larger amounts. On Accept, the form checks that the date
' is unique, saves, and logs the result through CreaBitacora, using the _descripcionBITA text that
' each caller builds just before.
Namespace ESPIRIT.CAPTURAS
Public Class NC840011

    ''' <summary>
    ''' Holds the row loaded by TomaDatos; it stays empty outside edit mode, so btnAceptar_Click
    ''' then relies only on the uniqueness check.
    ''' </summary>
    Dim dtUMA As New DataTable
    Private _operacion As String
    Private _RegID As Integer
    ''' <summary>
    ''' Audit text that TomaDatos or btnAceptar_Click assembles immediately before calling
    ''' CreaBitacora.
    ''' </summary>
    Private _descripcionBITA As String

    Property Operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal Value As String)
            _operacion = Value
        End Set
    End Property

    Property RegID() As Integer
        Get
            Return _RegID
        End Get
        Set(ByVal Value As Integer)
            _RegID = Value
        End Set
    End Property

    Private Sub NC840011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()
            SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show("NC840011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A non-modal form is disposed here, while a modal one is left to the caller, which reads
        ' DialogResult Cancel.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        ' These defaults apply to a new entry; in edit mode TomaDatos overwrites them.
        dtpFecha.Value = Now.Date

        txtDiario.Text = "0"
        txtMensual.Text = "0"
        txtAnual.Text = "0"

        If Me.Operacion = "E" Then
            TomaDatos()
        End If
    End Sub

    Private Sub TomaDatos()
        ' Rows(0) assumes GetCatUMA returned a row; if it returned none, the exception surfaces
        ' through the Load handler's message.
        dtUMA = CLS_GENERAL.GetCatUMA(_RegID)
        Dim dtRow As DataRow
        dtRow = dtUMA.Rows(0)

        dtpFecha.Value = CDate(IIf(Not IsDBNull(dtRow("FECHA")), Trim(dtRow("FECHA")), ""))
        txtDiario.Text = IIf(Not IsDBNull(dtRow("IMPORTE_DIARIO")), Trim(dtRow("IMPORTE_DIARIO")), "")
        txtMensual.Text = IIf(Not IsDBNull(dtRow("IMPORTE_MENSUAL")), Trim(dtRow("IMPORTE_MENSUAL")), "")
        txtAnual.Text = IIf(Not IsDBNull(dtRow("IMPORTE_ANUAL")), Trim(dtRow("IMPORTE_ANUAL")), "")

        ' TomaDatos runs only when Operacion is "E", so this text always reads EDITAR and records
        ' the values as loaded.
        _descripcionBITA = "CATALOGO UMA, " & "Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA += ", fecha : " & dtpFecha.Value.ToShortDateString
        _descripcionBITA += ", Importe Diario : " & txtDiario.Text.Trim
        _descripcionBITA += ", Importe Mensual : " & txtMensual.Text.Trim
        _descripcionBITA += ", Importe Anual : " & txtAnual.Text.Trim
        CreaBitacora()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The entry is saved only when no record exists for the chosen date, or when an edited
            ' entry keeps its original date. Otherwise nothing
            ' is written and the user sees the duplicate message.
            If (Me.Operacion = "E" AndAlso dtUMA.Rows.Count > 0 AndAlso Not IsDBNull(dtUMA.Rows(0)("FECHA")) AndAlso CDate(dtUMA.Rows(0)("FECHA")).Date = dtpFecha.Value.Date) OrElse Not CLS_GENERAL.ValidaExisteUMA(dtpFecha.Value) Then
                ' If a box holds text that cannot be converted, such as an empty string or
                ' "1.2.3", CType throws and the Catch reports it, so nothing is saved or logged.
                CLS_GENERAL.ActualizaCatUMA(_RegID, dtpFecha.Value, CType(txtDiario.Text.Trim, Double), CType(txtMensual.Text.Trim, Double), CType(txtAnual.Text.Trim, Double))

                ' The audit text is rebuilt with a GRABAR marker so that the log records the
                ' values as saved.
                _descripcionBITA = "CATALOGO UMA, " & "GRABAR " & "Operacion: " & IIf(Operacion.Trim = "A", "ALTA", "EDITAR")
                _descripcionBITA += ", fecha : " & dtpFecha.Value.ToShortDateString
                _descripcionBITA += ", Importe Diario : " & txtDiario.Text.Trim
                _descripcionBITA += ", Importe Mensual : " & txtMensual.Text.Trim
                _descripcionBITA += ", Importe Anual : " & txtAnual.Text.Trim
                CreaBitacora()

                MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Ya existe registro con la fecha " & dtpFecha.Value.ToShortDateString, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub CreaBitacora()
        Try
            Dim objGrales As New CLS_PARAMETROS

            ' Mid keeps at most the first 2000 characters of the audit text.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            objGrales.Bita_Fecha = Now.Date
            ' The time is logged on a 24-hour clock, for example 14:05:09.
            objGrales.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            objGrales.Bita_Usuario = gUSUARIO.Login.Trim
            objGrales.Bita_Ejecuta = Application.ExecutablePath & "   " & "forma : " & Me.Name
            objGrales.Bita_Descripcion = _descripcionBITA
            objGrales.Bita_NombrePc = Environ("COMPUTERNAME")

            objGrales.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    Private Sub txtDiario_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDiario.KeyPress
        Dim iKeyAscii As Short
        iKeyAscii = Asc(e.KeyChar)

        ' A return of 0 means the key is rejected.
        iKeyAscii = SoloNumeros(iKeyAscii, CType(sender, TextBox).Text)

        If iKeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Backspace (8), the digits and the dot pass unchanged, and any other key returns 0. Several
    ''' dots are accepted, and pasted text is not filtered.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case Else
                If InStr("1234567890.", Chr(Keyascii)) = 0 Then
                    SoloNumeros = 0
                Else
                    SoloNumeros = Keyascii
                End If
        End Select

    End Function

    Private Sub txtDiario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiario.LostFocus
        Dim dblImporteMensual As Double
        Dim dblImporteAnual As Double

        Dim dblImporteDiario As Double
        ' If the text does not parse, the monthly and annual boxes keep their current values.
        If Not Double.TryParse(txtDiario.Text.Trim, dblImporteDiario) Then Exit Sub
        ' The monthly amount is 25 times the daily amount and the annual amount is 12 times the
        ' monthly amount, so a daily 100 gives 2500 and 30000.
        dblImporteMensual = dblImporteDiario * 25
        dblImporteAnual = dblImporteMensual * 12

        txtMensual.Text = dblImporteMensual.ToString
        txtAnual.Text = dblImporteAnual.ToString
    End Sub


    Private Sub txtMensual_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMensual.LostFocus
        Dim dblImporteAnual As Double

        Dim dblImporteMensual As Double
        If Not Double.TryParse(txtMensual.Text.Trim, dblImporteMensual) Then Exit Sub
        ' Typing in the monthly box overwrites only the annual amount, for example 2500 gives
        ' 30000, and leaves the daily amount unchanged.
        dblImporteAnual = dblImporteMensual * 12
        txtAnual.Text = dblImporteAnual.ToString
    End Sub
End Class
End Namespace
