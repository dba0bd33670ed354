Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>002 FINIQUITOS_INVERT: a worker's settlement calculated on the settlement screen, and its receipt.</summary>
<Collection("SqlServer")>
Public Class Part002Tests
    Implements IClassFixture(Of DisplayFixture)

    ''' <summary>
    ''' Nuevo of code 02: the worker, his termination on the last day of the open period with that
    ''' period's payroll, Grabar, then Calcular: the company's formulario (PAL) pays the 16 days worked
    ''' at the daily wage, and the settlement is stored calculated.
    ''' </summary>
    <Fact>
    Public Sub ASettlementIsCalculatedForAWorker()
        Using F As NC620010_01 = Calcula("1003", Nothing, #1/31/2024#)
            Dim conceptos As DataTable = CType(Ctl(Of DataGrid)(F, "dgDatos").DataSource, DataTable)
            Assert.Equal(16D, CDec(conceptos.Select("CLAVE_CONCEPTO = 'DVIG'").Single()("total")))
            Assert.Equal(4800D, CDec(conceptos.Select("CLAVE_CONCEPTO = '01'").Single()("total")))
        End Using
        Dim guardado As DataTable = DataAccess.SqlHelper.ExecuteDatatable("SELECT F.CALCULADO, D.TOTAL FROM dbFINIQUITOS F JOIN dbFINIQUITOSDET D ON D.ID_FINIQUITO = F.ID " &
            "WHERE F.CLAVE_TRABAJADOR = '1003' AND D.CLAVE_CONCEPTO = '01'", gCONFIG.SystemConnectionString)
        Assert.Equal("SI", CStr(guardado.Rows.Cast(Of DataRow).Single()("CALCULADO")))
        Assert.Equal(4800D, CDec(guardado.Rows(0)("TOTAL")))
        Borra("1003")
    End Sub

    ''' <summary>Calcular with F. Baja in no payroll period (the sample's hold 1–31/01/2024) aborts with the screen's message and keeps no line.</summary>
    <Fact>
    Public Sub ATerminationOutsideEveryPeriodIsNotCalculated()
        Dim titulos As New List(Of String)
        Calcula("1002", Nothing, #2/15/2024#, titulos).Dispose()
        Dim lineas As Object = DataAccess.SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbFINIQUITOSDET D JOIN dbFINIQUITOS F ON D.ID_FINIQUITO = F.ID WHERE F.CLAVE_TRABAJADOR = '1002'", gCONFIG.SystemConnectionString)
        Borra("1002")
        Assert.Contains("Calculo de Finiquito Abortado.", titulos)
        Assert.Equal(0, CInt(lineas))
    End Sub

    ''' <summary>
    ''' The tax of a settlement reopened (Modificar) with its proportional vacations and bonus captured (20A: 5 days, 2750;
    ''' 30: 10000) and calculated again: the vacations are ordinary pay, taxed in 51 with the 16 days' salary (01: 8800) on
    ''' the monthly table, 893.63 + 16% of 11550 - 11128.02; the bonus past its 30 minimum wages exempt (2532.10) is taxed
    ''' apart in 51B, at the rate (21.36%) by which its share of a month (2532.10 / 365 * 30) raises the tax on 30 days' wage.
    ''' </summary>
    <Fact>
    Public Sub ASettlementsVacationsAndBonusAreTaxed()
        Calcula("1002", Nothing, #1/31/2024#).Dispose()
        Dim id As Integer = CInt(DataAccess.SqlHelper.ExecuteScalar("SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '1002'", gCONFIG.SystemConnectionString))
        DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbFINIQUITOSDET (ID_FINIQUITO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL, EXENTO, CAPTURADO) VALUES " &
            String.Format("({0}, '20A', 5, 0, 0, 0, 0, 1), ({0}, '30', 10000, 0, 0, 0, 0, 1)", id), gCONFIG.SystemConnectionString)
        Using F As New NC620010_01(id) With {.ModoOperacion = "CAMBIOS", .Operacion = "F", .ClaveEmpresa = "01"}
            Responde(F, Nothing, Sub()
                                     F.Show()
                                     Ctl(Of Button)(F, "btnCalcularFiniquito").PerformClick()
                                 End Sub)
            Dim conceptos As DataTable = CType(Ctl(Of DataGrid)(F, "dgDatos").DataSource, DataTable)
            Dim Total As Func(Of String, Decimal) = Function(clave) CDec(conceptos.Select("CLAVE_CONCEPTO = '" & clave & "'").Single()("total"))
            Assert.Equal(11550D, Total("PGR1"))
            Assert.Equal(961.15D, Total("51"))
            Assert.Equal(540.86D, Total("51B"))
        End Using
        Borra("1002")
    End Sub

    ''' <summary>
    ''' Modificar, then Calcular, on a settlement of a single line (as 65 makes one calculated with no benefits or payroll):
    ''' under Mono the grid takes its one row, and the screen shows none of its own errors (its messages with no title).
    ''' </summary>
    <Fact>
    Public Sub ASettlementOfOneLineIsReopenedAndCalculated()
        Calcula("1003", Nothing, #1/31/2024#).Dispose()
        DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOSDET WHERE CLAVE_CONCEPTO <> '01' AND ID_FINIQUITO IN (SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '1003')", gCONFIG.SystemConnectionString)
        Dim titulos As New List(Of String)
        Using F As New NC620010_01(CInt(DataAccess.SqlHelper.ExecuteScalar("SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '1003'", gCONFIG.SystemConnectionString))) With {.ModoOperacion = "CAMBIOS", .Operacion = "F", .ClaveEmpresa = "01"}
            Responde(F, Nothing, Sub()
                                     F.Show()
                                     Ctl(Of Button)(F, "btnCalcularFiniquito").PerformClick()
                                 End Sub, titulos)
        End Using
        Borra("1003")
        Assert.DoesNotContain("", titulos)
    End Sub

    ''' <summary>Imprimir after the calculation shows the company's receipt (NC620010_R_PALLADIUM for PAL), exported here.</summary>
    <Fact>
    Public Sub TheSettlementsReceiptIsPrinted()
        Dim archivo As String = Path.GetTempFileName()
        Try
            Calcula("1001", archivo, #1/31/2024#).Dispose()
            Dim recibo As String = File.ReadAllText(archivo)
            Assert.StartsWith("NC620010_R_PALLADIUM.rpt", recibo)
            Assert.Contains("@CLAVE_TRABAJADOR = 1001", recibo)
            Assert.Contains(String.Join(vbTab, "01", "01", "P", "16.00", "6400.00", "0.00", "6400.00"), recibo)
        Finally
            File.Delete(archivo)
            Borra("1001")
        End Try
    End Sub

    ''' <summary>
    ''' Cierre of code 02 on a settlement calculated with a termination today (the formulario counts the
    ''' bonus and vacations to today, so the period around today is added): the cheque, Acumular, S keep the
    ''' cheque and add its lines to the worker's totals of the month, bimester and year (its salary, 01, is
    ''' read here); then DESAFINIQUITOS takes them out of the totals and it is open again. The totals that the month already
    ''' held (150.15, the payroll's) are then exactly what they were, as SQL Server's decimals keep them, with no floating residue.
    ''' </summary>
    <Fact>
    Public Sub ASettlementIsClosedThenReopened()
        Dim inicio As Date = Date.Today.AddDays(If(Date.Today.Day > 15, 16, 1) - Date.Today.Day)
        Dim fin As String = Format(If(inicio.Day = 1, inicio.AddDays(14), inicio.AddMonths(1).AddDays(-16)), "yyyy-MM-dd")
        DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbDET46 (NUM_DOC, cve64, num49, fha64, fha65, num48, fha538, fha539, txt388, FECHA_PAGO, EJERCICIO) VALUES " &
            String.Format("(1, 'HOY', 1, '{0}', '{1}', 15, '{0}', '{1}', 'ABIERTO', '{1}', {2})", Format(inicio, "yyyy-MM-dd"), fin, inicio.Year), gCONFIG.SystemConnectionString)
        Dim Acumulado As String = "150.15, '1003', '01', '01', " & Date.Today.Year & ")"
        DataAccess.SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO dbTRABACUM_M ({0}, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO) VALUES ({1}; " &
            "INSERT INTO dbTRABACUM_B (bimestre_{2}, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO) VALUES ({1}; " &
            "INSERT INTO dbTRABACUM_A (ANUAL, FINIQUITO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_EMPRESA, ANIO) VALUES (150.15, {1}",
            Meses(Date.Today.Month - 1), Acumulado, (Date.Today.Month + 1) \ 2), gCONFIG.SystemConnectionString)
        Try
            Calcula("1003", Nothing, Date.Today).Dispose()
            Dim id As Integer = CInt(DataAccess.SqlHelper.ExecuteScalar("SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '1003'", gCONFIG.SystemConnectionString))
            Dim sueldo As Decimal = CDec(DataAccess.SqlHelper.ExecuteScalar("SELECT TOTAL FROM dbFINIQUITOSDET WHERE CLAVE_CONCEPTO = '01' AND ID_FINIQUITO = " & id, gCONFIG.SystemConnectionString))
            Dim antes As Double() = Acumulados("1003")
            Dim F As New NC620010_01(id) With {.ModoOperacion = "CIERRE", .Operacion = "F", .ClaveEmpresa = "01"}
            Responde(F, Nothing, Sub()
                                     F.Show()
                                     Ctl(Of TextBox)(F, "txtCheque").Text = "123"
                                     Ctl(Of Button)(F, "btnCerrarFiniquito").PerformClick()
                                     Ctl(Of TextBox)(F, "txtContinua").Text = "S"
                                 End Sub)
            Assert.Equal("SI", CerradoDe(id))
            Assert.Equal(123D, CDec(DataAccess.SqlHelper.ExecuteScalar("SELECT CHEQUE FROM dbFINIQUITOS WHERE ID = " & id, gCONFIG.SystemConnectionString)))
            Assert.Equal(antes.Select(Function(a) CDec(a) + sueldo), Acumulados("1003").Select(Function(a) CDec(a)))
            Using D As New DESACUMULA_FINIQUITO
                D.Show()
                Dim cerrados As DataGridView = DirectCast(D.Controls(0), DataGridView)
                cerrados.CurrentCell = cerrados.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells("ID").Value) = id).Cells(0)
                Ctl(Of Button)(D, "btnDesacumular").PerformClick()
            End Using
            Assert.Equal("NO", CerradoDe(id))
            Assert.Equal(antes, Acumulados("1003"))
        Finally
            DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbDET46 WHERE cve64 = 'HOY'", gCONFIG.SystemConnectionString)
            For Each Tabla As String In {"M", "B", "A"}
                DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbTRABACUM_" & Tabla & " WHERE CLAVE_TRABAJADOR = '1003' AND ANIO = " & Date.Today.Year, gCONFIG.SystemConnectionString)
            Next
            Borra("1003")
        End Try
    End Sub

    ''' <summary>Finiquitos Masivos (code 65): the company's payroll types are listed, and Generar makes a settlement for each of its workers.</summary>
    <Fact>
    Public Sub MassSettlementsAreMadeForThePayrollType()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Using F As New NC650010
            Responde(F, Nothing, Sub()
                                     F.Show()
                                     Ctl(Of Button)(F, "btnGenerar").PerformClick()
                                 End Sub)
        End Using
        Dim masivos As DataTable = DataAccess.SqlHelper.ExecuteDatatable("SELECT CLAVE_TRABAJADOR FROM dbFINIQUITOS WHERE MODO = 'MASIVO' ORDER BY CLAVE_TRABAJADOR", gCONFIG.SystemConnectionString)
        For Each Trabajador As String In {"1001", "1002", "1003"}
            Borra(Trabajador)
        Next
        Assert.Equal({"1001", "1002", "1003"}, masivos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>
    ''' Calcular's deletion of the worker's payroll in the open periods, after its two Yes (CLS_TRABAJADORc.FiniquitoBorraCalculoNomina):
    ''' the engine's lines (CAPTURADO 0) go, also one holding a CAP1 (the salary's days), and his capture (DIAS) stays.
    ''' Before it, a settlement that carries all captures (CONFIJOS 1) takes his capture alone (CargaCapturasFijasFiniquitos).
    ''' With the database gone, the deletion shows its error and returns.
    ''' </summary>
    <Fact>
    Public Sub TheWorkersPayrollIsDeletedButHisCaptures()
        Dim Lineas As String = "FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '1002' AND CLAVE_PERIODO = '202402'"
        DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, CAP1, TOTAL, CAPTURADO) VALUES " &
            "('1002', '01', '202402', '01', 1, 550, 0), ('1002', '51', '202402', '01', 0, 61.36, 0)", gCONFIG.SystemConnectionString)
        DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbFINIQUITOS (ID, CLAVE_TRABAJADOR, CLAVE_COMPANIA, CONFIJOS) VALUES (9002, '1002', '01', 1)", gCONFIG.SystemConnectionString)
        Try
            Assert.Equal({"DIAS"}, LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc.CargaCapturasFijasFiniquitos(9002).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_CONCEPTO"))))
            Borra("1002")
            LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc.FiniquitoBorraCalculoNomina("1002")
            Assert.Equal({"DIAS"}, DataAccess.SqlHelper.ExecuteDatatable("SELECT CLAVE_CONCEPTO " & Lineas, gCONFIG.SystemConnectionString).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Finally
            DataAccess.SqlHelper.ExecuteNonQuery("DELETE " & Lineas & " AND CAPTURADO = 0", gCONFIG.SystemConnectionString)
        End Try
        Dim conexion As String = gCONFIG.CONN_STRING_SIST
        gCONFIG.CONN_STRING_SIST = New SqlClient.SqlConnectionStringBuilder(conexion) With {.DataSource = "127.0.0.1,1", .ConnectTimeout = 1}.ConnectionString
        Try
            Assert.Contains(Part010ReportTests.Mensajes(Sub() LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc.FiniquitoBorraCalculoNomina("1002")), Function(m) m.Contains("FiniquitoBorraCalculoNomina"))
        Finally
            gCONFIG.CONN_STRING_SIST = conexion
        End Try
    End Sub

    ''' <summary>
    ''' The seniority date that the employee capture (NC100010, a change for reason AA) gives 1002 is where his settlement
    ''' counts the years of service from: 8 years from 01/03/2015 to 31/01/2024, where his hire in 2022 gave 1.
    ''' </summary>
    <Fact>
    Public Sub ASeniorityDateGivenInTheCaptureCountsTheSettlementsYears()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbENC105 VALUES ('AA', '01', 'AJUSTE DE ANTIGUEDAD', 'user')", gCONFIG.SystemConnectionString)
        Try
            Using F As New LORVAVEX.ESPIRIT.CAPTURAS.NC100010("1002") With {.ModoOperacion = "M", .FiltroEmpresa = "01"}
                Responde(F, Nothing, Sub()
                                         F.Show()
                                         Assert.False(Ctl(Of MaskedTextBox)(F, "mskFechaAntiguedad").Visible) ' asked for only once AA is chosen
                                         Captura(Ctl(Of TextBox)(F, "txtSueldoDiario"), Nothing) ' leaving the salary asks for the change's reason
                                         Ctl(Of ComboBox)(F, "cmbCambioPuesto").SelectedValue = "P"
                                         Ctl(Of ComboBox)(F, "cmbCambioPuesto").SelectedValue = "AA"
                                         Ctl(Of MaskedTextBox)(F, "mskFechaAntiguedad").Text = #3/1/2015#.ToShortDateString
                                         Ctl(Of Button)(F, "btnGrabar").PerformClick()
                                     End Sub)
            End Using
            Using F As NC620010_01 = Calcula("1002", Nothing, #1/31/2024#)
                Assert.Equal("8", Ctl(Of Label)(F, "lblAnios").Text)
            End Using
        Finally
            DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC105 WHERE cve154 = 'AA'; UPDATE dbENC77 SET fha90 = fha569 WHERE cve107 = '1002'", gCONFIG.SystemConnectionString)
            Borra("1002")
        End Try
    End Sub

    ''' <summary>
    ''' A settlement saved in the session (the screen opened with no id): a concept added after Calcular (01's days, in
    ''' the concept capture) marks it to be calculated again, and closing the window gives up its one-user lock.
    ''' </summary>
    <Fact>
    Public Sub ASettlementSavedInTheSessionIsMarkedAndReleased()
        Dim F As NC620010_01 = Calcula("1003", Nothing, #1/31/2024#)
        Dim id As Integer = CInt(DataAccess.SqlHelper.ExecuteScalar("SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '1003'", gCONFIG.SystemConnectionString))
        Try
            Using captura As New Timer With {.Interval = 300}
                AddHandler captura.Tick, Sub()
                                             For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F AndAlso x.Modal).ToList()
                                                 If TypeOf otra Is NC620010_03 Then
                                                     CType(otra.Controls(0).Controls(0), ComboBox).SelectedValue = "01"
                                                     CType(otra.AcceptButton, Button).PerformClick()
                                                 Else
                                                     otra.Close()
                                                 End If
                                             Next
                                         End Sub
                captura.Start()
                Ctl(Of Button)(F, "btnAgregarConcepto").PerformClick()
            End Using
            Assert.Equal("NO", CStr(DataAccess.SqlHelper.ExecuteScalar("SELECT CALCULADO FROM dbFINIQUITOS WHERE ID = " & id, gCONFIG.SystemConnectionString)))
            F.Close()
            Assert.Equal(0, CInt(DataAccess.SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbFINIENLINEA WHERE ID = " & id, gCONFIG.SystemConnectionString)))
        Finally
            F.Dispose()
            Borra("1003")
        End Try
    End Sub

    Private Shared ReadOnly Meses As String() = {"enero", "febrero", "marzo", "abril", "mayo", "junio", "julio", "agosto", "septiembre", "octubre", "noviembre", "diciembre"}

    ''' <summary>The worker's salary (01) accumulated in today's month, bimester and year, and the year's settlement part.</summary>
    Private Shared Function Acumulados(ByVal Trabajador As String) As Double()
        Dim Mes As String = Meses(Date.Today.Month - 1)
        Dim Donde As String = ") FROM {0} WHERE CLAVE_TRABAJADOR = '" & Trabajador & "' AND CLAVE_CONCEPTO = '01' AND ANIO = " & Date.Today.Year
        Return {Mes & String.Format(Donde, "dbTRABACUM_M"), "bimestre_" & (Date.Today.Month + 1) \ 2 & String.Format(Donde, "dbTRABACUM_B"),
                "ANUAL" & String.Format(Donde, "dbTRABACUM_A"), "FINIQUITO" & String.Format(Donde, "dbTRABACUM_A")}.
            Select(Function(q) CDbl(DataAccess.SqlHelper.ExecuteScalar("SELECT TOTAL(" & q, gCONFIG.SystemConnectionString))).ToArray()
    End Function

    Private Shared Function CerradoDe(ByVal Id As Integer) As String
        Return CStr(DataAccess.SqlHelper.ExecuteScalar("SELECT CERRADO FROM dbFINIQUITOS WHERE ID = " & Id, gCONFIG.SystemConnectionString))
    End Function

    Private Shared Sub Borra(ByVal Trabajador As String)
        DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOSDET WHERE ID_FINIQUITO IN (SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '" & Trabajador & "')", gCONFIG.SystemConnectionString)
        DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '" & Trabajador & "'", gCONFIG.SystemConnectionString)
    End Sub

    ''' <summary>
    ''' The settlement screen as Nuevo opens it, through Calcular (and Imprimir, when Recibo names the
    ''' file the receipt is exported to), the worker terminated on Baja; the titles of the messages shown go to Titulos.
    ''' </summary>
    Private Shared Function Calcula(ByVal Trabajador As String, ByVal Recibo As String, ByVal Baja As Date, Optional ByVal Titulos As List(Of String) = Nothing) As NC620010_01
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim F As New NC620010_01 With {.ModoOperacion = "ALTAS", .Operacion = "T", .ClaveEmpresa = "01"}
        Responde(F, Recibo, Sub()
                                F.Show()
                                Captura(Ctl(Of TextBox)(F, "txtClaveTrabajador"), Trabajador)
                                Ctl(Of DateTimePicker)(F, "dtpFechaBaja").Value = Baja.Add(Date.Now.TimeOfDay) ' the picker keeps the time of day
                                Captura(Ctl(Of DateTimePicker)(F, "dtpFechaBaja"), Nothing)
                                Captura(Ctl(Of TextBox)(F, "txtClaveFiniquito"), "01")
                                Captura(Ctl(Of TextBox)(F, "txtClaveCausa"), "01")
                                Ctl(Of CheckBox)(F, "chkConsideraNomina").Checked = True
                                Ctl(Of Button)(F, "btnGrabar").PerformClick()
                                Ctl(Of Button)(F, "btnCalcularFiniquito").PerformClick()
                                If Recibo IsNot Nothing Then Ctl(Of Button)(F, "btnImprimir1").PerformClick()
                            End Sub, Titulos)
        Return F
    End Function

    ''' <summary>Runs the steps on screen F with its messages closed as they come (their titles kept in Titulos); a receipt shown is exported to Recibo.</summary>
    Private Shared Sub Responde(ByVal F As Form, ByVal Recibo As String, ByVal Pasos As Action, Optional ByVal Titulos As List(Of String) = Nothing)
        Using mensajes As New Timer With {.Interval = 300}
            AddHandler mensajes.Tick, Sub()
                                          For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F AndAlso x.Modal).ToList()
                                              If TypeOf otra Is LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR Then
                                                  CType(CType(otra, LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).crvVisor.ReportSource, ReportDocument).ExportToDisk(Nothing, Recibo)
                                              End If
                                              If Titulos IsNot Nothing Then Titulos.Add(otra.Text)
                                              otra.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            Pasos()
        End Using
    End Sub

    ''' <summary>Types the text (unless Nothing) in the control and leaves it for the next one, as the screen checks a field when it is left.</summary>
    Private Shared Sub Captura(ByVal C As Control, ByVal Texto As String)
        C.Focus()
        If Texto IsNot Nothing Then C.Text = Texto
        C.FindForm().SelectNextControl(C, True, True, True, True)
    End Sub

    Private Shared Function Ctl(Of T As Control)(ByVal F As Form, ByVal Nombre As String) As T
        Return DirectCast(F.GetType().GetProperty(Nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F), T)
    End Function
End Class
