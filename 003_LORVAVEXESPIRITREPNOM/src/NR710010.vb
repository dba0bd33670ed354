' Lets the user pick a company and one of its payrolls, shows that payroll's current period, dates
' and status, and opens a report comparing the current period with the previous one. On load, the
' companies in the logged-in user's profile fill cmbEmpresa. Each company change stores its key in
' FiltroEmpresa and reloads cmbNomina, whose table also drives the period labels. Pressing Aceptar
' first resolves the current and previous period objects through SetPeriodos_, then passes their
' keys, the payroll type and the company key to the report shown modally. GetDatosBaseAnterior_
' separately derives the previous period's headcount and ordinary base from a history table.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Public Class NR710010
    ''' <summary>
    ''' Current and previous period, set by SetPeriodos_ just before the report runs and read for
    ''' its parameters; both become Nothing when resolving them fails.
    ''' </summary>
    Private mPERIODO_ACT As CLS_PERIODO
    Private mPERIODO_ANT As CLS_PERIODO
    'Datos del periodo anterior.
    Dim _trabajadores_ant As Integer
    Dim _ordinario_ant As Double
    'Datos recuperados del log de movimientos de la nómina. Base ordinario.
    Dim _altas As Integer
    Dim _altas_monto As Double
    Dim _modif As Integer
    Dim _modif_monto As Double
    Dim _bajas As Integer
    Dim _bajas_monto As Double
    'Datos del periodo actual.
    Dim _trabajadores_new As Integer
    Dim _ordinario_new As Double
    Dim dt As DataTable
    Dim da As DataHelper
    Dim dtCOMPANIAS As DataTable
    ''' <summary>
    ''' Stays False while the company combo is first bound, so the SelectedIndexChanged events
    ''' raised by setting DataSource and SelectedIndex do not reload payrolls before
    ''' FiltraPorEmpresa is called explicitly below.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim FiltroEmpresa As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NR710010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' With Nothing or an empty table, the labels are blanked and all inputs disabled, so no
        ' report can be requested.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.Enabled = True
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                cmbNomina.Enabled = True
                btnAceptar.Enabled = True
                FiltraPorEmpresa()
                lContinua = True
            Else
                lblPeriodo.Text = ""
                lblFechaI.Text = ""
                lblFechaF.Text = ""
                lblEstado.Text = ""
                cmbEmpresa.Enabled = False
                cmbNomina.Enabled = False
                btnAceptar.Enabled = False
            End If
        Else
            lblPeriodo.Text = ""
            lblFechaI.Text = ""
            lblFechaF.Text = ""
            lblEstado.Text = ""
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            btnAceptar.Enabled = False
        End If

    End Sub

    Private Sub NR710010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
      ' Enter moves focus to the next control the same way Tab does.
      If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            ' If SetPeriodos_ fails it shows its own message and leaves both periods Nothing, so
            ' reading Clave below raises and the handler here shows a second message.
            SetPeriodos_()
            ' Both Using blocks dispose the report and the viewer once the modal dialog closes.
            Using rptDoc As New NR710011_R
            Using oVisor As New CR_VISOR
            oVisor.ReporteLogon(rptDoc)
            rptDoc.SetParameterValue("@PERIODO_ACTUAL", mPERIODO_ACT.Clave.Trim)
            rptDoc.SetParameterValue("@PERIODO_ANTERIOR", mPERIODO_ANT.Clave.Trim)
            rptDoc.SetParameterValue("@TIPONOMINA", cmbNomina.SelectedValue)
            rptDoc.SetParameterValue("@CVEEMPRESA", FiltroEmpresa.Trim)
            oVisor.crvVisor.ReportSource = rptDoc
            oVisor.ShowDialog()
            End Using
            End Using

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on success and on failure, so the buttons are re-enabled in both cases.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub
   

    Private Sub GetTipoNominas_()
        Try
            ' Bindings are cleared first because adding a second Text binding to the same label
            ' property raises an exception on each company change.
            Me.lblPeriodo.DataBindings.Clear()
            Me.lblFechaI.DataBindings.Clear()
            Me.lblFechaF.DataBindings.Clear()
            Me.lblEstado.DataBindings.Clear()

            'Obtenemos las nominas
            Dim sSql As String = "SELECT E.cve63 AS CLAVE_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, " +
                "D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias,D .txt388 AS estado " +
                "FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 " +
                "where (E.clave_empresa = '" + FiltroEmpresa.Trim().Replace("'", "''") + "')"
            ' The company key has its single quotes doubled before it is concatenated into the
            ' query. Each row pairs a payroll header with the detail row of its current period.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSql, gCONFIG.CONN_STRING_BOOK)
            cmbNomina.DataSource = dt
            cmbNomina.DisplayMember = "descripcion"
            cmbNomina.ValueMember = "CLAVE_NOMINA"

            ' The labels bind to the same table as cmbNomina, so they share its position and show
            ' the period, dates and status of whichever payroll is selected.
            Me.lblPeriodo.DataBindings.Add("Text", dt, "CLAVE_PERIODO")
            Me.lblFechaI.DataBindings.Add("Text", dt, "fecha_inicial")
            Me.lblFechaF.DataBindings.Add("Text", dt, "fecha_final")
            Me.lblEstado.DataBindings.Add("Text", dt, "estado")
        Catch ex As Exception
            MessageBox.Show("GetTipoNominas_ : " & ex.Message)
        End Try
    End Sub

    Private Sub SetPeriodos_()
        Try
            ' The current period is looked up with the key shown in lblPeriodo, so it follows the
            ' row bound by GetTipoNominas_.
            mPERIODO_ACT = CLS_CATALOGOS.GetPeriodoByClaveFromBookEmpresa_(cmbNomina.SelectedValue, lblPeriodo.Text.Trim, FiltroEmpresa.Trim)
            mPERIODO_ACT.TipoNomina = cmbNomina.SelectedValue
            'Validamos periodos anteriores 2019 (Semanas Segun categoria) 2020(12 meses del año).
            Dim periodoant As String
            ' At the start of a year, the previous period is the last one of the prior fiscal
            ' year, and the number of periods per year depends on the category.
            If mPERIODO_ACT.AnioInicio = True Then
                Dim ejer As String = mPERIODO_ACT.Ejercicio
                Dim NumMeses As String
                ' If the category matches no case, NumMeses stays Nothing, CInt turns it into 0,
                ' and the key ends in "00".
                Select Case mPERIODO_ACT.categoria
                    Case "SEMANAL"
                        NumMeses = 52
                    Case "DECENAL"
                        NumMeses = 36
                    Case "CATORCENAL"
                        NumMeses = 25
                    Case "QUINCENAL"
                        NumMeses = 24
                    Case "MENSUAL"
                        NumMeses = 12
                End Select
                ' The previous period key is the prior year's last period, e.g. "202401" on a weekly payroll gives "202352".
                periodoant = (CInt(ejer) - 1) & Format(CInt(NumMeses), "00")
            Else
                ' Otherwise the key is decremented numerically, e.g. "202405" becomes "202404";
                ' any leading zero in a key would be dropped by the conversion.
                periodoant = (CInt(mPERIODO_ACT.Clave.Trim) - 1)
            End If
            mPERIODO_ANT = CLS_CATALOGOS.GetPeriodoByClaveFromBookEmpresa_(cmbNomina.SelectedValue, periodoant.Trim, FiltroEmpresa.Trim)
        Catch ex As Exception
            ' Both periods are cleared on any failure. The caller still continues after the
            ' message.
            mPERIODO_ACT = Nothing
            mPERIODO_ANT = Nothing
            MessageBox.Show(" : " & ex.Message)
        End Try
    End Sub

    Private Sub GetDatosResumen_()
        Try
            ' The previous base is loaded before the movement detail.
            GetDatosBaseAnterior_()
            GetDetalleMovimientos_()

        Catch ex As Exception
            MessageBox.Show("GetDatosResumen_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetDatosBaseAnterior_()
        Try
            Dim periodo As String
            Dim fecha_inicial As Date
            Dim fecha_final As Date
            Dim num_dias As Integer
            Dim claven As String = cmbNomina.SelectedValue
            Dim joinsql As String = "SELECT E.cve63 AS CLAVE_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, " +
                "D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias,D .txt388 AS estado " +
                "FROM   dbo.dbENC46 E INNER JOIN dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 " +
                "WHERE  (E.cve63 = '" + claven.Trim.Replace("'", "''") + "')"
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(joinsql, gCONFIG.CONN_STRING_BOOK)
            ' Only the first matching row is used. With no rows, periodo stays Nothing and the
            ' CInt below raises, which the handler reports.
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                periodo = IIf(IsDBNull(dr.Item("CLAVE_PERIODO")) = False, dr.Item("CLAVE_PERIODO"), "")
                fecha_inicial = IIf(IsDBNull(dr.Item("fecha_inicial")) = False, dr.Item("fecha_inicial"), System.DateTime.Now)
                fecha_final = IIf(IsDBNull(dr.Item("fecha_final")) = False, dr.Item("fecha_final"), System.DateTime.Now)
                num_dias = IIf(IsDBNull(dr.Item("dias")) = False, dr.Item("dias"), 0)
            End If
            ' The period number is read from the third character onward, e.g. "2401" gives 1.
            Dim status As Integer = CInt(Mid(periodo, 3))
            ' The first period maps back to the last period of the prior year by payroll key: "1"
            ' to 52, "2" to 24, "4" to 12. Key "3" has an empty case, so status stays 1.
            If status = 1 Then
                Select Case claven.Trim
                    Case "1"
                        status = 52
                    Case "2"
                        status = 24
                    Case "3"
                    Case "4"
                        status = 12
                End Select
            End If
            ' For example, "2401" on payroll "1" gives "24" + Format(51, "0#") = "2451", while
            ' "2405" gives "2404".
            Dim periodos As String = Mid(periodo, 1, 2) + Format(status - 1, "0#")
            ' The ordinary base is the total daily salary times the period's day count read above,
            ' computed in SQL over the workers recorded for that period.
            dt = SqlHelper.ExecuteDatatable("SELECT  COUNT(CLAVE_TRABAJADOR) AS no_trabajadores, " + _
                                        "SUM(sueldo_diario) * " + num_dias.ToString + " AS base_ordinario " + _
                                        "FROM    dbTRABAJAD_HIST " + _
                                        "WHERE   CLAVE_PERIODO = '" & periodos.Replace("'", "''") & "'", gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                _trabajadores_ant = dr.Item("no_trabajadores")
                _ordinario_ant = dr.Item("base_ordinario")
            End If
        Catch ex As Exception
            MessageBox.Show("GetDatosBaseAnterior_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetDetalleMovimientos_()
   
    End Sub
    Private Sub FiltraPorEmpresa()
        ' SelectedValue holds CLAVE_COMPANIA because of the ValueMember set on load.
        FiltroEmpresa = Me.cmbEmpresa.SelectedValue
        GetTipoNominas_()       
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores the change events fired while the combo is being bound during load.
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

   
End Class
