Imports System.IO
Imports System.Reflection
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>004 RepRh_INVERT: the start opens the screen for the menu's code; the expiry report on the stand-in.</summary>
<Collection("SqlServer")>
Public Class Part004Tests
    Implements IClassFixture(Of DisplayFixture)

    <Fact>
    Public Sub TheMenusCodeOpensItsScreen()
        Using F As Form = SUB_MAIN.GetForma("70")
            Assert.IsType(Of NR700010)(F)
        End Using
    End Sub

    ''' <summary>
    ''' The expiry screen's Contratos runs sp_RH_GetDatosVenceContratos_ for the dates and shows
    ''' NR300012_R in the viewer, whose report is exported here: the contract that ends in March, once, by
    ''' department, and not the one that ends in January.
    ''' </summary>
    <Fact>
    Public Sub ContractsThatEndBetweenTheDatesComeInTheReport()
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbTRAHISCO (CLAVE_TRABAJADOR, fecha_inicial, fecha_final, tipo_contrato) " &
            "VALUES ('1002', '2026-09-16 00:00:00', '2027-03-15 00:00:00', 'TEMPORAL')", gCONFIG.SystemConnectionString)
        Dim textos As New List(Of String)
        Dim reporte As String = Vencimientos(2, #3/1/2027#, #3/31/2027#, textos)

        Assert.Equal({"CR_VISOR"}, textos.ToArray())
        Assert.Contains("@CampoAgrupacion = Departamento", reporte)
        Assert.Single(reporte.Split(vbLf).Where(Function(l) l.Contains(String.Join(vbTab, "01", "1002", "MARIA GOMEZ MARTINEZ", "TEMPORAL"))))
        Assert.DoesNotContain("1003", reporte)
    End Sub

    ''' <summary>
    ''' The catalog import of departments, as a complement: the sheet is opened, reviewed and imported
    ''' into the company's departments.
    ''' </summary>
    <Fact>
    Public Sub DepartmentsOfTheSheetAreReviewedAndImported()
        Dim vistas As List(Of String) = Importa({"01", "72", "VENTAS", "0", "01", ""})
        Assert.DoesNotContain(vistas, Function(v) v.StartsWith("NR700011"))
        Assert.Equal("VENTAS", CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT txt2 FROM dbENC2 WHERE cve3 = '72' AND CLAVE_EMPRESA = '01'", gCONFIG.SystemConnectionString)))
    End Sub

    ''' <summary>A department of a cost center the company lacks is shown among the errors and not imported.</summary>
    <Fact>
    Public Sub ReviewShowsTheRowsInError()
        Dim vistas As List(Of String) = Importa({"01", "73", "COMPRAS", "0", "99", ""})
        Assert.Contains("NR700011: Linea 1: el centro de costos 99 no existe", vistas)
        Assert.Equal(0, CInt(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbENC2 WHERE cve3 = '73'", gCONFIG.SystemConnectionString)))
    End Sub

    ''' <summary>
    ''' 72 transfers company 01's departments, then its positions, to a second company in one session: Exportar lists each
    ''' catalog keyed for it, Excel writes it where 70 reads it, and 70 imports the departments, with their account and division, and
    ''' the positions into that company; a second Complemento of the departments' sheet changes nothing.
    ''' </summary>
    <Fact>
    Public Sub DepartmentsAndPositionsOfACompanyGoThrough72And70IntoAnother()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbENC102 (NUM_DOC, cve153, txt204) VALUES (72, '72', 'DESTINO'); " &
            "INSERT INTO dbENC1 (NUM_DOC, cve1, txt1, CLAVE_EMPRESA) VALUES (72, '01', 'OFICINAS', '72'); " &
            "UPDATE dbENC2 SET txt3 = '5101-001' WHERE cve3 = '01' AND CLAVE_EMPRESA = '01'", gCONFIG.SystemConnectionString)
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "exportar"))
        Using F As New NR720010, mensajes As New Timer With {.Interval = 200}
            AddHandler mensajes.Tick, Sub()
                                          For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F AndAlso x.Modal).ToList()
                                              otra.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            F.Show()
            For Each catalogo In {4, 6}
                Control(Of ComboBox)(F, "cmbCatalogo").SelectedIndex = catalogo
                Control(Of ComboBox)(F, "cmbEmpresaDes").SelectedValue = "72"
                Control(Of Button)(F, "btnexportar").PerformClick()
                Assert.Equal("Registros : " & CType(Control(Of DataGrid)(F, "DataGrid1").DataSource, DataTable).Rows.Count, Control(Of Label)(F, "Label3").Text)
                Control(Of Button)(F, "btnExcel").PerformClick()
            Next
        End Using
        Dim hoja As String = Application.StartupPath & "\exportar\Cat_Deptos.xls"
        File.Copy(hoja, hoja & ".2")
        Dim vistas As List(Of String) = Importa(Nothing)
        File.Move(hoja & ".2", hoja)
        vistas.AddRange(Importa(Nothing))
        vistas.AddRange(Importa(Nothing, 9, "Cat_Puestos.xls"))
        Dim departamento As Object = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT txt2 || ' ' || txt3 || ' ' || cve_division || ' ' || COUNT(*) FROM dbENC2 " &
            "WHERE cve3 = '01' AND CLAVE_EMPRESA = '72'", gCONFIG.SystemConnectionString)
        Dim puesto As Object = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT txt6 || ' ' || CLAVE_DEPTO || ' ' || txt342 FROM dbENC5 " &
            "WHERE cve10 = '01' AND CLAVE_EMPRESA = '72'", gCONFIG.SystemConnectionString)
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC102 WHERE cve153 = '72'; DELETE FROM dbENC1 WHERE CLAVE_EMPRESA = '72'; " &
            "DELETE FROM dbENC2 WHERE CLAVE_EMPRESA = '72'; DELETE FROM dbENC5 WHERE CLAVE_EMPRESA = '72'; UPDATE dbENC2 SET txt3 = NULL WHERE cve3 = '01' AND CLAVE_EMPRESA = '01'", gCONFIG.SystemConnectionString)
        Assert.DoesNotContain(vistas, Function(v) v.StartsWith("NR700011"))
        Assert.Equal("ADMINISTRACION 5101-001 01 1", CStr(departamento))
        Assert.Equal("AUXILIAR 01 F1", CStr(puesto))
    End Sub

    ''' <summary>
    ''' 72 exports a company's worker with the personal values the employee capture kept (CLS_TRABAJADOR.Alta), and 70 imports him into another
    ''' company: there the capture (NC100010) shows the same marital status, phones, parents, nationality, level, degree, birth state and
    ''' locality, and his state stands where the capture keeps it.
    ''' </summary>
    <Fact>
    Public Sub AWorkersPersonalValuesGoThrough72And70IntoAnotherCompany()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbENC102 (NUM_DOC, cve153, txt204) VALUES (73, '73', 'ORIGEN')", gCONFIG.SystemConnectionString)
        Dim origen As LORVAVEX.ESPIRIT.CLS_TRABAJADOR = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadorKardexTotal("1002")
        origen.Clave = "9372" : origen.ClaveCompania = "73" : origen.EstadoCivil = "DIVORCIADO" : origen.Telefono1 = "5551112222" : origen.Telefono3 = "5553334444"
        origen.Padre = "PEDRO GOMEZ" : origen.Madre = "ANA MARTINEZ" : origen.Nacionalidad = "MEXICANA" : origen.Escolaridad = "04" : origen.Carrera = "01"
        origen.LugarNacimiento = "MC" : origen.Estado = "MC" : origen.Localidad = "TOLUCA"
        origen.Alta()
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "exportar"))
        Try
            Using F As New NR720010
                Part010ReportTests.Mensajes(Sub()
                                                F.Show()
                                                Control(Of ComboBox)(F, "cmbEmpresaOri").SelectedValue = "73"
                                                Control(Of ComboBox)(F, "cmbCatalogo").SelectedIndex = 8
                                                Control(Of ComboBox)(F, "cmbEmpresaDes").SelectedValue = "01"
                                                Control(Of Button)(F, "btnexportar").PerformClick()
                                                Control(Of Button)(F, "btnExcel").PerformClick()
                                            End Sub, Pantalla:=F)
            End Using
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC77 WHERE cve107 = '9372'; DELETE FROM dbTRABAJADOR_CAPTURA WHERE CLAVE_TRABAJADOR = '9372'", gCONFIG.SystemConnectionString)
            Assert.DoesNotContain(Importa(Nothing, 11, "Tra_Trabajadores.xls"), Function(v) v.StartsWith("NR700011"))
            Using F As New LORVAVEX.ESPIRIT.CAPTURAS.NC100010("9372") With {.ModoOperacion = "M", .FiltroEmpresa = "01"}
                Assert.Empty(Part010ReportTests.Mensajes(AddressOf F.Show, Pantalla:=F))
                Assert.Equal({"DIVORCIADO", "5551112222", "5553334444", "PEDRO GOMEZ", "ANA MARTINEZ", "MEXICANA", "04", "01", "MC", "TOLUCA"},
                             {Control(Of ComboBox)(F, "cmbEstadoCivil").Text, Control(Of TextBox)(F, "txtTelefono").Text, Control(Of TextBox)(F, "txtOtroTel").Text,
                              Control(Of TextBox)(F, "txtPadre").Text, Control(Of TextBox)(F, "txtMadre").Text, Control(Of TextBox)(F, "txtNacionalidad").Text,
                              CStr(Control(Of ComboBox)(F, "cmbEscolaridad").SelectedValue), CStr(Control(Of ComboBox)(F, "cmbCarrera").SelectedValue),
                              CStr(Control(Of ComboBox)(F, "cmbLugarNacimiento").SelectedValue), Control(Of TextBox)(F, "txtLocalidad").Text})
            End Using
            Assert.Equal("MC", LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadorKardexTotal("9372").Estado)
        Finally
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC102 WHERE cve153 = '73'; DELETE FROM dbENC77 WHERE cve107 = '9372'; " &
                "DELETE FROM dbTRABAJADOR_CAPTURA WHERE CLAVE_TRABAJADOR = '9372'; DELETE FROM dbMOVIMIENTOS WHERE CLAVE_TRABAJADOR = '9372'", gCONFIG.SystemConnectionString)
        End Try
    End Sub

    ''' <summary>
    ''' 70 imports a vacations sheet (Hist_Vacaciones, as 72 writes it) whose row takes 7 days from 04/03/2024 to 11/03/2024, over a rest
    ''' day: the vacation keeps its 7 days (duracion), not the 8 that its dates span.
    ''' </summary>
    <Fact>
    Public Sub AnImportedVacationKeepsItsDuration()
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "exportar"))
        File.WriteAllText(Path.Combine(Application.StartupPath, "exportar", "Hist_Vacaciones.xls"),
            "clave_trabajador,anio,periodo_ini,periodo_fin,fecha_ini,duracion,fecha_fin,saldo,antiguedad,dias_vacaciones,empresa" & vbLf &
            "1001,1,2023,2024,04/03/2024,7,11/03/2024,5,1,12,01" & vbLf)
        Try
            Assert.DoesNotContain(Importa(Nothing, 16, "Hist_Vacaciones.xls"), Function(v) v.StartsWith("NR700011"))
            Assert.Equal(7L, CLng(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar("SELECT duracion FROM dbVACACIONES WHERE CLAVE_TRABAJADOR = '1001' " &
                "AND fecha_inicial = '2024-03-04 00:00:00'", gCONFIG.SystemConnectionString)))
        Finally
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbVACACIONES WHERE CLAVE_TRABAJADOR = '1001' AND fecha_inicial = '2024-03-04 00:00:00'; " &
                "DELETE FROM dbAUSENTISMOS WHERE cve146 = '1001' AND tipo = 'V' AND fha194 BETWEEN '2024-03-04' AND '2024-03-12'; DELETE FROM dbVACACIONES_SALDOS WHERE CLAVE_TRABAJADOR = '1001' AND ANIO = 1", gCONFIG.SystemConnectionString)
        End Try
    End Sub

    ''' <summary>Revisar of a Carga Inicial over a catalog that holds rows (the departments), answered No: Abrir is enabled again, to open another sheet.</summary>
    <Fact>
    Public Sub ACargaInicialNotConfirmedGivesAbrirBack()
        Using F As New NR700010, cierra As New Timer With {.Interval = 200}
            AddHandler cierra.Tick, Sub()
                                        For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F).ToList()
                                            otra.Close()
                                        Next
                                    End Sub
            cierra.Start()
            Control(Of ComboBox)(F, "cmbCatalogo").SelectedIndex = 7
            Control(Of ComboBox)(F, "cmbOperacion").SelectedIndex = 0
            GetType(NR700010).GetMethod("btnRevisar_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, {Nothing, EventArgs.Empty})
            Assert.True(Control(Of Button)(F, "btnAceptar").Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Runs the import screen's Abrir, Revisar and Importar, where enabled, on the catalog's sheet (where the program looks for
    ''' it, with or without MONO_IOMAP; the departments' by default) with the department given, or as it is where none is given,
    ''' as a complement; the windows it opened meanwhile, closed: the errors screen with its rows.
    ''' </summary>
    Private Shared Function Importa(ByVal fila() As String, Optional ByVal catalogo As Integer = 7, Optional ByVal nombreArchivo As String = "Cat_Deptos.xls") As List(Of String)
        Dim carpeta As String = Path.Combine(Application.StartupPath, "exportar")
        Directory.CreateDirectory(carpeta)
        Dim archivo As String = Application.StartupPath & "\exportar\" & nombreArchivo
        If fila IsNot Nothing Then
            Dim hoja As New DataTable
            For Each c In {"empresa", "clave", "nombre", "cta_contable", "cve_centro", "cve_division"}
                hoja.Columns.Add(c)
            Next
            hoja.Rows.Add(fila)
            Using libro As New DevExpress.Spreadsheet.Workbook
                libro.Worksheets(0).Import(hoja, True, 0, 0)
                libro.SaveDocument(archivo, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            End Using
        End If
        Dim vistas As New List(Of String)
        Using F As New NR700010, cierra As New Timer With {.Interval = 200}
            AddHandler cierra.Tick, Sub()
                                        For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F).ToList()
                                            Try
                                                If TypeOf otra Is NR700011 Then
                                                    vistas.AddRange(DirectCast(Control(Of DataGrid)(otra, "DataGrid1").DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) "NR700011: " & CStr(r("ERROR"))))
                                                Else
                                                    vistas.Add(otra.Text)
                                                End If
                                            Catch ex As Exception
                                                vistas.Add(otra.Text & ": " & ex.Message)
                                            Finally
                                                otra.Close()
                                            End Try
                                        Next
                                    End Sub
            cierra.Start()
            Control(Of ComboBox)(F, "cmbCatalogo").SelectedIndex = catalogo
            Control(Of ComboBox)(F, "cmbOperacion").SelectedIndex = 1
            For Each boton In {"btnAceptar", "btnRevisar", "btnexportar"}
                If Control(Of Button)(F, boton).Enabled Then GetType(NR700010).GetMethod(boton & "_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, {Nothing, EventArgs.Empty})
            Next
        End Using
        File.Delete(archivo)
        If Not Directory.EnumerateFileSystemEntries(carpeta).Any() Then Directory.Delete(carpeta)
        Return vistas
    End Function

    ''' <summary>
    ''' The expiry screen's Aceptar for the kind (cmbVencimiento's index) and dates, company 01 chosen while 70 has imported
    ''' its workers into company 02 as well: the report shown in the viewer, exported; the windows it opened meanwhile, closed, in textos.
    ''' </summary>
    Private Shared Function Vencimientos(ByVal tipo As Integer, ByVal inicio As Date, ByVal final As Date, ByVal textos As List(Of String)) As String
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim archivo As String = Path.GetTempFileName()
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbENC77 (NUM_DOC, cve107, txt91, txt92, txt93, cve340, cve111, cve109, cve343) " &
            "SELECT NUM_DOC + 1000, cve107, txt91, txt92, txt93, '02', cve111, cve109, cve343 FROM dbENC77 WHERE cve107 IN ('1001', '1002', '1003')", gCONFIG.SystemConnectionString)
        Using F As New NR300010, visor As New Timer With {.Interval = 200}
            AddHandler visor.Tick, Sub()
                                       For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F).ToList()
                                           If TypeOf otra Is LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR Then CType(CType(otra, LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).crvVisor.ReportSource, ReportDocument).ExportToDisk(Nothing, archivo)
                                           textos.Add(otra.Text)
                                           otra.Close()
                                       Next
                                   End Sub
            F.Show()
            Control(Of DateTimePicker)(F, "dtpInicio").Value = inicio
            Control(Of DateTimePicker)(F, "dtpFinal").Value = final
            Control(Of ComboBox)(F, "cmbVencimiento").SelectedIndex = tipo
            visor.Start()
            Control(Of Button)(F, "btnAceptar").PerformClick()
        End Using
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC77 WHERE NUM_DOC > 1000 AND cve340 = '02'", gCONFIG.SystemConnectionString)
        Dim reporte As String = File.ReadAllText(archivo)
        File.Delete(archivo)
        Return reporte
    End Function

    ''' <summary>
    ''' FM3 (0) and Tarjeta de Salud (1) run their procedure for the dates and show their report
    ''' (NR300010_R, NR300011_R): the worker whose document expires between the dates, once, not the others.
    ''' </summary>
    <Theory>
    <InlineData(0, "VencimientoFM3")>
    <InlineData(1, "TarjetaSalud")>
    Public Sub DocumentsThatExpireBetweenTheDatesComeInTheReport(ByVal tipo As Integer, ByVal propiedad As String)
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbTRABAJADOR_CAPTURA (CLAVE_TRABAJADOR, PROPIEDAD, VALOR) VALUES ('1001', '" & propiedad & "', '2027-05-10 00:00:00'), " &
            "('1003', '" & propiedad & "', '2027-08-10 00:00:00')", gCONFIG.SystemConnectionString)
        Dim textos As New List(Of String)
        Dim reporte As String = Vencimientos(tipo, #5/1/2027#, #5/31/2027#, textos)

        Assert.Equal({"CR_VISOR"}, textos.ToArray())
        Assert.Single(reporte.Split(vbLf).Where(Function(l) l.Contains(String.Join(vbTab, "01", "1001", "JUAN PEREZ LOPEZ"))))
        Assert.DoesNotContain("1003", reporte)
    End Sub

    ''' <summary>
    ''' The viewer's own Cerrar closes it and gives the expiry screen that opened it back its input, so
    ''' that a second report can be asked for, also when other events are handled before the viewer's loop
    ''' looks at it again, and when the screen, shown modally as the program shows it, kept the X keyboard
    ''' that typing its dates gave it (Mono closes no form while another modal one is the active form).
    ''' </summary>
    <Fact>
    Public Sub TheViewersCerrarGivesTheScreenBack()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim veces As Integer, habilitada As Boolean
        Using F As New NR300010, teclea As New Timer With {.Interval = 200}, visor As New Timer With {.Interval = 200}
            AddHandler visor.Tick, Sub()
                                       For Each otra In Application.OpenForms.OfType(Of LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).ToList()
                                           veces += 1
                                           If veces > 1 Then otra.DialogResult = DialogResult.Abort : Exit For
                                           Control(Of Button)(otra, "btnCerrar").PerformClick()
                                           Application.DoEvents()
                                       Next
                                   End Sub
            AddHandler teclea.Tick, Sub()
                                        teclea.Stop()
                                        DaTeclado(F)
                                        Control(Of DateTimePicker)(F, "dtpInicio").Value = #1/1/2027#
                                        visor.Start()
                                        Control(Of Button)(F, "btnAceptar").PerformClick()
                                        visor.Stop()
                                        habilitada = F.Enabled
                                        F.Close()
                                    End Sub
            teclea.Start()
            F.ShowDialog()
        End Using
        Assert.Equal(1, veces)
        Assert.True(habilitada)
    End Sub

    ''' <summary>Gives a window the X keyboard, as typing into it does (RevertToPointerRoot once it is gone).</summary>
    Friend Shared Sub DaTeclado(ByVal F As Form)
        Dim pantalla As IntPtr = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(pantalla, F.Handle, 1, IntPtr.Zero)
        XCloseDisplay(pantalla)
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11" (ByVal nombre As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11" (ByVal pantalla As IntPtr, ByVal ventana As IntPtr, ByVal revertirA As Integer, ByVal tiempo As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal pantalla As IntPtr) As Integer

    Private Shared Function Control(Of T)(ByVal F As Form, ByVal Nombre As String) As T
        Return DirectCast(F.GetType().GetProperty(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F), T)
    End Function
End Class
