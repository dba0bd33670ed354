' Saves the current settlement, records it in the log and prints it, choosing one Crystal Reports
' layout by the form key in gPARAMS02.ClaveFormulario. The first print button runs the full path:
' grabar_finiquito, then a description assembled from the form's controls into _descripcion, then
' CreaBitacora, then ImprimirReporte_. The second print button calls only ImprimirReporte_.
' ImprimirReporte_ reads mFINIQUITO.Id as its report parameter, so it prints whatever record that
' object holds when it is called. For one form key, a receipts dialog opens after the report
' viewer closes.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir1.Click
        ' The flag is switched off before the save, so grabar_finiquito runs with _mostrarmensaje
        ' already False.
        Me._mostrarmensaje = False
        grabar_finiquito()


        ' Plain assignment replaces any text left from an earlier click. Each line after it
        ' appends one ", Label : value" pair, so the log entry is one comma-separated line.
        _descripcion = "FINIQUITOS Operacion : IMPRIMIR"
        _descripcion += ", Empresa: " & lblClaveCompania.Text.Trim()
        _descripcion += ", ID : " & mFINIQUITO.Id
        _descripcion += ", Trabajador : " & txtClaveTrabajador.Text.Trim
        _descripcion += ", Sucursal : " & lblClaveSucursal.Text.Trim
        _descripcion += ", Departamento : " & lblClaveDepto.Text.Trim
        _descripcion += ", Puesto : " & lblClavePuesto.Text.Trim
        _descripcion += ", Tipo Factor : " & lblClaveIntegracion.Text.Trim
        _descripcion += ", Factor : " & lblFactor.Text.Trim
        _descripcion += ", Sueldo Diario : " & lblSueldoDiario.Text.Trim
        ' Tag is an Object, not label text. When it is Nothing, the & operator adds an empty
        ' string instead of failing.
        _descripcion += ", Sueldo Integrado : " & lblSueldoDiario.Tag
        ' ToShortDateString formats with the current culture's short date pattern, so the logged
        ' dates follow the machine's regional settings.
        _descripcion += ", Fecha Ingreso : " & dtpFechaIngreso.Value.ToShortDateString
        _descripcion += ", Fecha Baja : " & dtpFechaBaja.Value.ToShortDateString
        _descripcion += ", Clave Finiquito : " & txtClaveFiniquito.Text.Trim
        _descripcion += ", Causa Finiquito : " & txtClaveCausa.Text.Trim
        ' IIf returns Object; the & concatenation turns the chosen "SI" or "NO" into text.
        _descripcion += ", Concidera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
        _descripcion += ", Fecha Aplicacion : " & dtpFiniquito.Value.ToShortDateString
        _descripcion += ", Conceptos : " & cmbCategoria.Text.Trim
        _descripcion += ", Con. Fijos : " & cmbConcFijos.Text.Trim
        ' Runs only after _descripcion is fully assembled and before the report is opened, so a
        ' print that later fails is still logged.
        CreaBitacora() ' registro en la bitacora
        ' Genera Reporte
        ImprimirReporte_()
        ' This runs after ImprimirReporte_ has returned. That method catches its own exceptions,
        ' so the receipts dialog still opens for this key even when the report could not be shown.
        If gPARAMS02.ClaveFormulario.ToUpper.Trim = "HYATTRM" Then
            ' The settlement id is boxed with CObj and passed to the receipts form's constructor.
            Dim _RecibosFiniquitos As New RecibosFiniquitos(CObj(mFINIQUITO.Id))
            ' The calling form stays disabled while the modal receipts dialog is open and is
            ' re-enabled only after that dialog is disposed.
            Me.Enabled = False
            _RecibosFiniquitos.ShowDialog()
            _RecibosFiniquitos.Dispose()
            Me.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reprints the report for the current mFINIQUITO.Id without saving, logging or opening the
    ''' receipts dialog.
    ''' </summary>
    Private Sub btnImprimir2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimir2.Click
        ' Genera Reporte
        ImprimirReporte_()
    End Sub

    ''' <summary>
    ''' Selects a report class and sets its parameters, shows it in CR_VISOR, then releases the
    ''' viewer and the report. Any exception is shown in a message box and not rethrown, so callers
    ''' continue.
    ''' </summary>
    Private Sub ImprimirReporte_()
        Try
            Dim oRpt As ReportDocument
            Dim _CR_VISOR As CR_VISOR

            ' The key is trimmed and upper-cased in every comparison, so " reef28 " matches the
            ' "REEF28" branch and gets NC620019_R. The first matching branch wins, and a key
            ' matched by no branch falls through to NC620010_R. VB's Or does not short-circuit, so
            ' a multi-key branch evaluates all of its comparisons.
            If gPARAMS02.ClaveFormulario.ToUpper.Trim = "BRISAVAN" Then
                oRpt = New NC620012_R
                ' The two-argument SetParameterValue sets the parameter on the main report only.
                ' Branches whose layout has subreports repeat the call with the subreport name as
                ' a third argument.
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "HYATTRM" Then
                oRpt = New NC620013_R_HYATTRM
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' An empty percentage label sends 0. Otherwise Val reads the leading numeric part,
                ' so "15" gives 15, "15 %" gives 15, and text that does not start with a number
                ' gives 0.
                If lblPorcentajePrima.Text.Trim <> "" Then
                    oRpt.SetParameterValue("@PrimaVacacional", Val(lblPorcentajePrima.Text.Trim))
                Else
                    oRpt.SetParameterValue("@PrimaVacacional", 0)
                End If
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORVEZA" Then
                oRpt = New NC620016_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' Sets the same-named parameter inside the subreport named
                ' "FONDOAHORROFINIQUITO(1).RPT". The name must match the subreport in the layout
                ' exactly.
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "PAL" Then
                oRpt = New NC620010_R_PALLADIUM
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' This branch takes the worker key from mFINIQUITO. The branch that passes
                ' "@CLAVE_TRABAJADOR" from txtClaveTrabajador reads the text box instead, so the
                ' two can differ if the box was edited after loading.
                oRpt.SetParameterValue("@CLAVE_TRABAJADOR", mFINIQUITO.ClaveTrabajador.Trim)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORVADEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GFX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CVCUN" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "ALLE" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "ROYAL" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "VELNENEX" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "MELVIZO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "GARDAZO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXBEFEN" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "PELDADOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "SOLBENO" Then

                ' One layout is shared by every key listed in this condition, with the id set on
                ' the main report and on its savings-fund subreport.
                oRpt = New NC620017_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "REEF" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "SELTERA" _
                Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "REEF28" Then
                ' This layout gets only the main-report id. No subreport parameter is set in this
                ' branch.
                oRpt = New NC620019_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "ZENRANOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RSA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RESIDENCIAL" Then
                ' Besides the main report, the id goes to two subreports,
                ' "FONDOAHORROFINIQUITO(1).RPT" and "detallefiniquito2", and the worker key comes
                ' from the text box.
                oRpt = New NC62A024_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "detallefiniquito2")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VALRERO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORVAVEX" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "TELVEDEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "JALDETRO" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "SOLTANEX" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "BRISATIX" Or
                gPARAMS02.ClaveFormulario.ToUpper.Trim = "PELBENEX" Then
                ' Another shared layout; the id is set on the main report and on the savings-fund
                ' subreport.
                oRpt = New NC620026_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "FENDAZO" Then
                oRpt = New NC620027_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXRALIO" Then
                oRpt = New NC620028_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORMEVIO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_B2B" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_B2B_513" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "LORROREN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CIS" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CIS_506" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_COL" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DRATEREL" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DRATEREL_514" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CUN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CUN_034" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CUN_CV" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CUN2" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_CUN2_029" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DRATAVO" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "DRATAVO_518" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_TALBEVIO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_INS" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENBERO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENBERO_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENBERO_031" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_MOS" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_TORTANOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_TORTANOR_523" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "PELRELIA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "PELRELIA_033" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_MELTANIA" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_MELTANIA_507" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_MELTANIA_CV" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_PELTENO" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SYTEFEN" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_DRANORO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_DRANORO_027" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_DRANORO_550" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_LORRITOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_LORRITOR_505" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "IXLEDOR" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SFO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SFO_028" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SFO_504" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_LANRANIA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_LANRANIA_512" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_SHAM" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_NORVALIX_032" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "RENVOTIX" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_BELVOTRA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_VTA" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_VTA_030" Or
                    gPARAMS02.ClaveFormulario.ToUpper.Trim = "CRYSTAL_VTA_CV" Then

                ' The longest key list maps to NC620030_R. A key must be added here exactly as it
                ' appears after trimming and upper-casing.
                oRpt = New NC620030_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VALVOVIA" Then
                oRpt = New NC620031_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                ' Unlike the other branches, the subreport that receives the id here is
                ' "GIN_DERECHOSAUTOR.RPT".
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "GIN_DERECHOSAUTOR.RPT")

            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "VELNOTRO" Then
                oRpt = New NC620032_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "DISENO" Or gPARAMS02.ClaveFormulario.ToUpper.Trim = "DISENOS" Then
                oRpt = New NC620033_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            ElseIf gPARAMS02.ClaveFormulario.ToUpper.Trim = "DELPHI" Then
                oRpt = New NC620034_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            Else
                ' Default layout for any key not matched above, with the id on the main report and
                ' the savings-fund subreport.
                oRpt = New NC620010_R
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id)
                oRpt.SetParameterValue("@ID_FINIQUITO", mFINIQUITO.Id, "FONDOAHORROFINIQUITO(1).RPT")
            End If

            '--<<-------<<-------<<-------<<-------<<-- *** REPORTE *** -->>-------->>-------->>----------->>-------->>-------

            _CR_VISOR = New CR_VISOR
            ' ReporteLogon is called on the document before it is bound to the viewer's
            ' ReportSource.
            _CR_VISOR.ReporteLogon(oRpt)
            _CR_VISOR.crvVisor.ReportSource = oRpt
            ' ShowDialog blocks until the viewer is closed. Only then are the viewer disposed and
            ' the report closed and disposed, in that order.
            _CR_VISOR.ShowDialog()
            _CR_VISOR.Dispose()
            oRpt.Close()
            oRpt.Dispose()
        Catch ex As Exception
            ' A parameter name missing from the chosen layout, a logon failure or a viewer error
            ' all end up here, prefixed with the method name.
            MessageBox.Show("ImprimirReporte_ : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
