' Asks the user whether the existing payroll calculation for the current period should be deleted
' before switching to a new period, and records the answer in a user log. The caller must set
' company, payroll type and both periods before the form loads, because Load and the accept click
' call Trim on them. Typing is limited to S or N (plus backspace), and the accept button is
' enabled only after one of those letters. Accepting deletes the current period's calculation only
' when the text is "S", then writes the log entry and closes in every case.
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils
Namespace ESPIRIT.CAPTURAS
Public Class NC52A011

    ''' <summary>
    ''' SoloLetrasKey holds the last key code seen by the key filter; _descripcion carries the log
    ''' text from the accept click to CreaBitacora.
    ''' </summary>
    Private _tiponomina, _PeriodoActual, _PeriodoNuevo, _CveEmpresa, SoloLetrasKey, _descripcion As String

    Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Property TipoNomina() As String
        Get
            Return _tiponomina
        End Get
        Set(ByVal Value As String)
            _tiponomina = Value
        End Set
    End Property

    Property PeriodoActual() As String
        Get
            Return _PeriodoActual
        End Get
        Set(ByVal Value As String)
            _PeriodoActual = Value
        End Set
    End Property

    Property PeriodoNuevo() As String
        Get
            Return _PeriodoNuevo
        End Get
        Set(ByVal Value As String)
            _PeriodoNuevo = Value
        End Set
    End Property

    Private Sub NC52A011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Show()


            Label2.Text = "Existe calculo del periodo : " & _PeriodoActual.Trim
            Label3.Text = "Para seleccionar el periodo " & _PeriodoNuevo.Trim & " se borrara el periodo actual " & _PeriodoActual
            ' Accept stays disabled until the key filter sees S, s, N or n.
            btnAceptar.Enabled = False
            txtConfirmar.Focus()
        Catch ex As Exception
            MessageBox.Show("NC52A011_Load : " & ex.Message)
        End Try
    End Sub


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Any other text, such as "N", skips the deletion but still logs and closes.
            If txtConfirmar.Text.Trim = "S" Then
                CLS_CALENDARIOS.BorraCalculoPeriodo(_CveEmpresa.Trim, _tiponomina.Trim, _PeriodoActual.Trim)
                MessageBox.Show("Periodo " & _PeriodoActual.Trim & " Borrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            _descripcion = "CAMBIO PERIODO, " & "Empresa : " & _CveEmpresa.Trim
            _descripcion += ", Nomina : " & _tiponomina.Trim
            _descripcion += ", Borrar Periodo Actual : " & txtConfirmar.Text.Trim
            _descripcion += ", Periodo Actual : " & _PeriodoActual.Trim
            _descripcion += ", Se cambia a : " & _PeriodoNuevo.Trim

            ' Keeps at most the first 4000 characters of the log text.
            _descripcion = Mid(_descripcion, 1, 4000)
            CreaBitacora()
            ' Cancel is returned whether or not a period was deleted.
            DialogResult = DialogResult.Cancel
            Close()
            If Not Modal Then Dispose(True)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub txtConfirmar_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtConfirmar.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        ' A zero result lets the key through; any other value suppresses it.
        tecla = Sololetras(tecla, CType(sender, TextBox).Text)
        If tecla = 0 Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    Function Sololetras(ByVal Keyascii As Short, ByVal texto As String) As Short
        ' Every keystroke, backspace included, disables accept again, so the button reflects only
        ' the last key typed.
        btnAceptar.Enabled = False
        ' Backspace (code 8) leaves the function's return value unassigned, so it returns 0 and
        ' the key is accepted.
        If Keyascii = 8 Then
            SoloLetrasKey = Keyascii
        Else
            If Chr(Keyascii) = "S" Or Chr(Keyascii) = "s" Or Chr(Keyascii) = "N" Or Chr(Keyascii) = "n" Then
                SoloLetrasKey = 0
                btnAceptar.Enabled = True
            Else
                SoloLetrasKey = Keyascii
            End If
            ' Allowed letters return 0; for example "x" (120) returns 120 and is blocked.
            Sololetras = CShort(SoloLetrasKey)
        End If
    End Function

    Private Sub CreaBitacora()
        Try
            Dim tlista As CLS_PARAMETROS
            tlista = New CLS_PARAMETROS
            ' The log entry gets the date, the time as HH:mm:ss, the login, the executable path
            ' with the form name, the description and the machine name before it is inserted.
            tlista.Bita_Fecha = Now.Date
            tlista.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            tlista.Bita_Usuario = gUSUARIO.Login.Trim
            tlista.Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
            tlista.Bita_Descripcion = _descripcion
            tlista.Bita_NombrePc = Environ("COMPUTERNAME")
            tlista.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
