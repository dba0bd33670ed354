' Loads employer registration rows from a spreadsheet into the form's shared table dt, checks them
' against catalogs, and then sends them to the catalog import routine. Cargar_RegPatronal fills dt
' and gives each kept row a sequential id. Revisar_RegPatronal and Exportar_RegPatronal then walk
' dt and depend on that id and on the same column names. The form fields _linea and _cmp track the
' current row and column so error messages can point to where processing stopped.
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports LORVAVEX.PROCNASA.DataLayer
Imports Microsoft.ApplicationBlocks.Data

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies columns 0 to 17 of the first sheet into dt by position. A sheet with fewer than 18
    ''' columns fails at the first missing index, and the error names that column.
    ''' </summary>
    Private Sub Cargar_RegPatronal()
        Dim dr, dr1 As DataRow
        Dim ds As DataSet

        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' Lets the form repaint so the loading label shows before the file read blocks the
                ' thread.
                Application.DoEvents()

                ' Clears rows from any earlier load so ids restart and nothing is imported twice.
                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        ' Set before the read so that a failure while opening the file is reported
                        ' with column "Archivo".
                        _cmp = "Archivo"
                        ds = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)
                        dtExcel = ds.Tables(0)
                        pbar.Value = 0
                        ' The maximum counts every sheet row, including blank ones skipped below,
                        ' so the bar can stop short of full.
                        pbar.Maximum = dtExcel.Rows.Count

                        _linea = 0
                        For Each dr In dtExcel.Rows
                            ' Rows with an empty first column are skipped without advancing
                            ' _linea. If sheet rows 1 and 3 have data and row 2 is blank, they get
                            ' ids 1 and 2.
                            If dr(0).ToString.Trim = "" Then Continue For
                            _linea += 1
                            dr1 = dt.NewRow
                            dr1("id") = _linea

                            ' Each _cmp update runs just before its assignment, so a type or index
                            ' error lets the catch report the exact source column.
                            _cmp = "0"
                            dr1("clave") = dr(0)

                            _cmp = "1"
                            dr1("nombre") = dr(1)

                            _cmp = "2"
                            dr1("calle") = dr(2)
                            _cmp = "3"
                            dr1("colonia") = dr(3)
                            _cmp = "4"
                            dr1("poblacion") = dr(4)

                            _cmp = "5"
                            dr1("municipio") = dr(5)
                            _cmp = "6"
                            dr1("estado") = dr(6)
                            _cmp = "7"
                            dr1("cp") = dr(7)
                            _cmp = "8"
                            dr1("telefono1") = dr(8)
                            _cmp = "9"
                            dr1("telefono2") = dr(9)
                            _cmp = "10"
                            dr1("telefono3") = dr(10)
                            _cmp = "11"
                            dr1("guia") = dr(11)
                            _cmp = "12"
                            dr1("zona") = dr(12)
                            _cmp = "13"
                            dr1("clase") = dr(13)
                            _cmp = "14"
                            dr1("riesgo") = dr(14)
                            _cmp = "15"
                            dr1("representante") = dr(15)
                            _cmp = "16"
                            dr1("ocupacion") = dr(16)
                            _cmp = "17"
                            dr1("actividad") = dr(17)

                            dt.Rows.Add(dr1)
                            pbar.PerformStep()
                        Next
                        ' Runs only after the whole sheet loads; any failure inside the loop skips
                        ' it.
                        verleidos(dt)
                    End If
                Catch ex As Exception
                    ' Reports the last row counted and the column being copied, which locates bad
                    ' data in the sheet.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & _
                                    " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                MessageBox.Show("Cargar_RegPatronal: " + ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends every row of dt to ImportaCatRegPatronal; a True return is treated as failure and
    ''' aborts.
    ''' </summary>
    Private Sub Exportar_RegPatronal()
        Dim dr As DataRow
        Dim obj As New CLS_CATALOGOS()

        Try

            ' For the first operation only, an "I" call with all fields blank and linea 0 runs
            ' first. If it returns True, nothing from dt is sent.
            If cmbOperacion.SelectedIndex = 0 Then
                obj.linea = 0
                obj.CveRegPatronal = ""
                obj.Descripcion = ""
                obj.Calle = ""
                obj.Colonia = ""
                obj.Poblacion = ""
                obj.Municipio = ""
                obj.Estado = ""
                obj.Cp = ""
                obj.Telefono1 = ""
                obj.Telefono2 = ""
                obj.Telefono3 = ""
                obj.Representante = ""
                obj.Ocupacion = ""
                obj.Guia = ""
                obj.Zona = ""
                obj.Clase = ""
                obj.Riesgo = ""
                obj.Actividad = ""

                obj.Operacion = "I"
                If obj.ImportaCatRegPatronal Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            For Each dr In dt.Rows
                With obj
                    ' Set before any work so that the catch can show which row was being
                    ' processed.
                    _linea = dr("id")
                    Label3.Text = "Cargando Registro : " & Microsoft.VisualBasic.Strings.Format(_linea, "#,##0")
                    Application.DoEvents()

                    .linea = _linea + 1
                    ' DBNull cells become empty strings; all other values pass through unchanged.
                    .CveRegPatronal = IIf(Not IsDBNull(dr("clave")), dr("clave"), "")
                    .Descripcion = IIf(Not IsDBNull(dr("nombre")), dr("nombre"), "")
                    .Calle = IIf(Not IsDBNull(dr("calle")), dr("calle"), "")
                    .Colonia = IIf(Not IsDBNull(dr("colonia")), dr("colonia"), "")
                    .Poblacion = IIf(Not IsDBNull(dr("poblacion")), dr("poblacion"), "")
                    .Municipio = IIf(Not IsDBNull(dr("municipio")), dr("municipio"), "")
                    .Estado = IIf(Not IsDBNull(dr("estado")), dr("estado"), "")
                    .Cp = IIf(Not IsDBNull(dr("cp")), dr("cp"), "")
                    .Telefono1 = IIf(Not IsDBNull(dr("telefono1")), dr("telefono1"), "")
                    .Telefono2 = IIf(Not IsDBNull(dr("telefono2")), dr("telefono2"), "")
                    .Telefono3 = IIf(Not IsDBNull(dr("telefono3")), dr("telefono3"), "")
                    .Guia = IIf(Not IsDBNull(dr("guia")), dr("guia"), "")
                    .Zona = IIf(Not IsDBNull(dr("zona")), dr("zona"), "")
                    .Clase = IIf(Not IsDBNull(dr("clase")), dr("clase"), "")
                    .Riesgo = IIf(Not IsDBNull(dr("riesgo")), dr("riesgo"), "")
                    .Representante = IIf(Not IsDBNull(dr("representante")), dr("representante"), "")
                    .Ocupacion = IIf(Not IsDBNull(dr("ocupacion")), dr("ocupacion"), "")
                    .Actividad = IIf(Not IsDBNull(dr("actividad")), dr("actividad"), "")

                    ' Each row goes out with "C". If one returns True, the loop stops, but rows
                    ' sent before it stay sent.
                    .Operacion = "C"
                    If .ImportaCatRegPatronal Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End With
            Next

            Label3.Visible = False
            ' Reached only when every row succeeds, so the button stays enabled after any abort.
            btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Validates every row of dt against catalogs without stopping at the first failure, then
    ''' passes the combined result to ValidaErrores.
    ''' </summary>
    Private Sub Revisar_RegPatronal()
        Dim dr As DataRow
        Dim hayerror As Boolean = False
        Dim obj As New CLS_CATALOGOS

        Try
            Label3.Visible = True
            ' Runs once before the loop so the validation state starts fresh for this pass.
            Call InicializaRevisionCatalogos()
            For Each dr In dt.Rows
                With obj
                    _linea = dr("id")
                    Label3.Text = "Revisando Registro : " & Microsoft.VisualBasic.Strings.Format(_linea, "#,##0")
                    Application.DoEvents()

                    .Operacion = "CRP"
                    .linea = _linea
                    ' The employer key is passed in CveLogin. "CLAVE" still finds the lowercase
                    ' column "clave" because DataTable column lookup falls back to a
                    ' case-insensitive match.
                    .CveLogin = IIf(Not IsDBNull(dr("CLAVE")), dr("CLAVE"), "")
                    .CveTrab = ""
                    .CveEmpresa = ""
                    .CveSucursal = ""
                    .CveDepartamento = ""
                    .CveCentroCosto = ""
                    .CvePuesto = ""
                    .CveFactor = ""
                    .TipoFactor = ""
                    .tipo_nomina = ""
                    .turno = ""
                    .alta_reingreso = Now.Date
                    .ImporteTotal = 0
                    ' Clase carries the chosen operation, "I" for the first option and "C"
                    ' otherwise, rather than the row's own clase value.
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")

                    'para el ValidaIntegridadCatalogos
                    .descanso1 = ""
                    .descanso2 = ""
                    .Aguinaldo = "0"
                    .Vacaciones = "0"
                    .Pvaca = "0"
                    .Extra1 = "0"
                    .Extra2 = "0"
                    .Factor = "0"
                    .variable = "0"
                    .importe = "0"

                    ' hayerror latches True once any row fails, so a later valid row cannot clear
                    ' it.
                    _error = .ValidaIntegridadCatalogos()
                    If _error Then hayerror = True

                End With

            Next

            ' Called only after all rows are checked; an exception in the loop skips it.
            Call ValidaErrores(hayerror)

        Catch ex As Exception
            ' Shows the id of the row that raised the exception, taken from _linea.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
