' Prepares this capture form when it loads: it puts a fixed version string in the status bar,
' shows the form, then fills the combo boxes from catalog tables and sets their default choices.
' When Operacion is "E", it also shows the logo button and calls TomaDatos after everything else
' is filled.
Imports ESPIRIT.BD
Imports ESPIRIT.CL_FUNCIONES
Imports System.Data.OleDb
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form


    Private Sub NC560011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strCopyRight As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim
            Dim strVersion As String = "20.6.25.1125"
            sbpMensaje.Text = strVersion.Trim

            ' The form is shown before the catalogs load so that the later Focus call acts on a
            ' visible control.
            Me.Show()
            SetCatalogosGenerales()


            txtCveEmpresa.Focus()

        Catch ex As Exception
            ' Any failure during loading, such as an empty catalog table, ends up here and is
            ' shown with the procedure name in front.
            MessageBox.Show("NC560011_Load : " & ex.Message)
        End Try
    End Sub
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' A modal caller can still read DialogResult, so the form is disposed only when it is
        ' modeless.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()
        btnLogo.Visible = False
        cmbReplica.SelectedIndex = 1
        chkAplicarCC.Checked = False
        chkPrevisionFiscal.Checked = False
        chkAplicaUma.Checked = False
        chkAplicaDevISR.Checked = False
        cmbBloqBaja.SelectedIndex = 0
        txtComMan.Text = "0"

        Call HabilitaABC()

        dtREGIMENSAT = CLS_CATALOGOS.GetRegimenFiscalSAT()

        cmbRegimenFiscal.DataSource = dtREGIMENSAT
        cmbRegimenFiscal.DisplayMember = "DESCRIPCION"
        cmbRegimenFiscal.ValueMember = "CLAVE"
        ' Setting SelectedIndex to 0 throws if the catalog returned no rows, and the Try in Load
        ' catches it.
        cmbRegimenFiscal.SelectedIndex = 0

        '01 enero 2021 - agrega colocar catalogo de bancos desde BD
        dtBANCOS = CLS_CATALOGOS.GetCatalogoBancos()

        cmbBanco.DataSource = dtBANCOS
        cmbBanco.DisplayMember = "nombre"
        cmbBanco.ValueMember = "clave"
        cmbBanco.SelectedIndex = 0

        ' A second DataTable is used so the two bank combos don't share a binding position and can
        ' be selected on their own.
        dtBANCOSFA = CLS_CATALOGOS.GetCatalogoBancos()

        cmbBancoFA.DataSource = dtBANCOSFA
        cmbBancoFA.DisplayMember = "nombre"
        cmbBancoFA.ValueMember = "clave"
        cmbBancoFA.SelectedIndex = 0

        dtPERFILES = CLS_GENERAL.GetCatPerfiles("")

        cmbPerfiles.DataSource = dtPERFILES
        cmbPerfiles.DisplayMember = "descripcion"
        cmbPerfiles.ValueMember = "clave"

        cmbPerfiles.SelectedIndex = 0

        ' This replaces the index-0 choice with the row whose clave is "999", when such a row
        ' exists.
        cmbPerfiles.SelectedValue = "999"

        dtGRUPOS = CLS_GENERAL.GetCatGrupos("")

        cmbGrupos.DataSource = dtGRUPOS
        cmbGrupos.DisplayMember = "NOMBRE"
        cmbGrupos.ValueMember = "CLAVE"

        cmbGrupos.SelectedIndex = 0

        dtORIGENRECURSOS = CLS_GENERAL.GetOrigenRecursos()

        cmbOrigenRecursos.DataSource = dtORIGENRECURSOS
        cmbOrigenRecursos.DisplayMember = "DESCRIPCION"
        cmbOrigenRecursos.ValueMember = "CLAVE"
        cmbOrigenRecursos.SelectedIndex = 0

        ' This runs after every combo is bound and given its default, so anything TomaDatos sets
        ' on these controls replaces the defaults above.
        If Operacion = "E" Then

            btnLogo.Visible = True
            Call TomaDatos()

        End If

    End Sub

End Class
End Namespace
