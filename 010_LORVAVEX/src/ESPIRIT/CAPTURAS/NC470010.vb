' Windows form that lists the payroll calendar periods of one company, payroll type and exercise
' year in a read-only grid, and lets the user add, edit or delete a period. The caller sets
' CveEmpresa, TipoNomina, usuario and Categoria before showing it. Load fills the payroll-type and
' year combos, builds the grid style, loads the periods, and only then lets the combo handlers
' reload. Adding and editing share one panel: Editar_Click_1 fills it from the grid row and
' disables the period code, btnAgregar_Click clears it and enables the code, and Guardar_Click
' uses that enabled state to choose between an update through CLS_CALENDARIOS and the insert
' stored procedure. Saves, edit openings and deletions are written to the user log through
' CreaBitacora.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports LORVAVEX.ESPIRIT.UTILERIAS
Imports LORVAVEX.ESPIRIT.HERRAMIENTAS
Imports LORVAVEX.ESPIRIT.CAPTURAS

Namespace ESPIRIT.CAPTURAS
Public Class NC470010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Periods shown in dgDatos. GetCalendariosNomina replaces this table whenever the payroll type
    ''' or year changes, after a save, after a delete and after the calendar generator closes.
    ''' </summary>
    Dim dtCALENDARIOS As DataTable
    ''' <summary>
    ''' Exercise years bound to cmbEjercicio. Only CargaEjercicios replaces it, so changing the
    ''' payroll type alone does not refresh the year list.
    ''' </summary>
    Dim dtANIOS As DataTable
    ''' <summary>
    ''' Periods offered in cmbRefPeriodo. When a reload returns no rows, the combo keeps the list it
    ''' already had.
    ''' </summary>
    Dim dtCALENDARIOS_REF As DataTable
    ''' <summary>
    ''' Periods offered in cmbRefInvert. As with the other reference list, an empty reload leaves
    ''' the combo's previous list in place.
    ''' </summary>
    Dim dtCALENDARIOS_REF_Invert As DataTable

    ''' <summary>
    ''' Shared calendar object. GetCalendariosNomina queries through it, and Guardar_Click loads the
    ''' edited values into it before UpdateCalendariosNomina. CargaEjercicios replaces it with a
    ''' fresh instance each time it runs.
    ''' </summary>
    Dim mPERIODO As CLS_CALENDARIOS
    ''' <summary>
    ''' Stays False until Load has finished. This stops the SelectedIndexChanged events raised while
    ''' the combos are being bound from reloading the grid before its style and data exist.
    ''' </summary>
    Dim lcontinua As Boolean = False

    ''' <summary>
    ''' Pair of codes derived from the period type (index 0 gives NO/NO, 1 SI/SI, 2 SI/NO, 3 NO/SI,
    ''' and two-letter codes from 4 up). Both the insert and the update send the pair, and it goes
    ''' into the log.
    ''' </summary>
    Dim _especial1 As String
    Dim _especial2 As String

    ''' <summary>
    ''' Text of cmbAcumula, kept current by its SelectedIndexChanged handler. Guardar_Click uses its
    ''' first three letters to pick the bimester day count.
    ''' </summary>
    Dim _MesAcumula As String
    ''' <summary>
    ''' Set to "E" once Editar_Click_1 has loaded a row. Load, btnAgregar_Click and a saved update
    ''' set it back to empty. The two sequence checks only run while it is "E".
    ''' </summary>
    Dim _Operacion As String
    ''' <summary>
    ''' Payroll type given by the caller. It is used for the duplicate check, the delete procedures
    ''' and the generator form, and is never read back from cmbTipoNomina.
    ''' </summary>
    Dim _tiponomina As String
    ''' <summary>
    ''' Value of hidden grid column 21 of the selected row. The delete procedure identifies the row
    ''' by this value together with the company.
    ''' </summary>
    Dim _idDet As String
    ''' <summary>
    ''' State text from grid column 9. "CERRADO", in any letter case, locks the edit fields and
    ''' blocks deletion.
    ''' </summary>
    Dim _cerrado As String
    Dim _usuario As String
    Dim _CveEmpresa As String
    Dim _Categoria As String
    ''' <summary>
    ''' Log text built just before each CreaBitacora call. CreaBitacora cuts it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String
    ''' <summary>
    ''' Only target of the leap-year probe in Guardar_Click. Its value is not read anywhere else.
    ''' </summary>
    Dim _fechaBI As Date
    ''' <summary>
    ''' "SI" when 29 February of the selected year converted to a date, "NO" when the conversion
    ''' threw.
    ''' </summary>
    Dim _IsBisiesto As String
    ''' <summary>
    ''' Days in the two-month block that holds the accumulation month, for example 61 for MAR/ABR.
    ''' Both the insert and the update send it.
    ''' </summary>
    Dim _dias_bim As Integer

    ''' <summary>
    ''' User sent with the calendar update and insert and passed on to the generator form. The log
    ''' uses the global login instead.
    ''' </summary>
    Public Property usuario() As String
        Get
            Return _usuario
        End Get
        Set(ByVal Value As String)
            _usuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown. Load selects it in cmbTipoNomina, and the duplicate
    ''' check, delete and generator read it directly.
    ''' </summary>
    Public Property TipoNomina() As String
        Get
            Return _tiponomina
        End Get
        Set(ByVal Value As String)
            _tiponomina = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown, because Load's first query filters the payroll types
    ''' by it. Every query here passes it trimmed.
    ''' </summary>
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    ''' <summary>
    ''' Its first letter sets the day limit in CalculaDifDias, and it is passed on to the generator
    ''' form.
    ''' </summary>
    Public Property Categoria() As String
        Get
            Return _Categoria
        End Get
        Set(ByVal Value As String)
            _Categoria = Value
        End Set
    End Property

    ''' <summary>
    ''' The order here matters. The payroll types must be bound before the caller's type can be
    ''' selected, the years are queried with that selected type, and the column styles exist before
    ''' the grid is bound.
    ''' </summary>
    Private Sub NC470010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim fcopyright As String = Global.LORVAVEX.My.Application.Info.Copyright.ToString.Trim

        Dim fversion As String = "20.2.5.1759"
        ' Shows the fixed version text in the status bar panel.
        sbpMensaje.Text = fversion.Trim

        mPERIODO = New CLS_CALENDARIOS

        ' Locks the combo so the screen stays on the caller's payroll type, while its
        ' SelectedValue still drives every calendar query.
        cmbTipoNomina.Enabled = False

        _Operacion = ""

        GetTiposNominas()

        ' Must follow GetTiposNominas so the list exists. CargaEjercicios then reads this
        ' selection to pick the years.
        cmbTipoNomina.SelectedValue = TipoNomina.Trim

        CargaEjercicios()

        SetTableStyle_()

        GetCalendariosNomina()

        ' From here on, changing the payroll type or the year reloads the calendar grid.
        lcontinua = True

    End Sub
    ''' <summary>
    ''' Moves the current cell to column 0 and selects the whole row. A click anywhere then
    ''' highlights the same row that the edit, add and delete handlers read through CurrentRowIndex.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim myDataGridCell As New DataGridCell

        myDataGridCell.RowNumber = dgDatos.CurrentRowIndex
        myDataGridCell.ColumnNumber = 0

        dgDatos.CurrentCell = myDataGridCell
        dgDatos.Select(myDataGridCell.RowNumber)


    End Sub
    Private Sub GetTiposNominas()
        Try
            ' The list is filtered by company. ValueMember makes SelectedValue the CLAVE_NOMINA
            ' key passed to the calendar queries. An empty list makes SelectedIndex 0 throw, and
            ' the catch shows that message.
            cmbTipoNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaByEmpresa(_CveEmpresa.Trim)
            cmbTipoNomina.DisplayMember = "descripcion"
            cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
            cmbTipoNomina.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("GetTiposNominas : " & ex.Message)
        End Try
    End Sub
    Private Sub CargaEjercicios()
        mPERIODO = New CLS_CALENDARIOS
        ' Years that have calendars for this company and the selected payroll type.
        dtANIOS = mPERIODO.GetAniosFrecuenciasPagoByEmpresa(_CveEmpresa.Trim, cmbTipoNomina.SelectedValue)
        cmbEjercicio.DataSource = dtANIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' Outside any Try. An empty year table makes SelectedIndex 0 throw back to the caller,
        ' which is Load or btnGenerarCal_Click.
        cmbEjercicio.SelectedIndex = 0
    End Sub
    Private Sub GetCalendariosNomina()

        Try


            ' The calendar query receives the year as combo text, while the two reference queries
            ' below receive SelectedValue. Both come from the same "ejercicio" column.
            dtCALENDARIOS = mPERIODO.GetCalendariosNomina(cmbTipoNomina.SelectedValue, cmbEjercicio.Text.Trim, _CveEmpresa.Trim)

            ' Stops the grid from showing an empty append row, since all edits go through the
            ' panel.
            dtCALENDARIOS.DefaultView.AllowNew = False


            ' Periods usable as the reference for the period being edited. The chosen period's
            ' text is what gets saved.
            dtCALENDARIOS_REF = CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef(_CveEmpresa.Trim, cmbTipoNomina.SelectedValue, cmbEjercicio.SelectedValue)

            If Not dtCALENDARIOS_REF Is Nothing AndAlso dtCALENDARIOS_REF.Rows.Count > 0 Then
                cmbRefPeriodo.DataSource = dtCALENDARIOS_REF
                cmbRefPeriodo.DisplayMember = "PERIODO"
                cmbRefPeriodo.SelectedIndex = 0
            End If


            ' Second reference list. Editar_Click_1 disables its combo when the row being edited
            ' is itself of type INVERT.
            dtCALENDARIOS_REF_Invert = CLS_PERIODO.GetFrecuenciasPeriodosInvert(_CveEmpresa.Trim, cmbTipoNomina.SelectedValue, cmbEjercicio.SelectedValue)

            If Not dtCALENDARIOS_REF_Invert Is Nothing AndAlso dtCALENDARIOS_REF_Invert.Rows.Count > 0 Then
                cmbRefInvert.DataSource = dtCALENDARIOS_REF_Invert
                cmbRefInvert.DisplayMember = "PERIODO"
                cmbRefInvert.SelectedIndex = 0
            End If

            ' Bound after the reference lists, so a failure in those queries leaves the grid
            ' showing the previous table.
            dgDatos.DataSource = dtCALENDARIOS

            ' Selects the first row so Editar, Agregar and Borrar have a current row right after a
            ' reload.
            If dtCALENDARIOS.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("GetCalendariosNomina : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' The order in which styles are added sets the column positions. Editar_Click_1 and
    ''' btnEliminar_Click read cells by position, for example 2 period, 9 state, 16 type, 21 id and
    ''' 26 invert reference, so inserting or reordering a style shifts those reads.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim myTextColumn As New DataGridTextBoxColumn
        Try
            With tsCalendario

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "CVE_TIPONOMINA"
                myTextColumn.HeaderText = "Frecuencia"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 30
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "DESCRIPCION"
                myTextColumn.HeaderText = ""
                myTextColumn.Alignment = HorizontalAlignment.Center
                ' Width 0 hides the description but keeps it at position 1, so the later positions
                ' do not shift.
                myTextColumn.Width = 0
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "NAPP"
                myTextColumn.HeaderText = "Periodo"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 50
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "FI_PERIODONOMINA"
                myTextColumn.HeaderText = "Periodo Inicio"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 80
                ' Shows dates day first. Editar_Click_1 converts the cell back with CDate.
                myTextColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "FF_PERIODONOMINA"
                myTextColumn.HeaderText = "Periodo Final"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 80
                myTextColumn.NullText = ""
                myTextColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "FECHA_PAGO"
                myTextColumn.HeaderText = "Fecha Pago"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 80
                myTextColumn.NullText = ""
                myTextColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(myTextColumn)


                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "PERIODOACTUAL"
                myTextColumn.HeaderText = "Secuencia"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 30
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "PERIODOSXMES"
                myTextColumn.HeaderText = "Sec.Mes."
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 30
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "DIAS"
                myTextColumn.HeaderText = "Dias"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 30
                .GridColumnStyles.Add(myTextColumn)


                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "CERRADO"
                myTextColumn.HeaderText = "Estado"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 63
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                ' Positions 10 to 15 hold SI or other values. Editar_Click_1 turns them into combo
                ' indexes 0 or 1.
                myTextColumn.MappingName = "AÑO_INICIO"
                myTextColumn.HeaderText = "AI"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "AÑO_FINAL"
                myTextColumn.HeaderText = "AF"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "BIMESTRE_INICIAL"
                myTextColumn.HeaderText = "BI"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "BIMESTRE_FINAL"
                myTextColumn.HeaderText = "BF"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "MES_INICIA"
                myTextColumn.HeaderText = "MI"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "MES_FINAL"
                myTextColumn.HeaderText = "MF"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 28
                .GridColumnStyles.Add(myTextColumn)


                myTextColumn = New DataGridTextBoxColumn
                ' Position 16. Editar_Click_1 maps this text to cmbTipoPeriodo and the two special
                ' codes.
                myTextColumn.MappingName = "TIPO_PERIODO"
                myTextColumn.HeaderText = "Tipo Periodo"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 100
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "MES_ACUMULACION"
                myTextColumn.HeaderText = "Mes Nomina"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 80
                .GridColumnStyles.Add(myTextColumn)


                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "MES_CONTABLE"
                myTextColumn.HeaderText = "Mes Contable"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 80
                .GridColumnStyles.Add(myTextColumn)


                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "CORTE_INICIAL"
                myTextColumn.HeaderText = "Corte Inicio"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.NullText = ""
                myTextColumn.Width = 75
                myTextColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "CORTE_FINAL"
                myTextColumn.HeaderText = "Corte Final"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 75
                myTextColumn.NullText = ""
                myTextColumn.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "idDet"
                myTextColumn.HeaderText = ""
                myTextColumn.Alignment = HorizontalAlignment.Center
                ' Hidden id at position 21, which btnEliminar_Click reads to delete the row.
                myTextColumn.Width = 0
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "INCLUYE_BAJAS"
                myTextColumn.HeaderText = "Bajas"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 40
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "INCLUYE_INGRESOS"
                myTextColumn.HeaderText = "Ingresos"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 40
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "CERRADO_OMITIR"
                myTextColumn.HeaderText = "Cerrado Omitir"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 40
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "REF_PERIODO"
                myTextColumn.HeaderText = "REF. PERIODO"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 100
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                myTextColumn = New DataGridTextBoxColumn
                myTextColumn.MappingName = "REF_INVERT"
                myTextColumn.HeaderText = "REF. INVERT"
                myTextColumn.Alignment = HorizontalAlignment.Center
                myTextColumn.Width = 100
                myTextColumn.NullText = ""
                .GridColumnStyles.Add(myTextColumn)

                ' The grid is read-only. Values change only through the edit panel and
                ' Guardar_Click.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try


    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        ExportaDataGridToExcel(dgDatos)

    End Sub

    ''' <summary>
    ''' Returns to the list without saving. The panel fields and _Operacion keep their values.
    ''' </summary>
    Private Sub Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancelar.Click
        Panel3.Visible = False
        Panel1.Visible = True
        Panel4.Visible = True
        Panel4.BringToFront()
    End Sub

    ''' <summary>
    ''' Works out the leap-year flag and bimester days, then updates or inserts depending on the
    ''' mode, reloads the grid and logs the values.
    ''' </summary>
    Private Sub Guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Guardar.Click


        Try
            ' The string is converted in the current culture. If the conversion throws, the year
            ' is treated as non-leap. For example, year 2024 gives "SI" and 2023 gives "NO".
            _fechaBI = "29/02/" & cmbEjercicio.Text.Trim
            _IsBisiesto = "SI"
        Catch ex As Exception
            _IsBisiesto = "NO"

        End Try

        ' The two months of each bimester are added up. ENE/FEB gives 31+29=60 in a leap year and
        ' 31+28=59 otherwise, MAR/ABR 31+30=61, JUL/AGO 31+31=62, SEP/OCT 30+31=61. Any other
        ' prefix leaves the previous value.
        If Mid(_MesAcumula.Trim, 1, 3) = "ENE" Or Mid(_MesAcumula.Trim, 1, 3) = "FEB" Then
            _dias_bim = IIf(_IsBisiesto = "SI", 60, 59)

        ElseIf Mid(_MesAcumula.Trim, 1, 3) = "MAR" Or Mid(_MesAcumula.Trim, 1, 3) = "ABR" Then
            _dias_bim = 61

        ElseIf Mid(_MesAcumula.Trim, 1, 3) = "MAY" Or Mid(_MesAcumula.Trim, 1, 3) = "JUN" Then
            _dias_bim = 61

        ElseIf Mid(_MesAcumula.Trim, 1, 3) = "JUL" Or Mid(_MesAcumula.Trim, 1, 3) = "AGO" Then
            _dias_bim = 62

        ElseIf Mid(_MesAcumula.Trim, 1, 3) = "SEP" Or Mid(_MesAcumula.Trim, 1, 3) = "OCT" Then
            _dias_bim = 61

        ElseIf Mid(_MesAcumula.Trim, 1, 3) = "NOV" Or Mid(_MesAcumula.Trim, 1, 3) = "DIC" Then

            _dias_bim = 61

        End If
        Try

            ' Editar_Click_1 disables the period code and btnAgregar_Click enables it, so a
            ' disabled code means the row already exists and is updated here.
            If Not txtPeriodoNomina.Enabled Then

                With mPERIODO

                    .tipo_nomina = txtTipoNomina.Text.Trim

                    .NAPP = txtPeriodoNomina.Text.Trim

                    .FechaInicial = dtpFechaInicial.Value
                    .FechaFinal = dtpFechaFinal.Value
                    .Fecha_Pago = dtpFechaPago.Value

                    ' The numeric spinner values are sent as text.
                    .PeriodoActual = nDSecuencia.Value.ToString
                    .PeriodosMes = nDSecMes.Value.ToString
                    .Dias = nDDiasPeriodo.Value.ToString
                    .CERRADO = txtCerrado.Text.Trim


                    .MES_INICIA = cmbMI.Text.Trim
                    .MES_FINAL = cmbMF.Text.Trim
                    .AÑO_INICIO = cmbAI.Text.Trim
                    .AÑO_FINAL = cmbAF.Text.Trim

                    .BIMESTRE_INICIAL = cmbBI.Text.Trim
                    .BIMESTRE_FINAL = cmbBF.Text.Trim

                    .ESPECIAL_1 = _especial1.Trim
                    .ESPECIAL_2 = _especial2.Trim
                    .MES_ACUMULACION = _MesAcumula.Trim
                    .MES_CONTABLE = cmbMesContable.Text.Trim
                    .Incluye_Bajas = cmbIncluyeBajas.Text.Trim
                    .CorteInicial = dtpCorteInicial.Value
                    .CorteFinal = dtpCorteFinal.Value
                    .ejercicio = cmbEjercicio.Text.Trim
                    .CveEmpresa = _CveEmpresa.Trim
                    .IsBisiesto = _IsBisiesto.Trim
                    .Dias_Bim = _dias_bim
                    .Incluye_Ingresos = cmbIncluyeIngresos.Text.Trim
                    .Cerrar_Omitir = cmbCerrar.Text.Trim
                    ' The references are saved as the visible text of their combos, not as keys.
                    .RefPeriodo = cmbRefPeriodo.Text.Trim
                    .RefInvert = cmbRefInvert.Text.Trim

                    .usuario = _usuario

                    .UpdateCalendariosNomina()

                End With

                MessageBox.Show("Catalogo de Calendarios Actualizado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Leaving "E" turns off the sequence checks until another row is opened.
                _Operacion = ""

                GetCalendariosNomina()

                Panel3.Visible = False
                Panel1.Visible = True
                Panel4.Visible = True
                Panel4.BringToFront()

            Else

                ' Insert path. InsertaPeriodoUnico shows its own success or error message and does
                ' not report back, so the grid reloads either way.
                InsertaPeriodoUnico()
                GetCalendariosNomina()

                Panel3.Visible = False
                Panel1.Visible = True
                Panel4.Visible = True
                Panel4.BringToFront()

            End If

            ' The log is written after both branches and reads the values from the controls, not
            ' from mPERIODO.
            _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, GRABAR " & "Operacion: " & IIf(_Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Tipo Nomina: " & txtTipoNomina.Text.Trim
            _descripcionBITA += ", Periodo: " & txtPeriodoNomina.Text.Trim
            _descripcionBITA += ", FI: " & dtpFechaInicial.Value.ToShortDateString
            _descripcionBITA += ", FF: " & dtpFechaFinal.Value.ToShortDateString
            _descripcionBITA += ", Secuencia: " & nDSecuencia.Value.ToString
            _descripcionBITA += ", Secuencias Mes: " & nDSecMes.Value.ToString
            _descripcionBITA += ", Dias: " & nDDiasPeriodo.Value.ToString
            _descripcionBITA += ", MI: " & cmbMI.Text.Trim
            _descripcionBITA += ", MF: " & cmbMF.Text.Trim
            _descripcionBITA += ", AI: " & cmbAI.Text.Trim
            _descripcionBITA += ", AF: " & cmbAF.Text.Trim
            _descripcionBITA += ", BI: " & cmbBI.Text.Trim
            _descripcionBITA += ", BF: " & cmbBF.Text.Trim
            _descripcionBITA += ", E1: " & _especial1.Trim
            _descripcionBITA += ", E2: " & _especial2.Trim
            _descripcionBITA += ", Mes Acum: " & _MesAcumula.Trim
            _descripcionBITA += ", Mes Conta: " & cmbMesContable.Text.Trim
            _descripcionBITA += ", Incluye Bajas: " & cmbIncluyeBajas.Text.Trim
            _descripcionBITA += ", CI: " & dtpCorteInicial.Value.ToShortDateString
            _descripcionBITA += ", CF: " & dtpCorteFinal.Value.ToShortDateString
            _descripcionBITA += ", Ejercicio: " & cmbEjercicio.Text.Trim
            _descripcionBITA += ", Bisiesto: " & _IsBisiesto.Trim
            _descripcionBITA += ", Dias Bim: " & _dias_bim
            _descripcionBITA += ", Incluye Ingresos: " & cmbIncluyeIngresos.Text.Trim
            _descripcionBITA += ", Cerrar Omitir: " & cmbCerrar.Text.Trim
            _descripcionBITA += ", FP: " & dtpFechaPago.Value.ToShortDateString
            CreaBitacora()


        Catch ex As Exception
            MessageBox.Show("Guardar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Switches to the panel with every field enabled and reset, so a new period can be typed for
    ''' the payroll type of the current row.
    ''' </summary>
    Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click

        Try

            _Operacion = ""
            txtTipoNomina.Enabled = True
            txtPeriodoNomina.Enabled = True
            dtpFechaInicial.Enabled = True
            dtpFechaFinal.Enabled = True
            nDDiasPeriodo.Enabled = True
            dtpCorteInicial.Enabled = True
            dtpCorteFinal.Enabled = True
            cmbAI.Enabled = True
            cmbAF.Enabled = True
            cmbBI.Enabled = True
            cmbBF.Enabled = True
            cmbMI.Enabled = True
            cmbMF.Enabled = True
            cmbAcumula.Enabled = True
            cmbMesContable.Enabled = True
            cmbTipoPeriodo.Enabled = True
            cmbIncluyeBajas.Enabled = True
            cmbIncluyeIngresos.Enabled = True
            cmbCerrar.Enabled = True
            ' Index 1 is the "not SI" entry, matching how Editar_Click_1 maps any value other than
            ' SI to 1.
            cmbAI.SelectedIndex = 1
            cmbAF.SelectedIndex = 1
            cmbBI.SelectedIndex = 1
            cmbBF.SelectedIndex = 1
            cmbMI.SelectedIndex = 1
            cmbMF.SelectedIndex = 1
            ' ENERO is index 0. Its SelectedIndexChanged handler refreshes _MesAcumula only when
            ' the index actually changes.
            cmbAcumula.SelectedIndex = 0
            cmbMesContable.SelectedIndex = 0
            ' Index 0 maps to NO/NO through cmbTipoPeriodo_SelectedIndexChanged, again only when
            ' the index changes.
            cmbTipoPeriodo.SelectedIndex = 0

            cmbCerrar.SelectedIndex = 0

            txtTipoNomina.BackColor = Color.White
            txtPeriodoNomina.BackColor = Color.White
            txtTipoNomina.ForeColor = Color.Black
            txtPeriodoNomina.ForeColor = Color.Black

            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()

            ' Needs a current grid row. With an empty grid the read throws and the catch shows the
            ' message.
            txtTipoNomina.Text = dgDatos(dgDatos.CurrentRowIndex, 0).trim

            txtPeriodoNomina.Enabled = True

            txtPeriodoNomina.Text = ""

            dtpFechaInicial.Value = Date.Today
            dtpFechaFinal.Value = Date.Today
            dtpFechaPago.Value = Date.Today
            ' A new period always starts open.
            txtCerrado.Text = "ABIERTO"

            dtpCorteInicial.Value = Date.Today
            dtpCorteFinal.Value = Date.Today

            cmbIncluyeBajas.SelectedIndex = 0
            cmbIncluyeIngresos.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show("btnAgregar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs only in add mode while a code is typed. It rejects a period code that already exists
    ''' for the company and payroll type before Guardar_Click can insert it.
    ''' </summary>
    Private Sub txtPeriodoNomina_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPeriodoNomina.LostFocus

        Try
            If txtPeriodoNomina.Enabled And txtPeriodoNomina.Text.Trim <> "" Then

                Dim conn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                conn.Open()

                Dim comm As New SqlClient.SqlCommand
                Dim mySQL As String

                comm.Connection = conn

                ' Looks for the code in the detail rows whose header belongs to this company and
                ' the caller's payroll type.
                mySQL = "select d.cve64 from dbENC46 e inner join dbDET46 d ON e.NUM_DOC = d.NUM_DOC where"
                mySQL &= " (e.clave_empresa = @clave_empresa)"
                mySQL &= " and (e.cve63 = @cve63)"
                mySQL &= " and (cve64 = @cve64)"

                comm.CommandText = mySQL
                comm.Parameters.AddWithValue("@clave_empresa", _CveEmpresa.Trim)
                comm.Parameters.AddWithValue("@cve63", _tiponomina.Trim)
                comm.Parameters.AddWithValue("@cve64", txtPeriodoNomina.Text.Trim)

                ' ExecuteScalar returns Nothing when no row matches, and CStr turns that into "",
                ' so a new code passes silently.
                If CStr(comm.ExecuteScalar()) <> "" Then

                    MessageBox.Show("El Periodo ya Existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' Clearing the box and refocusing it, once Mono has moved the focus where the
                    ' user went, keeps a duplicate code from reaching Guardar_Click.
                    txtPeriodoNomina.Text = ""
                    DevuelveFoco(txtPeriodoNomina)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("txtPeriodoNomina_LostFocus : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Inserts one period through the stored procedure, sending every panel value plus the derived
    ''' leap flag, bimester days and special codes.
    ''' </summary>
    Private Sub InsertaPeriodoUnico()

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim comm As SqlClient.SqlCommand = Nothing
        Dim lRegistrado As Boolean = False

        Try

            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            comm = New SqlClient.SqlCommand
            comm.Connection = conn
            ' The value is in seconds, which lets the procedure run for a long time before the
            ' command gives up.
            comm.CommandTimeout = 30000
            comm.CommandType = CommandType.StoredProcedure
            comm.CommandText = "sp_CAP_InsertPeriodoUnico_"

            comm.Parameters.Add("@TipoNomina", txtTipoNomina.Text.Trim)

            comm.Parameters.Add("@NAPP", txtPeriodoNomina.Text.Trim)

            comm.Parameters.Add("@FechaInicial", dtpFechaInicial.Value)

            comm.Parameters.Add("@FechaFinal", dtpFechaFinal.Value)

            comm.Parameters.Add("@PeriodoActual", nDSecuencia.Value.ToString)

            comm.Parameters.Add("@PeriodosMes", nDSecMes.Value.ToString)

            comm.Parameters.Add("@DiasporPeriodo", nDDiasPeriodo.Value.ToString)

            comm.Parameters.Add("@Cerrado", txtCerrado.Text.Trim)

            comm.Parameters.Add("@MesInicia", cmbMI.Text.Trim)

            comm.Parameters.Add("@MesFinal", cmbMF.Text.Trim)

            comm.Parameters.Add("@AñoInicia", cmbAI.Text.Trim)

            comm.Parameters.Add("@AñoFinal", cmbAF.Text.Trim)

            comm.Parameters.Add("@BimestreInicia", cmbBI.Text.Trim)

            comm.Parameters.Add("@BimestreFinal", cmbBF.Text.Trim)

            comm.Parameters.Add("@Especial1", _especial1.Trim)

            comm.Parameters.Add("@Especial2", _especial2.Trim)

            comm.Parameters.Add("@MesAcumula", _MesAcumula.Trim)

            comm.Parameters.Add("@FechaCorteInicial", dtpCorteInicial.Value)

            comm.Parameters.Add("@FechaCorteFinal", dtpCorteFinal.Value)

            ' A year that is not numeric makes CInt throw. The catch then shows the message and
            ' nothing is inserted.
            comm.Parameters.Add("@EJERCICIO", CInt(cmbEjercicio.Text.Trim))

            comm.Parameters.Add("@USUARIO", _usuario.Trim)

            comm.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)

            comm.Parameters.Add("@MES_CONTABLE", cmbMesContable.Text.Trim)

            comm.Parameters.Add("@INCLUYE_BAJAS", cmbIncluyeBajas.Text.Trim)

            comm.Parameters.Add("@BISIESTO", _IsBisiesto.Trim)

            comm.Parameters.Add("@DIAS_BIM", _dias_bim)

            comm.Parameters.Add("@INCLUYE_INGRESOS", cmbIncluyeIngresos.Text.Trim)

            comm.Parameters.Add("@CERRADO_OMITIR", cmbCerrar.Text.Trim)

            comm.Parameters.Add("@FECHA_PAGO", dtpFechaPago.Value)

            comm.Parameters.Add("@REFPERIODO", cmbRefPeriodo.Text.Trim)
            comm.Parameters.Add("@REFINVERT", cmbRefInvert.Text.Trim)

            comm.ExecuteNonQuery()
            lRegistrado = True

        Catch ex As Exception
            MessageBox.Show("InsertaPeriodoUnico : " & ex.Message)

        Finally

            conn.Close()
            comm.Dispose()
            conn.Dispose()
            ' The success message appears only when ExecuteNonQuery returned without an exception,
            ' after the connection has been released.
            If lRegistrado Then
                MessageBox.Show("El Periodo Fue Registrado Exitosamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End Try


    End Sub
    ''' <summary>
    ''' Shared by the Editar button and a double-click on the grid. It copies the current row into
    ''' the panel, locks it when closed, switches to edit mode and logs the opening.
    ''' </summary>
    Private Sub Editar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Editar.Click, dgDatos.DoubleClick

        Try


            _cerrado = dgDatos(dgDatos.CurrentRowIndex, 9).trim

            ' Every field is enabled or disabled by the same state test, so a closed period opens
            ' read-only.
            txtTipoNomina.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            txtPeriodoNomina.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            dtpFechaInicial.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            dtpFechaFinal.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            nDDiasPeriodo.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            dtpCorteInicial.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            dtpCorteFinal.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbAI.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbAF.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbBI.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbBF.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbMI.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbMF.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbAcumula.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbMesContable.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbTipoPeriodo.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbIncluyeBajas.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbIncluyeIngresos.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)
            cmbCerrar.Enabled = IIf(_cerrado.ToUpper = "CERRADO", False, True)

            txtTipoNomina.BackColor = Color.White
            txtPeriodoNomina.BackColor = Color.White
            txtTipoNomina.ForeColor = Color.Black
            txtPeriodoNomina.ForeColor = Color.Black

            Panel4.Visible = False
            Panel1.Visible = False
            Panel3.Visible = True
            Panel3.BringToFront()

            txtTipoNomina.Text = dgDatos(dgDatos.CurrentRowIndex, 0).trim

            ' Disabled even for open periods. Guardar_Click reads this to choose the update path.
            txtPeriodoNomina.Enabled = False

            txtPeriodoNomina.Text = dgDatos(dgDatos.CurrentRowIndex, 2).trim


            ' Cells are converted with CDate. A row with an empty date makes this throw, and the
            ' catch stops loading the rest of the row.
            dtpFechaInicial.Value = CDate(dgDatos(dgDatos.CurrentRowIndex, 3))

            dtpFechaFinal.Value = CDate(dgDatos(dgDatos.CurrentRowIndex, 4))

            dtpFechaPago.Value = CDate(dgDatos(dgDatos.CurrentRowIndex, 5))


            nDSecuencia.Value = CInt(dgDatos(dgDatos.CurrentRowIndex, 6))
            nDSecMes.Value = CInt(dgDatos(dgDatos.CurrentRowIndex, 7))
            nDDiasPeriodo.Value = CInt(dgDatos(dgDatos.CurrentRowIndex, 8))
            txtCerrado.Text = dgDatos(dgDatos.CurrentRowIndex, 9).trim


            ' "SI" selects index 0 and anything else selects index 1.
            cmbAI.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 10).trim.toUpper = "SI", 0, 1)

            cmbAF.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 11).trim.toUpper = "SI", 0, 1)

            cmbBI.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 12).trim.toUpper = "SI", 0, 1)

            cmbBF.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 13).trim.toUpper = "SI", 0, 1)

            cmbMI.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 14).trim.toUpper = "SI", 0, 1)

            cmbMF.SelectedIndex = IIf(dgDatos(dgDatos.CurrentRowIndex, 15).trim.toUpper = "SI", 0, 1)

            ' Full month names map to indexes 0 to 11, for example AGOSTO to 7. A name not listed
            ' keeps the previous selection, and with it the previous _MesAcumula.
            Select Case dgDatos(dgDatos.CurrentRowIndex, 17).trim.toUpper

                Case "ENERO"
                    cmbAcumula.SelectedIndex = 0
                Case "FEBRERO"
                    cmbAcumula.SelectedIndex = 1
                Case "MARZO"
                    cmbAcumula.SelectedIndex = 2
                Case "ABRIL"
                    cmbAcumula.SelectedIndex = 3
                Case "MAYO"
                    cmbAcumula.SelectedIndex = 4
                Case "JUNIO"
                    cmbAcumula.SelectedIndex = 5
                Case "JULIO"
                    cmbAcumula.SelectedIndex = 6
                Case "AGOSTO"
                    cmbAcumula.SelectedIndex = 7
                Case "SEPTIEMBRE"
                    cmbAcumula.SelectedIndex = 8
                Case "OCTUBRE"
                    cmbAcumula.SelectedIndex = 9
                Case "NOVIEMBRE"
                    cmbAcumula.SelectedIndex = 10
                Case "DICIEMBRE"
                    cmbAcumula.SelectedIndex = 11
            End Select


            Select Case dgDatos(dgDatos.CurrentRowIndex, 18).trim.toUpper
                Case "ENERO"
                    cmbMesContable.SelectedIndex = 0
                Case "FEBRERO"
                    cmbMesContable.SelectedIndex = 1
                Case "MARZO"
                    cmbMesContable.SelectedIndex = 2
                Case "ABRIL"
                    cmbMesContable.SelectedIndex = 3
                Case "MAYO"
                    cmbMesContable.SelectedIndex = 4
                Case "JUNIO"
                    cmbMesContable.SelectedIndex = 5
                Case "JULIO"
                    cmbMesContable.SelectedIndex = 6
                Case "AGOSTO"
                    cmbMesContable.SelectedIndex = 7
                Case "SEPTIEMBRE"
                    cmbMesContable.SelectedIndex = 8
                Case "OCTUBRE"
                    cmbMesContable.SelectedIndex = 9
                Case "NOVIEMBRE"
                    cmbMesContable.SelectedIndex = 10
                Case "DICIEMBRE"
                    cmbMesContable.SelectedIndex = 11
            End Select

            ' The type text is turned into an index and a code pair. The pair is also set here
            ' because selecting an index that is already selected raises no SelectedIndexChanged.
            _especial1 = dgDatos(dgDatos.CurrentRowIndex, 16).trim
            If _especial1.Trim = "NOMINA" Then
                cmbTipoPeriodo.SelectedIndex = 0
                _especial1 = "NO"
                _especial2 = "NO"

            ElseIf _especial1.Trim = "PTU" Then
                cmbTipoPeriodo.SelectedIndex = 1
                _especial1 = "SI"
                _especial2 = "SI"

            ElseIf _especial1.Trim = "AGUINALDO" Then

                cmbTipoPeriodo.SelectedIndex = 2
                _especial1 = "SI"
                _especial2 = "NO"

            ElseIf _especial1.Trim = "FONDO AHORRO" Then

                cmbTipoPeriodo.SelectedIndex = 3
                _especial1 = "NO"
                _especial2 = "SI"

            ElseIf _especial1.Trim = "CANCELADO" Then

                cmbTipoPeriodo.SelectedIndex = 4
                _especial1 = "CN"
                _especial2 = "CN"

            ElseIf _especial1.Trim = "ESPECIAL" Then

                cmbTipoPeriodo.SelectedIndex = 5
                _especial1 = "ES"
                _especial2 = "ES"

            ElseIf _especial1.Trim = "REMANENTE" Then

                cmbTipoPeriodo.SelectedIndex = 6
                _especial1 = "RM"
                _especial2 = "RM"

            ElseIf _especial1.Trim = "INVERT" Then

                cmbTipoPeriodo.SelectedIndex = 7
                _especial1 = "IN"
                _especial2 = "IN"
            ElseIf _especial1.Trim = "CONTINGENCIA" Then

                cmbTipoPeriodo.SelectedIndex = 8
                _especial1 = "CT"
                _especial2 = "CT"
            ElseIf _especial1.Trim = "ESPECIAL 2" Then

                cmbTipoPeriodo.SelectedIndex = 9
                _especial1 = "E2"
                _especial2 = "E2"

            End If
            ' Enabled for every type except index 7, INVERT.
            cmbRefInvert.Enabled = IIf(cmbTipoPeriodo.SelectedIndex <> 7, True, False)

            ' FindStringExact returns -1 when the stored text is not in the list, which leaves the
            ' combo with no selection.
            cmbIncluyeBajas.SelectedIndex = cmbIncluyeBajas.FindStringExact(dgDatos(dgDatos.CurrentRowIndex, 22).trim)
            cmbIncluyeIngresos.SelectedIndex = cmbIncluyeIngresos.FindStringExact(dgDatos(dgDatos.CurrentRowIndex, 23).trim)
            cmbCerrar.SelectedIndex = cmbCerrar.FindStringExact(dgDatos(dgDatos.CurrentRowIndex, 24).trim)


            dtpCorteInicial.Value = CDate(dgDatos(dgDatos.CurrentRowIndex, 19))
            dtpCorteFinal.Value = CDate(dgDatos(dgDatos.CurrentRowIndex, 20))

            ' The stored reference text is matched against the lists loaded by the last
            ' GetCalendariosNomina.
            cmbRefPeriodo.SelectedIndex = cmbRefPeriodo.FindStringExact(dgDatos(dgDatos.CurrentRowIndex, 25).trim)

            cmbRefInvert.SelectedIndex = cmbRefInvert.FindStringExact(dgDatos(dgDatos.CurrentRowIndex, 26).trim)


            ' From here the sequence spinners are checked against each other until a save or an
            ' add resets the mode.
            _Operacion = "E"


            ' Logs that a row was opened for editing, separately from the log Guardar_Click writes
            ' on save.
            _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, " & "Operacion: " & IIf(_Operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Tipo Nomina: " & txtTipoNomina.Text.Trim
            _descripcionBITA += ", Periodo: " & txtPeriodoNomina.Text.Trim
            _descripcionBITA += ", FI: " & dtpFechaInicial.Value.ToShortDateString
            _descripcionBITA += ", FF: " & dtpFechaFinal.Value.ToShortDateString
            _descripcionBITA += ", Secuencia: " & nDSecuencia.Value.ToString
            _descripcionBITA += ", Secuencias Mes: " & nDSecMes.Value.ToString
            _descripcionBITA += ", Dias: " & nDDiasPeriodo.Value.ToString
            _descripcionBITA += ", MI: " & cmbMI.Text.Trim
            _descripcionBITA += ", MF: " & cmbMF.Text.Trim
            _descripcionBITA += ", AI: " & cmbAI.Text.Trim
            _descripcionBITA += ", AF: " & cmbAF.Text.Trim
            _descripcionBITA += ", BI: " & cmbBI.Text.Trim
            _descripcionBITA += ", BF: " & cmbBF.Text.Trim
            _descripcionBITA += ", E1: " & _especial1.Trim
            _descripcionBITA += ", E2: " & _especial2.Trim
            _descripcionBITA += ", Mes Acum: " & _MesAcumula.Trim
            _descripcionBITA += ", Mes Conta: " & cmbMesContable.Text.Trim
            _descripcionBITA += ", Incluye Bajas: " & cmbIncluyeBajas.Text.Trim
            _descripcionBITA += ", CI: " & dtpCorteInicial.Value.ToShortDateString
            _descripcionBITA += ", CF: " & dtpCorteFinal.Value.ToShortDateString
            _descripcionBITA += ", Ejercicio: " & cmbEjercicio.Text.Trim
            _descripcionBITA += ", CERRAR OMITIR: " & cmbCerrar.Text.Trim
            _descripcionBITA += ", FP: " & dtpFechaPago.Value.ToShortDateString
            CreaBitacora()

            Dim lError As String

            lError = Trim(CLS_CALENDARIOS.PeriodosCerradosMes(_CveEmpresa.Trim, txtTipoNomina.Text.Trim, txtPeriodoNomina.Text.Trim, cmbEjercicio.Text.Trim).Rows(0).Item("CERRADOS"))

        Catch ex As Exception
            MessageBox.Show("Editar_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both the payroll-type and the year combos. It reloads the calendars and reference
    ''' lists, but not the year list.
    ''' </summary>
    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoNomina.SelectedIndexChanged, cmbEjercicio.SelectedIndexChanged

        If lcontinua Then
            GetCalendariosNomina()
        End If

    End Sub

    ''' <summary>
    ''' Keeps the special code pair in step with the period type. Indexes 0 to 3 use SI/NO
    ''' combinations and 4 to 9 use one repeated two-letter code.
    ''' </summary>
    Private Sub cmbTipoPeriodo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoPeriodo.SelectedIndexChanged

        If cmbTipoPeriodo.SelectedIndex = 0 Then
            _especial1 = "NO"
            _especial2 = "NO"
        ElseIf cmbTipoPeriodo.SelectedIndex = 1 Then
            _especial1 = "SI"
            _especial2 = "SI"

        ElseIf cmbTipoPeriodo.SelectedIndex = 2 Then

            _especial1 = "SI"
            _especial2 = "NO"

        ElseIf cmbTipoPeriodo.SelectedIndex = 3 Then

            _especial1 = "NO"
            _especial2 = "SI"

        ElseIf cmbTipoPeriodo.SelectedIndex = 4 Then

            _especial1 = "CN"
            _especial2 = "CN"

        ElseIf cmbTipoPeriodo.SelectedIndex = 5 Then

            _especial1 = "ES"
            _especial2 = "ES"

        ElseIf cmbTipoPeriodo.SelectedIndex = 6 Then

            _especial1 = "RM"
            _especial2 = "RM"

        ElseIf cmbTipoPeriodo.SelectedIndex = 7 Then

            _especial1 = "IN"
            _especial2 = "IN"

        ElseIf cmbTipoPeriodo.SelectedIndex = 8 Then

            _especial1 = "CT"
            _especial2 = "CT"

        ElseIf cmbTipoPeriodo.SelectedIndex = 9 Then

            _especial1 = "E2"
            _especial2 = "E2"

        End If

    End Sub

    Private Sub cmbAcumula_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAcumula.SelectedIndexChanged
        ' Guardar_Click and both save paths read this field rather than the combo.
        _MesAcumula = cmbAcumula.Text.Trim

    End Sub

    Private Sub nDSecuencia_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nDSecuencia.ValueChanged

        ' Keeps Secuencia at or below Sec.Mes. For example, with Sec.Mes 2, entering 3 shows the
        ' message and sets it back to 2; the second ValueChanged then finds 2 not greater than 2
        ' and stops.
        If _Operacion = "E" Then
            If nDSecuencia.Value > nDSecMes.Value Then
                MessageBox.Show("Secuencia no puede ser mayor a secuencias del mes")
                nDSecuencia.Value = nDSecMes.Value
            End If
        End If

    End Sub
    Private Sub nDSecMes_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nDSecMes.ValueChanged

        ' Mirror check that keeps Sec.Mes at or above Secuencia, pulling it up to the sequence
        ' when lowered too far.
        If _Operacion = "E" Then
            If nDSecMes.Value < nDSecuencia.Value Then
                MessageBox.Show("Secuencias del mes no puede ser menor a secuencia")
                nDSecMes.Value = nDSecuencia.Value
            End If
        End If

    End Sub
    ''' <summary>
    ''' Refuses closed periods, asks a procedure whether the period is the current one, and only if
    ''' it is not, deletes the row by its id, logs the deletion and reloads the grid.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click

        Dim conn As SqlClient.SqlConnection
        Dim comm As SqlClient.SqlCommand
        Dim dtPeriodo As New DataTable

        Dim dataRow As DataRow

        Dim mPERIODO As String
        Dim mACTUAL As String

        ' This local variable hides the mPERIODO field inside this handler.
        mPERIODO = dgDatos(dgDatos.CurrentRowIndex, 2).trim

        _cerrado = dgDatos(dgDatos.CurrentRowIndex, 9).trim
        _idDet = dgDatos(dgDatos.CurrentRowIndex, 21)

        ' Checked before any database call, so closed rows never reach the procedures.
        If _cerrado.ToUpper = "CERRADO" Then
            MessageBox.Show("El periodo esta marcado como CERRADO, no se puede borrar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
        conn.Open()
        comm = New SqlClient.SqlCommand
        comm.Connection = conn
        comm.CommandTimeout = 30000
        comm.CommandType = CommandType.StoredProcedure
        ' First procedure: it returns ESACTUAL for the company, payroll type and period code.
        comm.CommandText = "sp_CAP_BorraPeriodoValidaActual_"

        comm.Parameters.Add("@CVEEMP", _CveEmpresa.Trim)
        comm.Parameters.Add("@CVENOM", _tiponomina.Trim)
        comm.Parameters.Add("@CVEPER", mPERIODO.Trim)

        Dim comd As New SqlClient.SqlDataAdapter(comm)
        comd.Fill(dtPeriodo)

        If Not dtPeriodo Is Nothing Then
            If dtPeriodo.Rows.Count > 0 Then

                dataRow = dtPeriodo.Rows(0)

                ' A null ESACTUAL is read as "NO", which makes the period deletable.
                mACTUAL = IIf(Not IsDBNull(dataRow("ESACTUAL")), dataRow("ESACTUAL"), "NO")

            End If
        End If

        conn.Close()
        comm.Dispose()
        dtPeriodo.Dispose()
        comd.Dispose()
        conn.Dispose()

        If mACTUAL = "NO" Then

            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            comm = New SqlClient.SqlCommand
            comm.Connection = conn
            comm.CommandTimeout = 30000
            comm.CommandType = CommandType.StoredProcedure
            ' Second procedure: it deletes by company and the hidden row id, not by period code.
            comm.CommandText = "sp_CAP_BorraPeriodoPrms_"

            comm.Parameters.Add("@clave_empresa", _CveEmpresa.Trim)
            comm.Parameters.Add("@id", _idDet)

            Dim cmd1 As New SqlClient.SqlDataAdapter(comm)
            cmd1.Fill(dtPeriodo)

            conn.Close()
            comm.Dispose()
            dtPeriodo.Dispose()
            cmd1.Dispose()
            conn.Dispose()

            ' The log records the caller's payroll type and the period code taken before the
            ' delete.
            _descripcionBITA = "CATALOGO FRECUENCIAS DE PAGO, " & "Operacion: " & "BORRAR"
            _descripcionBITA += ", Empresa: " & CveEmpresa.Trim
            _descripcionBITA += ", Tipo Nomina: " & _tiponomina.Trim
            _descripcionBITA += ", Periodo: " & mPERIODO.Trim
            CreaBitacora()

            MessageBox.Show("El periodo se borro correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetCalendariosNomina()

        Else
            MessageBox.Show("El periodo esta seleccionado como ACTUAL, no se puede borrar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub
    ''' <summary>
    ''' Opens the calendar generator modally with this screen's context.
    ''' </summary>
    Private Sub btnGenerarCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerarCal.Click

        Dim frm As New NC450011

        frm.TipoNomina = _tiponomina.Trim
        frm.Descripcion = cmbTipoNomina.Text.Trim
        frm.Categoria = _Categoria.Trim
        frm.usuario = _usuario
        frm.CveEmpresa = _CveEmpresa.Trim
        frm.ShowDialog()
        frm.Dispose()
        ' Runs after the dialog closes. The years and the grid are re-read so the screen matches
        ' the database as it stands then.
        CargaEjercicios()
        GetCalendariosNomina()

    End Sub

    Private Sub dtpFechaInicial_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.LostFocus
        ' The cutoff start follows the period start each time this field loses focus.
        dtpCorteInicial.Value = dtpFechaInicial.Value
    End Sub

    ' Set while a check shows its message: under Mono, closing the box raises LostFocus again; the field's Focus waits until Mono has moved the focus where the user went.
    Private lValidando As Boolean
    Private Sub dtpFechaFinal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaFinal.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        ' The cutoff end and the payment date are copied before the check, so they follow the
        ' final date even when the check fails.
        dtpCorteFinal.Value = dtpFechaFinal.Value
        dtpFechaPago.Value = dtpFechaFinal.Value
        ' For example, a start of 15/03 and an end of 10/03 shows the error and sends the focus
        ' back to the end date.
        If dtpFechaFinal.Value < dtpFechaInicial.Value Then
            MessageBox.Show("Fecha Final no Puede ser Menor a Fecha Inicial", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DevuelveFoco(dtpFechaFinal)
        End If
        ' Queued, so the flag clears only after the messages already waiting have run. The
        ' lValidando flag is shared with the cutoff check, so one pending check also silences the
        ' other.
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    Private Sub cmbAcumula_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAcumula.LostFocus
        ' The accounting month defaults to the payroll month by index each time cmbAcumula loses
        ' focus, overwriting any earlier choice.
        cmbMesContable.SelectedIndex = cmbAcumula.SelectedIndex
    End Sub

    ''' <summary>
    ''' Writes one log entry with the date, time, global login, executable path plus form name, the
    ''' current description and the machine name. Errors are shown and not passed on.
    ''' </summary>
    Private Sub CreaBitacora()

        Try


            Dim mParam As New CLS_PARAMETROS

            ' Keeps at most the first 2000 characters. A 2300-character description loses its last
            ' 300.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            mParam.Bita_Fecha = Now.Date
            mParam.Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
            ' Uses the global login rather than the usuario property.
            mParam.Bita_Usuario = gUSUARIO.Login.Trim
            mParam.Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
            mParam.Bita_Descripcion = _descripcionBITA
            mParam.Bita_NombrePc = Environ("COMPUTERNAME")
            mParam.InsertBitacoraUsuarios()


        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    Private Sub dtpCorteFinal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpCorteFinal.LostFocus
        If lValidando Then Exit Sub
        lValidando = True
        ' Same pattern as the final-date check, applied to the cutoff range.
        If dtpCorteFinal.Value < dtpCorteInicial.Value Then
            MessageBox.Show("Fecha Final Corte no Puede ser Menor a Fecha Inicial Corte", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DevuelveFoco(dtpCorteFinal)
        End If
        BeginInvoke(New MethodInvoker(Sub() lValidando = False))
    End Sub

    ''' <summary>
    ''' Warns when the number of days between the two dates exceeds the limit set by the first
    ''' letter of _Categoria.
    ''' </summary>
    Public Function CalculaDifDias(ByVal Fecha1 As Date, ByVal Fecha2 As Date) As Boolean
        Dim _Miembro As String
        Dim _dias As Integer

        _Miembro = Mid(_Categoria, 1, 1)

        ' S gives 7, D 10, C 14, Q 16 and M 31 days. Any other letter leaves _dias at 0, so any
        ' positive gap triggers the warning.
        Select Case _Miembro

            Case "S"

                _dias = 7

            Case "D"

                _dias = 10

            Case "C"

                _dias = 14

            Case "Q"

                _dias = 16

            Case "M"

                _dias = 31
        End Select

        ' Counts whole days from Fecha1 to Fecha2. For example, with a category starting with Q, 1
        ' January to 20 January gives 19, which is more than 16, so the message is shown.
        If DateDiff(DateInterval.Day, Fecha1, Fecha2) > _dias Then
            MessageBox.Show("Rango de Dias Rebaza el Rango Permitido de " & _dias.ToString.Trim & " Dias.", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If



    End Function

End Class
End Namespace
