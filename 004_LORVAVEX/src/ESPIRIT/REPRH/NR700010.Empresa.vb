' Loads a company catalog from a spreadsheet into the form's shared table dt, checks each row
' against the catalog rules, and then imports the rows through CLS_CATALOGOS. Cargar_CatEmpresa
' fills dt. Revisar_CatEmpresa and Exportar_CatEmpresa both read dt, so they need a load first.
' All three share _linea, the current row number that appears in progress labels and error
' messages. The selected index of cmbOperacion decides both the validation class and whether the
' import sends a preliminary call first.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.DATA
Imports LORVAVEX.DATA.BusinessObject.Utils.Usuarios
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.WIN.SECW
Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds dt from the file path in txtarchivo, numbering the accepted rows from 1 in the id
    ''' column.
    ''' </summary>
    Private Sub Cargar_CatEmpresa()

        Dim dw As DataRow
        Dim de As DataRow

        ' When the path is blank, nothing is loaded and no message is shown.
        If txtarchivo.Text.Trim <> String.Empty Then
            Try
                lblcargando.Visible = True
                ' Lets the form repaint so the loading label appears before the file is read.
                Application.DoEvents()

                ' Clearing first means a reload replaces the previous rows rather than appending
                ' to them.
                dt.Clear()
                Try
                    If txtarchivo.Text.Trim <> String.Empty Then
                        Dim dss As DataSet
                        dss = CLS_Excel.GetExcelData(txtarchivo.Text.Trim)

                        ' Only the first table returned for the file is used.
                        dtExcel = dss.Tables(0)

                        pbar.Value = 0
                        ' The maximum counts every row, including the blank ones skipped below, so
                        ' the bar can stop short of full.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0

                        For Each de In dtExcel.Rows
                            ' Rows whose first column is blank are skipped without taking a
                            ' number. For example, sheet rows A, blank, B get ids 1 and 2.
                            If de(0).ToString.Trim <> "" Then
                                _linea += 1

                                dw = dt.NewRow
                                dw("id") = _linea
                                ' Source columns are read by fixed position 0 to 17. A sheet with
                                ' fewer columns throws here, and the inner handler reports it.
                                dw("clave") = de(0)
                                dw("nombre") = de(1)
                                dw("rfc") = de(2)
                                dw("calle") = de(3)
                                dw("colonia") = de(4)
                                dw("poblacion") = de(5)
                                dw("municipio") = de(6)
                                dw("estado") = de(7)
                                dw("cp") = de(8)
                                dw("telefono1") = de(9)
                                dw("telefono2") = de(10)
                                dw("telefono3") = de(11)
                                dw("representante") = de(12)
                                dw("ocupacion") = de(13)
                                dw("banco") = de(14)
                                dw("cveperfil") = de(15)
                                dw("desperfil") = de(16)
                                dw("grupo") = de(17)
                                dt.Rows.Add(dw)
                                pbar.PerformStep()
                            End If
                        Next

                        verleidos(dt)

                    End If

                Catch ex As Exception
                    ' At this point _linea holds the count of nonblank rows already accepted.
                    MessageBox.Show("Error al Abrir Archivo " & txtarchivo.Text.Trim & " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                MessageBox.Show("Cargar_CatEmpresa: " & ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Sends each row of dt to ImportaCatEmpresas. A True return from that call is treated as
    ''' failure and stops the run.
    ''' </summary>
    Private Sub Exportar_CatEmpresa()
        Dim de As DataRow

        Dim cls As New CLS_CATALOGOS

        Try
            ' With the first operation selected, one call with every field empty and Operacion "I"
            ' goes out before any row. If it fails, no rows are sent.
            If cmbOperacion.SelectedIndex = 0 Then
                cls.linea = 0
                cls.CveEmpresa = ""
                cls.Descripcion = ""
                cls.Rfc = ""
                cls.Calle = ""
                cls.Colonia = ""
                cls.Poblacion = ""
                cls.Municipio = ""
                cls.Estado = ""
                cls.Cp = ""
                cls.Telefono1 = ""
                cls.Telefono2 = ""
                cls.Telefono3 = ""
                cls.Representante = ""
                cls.Ocupacion = ""
                cls.CveBanco = ""
                cls.CvePerfil = ""
                cls.DesPerfil = ""
                cls.cvegrupo = ""
                cls.Operacion = "I"
                If cls.ImportaCatEmpresas() Then
                    MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            Label3.Visible = True
            ' Rows are sent in dt order, each with Operacion "C".
            For Each de In dt.Rows
                With cls
                    _linea = de("id")
                    Label3.Text = "Cargando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' The line sent is id plus one, so id 1 goes out as 2. Revisar_CatEmpresa
                    ' sends the id unchanged.
                    .linea = _linea + 1
                    ' DBNull cells become empty strings. Other values pass through as read.
                    .CveEmpresa = IIf(Not IsDBNull(de("clave")), de("clave"), "")
                    .Descripcion = IIf(Not IsDBNull(de("nombre")), de("nombre"), "")
                    .Rfc = IIf(Not IsDBNull(de("rfc")), de("rfc"), "")
                    .Calle = IIf(Not IsDBNull(de("calle")), de("calle"), "")
                    .Colonia = IIf(Not IsDBNull(de("colonia")), de("colonia"), "")
                    .Poblacion = IIf(Not IsDBNull(de("poblacion")), de("poblacion"), "")
                    .Municipio = IIf(Not IsDBNull(de("municipio")), de("municipio"), "")
                    .Estado = IIf(Not IsDBNull(de("estado")), de("estado"), "")
                    .Cp = IIf(Not IsDBNull(de("cp")), de("cp"), "")
                    .Telefono1 = IIf(Not IsDBNull(de("telefono1")), de("telefono1"), "")
                    .Telefono2 = IIf(Not IsDBNull(de("telefono2")), de("telefono2"), "")
                    .Telefono3 = IIf(Not IsDBNull(de("telefono3")), de("telefono3"), "")
                    .Representante = IIf(Not IsDBNull(de("representante")), de("representante"), "")
                    .Ocupacion = IIf(Not IsDBNull(de("ocupacion")), de("ocupacion"), "")
                    .CveBanco = IIf(Not IsDBNull(de("banco")), de("banco"), "")
                    .CvePerfil = IIf(Not IsDBNull(de("cveperfil")), de("cveperfil"), "")
                    .DesPerfil = IIf(Not IsDBNull(de("desperfil")), de("desperfil"), "")
                    .cvegrupo = IIf(Not IsDBNull(de("grupo")), de("grupo"), "")

                    .Operacion = "C"
                    ' A failure stops the remaining rows. Rows already sent are not undone here.
                    If .ImportaCatEmpresas() Then
                        MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                End With
            Next
            Label3.Visible = False
            ' The export button is disabled only after every row succeeds, which keeps the same
            ' load from being imported twice.
            btnexportar.Enabled = False
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The label shows the id of the row being processed when the exception occurred.
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates every row of dt through ValidaIntegridadCatalogos and reports the combined result
    ''' once.
    ''' </summary>
    Private Sub Revisar_CatEmpresa()
        Dim de As DataRow

        Dim hay As Boolean = False

        Dim cls As New CLS_CATALOGOS
        Try
            Label3.Visible = True
            ' Called once before the row loop starts.
            InicializaRevisionCatalogos()
            For Each de In dt.Rows
                With cls
                    _linea = de("id")
                    Label3.Text = "Revisando Registro : " & Format(_linea, "#,##0")
                    Application.DoEvents()
                    ' Only the company key and the group, passed as CveLogin, come from the row.
                    ' Every other field gets a fixed empty or zero default.
                    .Operacion = "CE"
                    .linea = _linea
                    .CveLogin = IIf(Not IsDBNull(de("grupo")), de("grupo"), "")
                    .CveTrab = ""
                    .CveEmpresa = IIf(Not IsDBNull(de("clave")), de("clave"), "")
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
                    ' Follows the same combo choice as the export: index 0 gives "I", any other
                    ' index gives "C".
                    .Clase = IIf(cmbOperacion.SelectedIndex = 0, "I", "C")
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

                    ' Every row is validated even after an earlier failure. hay records whether
                    ' any row failed.
                    _error = .ValidaIntegridadCatalogos

                    If _error Then hay = True
                End With
            Next
            ' Receives the combined flag after all rows have been checked, not once per row.
            ValidaErrores(hay)

        Catch ex As Exception
            Label3.Visible = True
            Label3.Text = "Error Linea : " & _linea
            MessageBox.Show("ERROR: Proceso Abortado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
