' Sends each row of the form's dt table, one worker at a time, through
' CLS_CATALOGOS.ImportaCatTrabajadores. When the first entry of cmbOperacion is selected, a record
' with empty or default values goes first with operation "I". After that, every row goes with
' operation "C". A single CLS_CATALOGOS instance carries all calls, and its properties are
' overwritten before each one. A True result from ImportaCatTrabajadores, or any exception, stops
' the run at once. Progress is written to Label3, and the field _linea records the id of the row
' being sent.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Rows go out in dt's order, and nothing is undone when a later row fails. If the third row
    ''' fails, the first two have already been sent and the run ends there. btnexportar is disabled
    ''' only when every row succeeds.
    ''' </summary>
    Private Sub Exportar_Trabajadores()
        Dim r As DataRow
        ' This one instance is reused for every call. Each loop pass assigns the same properties
        ' that the blank record sets, so no value from an earlier row survives into the next call.
        Dim trab As New CLS_CATALOGOS
        Dim ClaveRegistro As String
        Try
            ' The blank "I" record is sent only for the first entry of cmbOperacion. Any other
            ' selection goes straight to the "C" loop.
            If cmbOperacion.SelectedIndex = 0 Then
                'insert de datos
                'insert de datos falso
                trab.linea = 0
                ' In the blank record, text fields are empty strings, both dates are today's date,
                ' and linea is 0, which sits below any loop value of 1 or more when ids start at
                ' 0.
                trab.CveTrab = ""
                trab.nombre = ""
                trab.a_paterno = ""
                trab.a_materno = ""
                trab.alta_reingreso = Now.Date
                trab.activo = ""
                trab.TipoFactor = ""
                trab.Factor = ""
                trab.s_diario = ""
                trab.s_variable = ""
                trab.s_integrado = ""
                trab.s_infonavit = ""
                trab.CveEmpresa = ""
                trab.CveSucursal = ""
                trab.CveDepartamento = ""
                trab.CveCentroCosto = ""
                trab.CvePuesto = ""
                trab.Calle = ""
                trab.Numero = ""
                trab.Colonia = ""
                ' Cp is the only text field in the blank record given "0" rather than an empty
                ' string.
                trab.Cp = "0"
                trab.Municipio = ""
                trab.Estado = ""
                trab.Telefono1 = ""
                trab.Telefono2 = ""
                trab.Telefono3 = ""
                trab.sexo = ""
                trab.edo_civil = ""
                trab.escolaridad = ""
                trab.f_nacimiento = Now.Date
                trab.l_nacimiento = ""
                trab.nom_padre = ""
                trab.nom_madre = ""
                trab.nacionalidad = ""
                trab.carrera = ""
                trab.localidad = ""
                trab.Rfc = ""
                trab.Cuenta = ""
                trab.descanso1 = ""
                trab.descanso2 = ""
                trab.tipo_nomina = ""
                trab.turno = ""
                trab.forma_pago = ""
                trab.derecho_ptu = ""
                trab.afiliacion = ""
                trab.curp = ""
                trab.tipo_contrato = ""
                trab.semana_reducida = ""
                trab.unidad_medica = ""
                trab.llamar_a = ""
                trab.telefono_a = ""
                trab.tipo_sangre = ""
                trab.numero_tarjeta = ""
                trab.correo = ""
                trab.Operacion = "I"
                ' True from ImportaCatTrabajadores is treated as failure, as in the loop. Here the
                ' run ends before any row is sent, with the abort message.
                If trab.ImportaCatTrabajadores() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
                'fin de insert de datos falso
            End If
            ' The label is shown before the loop, so progress text is visible while rows are sent.
            Label3.Visible = True
            For Each r In dt.Rows
                ' _linea keeps the id of the current row so that the Catch block can report it.
                _linea = r.Item("id")
                ' Format with "#,##0" adds thousands separators, so an id of 12345 is shown as
                ' "Cargando Registro : 12,345".
                Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                ' DoEvents lets the label repaint during the long synchronous loop. It also lets
                ' other queued UI events run while the export is under way.
                Application.DoEvents()

                ' Each row is sent with its id plus one, so the row with id 0 is sent as linea 1.
                trab.linea = _linea + 1
                ' A DBNull clave becomes "" through ToString. The abort message can then still be
                ' built, just with an empty key.
                ClaveRegistro = r.Item("clave").ToString.Trim
                ' IIf evaluates both branches and returns Object. The column value, or "" when it
                ' is DBNull, is then converted to the property's type when it is assigned.
                trab.CveTrab = IIf(Not IsDBNull(r.Item("clave")), r.Item("clave"), "")
                trab.nombre = IIf(Not IsDBNull(r.Item("nombre")), r.Item("nombre"), "")
                trab.a_paterno = IIf(Not IsDBNull(r.Item("a_paterno")), r.Item("a_paterno"), "")
                trab.a_materno = IIf(Not IsDBNull(r.Item("a_materno")), r.Item("a_materno"), "")
                ' A DBNull date column yields "" here. Any exception from that conversion, or from
                ' any other step, ends the run through the Catch block.
                trab.alta_reingreso = IIf(Not IsDBNull(r.Item("alta_reingreso")), r.Item("alta_reingreso"), "")
                trab.activo = IIf(Not IsDBNull(r.Item("activo")), r.Item("activo"), "")
                trab.TipoFactor = IIf(Not IsDBNull(r.Item("t_factor")), r.Item("t_factor"), "")
                trab.Factor = IIf(Not IsDBNull(r.Item("factor")), r.Item("factor"), "")
                trab.s_diario = IIf(Not IsDBNull(r.Item("s_diario")), r.Item("s_diario"), "")
                trab.s_variable = IIf(Not IsDBNull(r.Item("s_variable")), r.Item("s_variable"), "")
                trab.s_integrado = IIf(Not IsDBNull(r.Item("s_integrado")), r.Item("s_integrado"), "")
                trab.s_infonavit = IIf(Not IsDBNull(r.Item("s_infonavit")), r.Item("s_infonavit"), "")
                trab.CveEmpresa = IIf(Not IsDBNull(r.Item("cve_empresa")), r.Item("cve_empresa"), "")
                trab.CveSucursal = IIf(Not IsDBNull(r.Item("cve_sucursal")), r.Item("cve_sucursal"), "")
                trab.CveDepartamento = IIf(Not IsDBNull(r.Item("cve_depto")), r.Item("cve_depto"), "")
                trab.CveCentroCosto = IIf(Not IsDBNull(r.Item("cve_ccosto")), r.Item("cve_ccosto"), "")
                trab.CvePuesto = IIf(Not IsDBNull(r.Item("cve_puesto")), r.Item("cve_puesto"), "")
                trab.Calle = IIf(Not IsDBNull(r.Item("calle")), r.Item("calle"), "")
                trab.Numero = IIf(Not IsDBNull(r.Item("numero")), r.Item("numero"), "")
                trab.Colonia = IIf(Not IsDBNull(r.Item("colonia")), r.Item("colonia"), "")
                trab.Cp = IIf(Not IsDBNull(r.Item("cp")), r.Item("cp"), "")
                trab.Municipio = IIf(Not IsDBNull(r.Item("municipio")), r.Item("municipio"), "")
                trab.Estado = IIf(Not IsDBNull(r.Item("estado")), r.Item("estado"), "")
                trab.Telefono1 = IIf(Not IsDBNull(r.Item("telefono1")), r.Item("telefono1"), "")
                trab.Telefono2 = IIf(Not IsDBNull(r.Item("telefono2")), r.Item("telefono2"), "")
                trab.Telefono3 = IIf(Not IsDBNull(r.Item("telefono3")), r.Item("telefono3"), "")
                trab.sexo = IIf(Not IsDBNull(r.Item("sexo")), r.Item("sexo"), "")
                trab.edo_civil = IIf(Not IsDBNull(r.Item("edo_civil")), r.Item("edo_civil"), "")
                trab.escolaridad = IIf(Not IsDBNull(r.Item("escolaridad")), r.Item("escolaridad"), "")
                trab.f_nacimiento = IIf(Not IsDBNull(r.Item("f_nacimiento")), r.Item("f_nacimiento"), "")
                trab.l_nacimiento = IIf(Not IsDBNull(r.Item("l_nacimiento")), r.Item("l_nacimiento"), "")
                trab.nom_padre = IIf(Not IsDBNull(r.Item("nom_padre")), r.Item("nom_padre"), "")
                trab.nom_madre = IIf(Not IsDBNull(r.Item("nom_madre")), r.Item("nom_madre"), "")
                trab.nacionalidad = IIf(Not IsDBNull(r.Item("nacionalidad")), r.Item("nacionalidad"), "")
                trab.carrera = IIf(Not IsDBNull(r.Item("carrera")), r.Item("carrera"), "")
                trab.localidad = IIf(Not IsDBNull(r.Item("localidad")), r.Item("localidad"), "")
                trab.Rfc = IIf(Not IsDBNull(r.Item("rfc")), r.Item("rfc"), "")
                trab.Cuenta = IIf(Not IsDBNull(r.Item("cta_banco")), r.Item("cta_banco"), "")
                trab.descanso1 = IIf(Not IsDBNull(r.Item("descanso1")), r.Item("descanso1"), "")
                trab.descanso2 = IIf(Not IsDBNull(r.Item("descanso2")), r.Item("descanso2"), "")
                trab.tipo_nomina = IIf(Not IsDBNull(r.Item("tipo_nomina")), r.Item("tipo_nomina"), "")
                trab.turno = IIf(Not IsDBNull(r.Item("turno")), r.Item("turno"), "")
                trab.forma_pago = IIf(Not IsDBNull(r.Item("forma_pago")), r.Item("forma_pago"), "")
                trab.derecho_ptu = IIf(Not IsDBNull(r.Item("derecho_ptu")), r.Item("derecho_ptu"), "")
                trab.afiliacion = IIf(Not IsDBNull(r.Item("afiliacion")), r.Item("afiliacion"), "")
                trab.curp = IIf(Not IsDBNull(r.Item("curp")), r.Item("curp"), "")
                trab.tipo_contrato = IIf(Not IsDBNull(r.Item("tipo_contrato")), r.Item("tipo_contrato"), "")
                trab.semana_reducida = IIf(Not IsDBNull(r.Item("semana_reducida")), r.Item("semana_reducida"), "")
                trab.unidad_medica = IIf(Not IsDBNull(r.Item("unidad_medica")), r.Item("unidad_medica"), "")
                trab.llamar_a = IIf(Not IsDBNull(r.Item("llamar_a")), r.Item("llamar_a"), "")
                trab.telefono_a = IIf(Not IsDBNull(r.Item("telefono_a")), r.Item("telefono_a"), "")
                trab.tipo_sangre = IIf(Not IsDBNull(r.Item("tipo_sangre")), r.Item("tipo_sangre"), "")
                trab.numero_tarjeta = IIf(Not IsDBNull(r.Item("numero_tarjeta")), r.Item("numero_tarjeta"), "")
                trab.correo = IIf(Not IsDBNull(r.Item("correo")), r.Item("correo"), "")
                ' Every loop row uses operation "C", while only the blank record uses "I".
                trab.Operacion = "C"
                ' As with the blank record, True means failure. The message names the worker's
                ' key, and the rows after it are not sent.
                If trab.ImportaCatTrabajadores() Then
                    MessageBox.Show("ERROR: Proceso Abortado, Trabajador: " & ClaveRegistro.Trim, "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

            Next

            ' The label is hidden and btnexportar is disabled only after the loop completes with
            ' no failure. On an empty dt this happens straight away.
            Label3.Visible = False
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)


        Catch ex As Exception
            ' The label shows the id of the last row read, not id plus one. If the exception
            ' arises while the blank record is sent, _linea still holds whatever value it had
            ' before this run.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            ' The exception's own message is not shown; only the generic abort text is displayed.
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
End Class
End Namespace
