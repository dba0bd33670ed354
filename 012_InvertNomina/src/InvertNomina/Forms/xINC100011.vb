' Fills the editors from the configuration record that GetConfig returns, and on Guardar writes
' them back into that same object before SaveConfig, so the settings not shown here go back as
' they were read. The Origen saved here decides which path xINC120010's Importar takes. Verificar
' proyecto only checks the typed number and saves nothing.
Imports DevExpress.XtraEditors
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.EntityObjects

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAF: where the receipts come from (the origin and its project) and the automatic
    ''' import's start (year, month, whether it runs), saved with the rest of the configuration
    ''' (CLS_InvertConfig_BAL); Verificar looks the project up as the import does
    ''' (CLS_gMaestra_BAL.VerifySelectProject).
    ''' </summary>
    Public Class xINC100011
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly ConfigBAL As New CLS_InvertConfig_BAL
        ''' <summary>
        ''' Until the load replaces it, this new instance is what Save fills and sends.
        ''' </summary>
        Private Config As New CLS_InvertConfig_INFO
        Private ReadOnly Origin, Month As ComboBoxEdit
        Private ReadOnly Project, Year As TextEdit
        Private ReadOnly Automatic As CheckEdit

        Public Sub New()
            Text = "Configuración de Importación"
            Size = New Size(900, 300)
            Origin = AddField(ClientPanel, "Origen", New ComboBoxEdit)
            Origin.Properties.Items.AddRange({"XML", "RECIBONET", "AUDITANET", "GUARDATA"})
            Project = AddField(ClientPanel, "Proyecto", New TextEdit With {.Width = 60})
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Automatic = AddField(ClientPanel, "Proceso automático", New CheckEdit)
            AddButton(RibbonControl, "Guardar", AddressOf Save)
            AddButton(RibbonControl, "Verificar proyecto", Sub()
                                                               ' Val reads the leading number and skips spaces, so
                                                               ' " 4 2x" gives 42 and an empty box gives 0, which
                                                               ' is what VerifySelectProject then receives.
                                                               Call New CLS_gMaestra_BAL().VerifySelectProject(CInt(Val(Project.Text)))
                                                               MessageBox.Show("Proyecto verificado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                           End Sub)
        End Sub

        Private Sub xINC100011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            FormNameBarStaticItem.Caption = Me.Name
            Run(Sub()
                    Config = ConfigBAL.GetConfig()
                    Origin.Text = Config.Origin
                    Project.Text = CStr(Config.IdProject)
                    If Config.ProcessYear > 0 Then Year.Text = CStr(Config.ProcessYear)
                    ' Load and Save are paired: month 3 selects index 2, and Save converts that
                    ' item's text with CInt, so the text must read as 3 for the value to
                    ' round-trip.
                    If Config.processMonth > 0 Then Month.SelectedIndex = Config.processMonth - 1
                    Automatic.Checked = Config.ProcessAutomatic
                End Sub)
        End Sub

        Private Sub Save()
            Config.Origin = Origin.Text.Trim
            Config.IdProject = CInt(Val(Project.Text))
            ' Unlike the project, year and month go through CInt, which raises on blank or
            ' non-numeric text, so Save stops there and SaveConfig is not called.
            Config.ProcessYear = CInt(Year.Text)
            Config.processMonth = CInt(Month.Text)
            Config.ProcessAutomatic = Automatic.Checked
            ConfigBAL.SaveConfig(Config)
            MessageBox.Show("Configuración guardada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class
End Namespace
