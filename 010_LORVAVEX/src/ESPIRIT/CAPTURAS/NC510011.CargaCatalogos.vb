' Prepares the form when it loads: it shows a fixed text in the status bar, creates a concept
' object, displays the form, then gives the selectors their default choices and binds two lists to
' catalog tables. When Operacion is "E", TomaDatos runs only after all defaults are set. Any error
' while loading is caught and shown in a message box prefixed with the handler's name.
Imports System.Data.SqlClient
Imports LORVAVEX.NE
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.PRESENTACION.CONTROLES

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

#Region "DECLARACION DE VARIABLES"


#End Region

#Region ""

    Private Sub NC510011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sRev As String
        Try
            sRev = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim

            Dim sCurrentVersion As String = "21.2.10.1840"
            sbpMensaje.Text = sCurrentVersion.Trim

            mCONCEPTO = New CLS_CONCEPTO

            ' The form is made visible before focus is set, because Focus on a control of a hidden
            ' form has no effect.
            Me.Show()
            SetCatalogosGenerales()

            txtClave.Focus()
            ' lcontinua is set only when the whole load finishes without an exception.
            lcontinua = True

        Catch ex As Exception
            MessageBox.Show("NC510011_Load : " + ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        ' Close alone does not dispose a modal form, so only a modeless form disposes itself here.
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    Private Sub SetCatalogosGenerales()

        ' Reglamento is reset to zero and then used as the index for cmbCalculoISPT, so that
        ' selector starts at its first entry.
        Reglamento = 0

        cmbTipo.SelectedIndex = 0
        cmbVigente.SelectedIndex = 1
        cmbFrecuencia.SelectedIndex = 0
        cmbTotaliza.SelectedIndex = 1
        cmbAplicaSaldos.SelectedIndex = 0
        cmbFiniquitos.SelectedIndex = 1
        cmbCalculoISPT.SelectedIndex = Reglamento
        cmbVariabilidad.SelectedIndex = 1
        cmbOperacion.SelectedIndex = 0
        cmbImpresion.SelectedIndex = 1
        cmbAplicaFiniquito.SelectedIndex = 0
        cmbEGPGrupo.SelectedIndex = 0
        cmbGastosAuse.SelectedIndex = 0
        cmbAplicaPSN.SelectedIndex = 0
        cmbAplicaIETU.SelectedIndex = 0
        ' Mostrar captura batch
        cmbMostrarCapturas.SelectedIndex = 0

        cmbAplicaNomina.SelectedIndex = 1
        cmbAplicaPtu.SelectedIndex = 1
        cmbAplicaAguinaldo.SelectedIndex = 1
        cmbAplicaFondoAhorro.SelectedIndex = 1
        cmbAplicaEspecial.SelectedIndex = 1
        cmbAplicaUMA.SelectedIndex = 0
        cmbExentoUma.SelectedIndex = 0
        txtRefCruzada.Text = ""

        cmbRecNom.SelectedIndex = 1
        cmbRecPA.SelectedIndex = 0
        cmbRecSIN.SelectedIndex = 0
        cmbCategoria.SelectedIndex = 0
        chkDesglozar.Checked = False
        cmbClase.SelectedIndex = 0

        cmbPSFiscal.SelectedIndex = 0
        cmbSegmento.SelectedIndex = 0

        cmbAtnom.SelectedIndex = 0
        cmbAtfin.SelectedIndex = 0

        ' Each list shows the description column and returns the key column as SelectedValue. If
        ' the table has no rows, setting SelectedIndex to 0 throws, and the error reaches the Load
        ' handler's message box.
        dtRENGLONESDEM = CLS_GENERAL.GetCatalogoRenglonesDEM()

        cmbSeccionDEM.DataSource = dtRENGLONESDEM
        cmbSeccionDEM.DisplayMember = "descripcion"
        cmbSeccionDEM.ValueMember = "renglon"
        cmbSeccionDEM.SelectedIndex = 0

        dtrefneg = CLS_CATALOGOS.GetConceptosAjustes("P")
        cmbRefNeg.DataSource = dtrefneg
        cmbRefNeg.DisplayMember = "CVE_DES"
        cmbRefNeg.ValueMember = "CVE_CON"
        cmbRefNeg.SelectedIndex = 0

        cmbRubro.SelectedIndex = 0

        chkAplicaPoliza.Checked = False
        ' FiltraReferenciasSAT runs after these defaults are set.
        FiltraReferenciasSAT()

        If Operacion = "E" Then
            TomaDatos()

        End If

    End Sub

#End Region
End Class
End Namespace
