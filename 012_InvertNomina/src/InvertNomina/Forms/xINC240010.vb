Imports System.Globalization
Imports DevExpress.XtraGrid
Imports InvertNominaCore.DataLayer

Namespace InvertNomina.Forms
    ''' <summary>
    ''' xINC220010's Ver Detalle SAT: the SAT concepts of a company (RFC) in a month (Clave, the
    ''' month's name as the summary lists it) of the year (Proceso) (CLS_VisorSatNomina_DAL.DetalleMes).
    ''' </summary>
    Public Class xINC240010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Public Property RFC As String
        Public Property Proceso As String
        Public Property Clave As String
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Detalle SAT"
            Grid = AddGrid(ClientPanel)
        End Sub

        Private Sub xINC240010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            FormNameBarStaticItem.Caption = Me.Name
            Text = String.Format("Detalle SAT {0} {1} {2}", RFC, Clave, Proceso)
            Run(Sub()
                    Dim mes As Integer = Array.FindIndex(CultureInfo.GetCultureInfo("es-MX").DateTimeFormat.MonthNames, Function(m) m.Equals(Trim(Clave), StringComparison.OrdinalIgnoreCase)) + 1
                    Bind(Grid, CType(New CLS_VisorSatNomina_DAL().DetalleMes(RFC, CInt(Proceso), mes), DataTable))
                End Sub)
        End Sub
    End Class
End Namespace
