' Monthly calendar control that lays out a fixed 6×7 grid of CTRL_DIA_2 day cells and paints one
' month of an employee's absences, blocked dates, cut-off dates and employment movements onto it.
' The host supplies DataTables through the properties, and the four Set* methods read them against
' the month held in _fecha. Each redraw runs SetDias first to wipe every cell and assign dates.
' Then come incidences, blocks, cut-off colouring and finally movements, which must see the
' Bloqueado flags already set. Key presses and double clicks on a cell change its absence code and
' raise InsidenciaSelected or InsidenciaRemoved, after first setting _fecha to that cell's date.
Namespace ESPIRIT.CAPTURAS
Partial Public Class CTRL_CALENDARIO
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Events"
    ''' <summary>
    ''' Raised with the day cell as sender after a code is put on a day; Fecha then holds that day's
    ''' date.
    ''' </summary>
    Public Event InsidenciaSelected(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised with the day cell as sender after a day's code is cleared; Fecha then holds that
    ''' day's date.
    ''' </summary>
    Public Event InsidenciaRemoved(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Variables y Constantes"
    ''' <summary>
    ''' Six weeks of seven days gives 42 cells, enough for any month whatever weekday it starts on;
    ''' every loop over cells runs 0 to 41.
    ''' </summary>
    Private Const _rows As Integer = 6
    Private Const _cols As Integer = 7

    Private dtAUSENTISMOS As DataTable
    Private dtMOVIMIENTOS As DataTable

    Private dtFECHASBLOQUEO As DataTable
    Private dtFECHASCORTE As DataTable

    Private dtCATALOGO_AUSE As DataTable
    Private dtFECHAS_CORTE_RELOJ As DataTable
    Private _clave_trabajador As String
    Private _clave_empresa As String
    ''' <summary>
    ''' InitDias fills indices 0 to _rows-1 and 0 to _cols-1, row by row, and the same cells are
    ''' reached later through pnlDias.Controls by flat index.
    ''' </summary>
    Private mDIAS(_rows, _cols) As CTRL_DIA_2
    ''' <summary>
    ''' Set to False only while the catalog picker opened by a double click is showing.
    ''' </summary>
    Private lContinua As Boolean = True
#End Region

#Region " Propiedades"

    Public Property FechasCorteReloj() As DataTable
        Get
            Return Me.dtFECHAS_CORTE_RELOJ
        End Get
        Set(ByVal Value As DataTable)
            Me.dtFECHAS_CORTE_RELOJ = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by SetDiasCorteCalendario, which matches its "fecha" column; assigning a table does not
    ''' repaint the grid.
    ''' </summary>
    Public Property FechasCorte() As DataTable
        Get
            Return Me.dtFECHASCORTE
        End Get
        Set(ByVal Value As DataTable)
            Me.dtFECHASCORTE = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by SetBloqueaCalendario, which matches its "fecha" column; assigning a table does not
    ''' repaint the grid.
    ''' </summary>
    Public Property FechasBloqueo() As DataTable
        Get
            Return Me.dtFECHASBLOQUEO
        End Get
        Set(ByVal Value As DataTable)
            Me.dtFECHASBLOQUEO = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by SetInsidencias, which needs the columns fecha_ausentismo, ID and tipo_ausentismo;
    ''' assigning does not repaint.
    ''' </summary>
    Public Property Ausentismos() As DataTable
        Get
            Return Me.dtAUSENTISMOS
        End Get
        Set(ByVal Value As DataTable)
            Me.dtAUSENTISMOS = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps a filtered copy rather than the caller's table: only rows of type A, R or B survive,
    ''' which are the only types SetMovimientos acts on. The value must not be Nothing, because
    ''' Clone is called on it.
    ''' </summary>
    Public Property Movimientos() As DataTable
        Get
            Return Me.dtMOVIMIENTOS
        End Get
        Set(ByVal Value As DataTable)
            If Not Me.dtMOVIMIENTOS Is Nothing Then
                Me.dtMOVIMIENTOS.Dispose()
                Me.dtMOVIMIENTOS = Nothing
            End If
            ' Clone copies the schema without rows, so ImportRow below can add just the selected
            ' rows.
            Me.dtMOVIMIENTOS = Value.Clone()
            Dim ROW As DataRow
            Dim rows As DataRow() = Value.Select("tipo_movimiento='A' Or tipo_movimiento='R' Or tipo_movimiento='B'")
            For Each ROW In rows
                Me.dtMOVIMIENTOS.ImportRow(ROW)
            Next
        End Set
    End Property

    Private _fecha As Date
    ''' <summary>
    ''' Month currently shown and, after an edit on a cell, that cell's date; every Set* method
    ''' derives its month range from it.
    ''' </summary>
    Public Property Fecha() As Date
        Get
            Return _fecha
        End Get
        Set(ByVal Value As Date)
            _fecha = Value
        End Set
    End Property

    Private _CLAVE_AUSENTISMO As String
    Public Property Incidencia() As String
        Get
            Return _CLAVE_AUSENTISMO
        End Get
        Set(ByVal Value As String)
            _CLAVE_AUSENTISMO = Value
        End Set
    End Property
#End Region

#Region "Eventos Controles"
    ''' <summary>
    ''' On load the control opens on today's month with dates only; incidences, blocks and movements
    ''' appear once the host calls the Set* methods or navigates.
    ''' </summary>
    Private Sub CTRL_CALENDARIO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me._fecha = Now
        ' Llenamos Catologos Generales 
        SetCatalogosGenerales()
        ' Titulo
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        'Dias
        InitDias()
        SetDias()
    End Sub

    Private Sub CTRL_CALENDARIO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub CTRL_CALENDARIO_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    ''' <summary>
    ''' The four navigation handlers share one sequence: move _fecha, retitle, then repaint in a
    ''' fixed order. SetDias clears Bloqueado, SetBloqueaCalendario sets it, and the cut-off and
    ''' movement passes skip cells that are blocked.
    ''' </summary>
    Private Sub picMesAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMesAnterior.Click
        Me._fecha = Me._fecha.AddMonths(-1)
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        SetDias()
        SetInsidencias()
        SetBloqueaCalendario()
        SetDiasCorteCalendario()
        SetMovimientos()
    End Sub

    Private Sub picMesSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMesSiguiente.Click
        Me._fecha = Me._fecha.AddMonths(1)
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        SetDias()
        SetInsidencias()
        SetBloqueaCalendario()
        SetDiasCorteCalendario()
        SetMovimientos()
    End Sub

    Private Sub picAnioSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAnioSiguiente.Click
        Me._fecha = Me._fecha.AddYears(1)
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        SetDias()
        SetInsidencias()
        SetBloqueaCalendario()
        SetDiasCorteCalendario()
        SetMovimientos()
    End Sub

    Private Sub picAnioAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picAnioAnterior.Click
        Me._fecha = Me._fecha.AddYears(-1)
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        SetDias()
        SetInsidencias()
        SetBloqueaCalendario()
        SetDiasCorteCalendario()
        SetMovimientos()
    End Sub
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Blanks the absence code on all 42 cells without touching dates, colours, enabled state or
    ''' IdInsidencia.
    ''' </summary>
    Public Sub Clear()
        Dim i As Integer = 0
        Do
            Dim dia As CTRL_DIA_2
            dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)
            dia.Insidencia = ""

            i += 1
        Loop While i <= 41
    End Sub

    ''' <summary>
    ''' Returns to today's month but repaints dates only, so incidences, blocks and movements stay
    ''' off until the Set* methods run again.
    ''' </summary>
    Public Sub Reset()
        Me._fecha = Now
        lblTitulo.Text = (String.Format("{0:MMMM}", Me._fecha)) + " "
        lblTitulo.Text &= Me._fecha.Year.ToString()
        SetDias()
    End Sub

    Private Sub SetCatalogosGenerales()
        dtCATALOGO_AUSE = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
    End Sub

    ''' <summary>
    ''' Creates the 42 cells disabled and without a date, placing them on a 96-pixel column and
    ''' 56-pixel row pitch. Each cell is added in row-major order, so Controls index = row*7 + col
    ''' (row 2, col 3 gives 17). The key-press and double-click handlers are wired here once for the
    ''' life of the control.
    ''' </summary>
    Private Sub InitDias()
        Try
            Dim i, j As Integer
            Dim NumeroTab As Integer = 0
            Dim ColLocation As Integer = 0
            Dim RowLocation As Integer = 0
            For i = 0 To _rows - 1
                For j = 0 To _cols - 1
                    Dim PNTDIA As Point = New Point(ColLocation, RowLocation)
                    Me.mDIAS(i, j) = New CTRL_DIA_2()

                    Me.mDIAS(i, j).Fecha = Nothing
                    Me.mDIAS(i, j).Enabled = False

                    Me.mDIAS(i, j).Location = PNTDIA
                    Me.mDIAS(i, j).TabIndex = NumeroTab
                    AddHandler mDIAS(i, j).KeyPress, AddressOf Dia_KeyPressEvent
                    AddHandler mDIAS(i, j).MouseDobleClick, AddressOf Dia_MouseDoubleClickEvent
                    Me.pnlDias.Controls.Add(Me.mDIAS(i, j))

                    NumeroTab += 1
                    ColLocation += 96
                Next
                ColLocation = 0
                RowLocation += 56
            Next
        Catch ex2 As Exception
            MessageBox.Show("SetDiasCalendario : " + ex2.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets every cell to white, dateless, codeless, disabled and unblocked, then dates and
    ''' enables only the cells that fall in the month of _fecha.
    ''' </summary>
    Private Sub SetDias()
        Try

            Dim i As Integer

            For i = 0 To 41
                Dim dia As CTRL_DIA_2
                dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)
                dia.BackColor = Color.White
                dia.Fecha = Nothing
                dia.Insidencia = ""
                dia.Enabled = False
                dia.Bloqueado = False
            Next
            Dim numeroDias, dayWeek As Integer
            Dim objFecha As Date
            ' The first of the month is built as a day/month/year string and parsed.
            objFecha = Date.Parse("1/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
            numeroDias = Date.DaysInMonth(objFecha.Year, objFecha.Month)
            dayWeek = objFecha.DayOfWeek

            Dim pri_dia As Integer
            ' DayOfWeek counts Sunday as 0, so the first day lands in the column of its weekday
            ' and the grid's columns run Sunday to Saturday.
            dayWeek = IIf(dayWeek = 7, 0, dayWeek)

            pri_dia = dayWeek
            ' Example: a 31-day month starting on Wednesday (3) fills indices 3 to 33; slots 0-2
            ' and 34-41 stay disabled with no date.
            For i = pri_dia To numeroDias + dayWeek - 1
                Dim dia As CTRL_DIA_2
                dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)
                dia.Fecha = objFecha
                dia.Enabled = True
                objFecha = objFecha.AddDays(1)
            Next
        Catch ex As Exception
            MessageBox.Show("SetDias : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the absence rows whose fecha_ausentismo falls within the shown month, then, for each
    ''' row, scans all 42 cells and copies its ID and tipo_ausentismo onto the cell with the same
    ''' date.
    ''' </summary>
    Public Sub SetInsidencias()
        Try
            If Not Me.dtAUSENTISMOS Is Nothing Then
                Dim i As Integer
                Dim ROW As DataRow
                Dim objFechaI As Date = CDate("1/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                Dim objFechaF As Date = CDate(Date.DaysInMonth(_fecha.Year, _fecha.Month).ToString() + "/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                ' The range bounds are written as dd/MM/yyyy strings inside the DataTable filter
                ' expression.
                Dim rows As DataRow() = Me.dtAUSENTISMOS.Select("fecha_ausentismo>='" + Format(objFechaI, "dd/MM/yyyy") + "' AND fecha_ausentismo<='" + Format(objFechaF, "dd/MM/yyyy") + "'")
                For Each ROW In rows
                    Dim dia As CTRL_DIA_2
                    For i = 0 To 41
                        dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)
                        ' Padding cells keep the default date set by SetDias, so only cells that
                        ' SetDias dated can match a row of the month.
                        If dia.Fecha.Date = ROW("fecha_ausentismo") Then
                            dia.IdInsidencia = CType(ROW("ID"), Integer)
                            dia.Insidencia = CType(ROW("tipo_ausentismo"), String)
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("SetInsidencias : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Decides, day by day, whether the employee is active. The starting state comes from the
    ''' latest movement before the 1st: B means inactive, A or R means active, and none means
    ''' inactive. The month's movements are then applied in date order, and the state carries
    ''' forward from each day to the next. Inactive unblocked days are disabled and grey; active
    ''' ones keep their colour.
    ''' </summary>
    Public Sub SetMovimientos()
        Try
            If Not Me.dtMOVIMIENTOS Is Nothing Then

                Dim i As Integer
                Dim objFechaI As Date = New Date(_fecha.Year, _fecha.Month, 1)
                Dim objFechaF As Date = New Date(_fecha.Year, _fecha.Month, Date.DaysInMonth(_fecha.Year, _fecha.Month))

                Dim objFecha As Date
                Dim numeroDias As Integer = Date.DaysInMonth(objFechaI.Year, objFechaI.Month)
                Dim dayWeek As Integer = objFechaI.DayOfWeek
                dayWeek = IIf(dayWeek = 7, 0, dayWeek)
                Dim diaMovimiento As DataRow()

                Dim act_desactiva As Boolean
                Dim lastEstatus As Boolean

                ' Sorted newest first, so element 0 is the movement in force when the month
                ' begins.
                diaMovimiento = Me.dtMOVIMIENTOS.Select("fecha_movimiento<'" + CType(objFechaI, String) + "'", "fecha_movimiento DESC")

                If diaMovimiento.Length > 0 Then
                    act_desactiva = IIf(CType(diaMovimiento(0)("tipo_movimiento"), String).Trim() = "B", False, True)
                    lastEstatus = act_desactiva
                Else
                    act_desactiva = False
                    lastEstatus = act_desactiva
                End If

                ' The month's movements are sorted by date ascending so that, when a day has
                ' several rows, the last one decides its state.
                diaMovimiento = Me.dtMOVIMIENTOS.Select("fecha_movimiento>='" + CType(objFechaI, String) + "' AND fecha_movimiento<='" + CType(objFechaF, String) + "'", "fecha_movimiento")

                ' Example: the state is B before the month and there is an A on the 10th. Days 1-9
                ' turn grey and disabled, and from the 10th on they are enabled; the 10th is also
                ' painted white.
                For i = dayWeek To numeroDias + dayWeek - 1
                    Dim dia As CTRL_DIA_2
                    dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)
                    For Each ROW As DataRow In diaMovimiento
                        objFecha = CType(ROW("fecha_movimiento"), Date)

                        If dia.Fecha.Date = objFecha.Date Then

                            Select Case CType(ROW("tipo_movimiento"), String).ToUpper().Trim()
                                Case "A"
                                    act_desactiva = True
                                    lastEstatus = act_desactiva
                                    If Not dia.Bloqueado Then
                                        dia.Enabled = act_desactiva
                                        dia.BackColor = Color.White
                                    End If
                                Case "B"
                                    act_desactiva = False
                                    lastEstatus = act_desactiva
                                    If Not dia.Bloqueado Then
                                        dia.Enabled = act_desactiva
                                    End If
                                Case "R"
                                    act_desactiva = True
                                    lastEstatus = True
                                    If Not dia.Bloqueado Then
                                        dia.Enabled = act_desactiva
                                        dia.BackColor = Color.White
                                    End If
                            End Select

                        End If
                    Next

                    ' Blocked cells keep the disabled green state set by SetBloqueaCalendario. On
                    ' active days the current colour stays, so a salmon cut-off day remains salmon
                    ' unless an A or R on that date already turned it white.
                    If Not dia.Bloqueado Then
                        dia.Enabled = lastEstatus
                        dia.BackColor = CType(IIf(lastEstatus, dia.BackColor, Color.LightGray), Color)
                    End If

                    ' Carries the state reached today into the next cell, so a day with no
                    ' movement inherits the previous day's status.
                    lastEstatus = act_desactiva
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("SetMovimientos : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disables every date of the month found in FechasBloqueo, flags it Bloqueado and paints it
    ''' light green. SetDiasCorteCalendario and SetMovimientos test the flag and leave such cells
    ''' alone.
    ''' </summary>
    Public Sub SetBloqueaCalendario()
        Try
            If Not Me.dtFECHASBLOQUEO Is Nothing Then

                Dim i As Integer
                Dim ROW As DataRow
                Dim objFechaI As Date = CDate("1/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                Dim objFechaF As Date = CDate(Date.DaysInMonth(_fecha.Year, _fecha.Month).ToString() + "/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                Dim objFecha As Date
                Dim numeroDias As Integer = Date.DaysInMonth(objFechaI.Year, objFechaI.Month)
                Dim dayWeek As Integer = CType(objFechaI.DayOfWeek, Integer)
                dayWeek = CType(IIf(dayWeek = 7, 0, dayWeek), Integer)
                Dim rows As DataRow() = Me.dtFECHASBLOQUEO.Select("fecha >= '" + Format(objFechaI, "dd/MM/yyyy") + "' AND fecha <= '" + Format(objFechaF, "dd/MM/yyyy") + "'", "fecha")

                For i = dayWeek To numeroDias + dayWeek - 1
                    Dim dia As CTRL_DIA_2
                    dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)

                    For Each ROW In rows
                        objFecha = CType(ROW("fecha"), Date)
                        If dia.Fecha.Date = objFecha.Date Then
                            dia.Enabled = False
                            ' The flag survives until the next SetDias, which resets it on every
                            ' cell.
                            dia.Bloqueado = True
                            dia.BackColor = Color.LightGreen
                        End If
                    Next

                Next

            End If
        Catch ex As Exception
            MessageBox.Show("SetBloqueaCalendario : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Paints the month's cut-off dates light salmon, except cells already blocked, which stay
    ''' green.
    ''' </summary>
    Public Sub SetDiasCorteCalendario()
        Try
            If Not Me.dtFECHASCORTE Is Nothing Then

                Dim i As Integer
                Dim ROW As DataRow
                Dim objFechaI As Date = CDate("1/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                Dim objFechaF As Date = CDate(Date.DaysInMonth(_fecha.Year, _fecha.Month).ToString() + "/" + _fecha.Month.ToString() + "/" + _fecha.Year.ToString())
                Dim objFecha As Date
                Dim numeroDias As Integer = Date.DaysInMonth(objFechaI.Year, objFechaI.Month)
                Dim dayWeek As Integer = CType(objFechaI.DayOfWeek, Integer)
                dayWeek = CType(IIf(dayWeek = 7, 0, dayWeek), Integer)
                Dim rows As DataRow() = Me.dtFECHASCORTE.Select("fecha >= '" + Format(objFechaI, "dd/MM/yyyy") + "' AND fecha <= '" + Format(objFechaF, "dd/MM/yyyy") + "'", "fecha")

                For i = dayWeek To numeroDias + dayWeek - 1
                    Dim dia As CTRL_DIA_2
                    dia = CType(Me.pnlDias.Controls(i), CTRL_DIA_2)

                    For Each ROW In rows
                        objFecha = CType(ROW("fecha"), Date)
                        If dia.Fecha.Date = objFecha.Date AndAlso Not dia.Bloqueado Then
                            dia.BackColor = Color.LightSalmon
                        End If
                    Next

                Next

            End If
        Catch ex As Exception
            MessageBox.Show("SetDiasCorteCalendario : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Focuses the cell showing the given date. If none matches, the loop ends with FocusD on the
    ''' last cell (index 41), and that cell gets focus.
    ''' </summary>
    Public Sub FocusDia(ByVal Fecha As Date)
        Dim Indice As Integer = 0
        Dim FocusD As CTRL_DIA_2
        For Indice = 0 To 41
            FocusD = CType(Me.pnlDias.Controls(Indice), CTRL_DIA_2)
            If FocusD.Fecha.Date = Fecha.Date Then
                Exit For
            End If
        Next
        FocusD.Focus()
    End Sub

    Private Sub Dia_KeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim DiaC As CTRL_DIA_2
            DiaC = CType(sender, CTRL_DIA_2)
            If Char.IsLetter(e.KeyChar) Then
                If (UCase(e.KeyChar) <> "I" AndAlso DiaC.Insidencia.Trim() <> "I") And (UCase(e.KeyChar) <> "V" AndAlso DiaC.Insidencia.Trim() <> "V") Then
                    If Me.dtCATALOGO_AUSE.Select("CLAVE_AUSENTISMO='" + UCase(e.KeyChar) + "'").Length > 0 Then

                        ' _fecha is set to the cell's date before the event, so handlers can read
                        ' the edited day through Fecha. The cell lies in the shown month, so no
                        ' repaint is needed.
                        Me._fecha = DiaC.Fecha
                        DiaC.Insidencia = UCase(e.KeyChar)
                        RaiseEvent InsidenciaSelected(sender, New System.EventArgs())

                        ' Moves focus to the next cell so codes can be typed across consecutive
                        ' days.
                        Me.ProcessTabKey(True)
                    End If
                Else
                    MessageBox.Show("No es posible Insertar/Modificar VACACIONES o INCAPACIDADES desde esta opción.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf Char.IsSeparator(e.KeyChar) Then
                ' Clearing a non-I/V code raises InsidenciaRemoved even when the cell had no code.
                If DiaC.Insidencia.Trim() <> "I" And DiaC.Insidencia.Trim() <> "V" Then
                    Me._fecha = DiaC.Fecha
                    DiaC.Insidencia = ""
                    RaiseEvent InsidenciaRemoved(sender, New System.EventArgs())
                Else
                    MessageBox.Show("No es posible eliminar VACACIONES o INCAPACIDADES desde esta opción.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("DiaKey_PressEvent : " + ex.Message)
        End Try
    End Sub

    Private Sub Dia_MouseDoubleClickEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dia As CTRL_DIA_2
        dia = CType(sender, CTRL_DIA_2)

        Dim sMsgFaltas As String = dia.Insidencia
        Dim sTipo As String = CType(IIf(sMsgFaltas.Trim() = "I", "INCAPACIDADES", "VACACIONES"), String)
        Dim Datos_No_Aut As String = "No es posible remplazar " + sTipo + " desde esta opción."
        If sMsgFaltas.Trim() <> "I" And sMsgFaltas.Trim() <> "V" Then
            lContinua = False
            Call ayudaAusentismos(sender)
            lContinua = True
        Else
            MessageBox.Show(Datos_No_Aut.Trim(), "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Shows the absence catalog through PROCNASA.Funciones.ayudaF4x_ with CLAVE_AUSENTISMO and
    ''' descripcion as columns. A Nothing result, taken as no selection, leaves the cell untouched.
    ''' </summary>
    Private Sub ayudaAusentismos(ByVal sender As Object)

        Try

            Dim row As DataRow = PROCNASA.Funciones.ayudaF4x_(Me.dtCATALOGO_AUSE, "", "Catálogo de Ausentismos", "CLAVE_AUSENTISMO", "Clave", "descripcion", "Descripcion", "", "", "", "")


            If Not (row Is Nothing) Then

                Dim dia As CTRL_DIA_2
                dia = CType(sender, CTRL_DIA_2)
                Me._fecha = dia.Fecha

                If row("CLAVE_AUSENTISMO").trim() <> "I" And row("CLAVE_AUSENTISMO").trim() <> "V" Then
                    dia.Insidencia = CType(row("CLAVE_AUSENTISMO"), String)
                    RaiseEvent InsidenciaSelected(sender, New System.EventArgs())
                Else

                    Dim sMsgFaltas As String = CType(row("CLAVE_AUSENTISMO"), String)
                    Dim sTipo2 As String = CType(IIf(sMsgFaltas.Trim() = "I", "INCAPACIDADES", "VACACIONES"), String)
                    Dim Datos_Inserta As String = "No es posible insertar " + sTipo2 + " desde esta opción."
                    Dim lTeniaClave As Boolean = dia.Insidencia.Trim() <> ""
                    dia.Insidencia = ""
                    If lTeniaClave Then RaiseEvent InsidenciaRemoved(sender, New System.EventArgs())
                    MessageBox.Show(Datos_Inserta.Trim(), "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaAusentismos : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Jumps the calendar to the month of the given date and runs the full repaint in the same
    ''' order as the navigation buttons.
    ''' </summary>
    Public Function fechaVacaciones(ByVal fecha As Date) As Object

        Me._fecha = fecha
        lblTitulo.Text = (String.Format("{0:MMMM}", fecha)) + " "
        lblTitulo.Text &= fecha.Year.ToString()
        SetDias()
        SetInsidencias()
        SetBloqueaCalendario()
        SetDiasCorteCalendario()
        SetMovimientos()

    End Function

#End Region


End Class
End Namespace
