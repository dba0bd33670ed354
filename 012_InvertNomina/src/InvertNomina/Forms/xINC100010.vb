Imports DevExpress.XtraEditors
Imports InvertNominaCore.BusinessLayer
Imports InvertNominaCore.EntityObjects

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Key AAA, Configuración General XML: the settings of an XML import (the folders it reads and
    ''' leaves the files in, whether it moves them, its type, and whether the yearly totals carry
    ''' the SAT key), saved with the rest of the configuration (CLS_InvertConfig_BAL).
    ''' </summary>
    Public Class xINC100010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly ConfigBAL As New CLS_InvertConfig_BAL
        Private Config As New CLS_InvertConfig_INFO
        Private ReadOnly InputPath, OutputPath, TypeImport As TextEdit
        Private ReadOnly MoveFile, ClavesAT As CheckEdit

        Public Sub New()
            Text = "Configuración General XML"
            Size = New Size(900, 300)
            InputPath = AddPath(ClientPanel, "Carpeta de entrada", Nothing)
            OutputPath = AddPath(ClientPanel, "Carpeta de salida", Nothing)
            TypeImport = AddField(ClientPanel, "Tipo de importación", New TextEdit)
            MoveFile = AddField(ClientPanel, "Mover archivos", New CheckEdit)
            ClavesAT = AddField(ClientPanel, "Acumulados con clave SAT", New CheckEdit)
            AddButton(RibbonControl, "Guardar", AddressOf Save)
        End Sub

        Private Sub xINC100010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            FormNameBarStaticItem.Caption = Me.Name
            Run(Sub()
                    Config = ConfigBAL.GetConfig()
                    InputPath.Text = Config.InputPath
                    OutputPath.Text = Config.OutputPath
                    TypeImport.Text = Config.TypeImport
                    MoveFile.Checked = Config.MoveFile
                    ClavesAT.Checked = Config.ClavesAT
                End Sub)
        End Sub

        Private Sub Save()
            Config.InputPath = InputPath.Text.Trim
            Config.OutputPath = OutputPath.Text.Trim
            Config.TypeImport = TypeImport.Text.Trim
            Config.MoveFile = MoveFile.Checked
            Config.ClavesAT = ClavesAT.Checked
            ConfigBAL.SaveConfig(Config)
            MessageBox.Show("Configuración guardada", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class
End Namespace
