' A Windows form for building a payroll manifest. The user picks a group, company, payroll type,
' period, branches and perception and deduction concepts, and the form turns the checked concepts
' into SQL text fragments. CLS_ManifiestoBAL.CalculaManifiesto is called three times with those
' fragments, in modes "D" (detail), "R" (summary) and "E" (header), and the results are shown in
' grids that can be exported to Excel. Picking a value in one lookup reloads the lists after it
' and clears old results. The scratch fields dt, row and dtView are shared by every loader, and
' lContinua links a finished calculation to the export button.
Imports LORVAVEX.ESPIRIT.REPNOM
Imports LORVAVEX.CONSOFT.WinForms.Common.Classes
Imports DevExpress.XtraEditors
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.BusinessLayer
Imports ConsoftCore.v5._2._5._2
Imports DevExpress.XtraEditors.Controls

Namespace Global.LORVAVEX
Public Class NR730011
    Inherits CONSOFT.WinForms.eBookGeneralRibbonForm
    ''' <summary>
    ''' Form-level loop counter shared by seleccionarTodo, PreparaParametros and CalculaManifiesto;
    ''' each For loop resets it to zero.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Set True by CalculaManifiesto once detail rows are shown; btnExportar uses it to append the
    ''' summary rows to the detail table once, then clears it.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Scratch table that every catalog query overwrites, so its contents are only good until the
    ''' next query.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Two-column display copy of the summary rows; its columns are created on first use and its
    ''' rows are cleared at each calculation.
    ''' </summary>
    Dim dtAuxRes As New DataTable
    Dim dtGRUPOS As New DataTable
    Dim dtCOMPANIAS As New DataTable
    Dim dtTIPONOMINA As New DataTable
    Dim dtPERIODOS As New DataTable
    ''' <summary>
    ''' Columns are defined on load, but CalculaManifiesto replaces this table with the "E" result
    ''' and reads its TITULO column.
    ''' </summary>
    Dim dtEncabezado As New DataTable
    ''' <summary>
    ''' Holds the "D" result; zero-sum concept columns may be removed from it, and export appends
    ''' the summary rows to it.
    ''' </summary>
    Dim dtManifiestoDetalle As New DataTable
    Dim dtManifiestoResumen As New DataTable
    Dim dtAux As New DataTable
    ''' <summary>
    ''' Scratch row reused while copying query rows into the local tables; the loops' own row
    ''' variables hide it, so the code writes Me.row.
    ''' </summary>
    Dim row As DataRow
    ''' <summary>
    ''' Scratch view reused for each lookup and list binding; every loader creates a new one.
    ''' </summary>
    Dim dtView As DataView

    Private m_CLS_GrupoBAL As New CLS_GrupoBAL

    Private m_CLS_CatalogoCompaniaBAL As New CLS_CatalogoCompaniaBAL

    Private m_CLS_CatalogoTipoNominaBAL As New CLS_CatalogoTipoNominaBAL

    Private m_CLS_CatalogoPeriodoBAL As New Espirit.BusinessLayer.CLS_PeriodosBAL

    Private m_CLS_CatalogoConceptoBAL As New Espirit.BusinessLayer.CLS_ConceptosBAL

    Private m_CLS_ManifiestoBAL As New CLS_ManifiestoBAL


    Private m_CLS_SucursalBAl As New Espirit.BusinessLayer.CLS_SucursalBAL

    ''' <summary>
    ''' Step marker set before each phase of PreparaParametros and CalculaManifiesto and shown in
    ''' their error messages, so a failure names the phase that was running.
    ''' </summary>
    Private _Paso As String

    ''' <summary>
    ''' The columns must exist before GetGrupos, because selecting the first group starts the chain
    ''' of loaders that fill these tables; concepts are loaded last and do not depend on the chain.
    ''' </summary>
    Private Sub NR730011_Load(sender As Object, e As EventArgs) Handles Me.Load
        FormNameBarStaticItem.Caption = Me.Name

        GridView1.OptionsView.ShowViewCaption = False

        dtTIPONOMINA.Columns.Add("Clave", Type.GetType("System.String"))
        dtTIPONOMINA.Columns.Add("Descripción", Type.GetType("System.String"))

        dtPERIODOS.Columns.Add("Periodo", Type.GetType("System.String"))

        dtCOMPANIAS.Columns.Add("Clave", Type.GetType("System.String"))
        dtCOMPANIAS.Columns.Add("Compania", Type.GetType("System.String"))

        dtEncabezado.Columns.Add("ENCABEZADO", Type.GetType("System.String"))

        GetGrupos()

        GetConceptos()
    End Sub
