' Tests of report screens opened by menu code through SUB_MAIN.GetForma. Each test seeds or
' changes rows through SqlHelper, sets gUSUARIO, drives the screen's controls and checks the
' grids' DataTables, a private field, or the text of a report exported to a temporary file.
' Viewers and modal windows that a click opens are handled from a Windows Forms Timer whose Tick
' runs on the UI thread while the click is still being handled; it exports or closes those windows
' so the click can return. Tests in the "SqlServer" collection do not run in parallel with each
' other, and Finally blocks undo what each test inserted. The private Control helper reaches
' controls by name through reflection.
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports Xunit

''' <summary>003 RepNom_INVERT: the start opens the screen for the menu's code; the control figures on the stand-in.</summary>
<Collection("SqlServer")>
Public Class Part003Tests
    Implements IClassFixture(Of DisplayFixture)

    ''' <summary>
    ''' The control figures' Aceptar takes the payroll type's current period and the one before it and
    ''' shows NR710011_R in the viewer, whose report is exported here: each concept's totals of both
    ''' periods and their difference.
    ''' </summary>
    <Fact>
    Public Sub TheControlFiguresCompareTheCurrentPeriodWithThePreviousOne()
        ' Gives worker 1001 a total of 6400.00 for concept 1 in period 202402. The previous
        ' period's 18750.00 is not inserted here, so it must already be in the database; the
        ' expected difference is 6400.00 - 18750.00 = -12350.00.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CLAVE_PERIODO, CLAVE_EMPRESA, TOTAL) " &
            "VALUES ('1001', '1', '202402', '01', 6400.00)", gCONFIG.SystemConnectionString)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        ' GetTempFileName creates an empty file that the export overwrites; Finally deletes it
        ' even when an assertion fails.
        Dim archivo As String = Path.GetTempFileName()
        Try
            ' Disposing the screen and the timer at End Using closes both before the exported file
            ' is read.
            Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("71"), visor As New Timer With {.Interval = 200}
                ' The Tick runs while Aceptar's click is still being handled. It writes each open
                ' viewer's ReportDocument to the temporary file and closes the viewer so the click
                ' can return.
                AddHandler visor.Tick, Sub()
                                           ' ToList copies OpenForms first, because closing a form
                                           ' removes it from that collection while it is being
                                           ' walked.
                                           For Each otra As LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR In Application.OpenForms.OfType(Of LORVAVEX.ESPIRIT.CAPTURAS.CR_VISOR).ToList()
                                               CType(otra.crvVisor.ReportSource, ReportDocument).ExportToDisk(Nothing, archivo)
                                               otra.Close()
                                           Next
                                       End Sub
                F.Show()
                ' The timer is already running before the click, so it is live when the click
                ' opens the viewer.
                visor.Start()
                ' Find with True searches nested containers as well; Single throws unless exactly
                ' one Button has that name.
                F.Controls.Find("btnAceptar", True).OfType(Of Button).Single().PerformClick()
            End Using
            Dim reporte As String = File.ReadAllText(archivo)

            ' The export carries the procedure's parameter values: for current period 202402, the
            ' previous period passed is 202401.
            Assert.Contains("@PERIODO_ANTERIOR = 202401", reporte)
            Assert.Contains(String.Join(vbTab, "P", "1", "SUELDO", "3", "18750.00", "1", "6400.00", "-12350.00"), reporte)
            Assert.Contains(String.Join(vbTab, "D", "51", "ISR", "3", "1644.22", "0", "0.00", "-1644.22"), reporte)
            ' The text DIAS must not appear anywhere in the export.
            Assert.DoesNotContain("DIAS", reporte)
        Finally
            File.Delete(archivo)
            ' Deletes only the row inserted above, matched by period 202402 and concept 1.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_PERIODO = '202402' AND CLAVE_CONCEPTO = '1'", gCONFIG.SystemConnectionString)
        End Try
    End Sub
    ''' <summary>
    ''' The manifest's Generar on the closed period: a column a chosen concept, each worker's net (perceptions less
    ''' deductions), a totals row, and the concepts in zero left out; its summary by concept.
    ''' </summary>
    <Fact>
    Public Sub TheManifestGivesEachWorkersConceptsAndNet()
        ' The NOT EXISTS guard makes the insert conditional, so group 01 is added once however
        ' many tests run it.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbCAT_GRUPOS (Clave, Nombre) SELECT '01', 'GRUPO DEMO' WHERE NOT EXISTS (SELECT 1 FROM dbCAT_GRUPOS WHERE Clave = '01')", gCONFIG.SystemConnectionString)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        ' Every 500 ms the timer closes each modal window other than F, so messages raised by
        ' Generar cannot block the test.
        Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("73"), mensajes As New Timer With {.Interval = 500}
            AddHandler mensajes.Tick, Sub()
                                          For Each otra As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot F AndAlso x.Modal).ToList()
                                              otra.Close()
                                          Next
                                      End Sub
            mensajes.Start()
            F.Show()
            Control(Of DevExpress.XtraEditors.LookUpEdit)(F, "LookUpEditGrupo").EditValue = "01"
            Control(Of DevExpress.XtraEditors.LookUpEdit)(F, "LookUpEditPeriodo").EditValue = "202401"
            Control(Of DevExpress.XtraBars.BarButtonItem)(F, "btnGenerar").PerformClick()
            ' CType throws if the grid's DataSource is not a DataTable.
            Dim detalle As DataTable = CType(Control(Of DevExpress.XtraGrid.GridControl)(F, "GridDetalle").DataSource, DataTable)
            Dim resumen As DataTable = CType(Control(Of DevExpress.XtraGrid.GridControl)(F, "GridResumen").DataSource, DataTable)

            Dim juan As DataRow = detalle.Select("CLAVE = '1001'").Single()
            ' Worked net for worker 1001: 6000 perceptions - 512.4 ISR = 5487.6.
            Assert.Equal(6000D, CDec(juan("1SUELDO")))
            Assert.Equal(512.4D, CDec(juan("51ISR")))
            Assert.Equal(5487.6D, CDec(juan("NETO")))
            ' The TOTAL row is found by its name column; its NETO of 17105.78 covers all workers.
            Assert.Equal(17105.78D, CDec(detalle.Select("[NOMBRE DEL TRABAJADOR] = 'TOTAL'").Single()("NETO")))
            ' Four rows, counting the TOTAL row.
            Assert.Equal(4, detalle.Rows.Count)
            Assert.Equal(12 + 1, detalle.Columns.Count)
            ' The summary's second column is compared as text, so the two-decimal format is
            ' checked as well.
            Assert.Equal("1644.22", resumen.Select("DESCRIPCION = '51ISR'").Single()(1).ToString)
        End Using
    End Sub

    ''' <summary>The manifest's Generar with every branch but no concept ticked gives its own message, that no concept was chosen.</summary>
    <Fact>
    Public Sub TheManifestAsksForAConceptWhenNoneIsTicked()
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbCAT_GRUPOS (Clave, Nombre) SELECT '01', 'GRUPO DEMO' WHERE NOT EXISTS (SELECT 1 FROM dbCAT_GRUPOS WHERE Clave = '01')", gCONFIG.SystemConnectionString)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("73")
            ' The expected message is the last string that Mensajes returns for the actions run
            ' inside it.
            Dim mensajes As List(Of String) = Part010ReportTests.Mensajes(Sub()
                                                                        F.Show()
                                                                        Control(Of DevExpress.XtraEditors.LookUpEdit)(F, "LookUpEditGrupo").EditValue = "01"
                                                                        For Each lista As String In {"ChkListBoxPercepciones", "ChkListBoxDeducciones"}
                                                                            Dim conceptos = Control(Of DevExpress.XtraEditors.CheckedListBoxControl)(F, lista)
                                                                            ' Unticks every item in both concept lists and
                                                                            ' leaves the branch list as the screen loaded it.
                                                                            For i As Integer = 0 To conceptos.ItemCount - 1
                                                                                conceptos.SetItemChecked(i, False)
                                                                            Next
                                                                        Next
                                                                        Control(Of DevExpress.XtraBars.BarButtonItem)(F, "btnGenerar").PerformClick()
                                                                    End Sub, Pantalla:=F)
            ' Branches are still ticked, so the message can only come from the empty concept
            ' lists.
            Assert.True(Control(Of DevExpress.XtraEditors.CheckedListBoxControl)(F, "ChkListBoxSucursales").CheckedItems.Count > 0)
            Assert.Equal("Manifiesto: No selecciono ningun concepto", mensajes.Last())
        End Using
    End Sub

    ''' <summary>
    ''' The settlement detail (874) lists the workers with a settlement terminated in the dates, and its Aceptar
    ''' shows the settlement's lines, not the payroll's.
    ''' </summary>
    <Fact>
    Public Sub TheSettlementDetailShowsTheSettlementsLines()
        Dim sql As String = gCONFIG.SystemConnectionString
        ' Today's date at midnight. Because no date is set on the screen, listing 1002 shows that
        ' the range it opens with covers today.
        Dim hoy As String = Now.ToString("yyyy-MM-dd") & " 00:00:00"
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbCAT_GRUPOS (Clave, Nombre) SELECT '01', 'GRUPO DEMO' WHERE NOT EXISTS (SELECT 1 FROM dbCAT_GRUPOS WHERE Clave = '01')", sql)
        ' The fixed ID 8741 lets Finally delete exactly these rows. The details give concept 1 a
        ' total of 550.00 and concept 51 a total of 44.10.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbFINIQUITOS (ID, CLAVE_TRABAJADOR, CLAVE_COMPANIA, CLAVE_SUCURSAL, TIPO_FACTOR, FECHA_BAJA, FECHA_APLICACION, CERRADO) " &
            "VALUES (8741, '1002', '01', '01', 'F1', '" & hoy & "', '" & hoy & "', 'NO'); " &
            "INSERT INTO dbFINIQUITOSDET (ID_FINIQUITO, CLAVE_CONCEPTO, TOTAL) VALUES (8741, '1', 550.00), (8741, '51', 44.10)", sql)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim archivo As String = Path.GetTempFileName()
        Try
            Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("874")
                F.Show()
                ' Only worker 1002, the one with the inserted settlement, may be listed.
                Assert.Equal({"1002"}, CType(Control(Of DataGrid)(F, "dtgTrab2").DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
                Part010ReportTests.Mensajes(Sub() Control(Of Button)(F, "btnAceptar").PerformClick(), archivo, F)
            End Using
            Dim reporte As String = File.ReadAllText(archivo)
            ' The exported amount is expected as 550, without trailing decimals.
            Assert.Contains(String.Join(vbTab, "1002", "MARIA GOMEZ MARTINEZ", "P", "1", "SUELDO", "550"), reporte)
            Assert.Contains(String.Join(vbTab, "D", "51", "ISR", "44.1"), reporte)
            Assert.DoesNotContain("8250", reporte)
        Finally
            File.Delete(archivo)
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFINIQUITOSDET WHERE ID_FINIQUITO = 8741; DELETE FROM dbFINIQUITOS WHERE ID = 8741", sql)
        End Try
    End Sub

    ''' <summary>The payroll detail (873) with Mostrar Firmas gives the company's signatures that 72 keeps for its format (0), not another format's.</summary>
    <Fact>
    Public Sub ThePayrollDetailGivesTheCompanysSignaturesOfItsFormat()
        Dim sql As String = gCONFIG.SystemConnectionString
        ' Adds two signature rows for company 01, one for operation 0 and one for operation 1;
        ' only operation 0's title may reach the report.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbCAT_GRUPOS (Clave, Nombre) SELECT '01', 'GRUPO DEMO' WHERE NOT EXISTS (SELECT 1 FROM dbCAT_GRUPOS WHERE Clave = '01'); " &
            "INSERT INTO dbFIRMAS (CLAVE_EMPRESA, OPERACION, TITULO1, SUBTITULO1A) VALUES ('01', 0, 'ELABORO', 'ANA RUIZ'), ('01', 1, 'ENTREGO', 'RH')", sql)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim archivo As String = Path.GetTempFileName()
        Try
            Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("873")
                F.Show()
                Control(Of CheckBox)(F, "chkMostrarFirma").Checked = True
                Part010ReportTests.Mensajes(Sub() Control(Of Button)(F, "btnAceptar").PerformClick(), archivo, F)
            End Using
            Dim reporte As String = File.ReadAllText(archivo)
            Assert.Contains(String.Join(vbTab, "1001", "JUAN PEREZ LOPEZ", "P", "1", "SUELDO"), reporte)
            ' ELABORO and ANA RUIZ are expected with seven empty fields between them in the
            ' exported line.
            Assert.Contains(String.Join(vbTab, "ELABORO", "", "", "", "", "", "", "", "ANA RUIZ"), reporte)
            Assert.DoesNotContain("ENTREGO", reporte)
        Finally
            File.Delete(archivo)
            ' Deletes every signature of company 01, not only the two inserted.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbFIRMAS WHERE CLAVE_EMPRESA = '01'", sql)
        End Try
    End Sub

    ''' <summary>The receipt screens (86B, 850016, 850018) offer the receipt formats alone, not the contract documents beside them.</summary>
    <Fact>
    Public Sub TheReceiptFormatsLeaveTheContractsOut()
        ' Asked with "*", the catalog must give exactly one row, whose cve40 is "1".
        Assert.Equal({"1"}, LORVAVEX.ZALBENO.REPNOM.CLS_CATALOGOS.GetCatalogoRecibos("*").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("cve40"))).ToArray())
    End Sub

    ''' <summary>995 synchronizes a payroll's stamped receipts by its period, whatever the dates; a settlement's by the dates.</summary>
    <Fact>
    Public Sub PayrollReceiptsAreStampedByPeriod()
        Dim recibos As New LORVAVEX.ESPIRIT.BusinessLayer.CLS_ReciboBAL
        ' The two calls differ only in their first argument. The dates lie far from period 202401,
        ' yet "N" still returns 2 rows, so it selects by period; "F" returns none for those dates.
        Assert.Equal(2, recibos.GetRecibosTimbrados("N", "01", "01", "1", "202401", "2026-12-14", "2026-12-14", "TIMBRADOS").Rows.Count)
        Assert.Empty(recibos.GetRecibosTimbrados("F", "01", "01", "1", "202401", "2026-12-14", "2026-12-14", "TIMBRADOS").Rows)
    End Sub

    ''' <summary>
    ''' The control figures on the first period of a year (202401) compare it with the last period of the year
    ''' before (202324 on the fortnightly payroll), not with a period 202400 that no calendar holds.
    ''' </summary>
    <Fact>
    Public Sub TheControlFiguresOfAYearsFirstPeriodCompareWithTheLastOfTheYearBefore()
        Dim sql As String = gCONFIG.SystemConnectionString
        ' Moves the current period of document 1 to 202401 and adds closed period 202324 of 2023.
        ' The previous period of 202401 is then 202324, not 202400.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE dbENC46 SET txt61 = '202401' WHERE NUM_DOC = 1; " &
            "INSERT INTO dbDET46 (NUM_DOC, cve64, num49, fha64, fha65, num48, fha538, fha539, txt388, FECHA_PAGO, EJERCICIO) VALUES " &
            "(1, '202324', 2, '2023-12-16 00:00:00', '2023-12-31 00:00:00', 16, '2023-12-16 00:00:00', '2023-12-31 00:00:00', 'CERRADO', '2023-12-31 00:00:00', 2023)", sql)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Dim archivo As String = Path.GetTempFileName()
        Try
            Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("71")
                F.Show()
                ' Aceptar is clicked inside Mensajes, which is given the temporary file the report
                ' text is then read from.
                Part010ReportTests.Mensajes(Sub() F.Controls.Find("btnAceptar", True).OfType(Of Button).Single().PerformClick(), archivo, F)
            End Using
            Dim reporte As String = File.ReadAllText(archivo)
            Assert.Contains("@PERIODO_ACTUAL = 202401", reporte)
            Assert.Contains("@PERIODO_ANTERIOR = 202324", reporte)
        Finally
            File.Delete(archivo)
            ' Restores the current period to 202402, the value the first test relies on, and
            ' removes the added period.
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE dbENC46 SET txt61 = '202402' WHERE NUM_DOC = 1; DELETE FROM dbDET46 WHERE NUM_DOC = 1 AND cve64 = '202324'", sql)
        End Try
    End Sub

    ''' <summary>The payroll receipts (850015) send the payment date of the period they open on, not today's.</summary>
    <Fact>
    Public Sub TheReceiptsTakeThePaymentDateOfThePeriodTheyOpenOn()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma("850015")
            Part010ReportTests.Mensajes(Sub() F.Show(), Pantalla:=F)
            ' The screen opens on period 202402, and the payment date must be that period's date
            ' rather than today.
            Assert.Equal("202402", Control(Of ComboBox)(F, "cmbPeriodos").Text)
            Assert.Equal(#1/31/2024#, Control(Of DateTimePicker)(F, "dtpFechaPago").Value.Date)
        End Using
    End Sub

    ''' <summary>
    ''' The payroll receipts (850016, 850018, 86B) of a calculated period, grouped by cost center or by position: Aceptar sends the procedure
    ''' the filter (@FILTRORT) on its column names, CLAVE_CENTRO and CLAVE_PUESTO, as for the other groupings, not on the workers' query's aliases.
    ''' </summary>
    <Fact>
    Public Sub TheReceiptsByCostCenterOrPositionFilterOnTheProceduresColumns()
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        For Each codigo In {"850016", "850018", "86B"}
            ' Each pair links a cmbAgrupacion index to the prefix the filter must start with:
            ' index 3 gives CLAVE_CENTRO and index 5 gives CLAVE_PUESTO.
            For Each agrupacion In {New With {.Indice = 3, .Columna = "(CLAVE_CENTRO in ("}, New With {.Indice = 5, .Columna = "(CLAVE_PUESTO in ("}}
                Dim F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma(codigo)
                Part010ReportTests.Imprime(F, Sub(x)
                                                  Control(Of ComboBox)(x, "cmbPeriodos").Text = "202401"
                                                  Control(Of ComboBox)(x, "cmbAgrupacion").SelectedIndex = agrupacion.Indice
                                              End Sub, "btnAceptar")
                ' CadenaFiltro is a private instance field, so it is read by reflection after
                ' Aceptar has run.
                Assert.StartsWith(agrupacion.Columna, CStr(F.GetType().GetField("CadenaFiltro", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F)))
            Next
        Next
    End Sub

    ''' <summary>The receipt screens take a payroll type with no periods yet: the period list is left empty, and the screen stays.</summary>
    <Theory>
    <InlineData("850015")>
    <InlineData("850016")>
    <InlineData("850018")>
    <InlineData("86B")>
    Public Sub TheReceiptScreensTakeAPayrollTypeWithNoPeriods(ByVal Codigo As String)
        Dim sql As String = gCONFIG.SystemConnectionString
        ' Payroll type 62 has an empty txt61 and no period rows, so selecting it has no periods to
        ' load.
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO dbENC46 (NUM_DOC, cve63, CLAVE_EMPRESA, CATEGORIA, txt60, txt61) VALUES (6201, '62', '01', 'SEMANAL', 'SEMANAL NUEVA', '')", sql)
        gUSUARIO = New CLS_USUARIO With {.Login = "user"}
        Try
            Using F As Form = LORVAVEX.ESPIRIT.REPNOM.SUB_MAIN.GetForma(Codigo)
                Part010ReportTests.Mensajes(Sub() F.Show(), Pantalla:=F)
                Control(Of ComboBox)(F, "cmbNomina").SelectedValue = "62"
                ' Selecting type 62 must hold, and must not fail, while the period list stays
                ' empty.
                Assert.Equal("62", Control(Of ComboBox)(F, "cmbNomina").SelectedValue)
                Assert.Equal(0, Control(Of ComboBox)(F, "cmbPeriodos").Items.Count)
            End Using
        Finally
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery("DELETE FROM dbENC46 WHERE NUM_DOC = 6201", sql)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the control as a non-public instance property named Nombre. An unknown name leaves
    ''' GetProperty with Nothing, and GetValue then throws; a control of another type makes
    ''' DirectCast throw.
    ''' </summary>
    Private Shared Function Control(Of T)(ByVal F As Form, ByVal Nombre As String) As T
        Return DirectCast(F.GetType().GetProperty(Nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F), T)
    End Function
End Class
