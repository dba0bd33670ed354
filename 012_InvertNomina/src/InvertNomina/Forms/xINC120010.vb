Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace InvertNomina.Forms
    ''' <summary>
    ''' Keys AAB and AABAV, Importación XML: Importar reads the receipts into the staging books, the
    ''' XML files of a folder when the configured origin is XML (CLS_ImportNomiva_BAL.ImportXMl),
    ''' else the month's receipts of the configured project, RowsPerPage at a time (1500 where the menu names none)
    ''' (CLS_gMaestra_BAL.InitGetReceipt, which migrates each payment date's receipts as it stages them), and
    ''' shows what was staged (GetSummaryDetails; of the project, each date's summary that InitGetReceipt reports);
    ''' Migrar moves the staged receipts to InvertNomina's tables (ExectStoredMigration).
    ''' </summary>
    Public Class xINC120010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Public Property RowsPerPage As Integer = 1500
        Private WithEvents CallBack As New CLS_BackgroundCallBack
        Private ReadOnly Folder, Year As TextEdit
        Private ReadOnly Month As ComboBoxEdit
        Private ReadOnly Grid As GridControl
        Private LastStep As String
        Private Imported As DataTable

        Public Sub New()
            Text = "Importación XML"
            Folder = AddPath(ClientPanel, "Carpeta", Nothing)
            Year = AddYear(ClientPanel)
            Month = AddMonth(ClientPanel)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Importar", AddressOf Import)
            AddButton(RibbonControl, "Migrar", AddressOf Migrate)
        End Sub

        Private Sub xINC120010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            FormNameBarStaticItem.Caption = Me.Name
            Run(Sub() Folder.Text = New CLS_InvertConfig_BAL().GetConfig().InputPath)
        End Sub

        Private Sub Import()
            Dim bal As New CLS_ImportNomiva_BAL With {.CallBack = CallBack}
            Imported = Nothing
            If New CLS_InvertConfig_BAL().GetConfig().Origin.Equals("XML") Then
                bal.ImportXMl(Folder.Text.Trim, Guid.NewGuid().ToString())
                bal.GetSummaryDetails(True)
            Else
                Dim gMaestraBAL As New CLS_gMaestra_BAL With {.CallBack = CallBack}
                gMaestraBAL.InitGetReceipt(CInt(Year.Text), Month.Text, "0", Nothing, RowsPerPage)
            End If
        End Sub

        Private Sub Migrate()
            Dim bal As New CLS_ImportNomiva_BAL With {.CallBack = CallBack}
            bal.ExectStoredMigration()
            If LastStep = "FINISHED" Then MessageBox.Show("Recibos migrados", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse) Handles CallBack.GralCallBack
            LastStep = e.Response.StepCustom
            If LastStep = "LOADDATA" Then
                If Imported Is Nothing Then Imported = e.Response.TableValue Else Imported.Merge(e.Response.TableValue)
                e.Response.TableValue = Imported
            End If
            ShowStep(Grid, e)
        End Sub
    End Class
End Namespace