#Region "LOOK UP EDIT"
    ''' <summary>
    ''' A new group means new companies; the grids are cleared so results for another selection are
    ''' not left on screen.
    ''' </summary>
    Private Sub LookUpEditGrupo_EditValueChanged(sender As Object, e As EventArgs) Handles LookUpEditGrupo.EditValueChanged
        GetEmpresaByGrupo()
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing
        GridView1.OptionsView.ShowViewCaption = False
    End Sub
    ''' <summary>
    ''' Branches are loaded before payroll types; GetTipoNomina then loads periods, and each step
    ''' re-evaluates the Generate button.
    ''' </summary>
    Private Sub LookUpEditEmpresa_EditValueChanged(sender As Object, e As EventArgs) Handles LookUpEditEmpresa.EditValueChanged
        GetSucursal()
        GetTipoNomina()
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing
        GridView1.OptionsView.ShowViewCaption = False
    End Sub
    Private Sub LookUpEditTipoNomina_EditValueChanged(sender As Object, e As EventArgs) Handles LookUpEditTipoNomina.EditValueChanged
        GetPeriodo()
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing
        GridView1.OptionsView.ShowViewCaption = False
    End Sub
#End Region

#Region "BOTONES"
    ''' <summary>
    ''' Generation goes ahead only if the period check returns a first row whose EXISTE column is
    ''' true.
    ''' </summary>
    Private Sub btnGenerar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGenerar.ItemClick

        ' Stays False when the query returns Nothing or no rows, so those cases show the error
        ' message.
        Dim ExistePeriodo As Boolean

        dt = m_CLS_CatalogoPeriodoBAL.VerificaExistePeriodo(LookUpEditPeriodo.EditValue.ToString.Trim)

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                ExistePeriodo = dt.Rows(0).Item("EXISTE")
            End If
        End If

        If ExistePeriodo Then
            PreparaParametros()
        Else
            MessageBox.Show("No Existe Kardex " & LookUpEditPeriodo.EditValue.ToString.Trim, "Calculo Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
#End Region
#Region "CHECKS"
    ''' <summary>
    ''' Same toggle for perceptions and deductions; see seleccionarTodo.
    ''' </summary>
    Private Sub CheckEditSeleccionarPercepcion_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarPercepcion.Click
        seleccionarTodo(ChkListBoxPercepciones, CheckEditSeleccionarPercepcion, "(Percepción)")
    End Sub
    Private Sub CheckEditSeleccionarDeduccion_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarDeduccion.Click
        seleccionarTodo(ChkListBoxDeducciones, CheckEditSeleccionarDeduccion, "(Deducción)")
    End Sub
#End Region
    ''' <summary>
    ''' bEnableEvents acts as a reentrancy guard: it is cleared while exporting and restored in
    ''' Finally whether or not the export fails.
    ''' </summary>
    Private Sub btnExportar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnExportar.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Try
            If lContinua Then
                ' Rows.Add fills columns by position and leaves the rest at default. After two
                ' blank rows, a "RESUMEN" label goes in the ninth column, and each summary row
                ' puts its description in the ninth column and its amount in the tenth, counted on
                ' the detail table as it stands after any column removal.
                dtManifiestoDetalle.Rows.Add("")
                dtManifiestoDetalle.Rows.Add("")
                dtManifiestoDetalle.Rows.Add("", "", "", "", "", "", "", "", "RESUMEN")
                For Each row As DataRow In dtManifiestoResumen.Rows
                    dtManifiestoDetalle.Rows.Add("", "", "", "", "", "", "", "", row.Item("DESCRIPCION").ToString(), row.Item("IMPORTE"))
                Next
                ' The grid is rebound so the appended rows are part of what CLS_Excel exports from
                ' GridDetalle.
                GridDetalle.DataSource = dtManifiestoDetalle
                lContinua = False
            End If
            CLS_Excel.ExportAndOpenExcelFile(GridDetalle)
        Catch ex As Exception
            MessageBox.Show(String.Format("btnExportar_ItemClick: {0}", ex.Message))
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Resets the screen after a run; Aceptar and Exportar stay disabled until CalculaManifiesto
    ''' succeeds again.
    ''' </summary>
    Private Sub btnAceptar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAceptar.ItemClick
        btnAceptar.Enabled = False
        btnExportar.Enabled = False
        GridDetalle.DataSource = Nothing
        GridResumen.DataSource = Nothing
        GridEncabezado.DataSource = Nothing
        LabelControl2.Text = "0"
        GridView1.OptionsView.ShowViewCaption = False
    End Sub

#Region "CONSULTAS"
    ''' <summary>
    ''' Loads concepts of type "P" into the perceptions list and type "D" into the deductions list,
    ''' with every item checked. An empty or null result leaves that list as it was and only shows a
    ''' message.
    ''' </summary>
    Private Sub GetConceptos()

        dt = m_CLS_CatalogoConceptoBAL.GetConceptosByTipo("P")

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ChkListBoxPercepciones.DataSource = dt
            ' The display text (clave_nombre) becomes the SQL column name in PreparaParametros,
            ' and the value (CLAVE_CONCEPTO) becomes the key list P7.
            ChkListBoxPercepciones.DisplayMember = "clave_nombre"
            ChkListBoxPercepciones.ValueMember = "CLAVE_CONCEPTO"
            ChkListBoxPercepciones.CheckAll()
            CheckEditSeleccionarPercepcion.Checked = True
        Else
            MessageBox.Show("No encontre información de Percepciones", "Percepciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        dt = m_CLS_CatalogoConceptoBAL.GetConceptosByTipo("D")

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ChkListBoxDeducciones.DataSource = dt
            ChkListBoxDeducciones.DisplayMember = "clave_nombre"
            ChkListBoxDeducciones.ValueMember = "CLAVE_CONCEPTO"
            ChkListBoxDeducciones.CheckAll()
            CheckEditSeleccionarDeduccion.Checked = True
        Else
            MessageBox.Show("No encontre información de Deducciones", "Deducciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Copies the group's companies into dtCOMPANIAS, sorted by Clave, and selects the first one,
    ''' which changes the company value and starts the branch and payroll-type loading.
    ''' </summary>
    Private Sub GetEmpresaByGrupo()

        dt = m_CLS_CatalogoCompaniaBAL.GetCatalogoCompaniasByGrupo_Pfl_(gUSUARIO.Login.Trim, LookUpEditGrupo.EditValue.Trim, "*")

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtCOMPANIAS.Clear()
            For Each row As DataRow In dt.Rows
                Me.row = dtCOMPANIAS.NewRow
                Me.row.Item("Clave") = row.Item("CLAVE_COMPANIA").ToString.Trim
                Me.row.Item("Compania") = row.Item("nombre_compania").ToString.Trim
                dtCOMPANIAS.Rows.Add(Me.row)
            Next
            dtView = New DataView(dtCOMPANIAS)
            dtView.Sort = "Clave"
            LookUpEditEmpresa.Enabled = True
            LookUpEditEmpresa.Properties.DataSource = dtView
            LookUpEditEmpresa.Properties.DisplayMember = "Compania"
            LookUpEditEmpresa.Properties.ValueMember = "Clave"
            LookUpEditEmpresa.ItemIndex = 0
        Else
            dtCOMPANIAS.Clear()
            LookUpEditEmpresa.Properties.DataSource = Nothing
            LookUpEditEmpresa.Enabled = False
            ChkListBoxSucursales.DataSource = Nothing
            ChkListBoxSucursales.Enabled = False
            LookUpEditTipoNomina.Properties.DataSource = Nothing
            LookUpEditTipoNomina.Enabled = False
            LookUpEditPeriodo.Enabled = False
            LookUpEditPeriodo.Properties.DataSource = Nothing
            btnExportar.Enabled = False
            btnAceptar.Enabled = False
            ValidaBotonGenerar()
        End If
    End Sub
    ''' <summary>
    ''' Fills dtTIPONOMINA for the selected company and group, selects the first type and refreshes
    ''' periods. With no rows, both the type and period lookups are disabled.
    ''' </summary>
    Private Sub GetTipoNomina()
        dt = m_CLS_CatalogoTipoNominaBAL.GetCatalogoTipoNomina_(gUSUARIO.Login, LookUpEditEmpresa.EditValue.ToString.Trim, LookUpEditGrupo.EditValue.ToString.Trim)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtTIPONOMINA.Clear()
            For Each row As DataRow In dt.Rows
                Me.row = dtTIPONOMINA.NewRow
                Me.row.Item("Clave") = row.Item("CLAVE_NOMINA").ToString.Trim
                Me.row.Item("Descripción") = row.Item("descripcion").ToString.Trim
                dtTIPONOMINA.Rows.Add(Me.row)
            Next
            dtView = New DataView(dtTIPONOMINA)
            dtView.Sort = "Clave"
            LookUpEditTipoNomina.Enabled = True
            LookUpEditTipoNomina.Properties.DataSource = dtView
            LookUpEditTipoNomina.Properties.DisplayMember = "Descripción"
            LookUpEditTipoNomina.Properties.ValueMember = "Clave"
            LookUpEditTipoNomina.ItemIndex = 0
            GetPeriodo()
        Else
            LookUpEditTipoNomina.Properties.DataSource = Nothing
            LookUpEditTipoNomina.Enabled = False
            LookUpEditPeriodo.Enabled = False
            LookUpEditPeriodo.Properties.DataSource = Nothing
        End If
        ValidaBotonGenerar()
    End Sub
    ''' <summary>
    ''' Does nothing when the payroll-type lookup is disabled, leaving the period list and the
    ''' Generate button as they were.
    ''' </summary>
    Private Sub GetPeriodo()
        If LookUpEditTipoNomina.Enabled Then

            dt = m_CLS_CatalogoPeriodoBAL.GetPeriodo(LookUpEditTipoNomina.EditValue.ToString.Trim, LookUpEditEmpresa.EditValue.ToString.Trim, LookUpEditGrupo.EditValue.ToString.Trim)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                dtPERIODOS.Clear()
                For Each row As DataRow In dt.Rows
                    Me.row = dtPERIODOS.NewRow
                    Me.row.Item("Periodo") = row.Item("CLAVE_PERIODO").ToString.Trim
                    dtPERIODOS.Rows.Add(Me.row)
                Next
                ' No sort is set here, so periods keep the order the query returned.
                dtView = New DataView(dtPERIODOS)
                LookUpEditPeriodo.Enabled = True
                LookUpEditPeriodo.Properties.DataSource = dtView
                LookUpEditPeriodo.Properties.DisplayMember = "Periodo"
                ' Display and value are the same column, so EditValue is the period key string
                ' used by the existence check and the calculation.
                LookUpEditPeriodo.Properties.ValueMember = "Periodo"
                LookUpEditPeriodo.ItemIndex = 0
            Else
                LookUpEditPeriodo.Enabled = False
                LookUpEditPeriodo.Properties.DataSource = Nothing
            End If
            ValidaBotonGenerar()
        End If
    End Sub
#End Region

#Region "METODOS"
    ''' <summary>
    ''' Sets every item to the opposite of chkedit.Checked as read when the click is handled:
    ''' checked clears the list, unchecked checks it all.
    ''' </summary>
    Private Sub seleccionarTodo(clb As DevExpress.XtraEditors.CheckedListBoxControl, chkedit As DevExpress.XtraEditors.CheckEdit, TipoConcepto As String)
        If chkedit.Checked Then
            For i = 0 To clb.ItemCount - 1
                clb.SetItemChecked(i, False)
            Next
        Else
            For i = 0 To clb.ItemCount - 1
                clb.SetItemChecked(i, True)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds comma lists for a temporary table from the checked concepts and branches, then calls
    ''' CalculaManifiesto only if at least one branch and one concept are checked. Whatever the
    ''' outcome, the Finally block hides the wait form and restores the cursor.
    ''' </summary>
    Private Sub PreparaParametros()

        Dim P1 As String = "" 'columnas tabla temporal
        Dim P2 As String = "" 'regresa valores de tabla temporal
        Dim P3 As String = "" 'Vlores en cero para inicializar tablas temoral
        Dim P4 As String = "" 'columnas para encabezado
        Dim P5 As String = "" 'Sumatoria de las percepciones
        Dim P6 As String = "" 'Sumatoria de las deducciones
        Dim P7 As String = "" 'Claves de los conceptos seleccionados
        Dim Sucursales As String = ""
        Dim Empresas As String = ""
        Dim ValorSucursal As String = ""
        Dim Conceptos As String = ""
        Dim ClavesEmpresas As String = ""
        Dim ClavesSucursales As String = ""
        Dim Filtro As String = ""


        Dim Continua As Boolean = False

        Dim sTemp As String = String.Empty

        Try

            _Paso = "1"

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            SplashScreenManager2.ShowWaitForm()
            SplashScreenManager2.SetWaitFormCaption("Espere un momento por favor...")
            SplashScreenManager2.SetWaitFormDescription("Generando Manifiesto.")


            ' Each item's text, with spaces removed and cut to 20 characters, becomes a bracketed
            ' column name. Items are prepended, so the final order is the reverse of the list
            ' order, with perceptions ahead of deductions. Example: deduction "D01 ISR" and
            ' perception "P01 Sueldo" give P1 "[P01Sueldo] numeric(18,2),[D01ISR] numeric(18,2)",
            ' P3 "0,0", P4 "SUM([P01Sueldo]),SUM([D01ISR])", P5 "([P01Sueldo])" and P6
            ' "([D01ISR])" once trailing separators are trimmed.
            _Paso = "2"
            For i = 0 To ChkListBoxDeducciones.ItemCount - 1
                If ChkListBoxDeducciones.GetItemChecked(i) Then
                    ' Two concepts whose texts match in their first 20 characters after removing
                    ' spaces would produce the same bracketed name twice.
                    sTemp = Mid(ChkListBoxDeducciones.GetItemText(i).Trim.Replace(" ", ""), 1, 20)
                    P1 = "[" & sTemp & "] numeric(18,2)," & P1
                    P2 = "[" & sTemp & "]," & P2
                    Conceptos = sTemp & "," & Conceptos
                    P3 = "0," & P3
                    P4 = "SUM([" & sTemp & "])," & P4
                    ' Deductions feed only P6 and perceptions only P5, so the two totals are built
                    ' separately.
                    P6 = "([" & sTemp & "])+" & P6
                    P7 = ChkListBoxDeducciones.GetItemValue(i).ToString.Trim & "," & P7
                    Continua = True
                End If
            Next

            _Paso = "3"
            For i = 0 To ChkListBoxPercepciones.ItemCount - 1
                If ChkListBoxPercepciones.GetItemChecked(i) Then
                    sTemp = Mid(ChkListBoxPercepciones.GetItemText(i).Trim.Replace(" ", ""), 1, 20)
                    P1 = "[" & sTemp & "] numeric(18,2)," & P1
                    P2 = "[" & sTemp & "]," & P2
                    Conceptos = sTemp & "," & Conceptos
                    P3 = "0," & P3
                    P4 = "SUM([" & sTemp & "])," & P4
                    P5 = "([" & sTemp & "])+" & P5
                    P7 = ChkListBoxPercepciones.GetItemValue(i).ToString.Trim & "," & P7
                    Continua = True
                End If
            Next

            _Paso = "4"
            ' Each checked branch value is split at its first "|": "01|005" gives company "01" and
            ' branch "005". A value with no "|" makes InStr return 0, Mid gets a length of -1 and
            ' raises an error, which is reported as step 4.
            For i = 0 To ChkListBoxSucursales.ItemCount - 1
                If ChkListBoxSucursales.GetItemChecked(i) Then

                    ValorSucursal = ChkListBoxSucursales.GetItemValue(i).ToString.Trim
                    Empresas = Mid(ValorSucursal, 1, InStr(ValorSucursal, "|") - 1)
                    Sucursales = Mid(ValorSucursal, InStr(ValorSucursal, "|") + 1, Len(ValorSucursal))

                    ' Wrapping both sides in commas makes the duplicate check match whole keys:
                    ' with ClavesEmpresas "01,02,", searching ",01,02," for ",02," finds it, so
                    ' "02" is not added twice, while "2" alone would not match.
                    If InStr("," & ClavesEmpresas, "," & Empresas & ",") = 0 Then ClavesEmpresas = ClavesEmpresas & Empresas & ","
                    If InStr("," & ClavesSucursales, "," & Sucursales & ",") = 0 Then ClavesSucursales = ClavesSucursales & Sucursales & ","

                End If
            Next

            ' Removes the trailing comma that each appended key leaves.
            If ClavesEmpresas.Length > 0 Then ClavesEmpresas = Mid(ClavesEmpresas, 1, Len(ClavesEmpresas) - 1)
            If ClavesSucursales.Length > 0 Then ClavesSucursales = Mid(ClavesSucursales, 1, Len(ClavesSucursales) - 1)

            _Paso = "5"
            ' The branch check comes before the concept check, so with neither selected only the
            ' branch message appears.
            If ClavesSucursales.Length = 0 Then
                MessageBox.Show("No selecciono ninguna sucursal", "Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf Continua Then

                ' These trims are safe because Continua is True only after at least one concept
                ' added a trailing comma to each of these strings.
                P1 = P1.Remove(P1.Length - 1)
                P2 = P2.Remove(P2.Length - 1)
                Conceptos = Conceptos.Remove(Conceptos.Length - 1)
                P3 = P3.Remove(P3.Length - 1)
                P4 = P4.Remove(P4.Length - 1)

                ' IIf evaluates both options; when zero totals are excluded, the text " AND NETO
                ' <> 0" is passed on as the filter, otherwise a single space.
                Filtro = IIf(ChkIncluirTotNceros.Checked, " ", " AND NETO <> 0")

                ' P5 or P6 is empty when only deductions or only perceptions are checked, and is
                ' passed on empty.
                If P5.Length > 0 Then
                    P5 = P5.Remove(P5.Length - 1)
                Else
                    P5 = ""
                End If

                If P6.Length > 0 Then
                    P6 = P6.Remove(P6.Length - 1)
                Else
                    P6 = ""
                End If

                P7 = P7.Remove(P7.Length - 1)

                CalculaManifiesto(P1, P2, P3, P4, P5, P6, P7, Filtro, Conceptos, ClavesEmpresas.Trim, ClavesSucursales.Trim)
            Else
                MessageBox.Show("No selecciono ningun concepto", "Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            SplashScreenManager2.SetWaitFormDescription("Proceso terminado.")
            SplashScreenManager2.CloseWaitForm()
            MessageBox.Show("NR730011.PreparaParametros (" & _Paso.Trim & "): " & ex.Message)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' Runs on every outcome, even after the Catch block has already closed the wait form;
            ' the empty inner Catch keeps any error from closing it from leaving Finally.
            Try

                SplashScreenManager2.SetWaitFormDescription("Proceso terminado.")
                SplashScreenManager2.CloseWaitForm()

            Catch ex As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Clears previous results and then requests the detail, summary and header tables with the
    ''' same fragments, differing only in the mode letter. It then removes zero-sum concept columns
    ''' if requested, sizes the grid columns, fills the summary grid and enables export. Errors are
    ''' reported with the current _Paso.
    ''' </summary>
    Private Sub CalculaManifiesto(P1 As String, P2 As String, P3 As String, P4 As String, P5 As String, P6 As String, P7 As String, filtro As String, Conceptos As String, ClavesEmpresas As String, ClavesSucursales As String)


        Try


            Dim filtroEncabezado As String = String.Empty

            dtAuxRes.Rows.Clear()
            GridDetalle.DataSource = Nothing
            GridResumen.DataSource = Nothing
            GridView1.Columns.Clear()
            GridView2.Columns.Clear()
            LabelControl2.Text = "0"

            ' Set to Nothing before the queries so a failed call cannot leave the previous run's
            ' tables to be shown or exported.
            dtManifiestoResumen = Nothing
            dtManifiestoDetalle = Nothing
            dtEncabezado = Nothing

            _Paso = "1"
            dtManifiestoDetalle = m_CLS_ManifiestoBAL.CalculaManifiesto(LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, LookUpEditTipoNomina.EditValue, LookUpEditPeriodo.EditValue, "D", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim)

            _Paso = "2"
            dtManifiestoResumen = m_CLS_ManifiestoBAL.CalculaManifiesto(LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, LookUpEditTipoNomina.EditValue, LookUpEditPeriodo.EditValue, "R", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim)

            _Paso = "3"
            dtEncabezado = m_CLS_ManifiestoBAL.CalculaManifiesto(LookUpEditGrupo.EditValue, ClavesEmpresas.Trim, LookUpEditTipoNomina.EditValue, LookUpEditPeriodo.EditValue, "E", P1, P2, P3, P4, P5, P6, P7, filtro, ClavesSucursales.Trim)

            _Paso = "4"
            If dtEncabezado IsNot Nothing AndAlso dtEncabezado.Rows.Count <> 0 Then
                GridView1.OptionsView.ShowViewCaption = True
                ' The caption joins the TITULO values of the first two header rows with a line
                ' break.
                GridView1.ViewCaption = dtEncabezado.Rows(0)("TITULO") + vbNewLine + dtEncabezado.Rows(1)("TITULO")
            Else
                GridView1.OptionsView.ShowViewCaption = False
                GridView1.ViewCaption = String.Empty
            End If

            If dtManifiestoDetalle IsNot Nothing AndAlso dtManifiestoDetalle.Rows.Count > 0 Then

                ' Shows the row count minus one, so 120 detail rows display 119.
                LabelControl2.Text = dtManifiestoDetalle.Rows.Count - 1
                Dim columnas As String = ""
                ' When column zeros are not wanted, every column except the fixed employee,
                ' department, bank, net and commission columns is tested and removed if its total
                ' is zero.
                If Not ChkIncluirColumnNceros.Checked Then

                    For Each dataColumn As DataColumn In dtManifiestoDetalle.Columns

                        Select Case dataColumn.ColumnName

                            Case "CLAVE"
                                Continue For
                            Case "NOMBRE DEL TRABAJADOR"
                                Continue For
                            Case "DEPTO_CLAVE"
                                Continue For
                            Case "DEPTO_DESCRIPCION"
                                Continue For
                            Case "BANCO"
                                Continue For
                            Case "NOMBREBANCO"
                                Continue For
                            Case "CUENTA"
                                Continue For
                            Case "TARJETA"
                                Continue For
                            Case "RFC"
                                Continue For
                            Case "CURP"
                                Continue For
                            Case "NETO"
                                Continue For
                            Case "BANCO SAT"
                                Continue For
                            Case "BANCO DESCRIPCION"
                                Continue For
                            Case "COMISION %"
                                Continue For
                            Case "COMISION"
                                Continue For
                        End Select
                        ' An aggregate in a Select filter is computed over the whole table, so
                        ' this returns every row when the column total is 0 and none otherwise.
                        ' Matching names are joined with "°|°" as the separator.
                        If dtManifiestoDetalle.Select("SUM([" & dataColumn.ColumnName & "]) = 0").Length > 0 Then
                            columnas = columnas & dataColumn.ColumnName & "°|°"
                        End If
                    Next
                    ' Split leaves an empty last element after the final separator: "A°|°B°|°"
                    ' gives {"A","B",""}, so the loop stops at Length - 2. With no matches,
                    ' columnas is "" and the loop does not run.
                    Dim splitArray As String() = Split(columnas, "°|°")

                    For i = 0 To splitArray.Length - 2
                        ' Columns are removed after the For Each has finished, so the Columns
                        ' collection is not changed while it is being enumerated.
                        dtManifiestoDetalle.Columns.Remove(splitArray(i))
                    Next

                End If

                GridDetalle.DataSource = dtManifiestoDetalle

                ' GridView1.Columns is indexed by the table's column position, which relies on the
                ' grid's columns following the table's order after binding.
                For i = 0 To dtManifiestoDetalle.Columns.Count - 1
                    Select Case dtManifiestoDetalle.Columns(i).ColumnName
                        Case "CLAVE"
                            GridView1.Columns(i).Width = 80
                        Case "DEPTO_CLAVE"
                            GridView1.Columns(i).Width = 80
                        Case "BANCO"
                            GridView1.Columns(i).Width = 80
                        Case "CUENTA"
                            GridView1.Columns(i).Width = 80
                        Case "TARJETA"
                            GridView1.Columns(i).Width = 80
                        Case "BANCO SAT"
                            GridView1.Columns(i).Width = 80
                        Case "NOMBRE DEL TRABAJADOR"
                            GridView1.Columns(i).Width = 300
                        Case "RFC"
                            GridView1.Columns(i).Width = 100
                        Case "CURP"
                            GridView1.Columns(i).Width = 150
                        Case "DEPTO_DESCRIPCION"
                            GridView1.Columns(i).Width = 150
                        Case "NOMBREBANCO"
                            GridView1.Columns(i).Width = 150
                        Case "BANCO DESCRIPCION"
                            GridView1.Columns(i).Width = 150
                        ' Any column not listed above is treated as a concept amount, so it gets a
                        ' numeric display format.
                        Case Else
                            GridView1.Columns(i).Width = 80
                            GridView1.Columns(i).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    End Select

                Next

                If dtManifiestoResumen IsNot Nothing AndAlso dtManifiestoResumen.Rows.Count > 0 Then


                    ' Columns are added only on the first run; later runs reuse them after the row
                    ' clear at the start.
                    If dtAuxRes.Columns.Count = 0 Then
                        With dtAuxRes.Columns
                            .Add("DESCRIPCION")
                            .Add("$ IMPORTE")
                        End With
                    End If

                    GridView2.OptionsBehavior.Editable = False

                    For Each row As DataRow In dtManifiestoResumen.Rows

                        dtAuxRes.Rows.Add(row("DESCRIPCION").ToString.Trim, row("IMPORTE"))
                        GridResumen.DataSource = dtAuxRes

                    Next

                End If


                ' Arms the one-time summary append in btnExportar and enables export and reset.
                lContinua = True
                btnExportar.Enabled = True
                btnAceptar.Enabled = True
            Else
                MessageBox.Show("No encontre información para generar manifiesto", "Manifiesto", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("NR730011.CalculaManifiesto (" & _Paso.Trim & "): " & ex.Message)
        End Try
    End Sub
#End Region

#Region "FUNCIONES SUCURSALES"
    Private Sub CheckEditSeleccionarSucursales_Click(sender As Object, e As EventArgs) Handles CheckEditSeleccionarSucursales.Click
        seleccionarTodo(ChkListBoxSucursales, CheckEditSeleccionarSucursales, "")
    End Sub
    ''' <summary>
    ''' Binds the group table directly, with Nombre shown and Clave as the value. Selecting the
    ''' first row starts the company, branch, payroll-type and period cascade.
    ''' </summary>
    Private Sub GetGrupos()

        dtGRUPOS = m_CLS_GrupoBAL.GetGrupo()

        If dtGRUPOS IsNot Nothing AndAlso dtGRUPOS.Rows.Count > 0 Then
            LookUpEditGrupo.Enabled = True
            LookUpEditGrupo.Properties.DataSource = dtGRUPOS
            LookUpEditGrupo.Properties.DisplayMember = "Nombre"
            LookUpEditGrupo.Properties.ValueMember = "Clave"
            LookUpEditGrupo.ItemIndex = 0
        Else
            MessageBox.Show("No encontre información de Grupos", "Grupos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Builds a new dtAux on each call and unbinds the branch list before querying, so a company
    ''' without branches leaves the list empty and disabled. Branches are sorted by description, and
    ''' all start checked.
    ''' </summary>
    Private Sub GetSucursal()

        dtAux = New DataTable
        dtAux.Columns.Add("Clave", Type.GetType("System.String"))
        dtAux.Columns.Add("Descripción", Type.GetType("System.String"))

        ChkListBoxSucursales.DataSource = Nothing

        dt = m_CLS_SucursalBAl.GetCatalogoSucursalTodoByEmpresa(LookUpEditEmpresa.EditValue.ToString.Trim)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            dtAux.Clear()
            For Each row As DataRow In dt.Rows
                Me.row = dtAux.NewRow
                Me.row.Item("Clave") = row.Item("CLAVE_SUCURSAL").ToString.Trim
                Me.row.Item("Descripción") = row("CLAVE_NOMBRE").ToString.Trim
                dtAux.Rows.Add(Me.row)
            Next
            dtView = New DataView(dtAux)
            dtView.Sort = "Descripción"
            ChkListBoxSucursales.Enabled = True
            ChkListBoxSucursales.DataSource = dtView
            ChkListBoxSucursales.DisplayMember = "Descripción"
            ChkListBoxSucursales.ValueMember = "Clave"
            ChkListBoxSucursales.CheckAll()
            CheckEditSeleccionarSucursales.Checked = True
        Else
            ' With no branches, results are also cleared, and ValidaBotonGenerar below disables
            ' Generate because the branch list is now disabled.
            ChkListBoxSucursales.Enabled = False
            ChkListBoxSucursales.DataSource = Nothing
            GridDetalle.DataSource = Nothing
            GridResumen.DataSource = Nothing

            GridView1.OptionsView.ShowViewCaption = False
        End If

        ValidaBotonGenerar()

    End Sub
#End Region
    ''' <summary>
    ''' Generate is enabled only when the branch list, payroll-type lookup and period lookup are all
    ''' enabled. The non-short-circuit Or evaluates all three tests.
    ''' </summary>
    Private Sub ValidaBotonGenerar()

        btnGenerar.Enabled = True

        If Not ChkListBoxSucursales.Enabled Or Not LookUpEditTipoNomina.Enabled Or Not LookUpEditPeriodo.Enabled Then
            btnGenerar.Enabled = False
        End If

    End Sub
End Class
End Namespace
