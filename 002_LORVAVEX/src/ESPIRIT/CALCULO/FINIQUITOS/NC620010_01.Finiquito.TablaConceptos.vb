' Loads a saved settlement into the form, builds and styles the concepts and balances grids, shows
' the worker's accumulated monthly earnings and tax, loads the worker's photo, and starts the
' closing step. LoadFiniquito fills mFINIQUITO and mTRABAJADOR and copies their values into the
' controls. It then calls CalculaAnioMesDia_, GetDescripcionesDatos_, ShowFiniquitoCalculado and
' LoadPicture_ in that order. CreateTablaConceptos_ must run before ShowFiniquitoCalculado,
' because that method reads the DataTable back from dgDatos.DataSource and refills it.
' SetTableStyle_ and SetTableStyleSaldos_ read TableStyles(0) of their grid, so each grid needs
' one table style before they run.
Imports LORVAVEX.ESPIRIT.CALCULO.BD.FINIQUITO
Imports LORVAVEX.ESPIRIT.CALCULO.BD.NOMINA
Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine



Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shows the worker's accumulated amounts for concept PGR1 in lblPercepcion and for concept 51
    ''' in lblISPT. The worker's payroll type and company come from dtTRABAJADOR and are used for
    ''' two period lookups: one by type and company alone, and one for Fecha. Any exception is
    ''' reported with the last paso value so the failing step can be located.
    ''' </summary>
    Private Sub CalculaPercepcionesMes_(ByVal Fecha As Date)
        Dim cveTrabajador As String
        Dim cveCompania As String
        Dim Año As Integer
        Dim Mes As Integer
        Dim dt As DataTable
        Dim rows() As DataRow
        Dim dbl As Double
        Dim Val_1 As String
        Dim per_act As LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO
        Dim per_nom As LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO
        ' Holds the last step reached. Only the error message at the end reads it.
        Dim paso As String

        Try

            ' A Single literal, widened to Double. Every path below sets dbl again before it is
            ' shown.
            dbl = 0.0F
            paso = "1"
            If Me.txtClaveTrabajador.Text.Trim <> String.Empty Then
                paso = "2"
                'Redondeo los importes a mostrar
                Me.lblPercepcion.Text = "0.00"
                Me.lblISPT.Text = "0.00"


                cveTrabajador = Me.txtClaveTrabajador.Text.Trim
                ' Single quotes are doubled so that a key containing an apostrophe does not break
                ' the Select filter. If no row matches, rows(0) below throws and the error is
                ' reported as step 2.
                rows = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & cveTrabajador.Replace("'", "''") & "'")

                'Obtengo la empresa del trabajador
                Val_1 = CStr(rows(0)("tipo_nomina"))
                cveCompania = CStr(rows(0)("CLAVE_COMPANIA"))

                paso = "3"
                ' per_act is the period returned for the payroll type and company with no date.
                ' per_nom is the period the lookup finds for Fecha. Either one may be Nothing.
                per_act = LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa(Val_1.Trim, cveCompania.Trim)

                paso = "4"
                per_nom = LORVAVEX.ESPIRIT.REPRH.CLS_PERIODO.GetPeriodoByFechaEmpresa(Val_1.Trim, Fecha, cveCompania.Trim)

                paso = "5"
                ' In the first pass the labels are filled only when both periods exist. If their
                ' MesAcumula values differ, both labels are zeroed at step 5.10.
                If Not per_act Is Nothing AndAlso Not per_nom Is Nothing Then

                    paso = "5.1"
                    ' The two periods accumulate to the same month, so per_act's year and month
                    ' select the accumulated amounts. For example, if both have MesAcumula 5,
                    ' month 5 of the year of per_act.FechaInicial is read.
                    If per_act.MesAcumula = per_nom.MesAcumula Then

                        paso = "5.2"
                        Año = Year(per_act.FechaInicial)
                        Mes = per_act.MesAcumula

                        'Obtengo los acumulados del mes
                        paso = "5.3"
                        mTRABAJADOR.Clave = cveTrabajador
                        dt = mTRABAJADOR.GetAcumuladosByMes(Año, Mes)


                        'Obtengo los acumulados de las percepciones
                        paso = "5.4"
                        ' Only the first matching row is used, and any further PGR1 rows are
                        ' ignored. A DBNull "acumulado" makes CDbl throw, and the error is
                        ' reported as step 5.5.
                        rows = dt.Select("CLAVE_CONCEPTO='PGR1'")
                        If rows.Length > 0 Then
                            paso = "5.5"
                            dbl = CDbl(rows(0)("acumulado"))

                            Me.lblPercepcion.Text = Format(dbl, "#,###,##0.00")
                        Else
                            paso = "5.6"
                            Me.lblPercepcion.Text = Format(0, "#,###,##0.00")
                        End If

                        paso = "5.7"
                        rows = dt.Select("CLAVE_CONCEPTO='51'")
                        If rows.Length > 0 Then
                            paso = "5.8"
                            dbl = CDbl(rows(0)("acumulado"))

                            Me.lblISPT.Text = Format(dbl, "#,###,##0.00")
                        Else
                            paso = "5.9"
                            Me.lblISPT.Text = Format(0, "#,###,##0.00")
                        End If
                    Else
                        ' The periods accumulate to different months, so both labels are shown as
                        ' 0.00 here.
                        paso = "5.10"
                        dbl = 0
                        lblPercepcion.Text = Format(dbl, "#,###,##0.00")
                        lblISPT.Text = Format(dbl, "#,###,##0.00")
                    End If

                End If
                paso = "5.11"

                ' The second pass runs whenever both periods exist. It uses per_nom's year and
                ' month and overwrites the labels from the first pass. For example, when the
                ' months differ, the zeros from step 5.10 are replaced with per_nom's month
                ' amounts.
                If Not per_act Is Nothing AndAlso Not per_nom Is Nothing Then
                    'Obtengo los acumulados del mes
                    paso = "6"
                    Año = Year(per_nom.FechaInicial)
                    Mes = per_nom.MesAcumula

                    paso = "7"
                    mTRABAJADOR.Clave = cveTrabajador
                    dt = mTRABAJADOR.GetAcumuladosByMes(Año, Mes)

                    paso = "8"
                    ' A Nothing or empty table leaves the labels as the first pass set them.
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then

                            paso = "9"
                            'Obtengo los acumulados de las percepciones
                            dbl = 0
                            rows = dt.Select("CLAVE_CONCEPTO='PGR1'")
                            If rows.Length > 0 Then
                                paso = "9.1"
                                dbl = CDbl(rows(0)("acumulado"))
                            End If
                            paso = "10"
                            Me.lblPercepcion.Text = Format(dbl, "#,###,##0.00")
                            ' Reset again, so that a missing concept 51 does not show the PGR1
                            ' amount in lblISPT.
                            dbl = 0
                            rows = dt.Select("CLAVE_CONCEPTO='51'")

                            paso = "11"
                            If rows.Length > 0 Then
                                dbl = CDbl(rows(0)("acumulado"))
                            End If
                            paso = "12"
                            Me.lblISPT.Text = Format(dbl, "#,###,##0.00")
                        End If
                    End If
                End If
            Else
                ' With no worker key there is no lookup, and both labels show 0.00.
                paso = "13"
                dbl = 0
                Me.lblPercepcion.Text = Format(dbl, "#,###,##0.00")
                Me.lblISPT.Text = Format(dbl, "#,###,##0.00")
                paso = "14"

            End If
        Catch ex As System.Exception
            MessageBox.Show("CalculaPercepcionesMes_  (" & paso.Trim & ") : " & ex.Message)
        Finally
            ' dt is still Nothing when the key is empty or the failure came before any lookup. The
            ' Nothing check keeps Dispose from throwing inside Finally.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Loads settlement IdFiniquito into a new CLS_FINIQUITO and copies the worker's key and
    ''' salaries into mTRABAJADOR. It then fills every header control and resolves the settlement
    ''' description, and runs the dependent helpers. Finally it locks the worker key. Any exception
    ''' stops the rest of the loading and is shown in a message box.
    ''' </summary>
    Private Sub LoadFiniquito(ByVal IdFiniquito As Integer)
        Try

            ' A new object replaces any settlement loaded earlier. ShowFiniquitoCalculado reads
            ' mFINIQUITO.Conceptos, so this object must be assigned before that call.
            mFINIQUITO = New CLS_FINIQUITO

            Me.mFINIQUITO.LoadFiniquito(IdFiniquito)

            With mFINIQUITO
                'Obtengo la información del trabajador para desplegarla
                mTRABAJADOR.Clave = .ClaveTrabajador
                ' The salaries come from the stored settlement and are not looked up again, so the
                ' worker object matches the saved figures.
                mTRABAJADOR.SueldoDiario = .SalarioDiario
                mTRABAJADOR.SueldoIntegrado = .SalarioIntegrado

                _Modo = .modo

                ' Cargo los datos del trabajdor en el controles
                Me.txtClaveTrabajador.Text = .ClaveTrabajador
                Me.lblNombreTrabajador.Text = .Nombre
                Me.lblRFC.Text = .RFC

                Me.lblClaveCompania.Text = .ClaveCompania
                Me.lblClaveSucursal.Text = .ClaveSucursal
                Me.lblClaveDepto.Text = .ClaveDepartamento
                Me.lblClavePuesto.Text = .ClavePuesto
                Me.lblClaveIntegracion.Text = .TipoFactor
                Me.lblFactor.Text = Format(.FactorIntegracion, "#0.0000")
                Me.dtpFechaIngreso.Value = .FechaIngreso
                lblSueldoDiario.Text = Format(.SalarioDiario, "#,###,##0.00")
                ' The integrated salary is kept as formatted text in the label's Tag and is not
                ' displayed.
                lblSueldoDiario.Tag = Format(.SalarioIntegrado, "#,###,##0.00")
                lblPercepcion.Text = Format(.PercepcionesMes, "#,###,##0.00")
                lblISPT.Text = Format(.ISPT, "#,###,##0.00")

                dtpFechaBaja.Value = .FechaBaja
                txtCheque.Text = .Cheque.ToString
                dtpFechaPago.Value = .Fecha_Pago

                lblFolioUUID.Text = .FolioUUID.Trim
                ' An unset stamp date (Date's default value) is shown as blank. The test compares
                ' the culture-formatted short date text.
                lblFecTimbrado.Text = IIf(.Fecha_Timbrado.ToShortDateString = "01/01/0001", "", .Fecha_Timbrado.ToShortDateString)

                'Los fijos
                cmbCategoria.SelectedIndex = cmbCategoria.FindStringExact(.Categoria.Trim.ToUpper)
                ' Confijos and Cat_Pago are used directly as indexes, so they must fall within the
                ' combo items. A value out of range throws, and the loading stops at the catch.
                ' FindStringExact returns -1 when no item matches, which leaves the combo with no
                ' selection.
                cmbConcFijos.SelectedIndex = .Confijos
                cmbCatPago.SelectedIndex = .Cat_Pago
                cmbEstadoCalculo.SelectedIndex = cmbEstadoCalculo.FindStringExact(.Estado_Calculo.Trim)

                txtClaveFiniquito.Text = Trim(.ClaveFiniquito)
                txtClaveCausa.Text = .ClaveCausa
                chkConsideraNomina.Checked = .ConsideraNomina

                ' Only the exact text "SI" checks these boxes. Any other value, including lower
                ' case, leaves them unchecked.
                chkHistVig.Checked = IIf(.Historial_Vig = "SI", True, False)
                chkPagarVac.Checked = IIf(.PagaVac = "SI", True, False)


                dtpFiniquito.Value = .FechaAplicacion

                ' An uncalculated settlement shows Label26 and disables printing and closing. Any
                ' value other than "NO" enables both.
                If .Calculado = "NO" Then
                    Label26.Visible = True
                    btnImprimir1.Enabled = False
                    btnCerrarFiniquito.Enabled = False
                Else
                    Label26.Visible = False
                    btnImprimir1.Enabled = True
                    btnCerrarFiniquito.Enabled = True
                End If

                Me.chkAplicaSubs.Checked = .AplicaPagoSubs

            End With

            'Cargo la descripcion de la causa de finiquito
            Dim rows() As DataRow
            ' Looks up the key just placed in txtClaveFiniquito. When it is found, the key and
            ' description are taken from dtLIQUIDACIONES. When it is not, the key is cleared and
            ' lblNombreFiniquito keeps its previous text.
            rows = dtLIQUIDACIONES.Select("CLAVE_FINIQUITO='" & Me.txtClaveFiniquito.Text & "'")
            If rows.Length > 0 Then
                txtClaveFiniquito.Text = Trim(CStr(rows(0)("CLAVE_FINIQUITO")))
                lblNombreFiniquito.Text = Trim(CStr(rows(0)("descripcion")))
            Else
                txtClaveFiniquito.Text = ""
            End If

            'Calculo los años-meses-dias trabajados
            CalculaAnioMesDia_()
            ' These steps run after all controls are filled. LoadPicture_ receives the trimmed
            ' worker key.
            GetDescripcionesDatos_()
            ShowFiniquitoCalculado()
            LoadPicture_(Me.txtClaveTrabajador.Text.Trim)

            ' The worker key is locked after loading, so the loaded settlement cannot be pointed
            ' at another worker.
            Me.txtClaveTrabajador.Enabled = False
        Catch ex As System.Exception
            MessageBox.Show("LoadFiniquito : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the empty CONCEPTOS table with the columns that ShowFiniquitoCalculado writes, and
    ''' binds it to dgDatos. ShowFiniquitoCalculado later takes this table back from DataSource, so
    ''' this method must run first.
    ''' </summary>
    Private Sub CreateTablaConceptos_()
        Dim dt As New DataTable("CONCEPTOS")

        Try
            Dim col As DataColumn

            col = New DataColumn("ID")
            col.DataType = System.Type.GetType("System.Int32")
            dt.Columns.Add(col)

            col = New DataColumn("CLAVE_CONCEPTO")
            col.DataType = System.Type.GetType("System.String")
            dt.Columns.Add(col)

            col = New DataColumn("descripcion")
            col.DataType = System.Type.GetType("System.String")
            dt.Columns.Add(col)

            col = New DataColumn("captura")
            col.DataType = System.Type.GetType("System.String")
            dt.Columns.Add(col)

            col = New DataColumn("cap1")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("cap2")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("cap3")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("total")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("exento")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("gravado")
            col.DataType = System.Type.GetType("System.Double")
            dt.Columns.Add(col)

            col = New DataColumn("capturado")
            col.DataType = System.Type.GetType("System.Boolean")
            dt.Columns.Add(col)

            col = New DataColumn("orden")
            col.DataType = System.Type.GetType("System.Int32")
            dt.Columns.Add(col)

            ' The grid shows the table through its DefaultView, so rows appear by orden whatever
            ' order they were added in.
            dt.DefaultView.Sort = "orden"

            dgDatos.DataSource = dt

        Catch ex As System.Exception
            MessageBox.Show("CreateTableConceptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a read-only "Conceptos" style and also adds the same column objects to
    ''' dgDatos.TableStyles(0). If the grid has no table style yet, TableStyles(0) throws and the
    ''' error is shown. Nothing else is applied in that case.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            Dim tbStylePer As New DataGridTableStyle
            Dim clms As DataGridTextBoxColumn
            tbStylePer.MappingName = "Conceptos"
            Dim tsv As DataGridTableStyle = dgDatos.TableStyles(0)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "ID"
            clms.HeaderText = "ID"
            ' A width of 0 hides the ID column while keeping it in the style, so the value remains
            ' available in each row.
            clms.Width = 0
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "CLAVE_CONCEPTO"
            clms.HeaderText = "Clave"
            clms.Width = 55
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "descripcion"
            clms.HeaderText = "Descripción"
            clms.Width = 191
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Captura"
            clms.HeaderText = "Captura"
            clms.Width = 50
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Cap1"
            clms.HeaderText = "Cap 1"
            ' The capture columns use "##0.00" with no thousands separator. Only Total uses
            ' grouping.
            clms.Format = "##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 63
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Cap2"
            clms.HeaderText = "Cap 2"
            clms.Format = "##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 63
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Cap3"
            clms.HeaderText = "Cap 3"
            clms.Format = "##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 63
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Total"
            clms.HeaderText = "Total"
            clms.Format = "#,###,##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 91
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Exento"
            clms.HeaderText = "Exento"
            clms.Format = "##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 73
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "Gravado"
            clms.HeaderText = "Gravado"
            clms.Format = "##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 73
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            tbStylePer.RowHeadersVisible = False
            tbStylePer.ReadOnly = True
            dgDatos.TableStyles.Add(tbStylePer)

        Catch ex As System.Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same two-style setup for dgSaldos, with a read-only "Saldos" style. The bound
    ''' table must have the columns FECHA, CLAVE_CONCEPTO, txt79, IMPORTE, DESCUENTO, SALDO and
    ''' DESCRIPCION for them to show.
    ''' </summary>
    Private Sub SetTableStyleSaldos_()
        Try
            Dim tbStylePer As New DataGridTableStyle
            Dim clms As DataGridTextBoxColumn

            tbStylePer.MappingName = "Saldos"
            Dim tsv As DataGridTableStyle = dgSaldos.TableStyles(0)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "FECHA"
            clms.HeaderText = "Fecha"
            clms.Width = 80
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "CLAVE_CONCEPTO"
            clms.HeaderText = "Clave"
            clms.Width = 55
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "txt79"
            clms.HeaderText = "Concepto"
            clms.Width = 203
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "IMPORTE"
            clms.HeaderText = "Importe"
            clms.Format = "#,###,##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 70
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "DESCUENTO"
            clms.HeaderText = "Descuento"
            clms.Format = "#,###,##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 70
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "SALDO"
            clms.HeaderText = "Saldo"
            clms.Format = "#,###,##0.00"
            clms.Alignment = HorizontalAlignment.Right
            clms.Width = 70
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            clms = New DataGridTextBoxColumn
            clms.MappingName = "DESCRIPCION"
            clms.HeaderText = "Descripcion"
            clms.Alignment = HorizontalAlignment.Left
            clms.Width = 204
            tbStylePer.GridColumnStyles.Add(clms)
            tsv.GridColumnStyles.Add(clms)

            tbStylePer.RowHeadersVisible = False
            tbStylePer.ReadOnly = True
            dgSaldos.TableStyles.Add(tbStylePer)

        Catch ex As System.Exception
            MessageBox.Show("SetTableStyleSaldos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the concepts grid from mFINIQUITO.Conceptos, adding only concepts that carry a
    ''' value. For example, a concept with Total 0, Cap1 0, Cap2 3 and Capturado False is shown. One
    ''' with all amounts 0 and Capturado False is skipped.
    ''' </summary>
    Private Sub ShowFiniquitoCalculado()
        Dim dr As DataRow
        Dim dt As DataTable

        Try
            ' DataSource must be the table from CreateTablaConceptos_. If it is Nothing, dt.Clear
            ' throws and the error is shown.
            dt = dgDatos.DataSource
            ' Unbound while it is refilled, so that Mono's DataGrid takes the rows anew when it is bound again below.
            dgDatos.DataSource = Nothing
            dt.Clear()

            Dim concepto As CLS_CONCEPTO
            For Each concepto In mFINIQUITO.Conceptos
                ' Or evaluates every operand. A concept is kept when any amount is non-zero or it
                ' was marked as captured.
                If concepto.Total <> 0.0F Or concepto.Cap1 <> 0.0F Or concepto.Cap2 <> 0.0F Or concepto.Cap3 <> 0.0F Or concepto.Capturado Then
                    dr = dt.NewRow
                    dr("ID") = concepto.Id
                    dr("CLAVE_CONCEPTO") = concepto.Clave
                    dr("descripcion") = concepto.Descripcion
                    dr("cap1") = concepto.Cap1
                    dr("cap2") = concepto.Cap2
                    dr("cap3") = concepto.Cap3
                    dr("total") = concepto.Total
                    dr("exento") = concepto.Exento
                    dr("gravado") = concepto.Gravado
                    dr("capturado") = concepto.Capturado
                    dr("Captura") = concepto.Captura
                    dr("orden") = concepto.Orden
                    dt.Rows.Add(dr)
                End If
            Next

            ' Marks the freshly loaded rows as Unchanged, so they do not count as added rows.
            dt.AcceptChanges()
            dgDatos.DataSource = dt

            ' The first row is selected only when at least one row exists.
            If dt.Rows.Count > 0 Then
                dgDatos.Select(0)
            End If
        Catch ex As System.Exception
            MessageBox.Show("ShowFiniquitoCalculado : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the worker's photo. It looks first for FOTO&lt;key&gt;.bmp in the application folder,
    ''' and otherwise reads the foto column from dbENC77 for that key. If neither gives an image,
    ''' the picture is cleared.
    ''' </summary>
    Private Sub LoadPicture_(ByVal ClaveTrabajador As String)
        Dim path As String
        Dim sql As String
        Dim tbl As DataTable

        Try
            ' path is still Nothing here and adds no text. For example, key 123 gives
            ' StartupPath\FOTO123.bmp.
            path = Application.StartupPath & "\" & path & "FOTO" & ClaveTrabajador & ".bmp"

            If IO.File.Exists(path) Then
                ' The previous image is disposed only after the new one is set, so the box never
                ' points at a disposed image.
                Dim oldImage As Image = picFoto.Image
                picFoto.Image = Image.FromFile(path)
                If Not oldImage Is Nothing Then oldImage.Dispose()
            Else
                sql = "SELECT foto FROM dbENC77 WHERE cve107=@cve107;"
                tbl = New DataTable
                Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    Using cmd As New SqlCommand(sql, cn)
                        ' The key is passed as a parameter, not concatenated into the SQL text.
                        cmd.Parameters.AddWithValue("@cve107", ClaveTrabajador.Trim)
                        Using da As New SqlDataAdapter(cmd)
                            da.Fill(tbl)
                        End Using
                    End Using
                End Using
                ' When there is no row or the column is DBNull, the picture is cleared.
                If tbl.Rows.Count > 0 Then
                    If Not IsDBNull(tbl.Rows(0)("foto")) Then
                        Dim bytes As Byte() = CType(tbl.Rows(0)("foto"), Byte())
                        If Not bytes Is Nothing Then
                            ' Bytes that are not a valid image clear the picture instead of
                            ' showing an error. The MemoryStream is left open because
                            ' Image.FromStream needs its stream for the image's lifetime.
                            Try
                                Dim ms As New IO.MemoryStream(bytes)
                                picFoto.Image = Image.FromStream(ms)
                            Catch ex As Exception
                                picFoto.Image = Nothing
                            End Try
                        Else
                            picFoto.Image = Nothing
                        End If
                    Else
                        picFoto.Image = Nothing
                    End If
                Else
                    picFoto.Image = Nothing
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("LoadPicture_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes with Cancel. When the form was shown modeless, it is also disposed here.
    ''' </summary>
    Private Sub btnCancelar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar2.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        If Not Me.Modal Then Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Starts closing the settlement. When validation passes and a settlement is loaded, it
    ''' disables the button and shows Panel5 with an empty, focused txtContinua. This handler saves
    ''' nothing.
    ''' </summary>
    Private Sub btnCerrarFiniquito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrarFiniquito.Click

        Try
            ' Operacion is set before validation, so it stays "CIERRE" even when validation fails.
            Operacion = "CIERRE"
            If Me.ValidaCamposCierre_() Then
                If Not mFINIQUITO Is Nothing Then
                    Me.btnCerrarFiniquito.Enabled = False
                    Me.txtContinua.Text = ""
                    Me.Panel5.Visible = True
                    Me.txtContinua.Focus()
                    ' Brings the panel in front of the other controls so it is drawn on top of
                    ' them.
                    Me.Panel5.BringToFront()
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("btnCerrarFiniquito_Click : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
