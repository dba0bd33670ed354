' Lets a user choose a company and set a lock flag for five fixed screens, stored as "SI" or "NO".
' On load the company combo is filled from a catalog filtered by the user's login, and the stored
' locks for the selected company are read into five checkboxes and a master box. Changing the
' company reloads the flags. Pressing Aceptar writes each of the five flags through one reused
' CLS_GENERAL object and logs one audit entry per screen. FiltroEmpresa carries the selected
' company key between loading, saving and reloading, and lcontinua holds back the combo event
' until the first load is done.
Option Explicit On
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Namespace ESPIRIT.CAPTURAS
Public Class NP230010
#Region "Declara variables"

    Dim dtEMPRESA As DataTable
    ''' <summary>
    ''' Company key taken from the combo's ValueMember; it stays Nothing when the catalog returns no
    ''' rows, which TomaBloqueos checks before querying.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim mBLOQUEO As CLS_GENERAL
    ''' <summary>
    ''' Audit text built in btnAceptar_Click and read by CreaBitacora, so it must be set again
    ''' before each call.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Stays False while TomaCatalogo binds the combo, so the SelectedIndexChanged events raised by
    ''' setting DataSource and SelectedIndex are ignored.
    ''' </summary>
    Private lcontinua As Boolean = False
#End Region

    Private Sub NP230010_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        SetCatalogosGenerales()
    End Sub

    Private Sub SetCatalogosGenerales()

        TomaCatalogo()
        ' Set only after binding, then TomaBloqueos runs once explicitly for the first company.
        lcontinua = True
        TomaBloqueos()

    End Sub

    Private Sub TomaCatalogo()
        Try
            dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            ' On an empty or Nothing result the combo stays unbound and FiltroEmpresa remains
            ' Nothing.
            If (Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0) Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Index 0 makes the first company in the catalog the initial filter.
                FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
            End If
        Catch ex As Exception
            MessageBox.Show("TomaCatalogo : " & ex.Message)
        End Try
    End Sub

    Private Sub NP230010_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Saves the five screens in a fixed order, each block overwriting the same mBLOQUEO
    ''' properties. An exception stops the remaining blocks, but the earlier ones are already saved
    ''' and logged. The confirmation appears only after all five succeed. Nothing is saved until
    ''' this button is pressed.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click
        mBLOQUEO = New CLS_GENERAL

        Try
            With mBLOQUEO
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .CvePantalla = "NC250010"
                .DesPantalla = "Captura por Concepto"
                ' Maps the box to "SI" or "NO", the same values TomaBloqueos compares against "SI"
                ' when reading back.
                .BlqPantalla = IIf(chkCapCon.Checked, "SI", "NO")
                .Usuario = gUSUARIO.Login.Trim

                .ActualizaBloqueoPantalla()

                ' For company "01" with the box checked, the text becomes "BLOQUEO PANTALLAS, ,
                ' Empresa: 01, Clave : NC250010, Pantalla: Captura por Concepto, Bloqueo : SI".
                _descripcionBITA = "BLOQUEO PANTALLAS, "
                _descripcionBITA &= ", Empresa: " & Me.FiltroEmpresa.Trim
                _descripcionBITA &= ", Clave : " & .CvePantalla
                _descripcionBITA &= ", Pantalla: " & .DesPantalla
                _descripcionBITA &= ", Bloqueo : " & .BlqPantalla
                ' One audit row per screen, so each save writes five rows.
                CreaBitacora()
            End With

            With mBLOQUEO
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .CvePantalla = "NC260010"
                .DesPantalla = "Captura por Trabajador"
                .BlqPantalla = IIf(chkCapTra.Checked, "SI", "NO")
                .Usuario = gUSUARIO.Login.Trim

                .ActualizaBloqueoPantalla()

                _descripcionBITA = "BLOQUEO PANTALLAS, "
                _descripcionBITA &= ", Empresa: " & Me.FiltroEmpresa.Trim
                _descripcionBITA &= ", Clave : " & .CvePantalla
                _descripcionBITA &= ", Pantalla: " & .DesPantalla
                _descripcionBITA &= ", Bloqueo : " & .BlqPantalla
                CreaBitacora()
            End With

            With mBLOQUEO
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .CvePantalla = "RC330011"
                .DesPantalla = "Interface Reloj"
                .BlqPantalla = IIf(chkIntRel.Checked, "SI", "NO")
                .Usuario = gUSUARIO.Login.Trim

                .ActualizaBloqueoPantalla()

                _descripcionBITA = "BLOQUEO PANTALLAS, "
                _descripcionBITA &= ", Empresa: " & Me.FiltroEmpresa.Trim
                _descripcionBITA &= ", Clave : " & .CvePantalla
                _descripcionBITA &= ", Pantalla: " & .DesPantalla
                _descripcionBITA &= ", Bloqueo : " & .BlqPantalla
                CreaBitacora()
            End With
            With mBLOQUEO
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .CvePantalla = "FORM1"
                .DesPantalla = "Carga PERC / DEDUC"
                .BlqPantalla = IIf(chkPercdeduc.Checked, "SI", "NO")
                .Usuario = gUSUARIO.Login.Trim

                .ActualizaBloqueoPantalla()

                _descripcionBITA = "BLOQUEO PANTALLAS, "
                _descripcionBITA &= ", Empresa: " & Me.FiltroEmpresa.Trim
                _descripcionBITA &= ", Clave : " & .CvePantalla
                _descripcionBITA &= ", Pantalla: " & .DesPantalla
                _descripcionBITA &= ", Bloqueo : " & .BlqPantalla
                CreaBitacora()
            End With

            With mBLOQUEO
                .CveEmpresa = Me.FiltroEmpresa.Trim
                .CvePantalla = "FORM11"
                .DesPantalla = "Carga Tiempo Extra"
                .BlqPantalla = IIf(chkTieExtra.Checked, "SI", "NO")
                .Usuario = gUSUARIO.Login.Trim

                .ActualizaBloqueoPantalla()

                _descripcionBITA = "BLOQUEO PANTALLAS, "
                _descripcionBITA &= ", Empresa: " & Me.FiltroEmpresa.Trim
                _descripcionBITA &= ", Clave : " & .CvePantalla
                _descripcionBITA &= ", Pantalla: " & .DesPantalla
                _descripcionBITA &= ", Bloqueo : " & .BlqPantalla
                CreaBitacora()

            End With
            MessageBox.Show("Registro Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are caught here, so a failed audit insert shows a message but does not stop the save
    ''' loop in btnAceptar_Click.
    ''' </summary>
    Private Sub CreaBitacora()

        Try
            Dim mParBitac As New CLS_PARAMETROS
            ' Keeps at most the first 4000 characters; shorter text is unchanged.
            _descripcionBITA = Mid(_descripcionBITA, 1, 4000)
            mParBitac.Bita_Fecha = Now.Date
            ' Date and time are stored separately, with the time in 24-hour HH:mm:ss form.
            mParBitac.Bita_Hora = Format(Date.Now, "HH:mm:ss")
            mParBitac.Bita_Usuario = gUSUARIO.Login.Trim
            mParBitac.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mParBitac.Bita_Descripcion = _descripcionBITA
            mParBitac.Bita_NombrePc = Environ("COMPUTERNAME")
            mParBitac.InsertBitacoraUsuarios()
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears all five boxes first, so any screen without a stored row shows as unlocked.
    ''' </summary>
    Private Sub TomaBloqueos()

        Dim total_checkeds, total_checkeds_on As Integer
        ' Five matches the number of screen boxes; the master box is checked only when all five
        ' stored rows read "SI".
        total_checkeds = 5
        total_checkeds_on = 0
        chkCapCon.Checked = False
        chkCapTra.Checked = False
        chkIntRel.Checked = False
        chkPercdeduc.Checked = False
        chkTieExtra.Checked = False

        ' With no company the boxes stay cleared and the master box is left as it was.
        If Me.FiltroEmpresa Is Nothing Then Exit Sub

        ' Declared as Object, so Rows and the row fields are read late-bound.
        Dim mDtBloqueo As Object = CLS_CATALOGOS.GetBloqueoPantalla(Me.FiltroEmpresa.Trim)

        ' Rows with other screen keys are ignored. If three of the five rows are "SI", the count
        ' is 3, which is not 5, so the master box ends up unchecked.
        For Each renglon As DataRow In mDtBloqueo.Rows
            If Trim(renglon("CLAVE_PANTALLA")) = "NC250010" Then
                chkCapCon.Checked = IIf(renglon("BLOQUEO") = "SI", True, False)
                total_checkeds_on += IIf(chkCapCon.Checked, 1, 0)
            End If
            If Trim(renglon("CLAVE_PANTALLA")) = "NC260010" Then
                chkCapTra.Checked = IIf(renglon("BLOQUEO") = "SI", True, False)
                total_checkeds_on += IIf(chkCapTra.Checked, 1, 0)
            End If
            If Trim(renglon("CLAVE_PANTALLA")) = "RC330011" Then
                chkIntRel.Checked = IIf(renglon("BLOQUEO") = "SI", True, False)
                total_checkeds_on += IIf(chkIntRel.Checked, 1, 0)
            End If
            If Trim(renglon("CLAVE_PANTALLA")) = "FORM1" Then
                chkPercdeduc.Checked = IIf(renglon("BLOQUEO") = "SI", True, False)
                total_checkeds_on += IIf(chkPercdeduc.Checked, 1, 0)
            End If
            If Trim(renglon("CLAVE_PANTALLA")) = "FORM11" Then
                chkTieExtra.Checked = IIf(renglon("BLOQUEO") = "SI", True, False)
                total_checkeds_on += IIf(chkTieExtra.Checked, 1, 0)
            End If
        Next

        ' Detached so that setting the master box does not copy its value onto the five boxes;
        ' otherwise three loaded locks would all be cleared to match an unchecked master.
        RemoveHandler chkMarcarTodo.CheckedChanged, AddressOf chkMarcarTodo_CheckedChanged
        chkMarcarTodo.Checked = IIf(total_checkeds_on = total_checkeds, True, False)
        AddHandler chkMarcarTodo.CheckedChanged, AddressOf chkMarcarTodo_CheckedChanged

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Before the first load finishes, the event is ignored; after that, each new selection
        ' reloads the flags for that company.
        If lcontinua Then
            FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)
            TomaBloqueos()
        End If
    End Sub

    Private Sub chkMarcarTodo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkMarcarTodo.CheckedChanged
        ' Copies the master box to all five screen boxes when the user clicks it; TomaBloqueos
        ' sets it with this handler detached.
        chkCapCon.Checked = chkMarcarTodo.Checked
        chkCapTra.Checked = chkMarcarTodo.Checked
        chkIntRel.Checked = chkMarcarTodo.Checked
        chkPercdeduc.Checked = chkMarcarTodo.Checked
        chkTieExtra.Checked = chkMarcarTodo.Checked
    End Sub
End Class
End Namespace
