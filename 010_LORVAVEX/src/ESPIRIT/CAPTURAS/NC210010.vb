' Hosts the worker maintenance screen, where buttons are shown or hidden according to the current
' user's permissions. Each button either swaps one operation panel into pnlPrincipal or opens a
' dialog directly. The five panel fields hold at most one live panel at a time, because every
' button disposes and clears the others before creating or reusing its own. When a panel raises
' AceptarClick, the matching handler reads the chosen worker key and company from it, opens
' NC100010 or NC110010 modally, and then clears and refocuses the key box.
' CLS_TRABAJADOR.ExitTrabajadorenLinea is called when the Bajas panel is torn down with a key
' entered, and on exit whenever that panel exists.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.CAPTURAS
    Partial Public Class NC210010

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            'Agregar cualquier inicialización después de la llamada a InitializeComponent()

        End Sub

        Dim dtTrabajadores As DataTable
        Dim dtTrabajadoresRe As DataTable
        Dim dtTrabajadoresCo As New DataTable("Trab")

        Dim dtTiposBajas As DataTable
        Dim daTRABAJADORESCO As New CLS_DATA

        ''' <summary>
        ''' Panel fields: each is Nothing until its button creates it, and is disposed and reset to
        ''' Nothing when another operation's button is clicked. WithEvents lets the AceptarClick
        ''' handlers below stay bound as the CTRL_TRABAJADORES fields are reassigned.
        ''' </summary>
        Private WithEvents usrBAJAS As CTRL_BAJAS
        Private WithEvents usrMODIFICACION As CTRL_TRABAJADORES
        Private WithEvents usrREINGRESO As CTRL_TRABAJADORES
        Private WithEvents usrCONSULTA As CTRL_TRABAJADORES
        Private WithEvents usrCORRECCION As CTRL_TRABAJADORES
        ''' <summary>
        ''' Company key taken from the correction panel; only ControlCorrecciones_Click writes and
        ''' reads it.
        ''' </summary>
        Dim FiltroEmpresa As String
        ''' <summary>
        ''' Applies permissions before the user can act; a failure here is reported in a message
        ''' box.
        ''' </summary>
        Private Sub NC210010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Try
                SetPermisivos()
            Catch Ex As Exception
                MessageBox.Show("NC210010_Load : " & Ex.Message)
            End Try


            ' Set after SetPermisivos and outside its Try, so the F4 hint appears even when
            ' permission loading fails.
            sbpMensaje.Text = "<F4>Busqueda por Nombre"

        End Sub
        ''' <summary>
        ''' Enter behaves like Tab: ProcessTabKey(True) moves focus forward in tab order, so fields
        ''' can be filled by pressing Enter.
        ''' </summary>
        Private Sub NC210010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
        End Sub
        ''' <summary>
        ''' Name of the last chosen operation; each button sets it, and the panel it creates
        ''' receives a copy through its Operacion property.
        ''' </summary>
        Dim Operacion As String
        ''' <summary>
        ''' Altas uses no panel. It disposes every open panel, releasing the Bajas key first, then
        ''' opens NC100010 in mode "A".
        ''' </summary>
        Private Sub btnAltas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAltas.Click
            lblEncabezado.Text = "ABC DE TRABAJADORES"
            Operacion = "ALTAS"
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    ' Runs only when a key is typed in the Bajas panel. For example, with key
                    ' "123" entered, this passes the selected company, "123", the trimmed login
                    ' and "BAJAS" before the panel is disposed.
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If

            If usrMODIFICACION IsNot Nothing Then
                usrMODIFICACION.Dispose()
                usrMODIFICACION = Nothing
            End If

            If usrREINGRESO IsNot Nothing Then
                usrREINGRESO.Dispose()
                usrREINGRESO = Nothing
            End If

            If usrCONSULTA IsNot Nothing Then
                usrCONSULTA.Dispose()
                usrCONSULTA = Nothing
            End If
            If usrCORRECCION IsNot Nothing Then
                usrCORRECCION.Dispose()
                usrCORRECCION = Nothing
            End If

            ' The label is shown, and DoEvents lets it paint before ShowDialog blocks this
            ' handler; it is hidden again once the dialog closes.
            lblMensaje.Visible = True
            Application.DoEvents()
            Dim FrmTrabajadorA As New NC100010
            With FrmTrabajadorA
                .ModoOperacion = "A"
                .Titulo = "       ALTA DE TRABAJADORES"
                ' An empty FiltroEmpresa is passed here, whereas the AceptarClick handlers pass
                ' the company selected in their panel.
                .FiltroEmpresa = ""
                .ShowDialog()
            End With
            lblMensaje.Visible = False
        End Sub
        Private Sub btnBajas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBajas.Click
            lblEncabezado.Text = "BAJA DE TRABAJADORES"
            Operacion = "BAJAS"
            ' The current panel is released and disposed on every Bajas click, so the check below
            ' is always true and each click builds a new CTRL_BAJAS.
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If
            If usrMODIFICACION IsNot Nothing Then
                usrMODIFICACION.Dispose()
                usrMODIFICACION = Nothing
            End If

            If usrREINGRESO IsNot Nothing Then
                usrREINGRESO.Dispose()
                usrREINGRESO = Nothing
            End If

            If usrCONSULTA IsNot Nothing Then
                usrCONSULTA.Dispose()
                usrCONSULTA = Nothing
            End If
            If usrCORRECCION IsNot Nothing Then
                usrCORRECCION.Dispose()
                usrCORRECCION = Nothing
            End If


            If usrBAJAS Is Nothing Then
                usrBAJAS = New CTRL_BAJAS
                ' CTRL_BAJAS only receives Operacion; unlike the CTRL_TRABAJADORES panels, no
                ' Filtro is set on it.
                usrBAJAS.Operacion = Operacion
                pnlPrincipal.Controls.Add(usrBAJAS)
            End If

            usrBAJAS.BringToFront()
        End Sub
        ''' <summary>
        ''' Disposes every panel except usrMODIFICACION, so clicking Cambios again keeps the
        ''' existing panel and what it already shows. Only the first click, or a click after another
        ''' operation, builds a new panel.
        ''' </summary>
        Private Sub btnCambios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCambios.Click
            lblEncabezado.Text = "MODIFICACION DE TRABAJADORES"
            Operacion = "MODIFICACION"
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If

            If usrREINGRESO IsNot Nothing Then
                usrREINGRESO.Dispose()
                usrREINGRESO = Nothing
            End If

            If usrCONSULTA IsNot Nothing Then
                usrCONSULTA.Dispose()
                usrCONSULTA = Nothing
            End If
            If usrCORRECCION IsNot Nothing Then
                usrCORRECCION.Dispose()
                usrCORRECCION = Nothing
            End If

            If usrMODIFICACION Is Nothing Then

                usrMODIFICACION = New CTRL_TRABAJADORES
                ' Filtro is 0 for the modification, consultation and correction panels and 2 for
                ' the reingreso panel; the value is handed to CTRL_TRABAJADORES as is.
                usrMODIFICACION.Filtro = 0
                usrMODIFICACION.Operacion = Operacion

                pnlPrincipal.Controls.Add(usrMODIFICACION)

            End If

            usrMODIFICACION.BringToFront()
        End Sub
        ''' <summary>
        ''' Same pattern as Cambios: the reingreso panel is kept across repeated clicks and is
        ''' otherwise created with Filtro 2.
        ''' </summary>
        Private Sub btnReingresos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReingresos.Click
            lblEncabezado.Text = "REINGRESO DE TRABAJADORES"
            Operacion = "REINGRESO"
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If

            If usrMODIFICACION IsNot Nothing Then
                usrMODIFICACION.Dispose()
                usrMODIFICACION = Nothing
            End If


            If usrCONSULTA IsNot Nothing Then
                usrCONSULTA.Dispose()
                usrCONSULTA = Nothing
            End If
            If usrCORRECCION IsNot Nothing Then
                usrCORRECCION.Dispose()
                usrCORRECCION = Nothing
            End If
            If usrREINGRESO Is Nothing Then

                usrREINGRESO = New CTRL_TRABAJADORES
                usrREINGRESO.Filtro = 2
                usrREINGRESO.Operacion = Operacion
                pnlPrincipal.Controls.Add(usrREINGRESO)

            End If

            usrREINGRESO.BringToFront()

        End Sub
        ''' <summary>
        ''' SetPermisivos never changes btnConsultas, so this handler does not depend on any
        ''' gUSUARIO.Permiso flag.
        ''' </summary>
        Private Sub btnConsultas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsultas.Click
            lblEncabezado.Text = "CONSULTA DE TRABAJADORES"
            Operacion = "CONSULTA"
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If

            If usrMODIFICACION IsNot Nothing Then
                usrMODIFICACION.Dispose()
                usrMODIFICACION = Nothing
            End If

            If usrREINGRESO IsNot Nothing Then
                usrREINGRESO.Dispose()
                usrREINGRESO = Nothing
            End If

            If usrCORRECCION IsNot Nothing Then
                usrCORRECCION.Dispose()
                usrCORRECCION = Nothing
            End If
            If usrCONSULTA Is Nothing Then
                usrCONSULTA = New CTRL_TRABAJADORES
                usrCONSULTA.Filtro = 0
                usrCONSULTA.Operacion = Operacion
                pnlPrincipal.Controls.Add(usrCONSULTA)
            End If
            usrCONSULTA.BringToFront()
        End Sub
        ''' <summary>
        ''' Correction follows the same reuse pattern, but its AceptarClick opens NC110010 rather
        ''' than NC100010.
        ''' </summary>
        Private Sub btnCorregir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCorregir.Click
            lblEncabezado.Text = "CORRECCION DE TRABAJADORES"
            Operacion = "CORRECCION"
            If usrBAJAS IsNot Nothing Then
                If usrBAJAS.txtClave.Text.Trim <> String.Empty Then
                    CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJAS")
                End If

                usrBAJAS.Dispose()
                usrBAJAS = Nothing
            End If

            If usrMODIFICACION IsNot Nothing Then
                usrMODIFICACION.Dispose()
                usrMODIFICACION = Nothing
            End If


            If usrREINGRESO IsNot Nothing Then
                usrREINGRESO.Dispose()
                usrREINGRESO = Nothing
            End If

            If usrCONSULTA IsNot Nothing Then
                usrCONSULTA.Dispose()
                usrCONSULTA = Nothing
            End If
            If usrCORRECCION Is Nothing Then
                usrCORRECCION = New CTRL_TRABAJADORES
                usrCORRECCION.Filtro = 0
                usrCORRECCION.Operacion = Operacion
                pnlPrincipal.Controls.Add(usrCORRECCION)
            End If
            usrCORRECCION.BringToFront()
        End Sub
        ''' <summary>
        ''' Exit releases the Bajas panel's key whenever that panel exists, even with an empty key
        ''' box, and passes "BAJA" rather than the "BAJAS" used by the button handlers.
        ''' </summary>
        Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
            If usrBAJAS IsNot Nothing Then
                CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJA")

            End If
            ' Dispose(True) releases the form and its child controls, including any panel still
            ' inside pnlPrincipal.
            Dispose(True)
        End Sub
        ''' <summary>
        ''' Opens NC100010 in mode "M" for the key chosen in the modification panel and its selected
        ''' company. Afterwards the key box is emptied and focused so another worker can be entered.
        ''' </summary>
        Private Sub ControlModificaciones_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles usrMODIFICACION.AceptarClick
            Try

                Dim ClaveTRABAJM As String = Me.usrMODIFICACION.ClaveTrabajador
                Dim ClaveEMPRESA As String = usrMODIFICACION.cmbEmpresa.SelectedValue

                ' The worker key goes into the constructor, while mode, title and company are set
                ' as properties before ShowDialog, so all are in place when the dialog is shown.
                Dim FrmTrabajadorA As New NC100010(ClaveTRABAJM)
                With FrmTrabajadorA
                    .ModoOperacion = "M"
                    .Titulo = "       MODIFICACIÓN DE TRABAJADORES"
                    .FiltroEmpresa = ClaveEMPRESA
                    FrmTrabajadorA.ShowDialog()
                End With
                lblMensaje.Visible = False
                Me.usrMODIFICACION.txtClave.Text = ""
                Me.usrMODIFICACION.txtClave.Focus()
            Catch ex As Exception
                MessageBox.Show("ControlModificaciones_Click : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Opens NC100010 in mode "R" for the chosen worker. Unlike the other handlers, a blank key
        ''' skips the dialog altogether.
        ''' </summary>
        Private Sub ControlReingresos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles usrREINGRESO.AceptarClick
            Try

                Dim ClaveTRABAJR As String = Me.usrREINGRESO.ClaveTrabajador
                Dim ClaveEMPRESA As String = usrREINGRESO.cmbEmpresa.SelectedValue

                If ClaveTRABAJR.Trim <> "" Then
                    Dim FrmTrabajadorA As New NC100010(ClaveTRABAJR)
                    With FrmTrabajadorA
                        .ModoOperacion = "R"
                        .Titulo = "       REINGRESO DE TRABAJADORES"
                        .FiltroEmpresa = ClaveEMPRESA
                        FrmTrabajadorA.ShowDialog()
                    End With
                    lblMensaje.Visible = False
                End If
                ' Runs after the dialog has closed, and also when the key was blank and no dialog
                ' was shown.
                usrREINGRESO.GetTrabajadores_()
                Me.usrREINGRESO.txtClave.Text = ""
                Me.usrREINGRESO.txtClave.Focus()
            Catch ex As Exception
                MessageBox.Show("ControlReingresos_Click : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Consultation passes mode "C" and sets no Titulo, unlike the other NC100010 calls.
        ''' </summary>
        Private Sub ControlConsultas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles usrCONSULTA.AceptarClick
            Try

                Dim ClaveTRABAJC As String = Me.usrCONSULTA.ClaveTrabajador
                Dim ClaveEMPRESA As String = usrCONSULTA.cmbEmpresa.SelectedValue

                Dim FrmTrabajadorC As New NC100010(ClaveTRABAJC)
                With FrmTrabajadorC
                    .ModoOperacion = "C"
                    .FiltroEmpresa = ClaveEMPRESA
                    .ShowDialog()
                End With
                Me.usrCONSULTA.txtClave.Text = ""
                Me.usrCONSULTA.txtClave.Focus()
            Catch ex As Exception
                MessageBox.Show("ControlConsultas_Click : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Corrections use NC110010, which takes the key in its constructor and the trimmed company
        ''' through CLAVE_EMPRESA instead of FiltroEmpresa and a mode letter.
        ''' </summary>
        Private Sub ControlCorrecciones_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles usrCORRECCION.AceptarClick
            Try

                Dim ClaveTRABAJO As String = Me.usrCORRECCION.ClaveTrabajador
                ' CStr converts the combo's Object SelectedValue to a string; the result goes into
                ' the form field rather than a local.
                FiltroEmpresa = CStr(usrCORRECCION.cmbEmpresa.SelectedValue)

                ' Any exception from reading the panel, building the dialog or showing it ends in
                ' the Catch below as a message box, and the key box is then left as it was.
                Dim FrmTrabajadorA As New NC110010(ClaveTRABAJO)
                With FrmTrabajadorA
                    .CLAVE_EMPRESA = FiltroEmpresa.Trim
                    .ShowDialog()
                End With

                Me.usrCORRECCION.txtClave.Text = ""
                Me.usrCORRECCION.txtClave.Focus()
            Catch ex As Exception
                MessageBox.Show("ControlCorrecciones_Click : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Hides all five operation buttons, then shows each one only if its gUSUARIO.Permiso flag
        ''' is True. Indexes 2 to 6 map to Altas, Bajas, Reingresos, Cambios and Correcciones.
        ''' </summary>
        Private Sub SetPermisivos()
            Try
                ' Hiding first means that an exception while reading a Permiso flag leaves the
                ' remaining buttons hidden; the Catch then only shows a message.
                Me.btnAltas.Visible = False
                Me.btnBajas.Visible = False
                Me.btnReingresos.Visible = False
                Me.btnCambios.Visible = False
                Me.btnCorregir.Visible = False
                With gUSUARIO
                    If .Permiso(2) = True Then 'ALTAS
                        Me.btnAltas.Visible = True
                    End If
                    If .Permiso(3) = True Then 'BAJAS
                        Me.btnBajas.Visible = True
                    End If
                    If .Permiso(4) = True Then 'REINGRESOS
                        Me.btnReingresos.Visible = True
                    End If
                    If .Permiso(5) = True Then 'MODIFICACIONES
                        Me.btnCambios.Visible = True
                    End If
                    If .Permiso(6) = True Then 'CORRECCIONES
                        Me.btnCorregir.Visible = True
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("SetPermisivos : " & ex.Message)
            End Try
        End Sub

        Private Sub pnlPrincipal_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlPrincipal.Paint

        End Sub
        ''' <summary>
        ''' Repeats the exit logic of btnSalir: the Bajas key is released with "BAJA" if that panel
        ''' still exists, and then the form is disposed.
        ''' </summary>
        Private Sub NC210010_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
            If usrBAJAS IsNot Nothing Then
                CLS_TRABAJADOR.ExitTrabajadorenLinea(usrBAJAS.cmbEmpresa.SelectedValue, usrBAJAS.txtClave.Text.Trim, gUSUARIO.Login.Trim, "BAJA")

            End If
            Dispose(True)
        End Sub
    End Class
End Namespace
