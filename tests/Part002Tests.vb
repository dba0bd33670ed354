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
        Using F As NC620010_01 = Calcula("1003", Nothing)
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

    ''' <summary>Imprimir after the calculation shows the company's receipt (NC620010_R_PALLADIUM for PAL), exported here.</summary>
    <Fact>
    Public Sub TheSettlementsReceiptIsPrinted()
        Dim archivo As String = Path.GetTempFileName()
        Try
            Calcula("1001", archivo).Dispose()
            Dim recibo As String = File.ReadAllText(archivo)
            Assert.StartsWith("NC620010_R_PALLADIUM.rpt", recibo)
            Assert.Contains("@CLAVE_TRABAJADOR = 1001", recibo)
            Assert.Contains(String.Join(vbTab, "01", "01", "P", "16.00", "6400.00", "0.00", "6400.00"), recibo)
        Finally
            File.Delete(archivo)
            Borra("1001")
        End Try
    End Sub

    Private Shared Sub Borra(ByVal Trabajador As String)
        DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOSDET WHERE ID_FINIQUITO IN (SELECT ID FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '" & Trabajador & "')", gCONFIG.SystemConnectionString)
        DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOS WHERE CLAVE_TRABAJADOR = '" & Trabajador & "'", gCONFIG.SystemConnectionString)
    End Sub

    ''' <summary>
    ''' The settlement screen as Nuevo opens it, through Calcular (and Imprimir, when Recibo names the
    ''' file the receipt is exported to); its messages are closed as they come.
    ''' </summary>
    Private Shared Function Calcula(ByVal Trabajador As String, ByVal Recibo As String) As NC620010_01
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim F As New NC620010_01 With {.ModoOperacion = "ALTAS", .Operacion = "T", .ClaveEmpresa = "01"}
        Using mensajes As New Timer With {.Interval = 300}
            AddHandler mensajes.Tick, Sub()
                                          For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F AndAlso x.Modal).ToList()
                                              If TypeOf otra Is LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR Then
                                                  CType(CType(otra, LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).crvVisor.ReportSource, ReportDocument).ExportToDisk(Nothing, Recibo)
                                              End If
                                              otra.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            F.Show()
            Captura(Ctl(Of TextBox)(F, "txtClaveTrabajador"), Trabajador)
            Ctl(Of DateTimePicker)(F, "dtpFechaBaja").Value = #1/31/2024#.Add(Date.Now.TimeOfDay) ' the picker keeps the time of day
            Captura(Ctl(Of DateTimePicker)(F, "dtpFechaBaja"), Nothing)
            Captura(Ctl(Of TextBox)(F, "txtClaveFiniquito"), "01")
            Captura(Ctl(Of TextBox)(F, "txtClaveCausa"), "01")
            Ctl(Of CheckBox)(F, "chkConsideraNomina").Checked = True
            Ctl(Of Button)(F, "btnGrabar").PerformClick()
            Ctl(Of Button)(F, "btnCalcularFiniquito").PerformClick()
            If Recibo IsNot Nothing Then Ctl(Of Button)(F, "btnImprimir1").PerformClick()
        End Using
        Return F
    End Function

    ''' <summary>Types the text (unless Nothing) and leaves the control, as the screen checks a field when it is left.</summary>
    Private Shared Sub Captura(ByVal C As Control, ByVal Texto As String)
        If Texto IsNot Nothing Then C.Text = Texto
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    Private Shared Function Ctl(Of T As Control)(ByVal F As Form, ByVal Nombre As String) As T
        Return DirectCast(F.GetType().GetProperty(Nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F), T)
    End Function
End Class
