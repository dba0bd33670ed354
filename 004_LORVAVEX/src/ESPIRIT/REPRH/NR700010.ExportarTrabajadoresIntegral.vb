' Sends the rows of the form's dt table to the employee catalogue, one
' ImportaCatTrabajadoresIntegral call per row, after an optional blank "I" call when the first
' cmbOperacion option is chosen. Each row's columns are copied onto CLS_CATALOGOS properties, with
' null cells becoming "" or a fixed default, and the row goes out with Operacion "C". The shared
' field _linea holds the current row id, which feeds both the Label3 progress text and the error
' text in the Catch. dt must already hold every column read here. The first failed call or
' exception stops the run and leaves btnexportar enabled, and only a full pass disables it.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends every row of dt to the employee catalogue in order and stops at the first failure.
    ''' When index 0 is selected, a blank "I" call runs before any row. A True return from
    ''' ImportaCatTrabajadoresIntegral means failure.
    ''' </summary>
    Private Sub Exportar_Trabajadores_Integral()
        ' One CLS_CATALOGOS instance carries the blank record and then every row, so each call
        ' sends only what was assigned just before it.
        Dim cn_personal As New CLS_CATALOGOS
        ' Everything after this point, including every column lookup on dt, falls to the single
        ' Catch below, which ends the whole export.
        Try
            ' Only index 0 makes the blank "I" call. Any other index goes straight to the rows.
            If Me.cmbOperacion.SelectedIndex = 0 Then
                ' The blank record uses linea 0. Rows use their id plus one, so a row with id 0
                ' still goes out as linea 1.
                cn_personal.linea = 0
                cn_personal.CveTrab = ""
                cn_personal.nombre = ""
                cn_personal.a_paterno = ""
                cn_personal.a_materno = ""
                ' Both date fields of the blank record take today's date with the time at
                ' midnight. Most other fields are empty strings.
                cn_personal.alta_reingreso = Now.Date
                cn_personal.activo = ""
                cn_personal.TipoFactor = ""
                cn_personal.DesFactor = ""
                cn_personal.CatFactor = ""
                cn_personal.Factor = ""
                cn_personal.s_diario = ""
                cn_personal.s_variable = ""
                cn_personal.s_integrado = ""
                cn_personal.s_infonavit = ""
                cn_personal.CveEmpresa = ""
                cn_personal.DesEmpresa = ""
                cn_personal.Rfc_Empresa = ""
                cn_personal.CveRegPatronal = ""
                cn_personal.DesRegPatronal = ""
                cn_personal.CveSucursal = ""
                cn_personal.DesSucursal = ""
                cn_personal.CveDepartamento = ""
                cn_personal.DesDepto = ""
                cn_personal.CveCentroCosto = ""
                cn_personal.DesCCosto = ""
                cn_personal.CvePuesto = ""
                cn_personal.DesPuesto = ""
                cn_personal.Calle = ""
                cn_personal.Numero = ""
                cn_personal.Colonia = ""
                ' The blank record uses "0" for Cp. A null cp in a row becomes "" instead.
                cn_personal.Cp = "0"
                cn_personal.Municipio = ""
                cn_personal.Estado = ""
                cn_personal.Telefono1 = ""
                cn_personal.Telefono2 = ""
                cn_personal.Telefono3 = ""
                cn_personal.sexo = ""
                cn_personal.edo_civil = ""
                cn_personal.escolaridad = ""
                cn_personal.f_nacimiento = Now.Date
                cn_personal.l_nacimiento = ""
                cn_personal.nom_padre = ""
                cn_personal.nom_madre = ""
                cn_personal.nacionalidad = ""
                cn_personal.carrera = ""
                cn_personal.localidad = ""
                cn_personal.Rfc = ""
                cn_personal.Cuenta = ""
                cn_personal.descanso1 = ""
                cn_personal.descanso2 = ""
                cn_personal.tipo_nomina = ""
                cn_personal.DesNomina = ""
                cn_personal.CatNomina = ""
                cn_personal.turno = ""
                cn_personal.DesTurno = ""
                cn_personal.forma_pago = ""
                cn_personal.derecho_ptu = ""
                cn_personal.afiliacion = ""
                cn_personal.curp = ""
                cn_personal.tipo_contrato = ""
                cn_personal.semana_reducida = ""
                cn_personal.unidad_medica = ""
                cn_personal.llamar_a = ""
                cn_personal.telefono_a = ""
                cn_personal.tipo_sangre = ""
                cn_personal.numero_tarjeta = ""
                cn_personal.correo = ""
                cn_personal.Operacion = "I"
                ' If this call fails, no row is sent and the abort message is shown.
                If (cn_personal.ImportaCatTrabajadoresIntegral()) Then
                    ' This abort message names no employee key because no row has been read yet,
                    ' and Label3 has not been shown.
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Leaving here keeps btnexportar enabled, so the export can be started again.
                    Exit Sub
                End If
            End If

            ' The progress label appears only after the blank call, when it runs, has succeeded.
            Label3.Visible = True
            ' Facceso is declared outside the loop and is overwritten on every row before the call
            ' whose failure may need it.
            Dim Facceso As String
            ' An empty table skips the loop and still reports success and disables the button.
            For Each row As DataRow In dt.Rows
                ' Every field below is reassigned for each row, so no value from the previous row
                ' is passed on.
                Dim cn_personal_2 As CLS_CATALOGOS = cn_personal
                ' The row's id feeds both the progress label and the error label in the Catch.
                _linea = row("id")
                ' With a culture that uses commas for thousands, an id of 1234 shows as "Cargando
                ' Registro : 1,234".
                Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                ' This lets the progress label repaint while the loop holds the UI thread.
                System.Windows.Forms.Application.DoEvents()

                ' For example, a row with id 5 is sent as linea 6.
                cn_personal_2.linea = _linea + 1
                ' The trimmed key is used only to name the employee in the failure message. A null
                ' clave gives an empty name.
                Facceso = row("clave").ToString().Trim
                ' Each IIf picks "" for a DBNull cell and otherwise the cell's own value. IIf
                ' reads the cell for both branches, and reading a DBNull cell does not throw.
                cn_personal_2.CveTrab = IIf(IsDBNull(row("clave")), "", row("clave"))
                cn_personal_2.nombre = IIf(IsDBNull(row("nombre")), "", row("nombre"))
                cn_personal_2.a_paterno = IIf(IsDBNull(row("a_paterno")), "", row("a_paterno"))
                cn_personal_2.a_materno = IIf(IsDBNull(row("a_materno")), "", row("a_materno"))
                ' A null date here gives "", while the blank record before the loop uses today's
                ' date.
                cn_personal_2.alta_reingreso = IIf(IsDBNull(row("alta_reingreso")), "", row("alta_reingreso"))
                cn_personal_2.activo = IIf(IsDBNull(row("activo")), "", row("activo"))
                ' Unlike the other columns, these three get fixed defaults when null: "CA",
                ' "FACTOR CA" and "C".
                cn_personal_2.TipoFactor = IIf(IsDBNull(row("t_factor")), "CA", row("t_factor"))
                cn_personal_2.DesFactor = IIf(IsDBNull(row("des_factor")), "FACTOR CA", row("des_factor"))
                cn_personal_2.CatFactor = IIf(IsDBNull(row("categoria_factor")), "C", row("categoria_factor"))
                ' Factor and the four salary fields fall back to "" when null, whereas
                ' Exportar_Finiquitos uses "0" for its amounts.
                cn_personal_2.Factor = IIf(IsDBNull(row("factor")), "", row("factor"))
                cn_personal_2.s_diario = IIf(IsDBNull(row("s_diario")), "", row("s_diario"))
                cn_personal_2.s_variable = IIf(IsDBNull(row("s_variable")), "", row("s_variable"))
                cn_personal_2.s_integrado = IIf(IsDBNull(row("s_integrado")), "", row("s_integrado"))
                cn_personal_2.s_infonavit = IIf(IsDBNull(row("s_infonavit")), "", row("s_infonavit"))
                ' Keys from cve_ columns and descriptions from des_ columns are copied
                ' independently, and nothing here checks that a key and its description belong
                ' together.
                cn_personal_2.CveEmpresa = IIf(IsDBNull(row("cve_empresa")), "", row("cve_empresa"))
                cn_personal_2.DesEmpresa = IIf(IsDBNull(row("des_empresa")), "", row("des_empresa"))
                cn_personal_2.Rfc_Empresa = IIf(IsDBNull(row("rfc_empresa")), "", row("rfc_empresa"))
                cn_personal_2.CveRegPatronal = IIf(IsDBNull(row("cve_regpatronal")), "", row("cve_regpatronal"))
                cn_personal_2.DesRegPatronal = IIf(IsDBNull(row("des_regpatronal")), "", row("des_regpatronal"))
                cn_personal_2.CveSucursal = IIf(IsDBNull(row("cve_sucursal")), "", row("cve_sucursal"))
                cn_personal_2.DesSucursal = IIf(IsDBNull(row("des_sucursal")), "", row("des_sucursal"))
                ' Property and column names differ here: CveDepartamento reads cve_depto and
                ' CveCentroCosto reads cve_ccosto.
                cn_personal_2.CveDepartamento = IIf(IsDBNull(row("cve_depto")), "", row("cve_depto"))
                cn_personal_2.DesDepto = IIf(IsDBNull(row("des_depto")), "", row("des_depto"))
                cn_personal_2.CveCentroCosto = IIf(IsDBNull(row("cve_ccosto")), "", row("cve_ccosto"))
                cn_personal_2.DesCCosto = IIf(IsDBNull(row("des_ccosto")), "", row("des_ccosto"))
                cn_personal_2.CvePuesto = IIf(IsDBNull(row("cve_puesto")), "", row("cve_puesto"))
                cn_personal_2.DesPuesto = IIf(IsDBNull(row("des_puesto")), "", row("des_puesto"))
                cn_personal_2.Calle = IIf(IsDBNull(row("calle")), "", row("calle"))
                cn_personal_2.Numero = IIf(IsDBNull(row("numero")), "", row("numero"))
                cn_personal_2.Colonia = IIf(IsDBNull(row("colonia")), "", row("colonia"))
                cn_personal_2.Cp = IIf(IsDBNull(row("cp")), "", row("cp"))
                cn_personal_2.Municipio = IIf(IsDBNull(row("municipio")), "", row("municipio"))
                cn_personal_2.Estado = IIf(IsDBNull(row("estado")), "", row("estado"))
                cn_personal_2.Telefono1 = IIf(IsDBNull(row("telefono1")), "", row("telefono1"))
                cn_personal_2.Telefono2 = IIf(IsDBNull(row("telefono2")), "", row("telefono2"))
                cn_personal_2.Telefono3 = IIf(IsDBNull(row("telefono3")), "", row("telefono3"))
                cn_personal_2.sexo = IIf(IsDBNull(row("sexo")), "", row("sexo"))
                cn_personal_2.edo_civil = IIf(IsDBNull(row("edo_civil")), "", row("edo_civil"))
                cn_personal_2.escolaridad = IIf(IsDBNull(row("escolaridad")), "", row("escolaridad"))
                ' f_nacimiento follows the same rule as alta_reingreso. It is "" when null, and
                ' only the blank record uses today's date.
                cn_personal_2.f_nacimiento = IIf(IsDBNull(row("f_nacimiento")), "", row("f_nacimiento"))
                cn_personal_2.l_nacimiento = IIf(IsDBNull(row("l_nacimiento")), "", row("l_nacimiento"))
                cn_personal_2.nom_padre = IIf(IsDBNull(row("nom_padre")), "", row("nom_padre"))
                cn_personal_2.nom_madre = IIf(IsDBNull(row("nom_madre")), "", row("nom_madre"))
                cn_personal_2.nacionalidad = IIf(IsDBNull(row("nacionalidad")), "", row("nacionalidad"))
                cn_personal_2.carrera = IIf(IsDBNull(row("carrera")), "", row("carrera"))
                cn_personal_2.localidad = IIf(IsDBNull(row("localidad")), "", row("localidad"))
                cn_personal_2.Rfc = IIf(IsDBNull(row("rfc")), "", row("rfc"))
                ' Cuenta is filled from the cta_banco column, so a renamed sheet column has to be
                ' changed in this lookup.
                cn_personal_2.Cuenta = IIf(IsDBNull(row("cta_banco")), "", row("cta_banco"))
                cn_personal_2.descanso1 = IIf(IsDBNull(row("descanso1")), "", row("descanso1"))
                cn_personal_2.descanso2 = IIf(IsDBNull(row("descanso2")), "", row("descanso2"))
                cn_personal_2.tipo_nomina = IIf(IsDBNull(row("tipo_nomina")), "", row("tipo_nomina"))
                cn_personal_2.DesNomina = IIf(IsDBNull(row("des_nomina")), "", row("des_nomina"))
                ' CatNomina reads categoria_nomina and, like the other payroll and shift fields,
                ' has no default other than "".
                cn_personal_2.CatNomina = IIf(IsDBNull(row("categoria_nomina")), "", row("categoria_nomina"))
                cn_personal_2.turno = IIf(IsDBNull(row("turno")), "", row("turno"))
                cn_personal_2.DesTurno = IIf(IsDBNull(row("des_turno")), "", row("des_turno"))
                cn_personal_2.forma_pago = IIf(IsDBNull(row("forma_pago")), "", row("forma_pago"))
                cn_personal_2.derecho_ptu = IIf(IsDBNull(row("derecho_ptu")), "", row("derecho_ptu"))
                cn_personal_2.afiliacion = IIf(IsDBNull(row("afiliacion")), "", row("afiliacion"))
                cn_personal_2.curp = IIf(IsDBNull(row("curp")), "", row("curp"))
                cn_personal_2.tipo_contrato = IIf(IsDBNull(row("tipo_contrato")), "", row("tipo_contrato"))
                cn_personal_2.semana_reducida = IIf(IsDBNull(row("semana_reducida")), "", row("semana_reducida"))
                cn_personal_2.unidad_medica = IIf(IsDBNull(row("unidad_medica")), "", row("unidad_medica"))
                cn_personal_2.llamar_a = IIf(IsDBNull(row("llamar_a")), "", row("llamar_a"))
                cn_personal_2.telefono_a = IIf(IsDBNull(row("telefono_a")), "", row("telefono_a"))
                cn_personal_2.tipo_sangre = IIf(IsDBNull(row("tipo_sangre")), "", row("tipo_sangre"))
                cn_personal_2.numero_tarjeta = IIf(IsDBNull(row("numero_tarjeta")), "", row("numero_tarjeta"))
                ' If dt lacks any column named in these lookups, that lookup throws and the run
                ' ends in the Catch.
                cn_personal_2.correo = IIf(IsDBNull(row("correo")), "", row("correo"))
                ' Rows go out as "C", while the blank call before the loop uses "I".
                cn_personal_2.Operacion = "C"
                ' A failure stops the loop at once. Rows already sent are not undone here, and the
                ' button stays enabled.
                If (cn_personal_2.ImportaCatTrabajadoresIntegral()) Then
                    ' Label3 still shows the failing row's id from the progress text, so the
                    ' message and the label together identify the row.
                    MessageBox.Show("ERROR: Proceso Abortado, Trabajador: " & Facceso.Trim, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Exiting here keeps Label3 visible and the button enabled.
                    Exit Sub
                End If


            Next

            ' This is reached only when every row's call returned False, or when dt has no rows.
            Label3.Visible = False
            ' Only a complete run disables the button.
            btnexportar.Enabled = False
            ' The same completion message appears whether or not the blank call ran.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' If the exception came before the loop, _linea still holds whatever value it had
            ' before this run.
            Label3.Visible = True
            ' This shows the row id, not the line number sent, which is one higher.
            Label3.Text = "Error Linea : " & _linea
            ' The Catch leaves btnexportar enabled, like the failure paths inside the loop.
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
