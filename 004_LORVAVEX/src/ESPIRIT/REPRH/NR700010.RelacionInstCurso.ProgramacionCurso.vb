' Loads course-schedule rows from a spreadsheet into the shared in-memory table dt, checks each
' row's instructor–course keys against the catalogs, and sends each row for import through one
' reused CLS_CATALOGOS object. RegistroProgramacionCurso must run before Cargar_ProgramacionCurso,
' because loading only clears rows and writes into the sixteen named columns it defines.
' Revisar_RelacionInstCurso and Exportar_RelacionInstCurso then walk the same dt, and each reads
' only id, clave_empresa, clave_instructor and clave_curso. The methods share the form fields
' _linea, _cmp and _error, and each uses Label3 to show progress or the row number where a failure
' happened.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.ESPIRIT.REPRH

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ' Exporta Relacion InstructorxCurso
    Private Sub Exportar_RelacionInstCurso()
        ' One catalog object serves the whole run, so the key fields and linea are overwritten on
        ' every row before each call.
        Dim dr As DataRow
        Dim vcat As New CLS_CATALOGOS

        Try

            ' Only when the first operation is selected, one call with operation "I" and empty
            ' keys runs before any row is sent. A True result ends the method there, so no rows
            ' are imported and an error message is shown.
            If (cmbOperacion.SelectedIndex = 0) Then
                vcat.linea = 0
                vcat.CveEmpresa = ""
                vcat.Clave_Instructor = ""
                vcat.CveCurso = ""
                vcat.Operacion = "I"
                Dim rs As Boolean
                rs = vcat.ImportaRelacionInstCurso()
                If rs = True Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            ' The label becomes visible here, and the early Exit Sub paths below leave it visible.
            Me.Label3.Visible = True

            'Recorre el DataTable para grabar cada Registro
            For Each dr In dt.Rows
                With vcat
                    ' The id comes from Cargar_ProgramacionCurso, which numbers loaded rows from
                    ' 1. It is kept in the form field _linea so the Catch block can report the row
                    ' being processed.
                    _linea = CType(dr("id"), Integer)
                    Label3.Text = "Cargando Registro : " + Format(_linea, "#,##0")
                    ' DoEvents lets Label3 repaint during a long loop, and it also lets other
                    ' pending UI events run mid-import.
                    Application.DoEvents()

                    ' The line sent is the id plus one, so id 1 goes out as 2. The review pass
                    ' sends the id unchanged.
                    .linea = _linea + 1
                    ' IIf evaluates both branches, which is harmless here because each branch is a
                    ' plain value. A DBNull key is sent as an empty string.
                    .CveEmpresa = IIf(IsDBNull(dr("clave_empresa")) = False, dr("clave_empresa"), "")
                    .Clave_Instructor = IIf(IsDBNull(dr("clave_instructor")) = False, dr("clave_instructor"), "")
                    .CveCurso = IIf(IsDBNull(dr("clave_curso")) = False, dr("clave_curso"), "")
                    ' Every data row uses operation "C", unlike the single preliminary "I" call
                    ' above.
                    .Operacion = "C"

                    ' A True result counts as failure. The first failing row ends the method, so
                    ' later rows are not sent and the export button stays enabled.
                    Dim err As Boolean = .ImportaRelacionInstCurso()
                    If err = True Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End With
            Next

            ' These two steps run only after every row has returned False. Disabling btnexportar
            ' then stops this button from starting another pass over the same table.
            Me.Label3.Visible = False
            Me.btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub

        Catch ex As Exception
            ' _linea holds the id of the last row read. If the failure happens before the loop, it
            ' holds whatever value an earlier step left there.
            Me.Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea

            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ' Fin

    ' Revisa Relacion InstructorxCurso
    Private Sub Revisar_RelacionInstCurso()
        Dim dr As DataRow
        ' Unlike the export, a failing row does not stop this loop. Every row is validated, and
        ' hayError just records whether any row failed.
        Dim hayError As Boolean = False
        Dim vcat As New CLS_CATALOGOS

        Try

            Me.Label3.Visible = True

            ' Inicializa Tabla de error de catalogo
            InicializaRevisionCatalogos()

            'Recorre el DataTable para revisar cada Registro
            For Each dr In dt.Rows
                With vcat
                    ' _linea records the current id for the progress text and for the Catch
                    ' message.
                    _linea = CType(dr("id"), Integer)
                    Label3.Text = "Revisando Registro : " + Format(_linea, "#,##0")
                    Application.DoEvents()

                    ' All rows are validated under the same operation code "CRIC".
                    .Operacion = "CRIC"   ' Operacion (Catalogos - RelacionInstCurso)
                    .linea = _linea

                    ' The keys go into different properties than in the export: the instructor key
                    ' goes into CveLogin and the course key into CveTrab.
                    .CveEmpresa = IIf(IsDBNull(dr("clave_empresa")) = False, dr("clave_empresa"), "")
                    .CveLogin = IIf(IsDBNull(dr("clave_instructor")) = False, dr("clave_instructor"), "")
                    .CveTrab = IIf(IsDBNull(dr("clave_curso")) = False, dr("clave_curso"), "")

                    ' Limpia Variables
                    .TipoFactor = ""
                    ' The remaining properties get the same fixed values on every row, so
                    ' ValidaIntegridadCatalogos never sees values from another operation that used
                    ' this object.
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .ImporteTotal = 0
                    .turno = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .tipo_nomina = ""
                    ' alta_reingreso is read from the clock again for each row, so rows in one
                    ' pass can differ by the time the loop takes.
                    .alta_reingreso = Date.Now
                    ' Clase follows the selected operation: index 0 gives "I" and any other index
                    ' gives "C".
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
                    .descanso1 = ""
                    .descanso2 = ""
                    ' These fields are assigned the string "0", not a number.
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' Valida Integridad de Catalogos
                    _error = .ValidaIntegridadCatalogos()
                    ' _error keeps only the last row's result, but hayError stays True once any
                    ' row fails. After the loop, that flag is passed to ValidaErrores.
                    If (_error = True) Then
                        hayError = True
                    End If

                End With

            Next

            ' Valida Errores
            ValidaErrores(hayError)

        Catch ex As Exception
            ' The message here is the same as in the export, and the failing row appears only in
            ' Label3.
            Me.Label3.Visible = True
            Me.Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ' Fin

    ' Funcion que define la tabla en memoria para captura de Registro de X Sección
    Private Sub RegistroProgramacionCurso()

        'Limpia Tabla en Memoria
        dt.Clear()
        ' Clearing rows before columns leaves an empty table, so each call rebuilds the schema
        ' from scratch. That is why this must run before Cargar_ProgramacionCurso, which clears
        ' only rows.
        dt.Columns.Clear()

        Dim dc As DataColumn

        'constriendo mis columnas del DataTable dt
        dc = New DataColumn("id", Type.GetType("System.Int32"))
        ' Typing id as Int32 lets the loops cast it with CType and format it as "#,##0", for
        ' example 1234 shown as "1,234".
        dt.Columns.Add(dc)

        dc = New DataColumn("clave_empresa", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("clave_curso", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("clave_instructor", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("lugar", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("estado", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("cupo_min", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("cupo_max", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("dias", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("horas", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        ' Both date columns are typed DateTime, so a spreadsheet cell that cannot be converted
        ' makes the row assignment throw. Cargar_ProgramacionCurso catches that error and reports
        ' the column.
        dc = New DataColumn("fecha_inicial", Type.GetType("System.DateTime"))
        dt.Columns.Add(dc)

        dc = New DataColumn("fecha_final", Type.GetType("System.DateTime"))
        dt.Columns.Add(dc)

        dc = New DataColumn("costo_instructor", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("costo_recursos", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("costo_xpersona", Type.GetType("System.String"))
        dt.Columns.Add(dc)

        dc = New DataColumn("costo_gastos", Type.GetType("System.String"))
        dt.Columns.Add(dc)


        ' Despliega Tabla en Memoria (Crea Columnas para que aparezcan en la Pantalla)
        TableStyle1.GridColumnStyles.Clear()

        'Defino el vinculo de columnas entre la mia y la tabla
        Dim CNUM_TURNO As New DataGridTextBoxColumn()

        ' Each grid column is tied to its dt column only through MappingName. The variable names
        ' do not match the columns they display, so use the MappingName when changing a column.
        ' The id column is 20 wide and all others are 50.
        CNUM_TURNO.HeaderText = "id"
        CNUM_TURNO.NullText = ""
        CNUM_TURNO.Width = 20
        CNUM_TURNO.MappingName = "id"
        CNUM_TURNO.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(CNUM_TURNO)

        Dim Turno As New DataGridTextBoxColumn()
        Turno.HeaderText = "clave_empresa"
        Turno.NullText = ""
        Turno.Width = 50
        Turno.MappingName = "clave_empresa"
        Turno.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Turno)

        Dim Horas As New DataGridTextBoxColumn()
        Horas.HeaderText = "clave_curso"
        Horas.NullText = ""
        Horas.Width = 50
        Horas.MappingName = "clave_curso"
        Horas.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Horas)

        Dim Incidencia As New DataGridTextBoxColumn()
        Incidencia.HeaderText = "clave_instructor"
        Incidencia.NullText = ""
        Incidencia.Width = 50
        Incidencia.MappingName = "clave_instructor"
        Incidencia.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(Incidencia)

        Dim cPatron As New DataGridTextBoxColumn()
        cPatron.HeaderText = "lugar"
        cPatron.NullText = ""
        cPatron.Width = 50
        cPatron.MappingName = "lugar"
        cPatron.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cPatron)

        Dim turnon As New DataGridTextBoxColumn()
        turnon.HeaderText = "estado"
        turnon.NullText = ""
        turnon.Width = 50
        turnon.MappingName = "estado"
        turnon.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(turnon)

        Dim cupo_minn As New DataGridTextBoxColumn()
        cupo_minn.HeaderText = "cupo_min"
        cupo_minn.NullText = ""
        cupo_minn.Width = 50
        cupo_minn.MappingName = "cupo_min"
        cupo_minn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cupo_minn)

        Dim cupo_maxn As New DataGridTextBoxColumn()
        cupo_maxn.HeaderText = "cupo_max"
        cupo_maxn.NullText = ""
        cupo_maxn.Width = 50
        cupo_maxn.MappingName = "cupo_max"
        cupo_maxn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(cupo_maxn)

        Dim diasn As New DataGridTextBoxColumn()
        diasn.HeaderText = "dias"
        diasn.NullText = ""
        diasn.Width = 50
        diasn.MappingName = "dias"
        diasn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(diasn)

        Dim horasn As New DataGridTextBoxColumn()
        horasn.HeaderText = "horas"
        horasn.NullText = ""
        horasn.Width = 50
        horasn.MappingName = "horas"
        horasn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(horasn)

        Dim fecha_inicionn As New DataGridTextBoxColumn()
        fecha_inicionn.HeaderText = "fecha_inicial"
        fecha_inicionn.NullText = ""
        fecha_inicionn.Width = 50
        fecha_inicionn.MappingName = "fecha_inicial"
        fecha_inicionn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(fecha_inicionn)

        Dim fecha_finn As New DataGridTextBoxColumn()
        fecha_finn.HeaderText = "fecha_final"
        fecha_finn.NullText = ""
        fecha_finn.Width = 50
        fecha_finn.MappingName = "fecha_final"
        fecha_finn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(fecha_finn)

        Dim costo_instructorn As New DataGridTextBoxColumn()
        costo_instructorn.HeaderText = "costo_instructor"
        costo_instructorn.NullText = ""
        costo_instructorn.Width = 50
        costo_instructorn.MappingName = "costo_instructor"
        costo_instructorn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(costo_instructorn)

        Dim costo_recursosn As New DataGridTextBoxColumn()
        costo_recursosn.HeaderText = "costo_recursos"
        costo_recursosn.NullText = ""
        costo_recursosn.Width = 50
        costo_recursosn.MappingName = "costo_recursos"
        costo_recursosn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(costo_recursosn)

        Dim costo_xpersonan As New DataGridTextBoxColumn()
        costo_xpersonan.HeaderText = "costo_xpersona"
        costo_xpersonan.NullText = ""
        costo_xpersonan.Width = 50
        costo_xpersonan.MappingName = "costo_xpersona"
        costo_xpersonan.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(costo_xpersonan)

        Dim costo_gastosn As New DataGridTextBoxColumn()
        costo_gastosn.HeaderText = "costo_gastos"
        costo_gastosn.NullText = ""
        costo_gastosn.Width = 50
        costo_gastosn.MappingName = "costo_gastos"
        costo_gastosn.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(costo_gastosn)

    End Sub
    ' Fin


    ' Funcion que carga la Programacion de Cursos desde el archivo de Excel
    Private Sub Cargar_ProgramacionCurso()

        ' A blank path does nothing at all: no message is shown and dt is not touched.
        If (txtarchivo.Text.Trim <> String.Empty) Then
            Try
                ' lblcargando is shown here but never hidden in this method.
                lblcargando.Visible = True
                Application.DoEvents()

                ' Limpia Tabla en Memoria
                dt.Clear()

                Dim rowx As DataRow

                Try
                    ' Carga DataTable de Excel
                    If (Me.txtarchivo.Text.Trim <> String.Empty) Then
                        Dim _Ds As DataSet

                        ' "Archivo" marks failures that happen while reading the file itself,
                        ' before any column is processed.
                        _cmp = "Archivo"
                        ' Carga DataTable de Excel
                        _Ds = CLS_Excel.GetExcelData(Me.txtarchivo.Text.Trim)
                        ' Only the first table of the returned DataSet is read, so only that
                        ' sheet's rows are loaded.
                        dtExcel = _Ds.Tables(0)

                        ' Crea Barra de Progreso
                        pbar.Value = 0
                        ' Maximum counts every spreadsheet row, but the loop steps only for rows
                        ' it keeps. If rows are skipped, the bar stops short of the end. The step
                        ' size comes from the bar's own Step setting.
                        pbar.Maximum = dtExcel.Rows.Count

                        'Recorre el DataTable para grabar cada Registro
                        _linea = 0
                        For Each row As DataRow In dtExcel.Rows
                            ' ToString on a DBNull gives an empty string, so a row whose first
                            ' cell is null or only spaces is skipped.
                            If row(0).ToString.Trim <> "" Then
                                _linea += 1
                                'creando un nuevo Row del DataTable dt
                                rowx = dt.NewRow()

                                'Agregandole Valores
                                rowx("id") = _linea

                                ' _cmp is set before each assignment so the error message can name
                                ' the spreadsheet column that failed. For example, a bad date in
                                ' column 9 is reported as "Col: 9".
                                _cmp = "0"
                                ' For null cells the defaults are "001" for keys, "" for lugar,
                                ' "Programacion" for estado, "0" for counts and costs, and the
                                ' current time for dates.
                                rowx("clave_empresa") = IIf(IsDBNull(row(0)) = False, row(0), "001")

                                _cmp = "1"
                                rowx("clave_curso") = IIf(IsDBNull(row(1)) = False, row(1), "001")

                                _cmp = "2"
                                rowx("clave_instructor") = IIf(IsDBNull(row(2)) = False, row(2), "001")

                                _cmp = "3"
                                rowx("lugar") = IIf(IsDBNull(row(3)) = False, row(3), "")

                                _cmp = "4"
                                rowx("estado") = IIf(IsDBNull(row(4)) = False, row(4), "Programacion")

                                _cmp = "5"
                                rowx("cupo_min") = IIf(IsDBNull(row(5)) = False, row(5), "0")

                                _cmp = "6"
                                rowx("cupo_max") = IIf(IsDBNull(row(6)) = False, row(6), "0")

                                _cmp = "7"
                                rowx("dias") = IIf(IsDBNull(row(7)) = False, row(7), "0")

                                _cmp = "8"
                                rowx("horas") = IIf(IsDBNull(row(8)) = False, row(8), "0")

                                _cmp = "9"
                                ' A null date becomes the current time. A non-null cell that is
                                ' not a date throws and is reported with Col: 9.
                                rowx("fecha_inicial") = IIf(IsDBNull(row(9)) = False, row(9), DateTime.Now)

                                _cmp = "10"
                                rowx("fecha_final") = IIf(IsDBNull(row(10)) = False, row(10), DateTime.Now)

                                _cmp = "11"
                                rowx("costo_instructor") = IIf(IsDBNull(row(11)) = False, row(11), "0")

                                _cmp = "12"
                                rowx("costo_recursos") = IIf(IsDBNull(row(12)) = False, row(12), "0")

                                _cmp = "13"
                                rowx("costo_xpersona") = IIf(IsDBNull(row(13)) = False, row(13), "0")

                                _cmp = "14"
                                rowx("costo_gastos") = IIf(IsDBNull(row(14)) = False, row(14), "0")

                                'agregando la fila al DataTable, similar que en el caso de las columnas
                                dt.Rows.Add(rowx)

                                ' Avanza Barra de Progreso
                                pbar.PerformStep()
                            End If
                        Next row

                        ' Despliega Tabla en Memoria
                        verleidos(dt)
                    End If

                Catch ex As Exception
                    ' This message gives the path, the number of kept rows at the moment of
                    ' failure, and the last column marker. Rows added before the failure stay in
                    ' dt, and verleidos is not called.
                    MessageBox.Show("Error al Abrir Archivo " + Me.txtarchivo.Text.Trim + " (Linea: " & _linea & ",  Col: " + _cmp + ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                ' The outer handler shows the raw exception text, for failures outside the inner
                ' Try such as the label update or dt.Clear.
                MessageBox.Show("Cargar_ProgramacionCurso: " + ex.Message)

            End Try
        End If
    End Sub
    ' Fin

End Class
End Namespace
