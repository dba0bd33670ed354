' Callers set Conceptos and IdFin before showing the form and read the edited table afterwards.
' Load binds the concept catalog to the combo. Aceptar finds or creates the chosen concept's row,
' writes the three amounts and flags it as captured. The button's OK DialogResult then closes the
' form.
Namespace ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Captures a concept of the settlement IdFin of the worker ClaveTrab: the concept and its three
''' captured amounts go to the concept's row of Conceptos (added when the settlement has none), as
''' a changed row that the settlement screen copies into the settlement's concepts.
''' </summary>
Public Class NC620010_03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Edited in place. It needs the columns ID, CLAVE_CONCEPTO, descripcion, captura, total,
    ''' exento, gravado, orden, cap1, cap2, cap3 and capturado, or Aceptar fails with a message.
    ''' </summary>
    Public Property Conceptos As DataTable
    Public Property IdFin As Integer
    Public Property ClaveTrab As String

    Private ReadOnly cmbConcepto As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}
    Private ReadOnly txtCap() As TextBox = {New TextBox, New TextBox, New TextBox}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "CAPTURA DE CONCEPTO"
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        pnl.Controls.Add(cmbConcepto)
        For Each txt As TextBox In txtCap
            txt.Text = "0"
            pnl.Controls.Add(txt)
        Next
        pnl.Controls.AddRange({btnAceptar, btnCancelar})
        Controls.Add(pnl)
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
    End Sub

    Private Sub NC620010_03_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cmbConcepto.DataSource = CLS_CONCEPTO.GetCatalogoConceptosTabla()
            cmbConcepto.DisplayMember = "descripcion"
            cmbConcepto.ValueMember = "CLAVE_CONCEPTO"
        Catch ex As Exception
            MessageBox.Show("NC620010_03_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Trimmed so that catalog keys with padding match the keys stored in Conceptos.
            Dim clave As String = CStr(cmbConcepto.SelectedValue).Trim
            ' Quotes in the key are doubled for the filter expression: a key O'1 becomes 'O''1'.
            Dim rows() As DataRow = Conceptos.Select("CLAVE_CONCEPTO='" & clave.Replace("'", "''") & "'")
            Dim dr As DataRow
            ' If several rows share the key, only the first one is updated.
            If rows.Length > 0 Then
                dr = rows(0)
            Else
                dr = Conceptos.NewRow
                dr("ID") = IdFin
                dr("CLAVE_CONCEPTO") = clave
                dr("descripcion") = cmbConcepto.Text
                dr("captura") = ""
                dr("total") = 0
                dr("exento") = 0
                dr("gravado") = 0
                ' orden takes the concept's position in the catalog list.
                dr("orden") = cmbConcepto.SelectedIndex
                Conceptos.Rows.Add(dr)
            End If
            ' Val reads the leading number and ignores the rest: "12.5x" gives 12.5, and text
            ' without digits gives 0.
            dr("cap1") = Val(txtCap(0).Text)
            dr("cap2") = Val(txtCap(1).Text)
            dr("cap3") = Val(txtCap(2).Text)
            dr("capturado") = True
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
