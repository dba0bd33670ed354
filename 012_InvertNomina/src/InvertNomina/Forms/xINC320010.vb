Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports InvertNominaCore.DataLayer

Namespace InvertNomina.Forms
    ''' <summary>Key AEA: the SAT viewer's concepts of a year, with their parent and key (CLS_VisorSatNomina_DAL.GetConceptosCat).</summary>
    Public Class xINC320010
        Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

        Private ReadOnly Year As TextEdit
        Private ReadOnly Grid As GridControl

        Public Sub New()
            Text = "Conceptos Visor SAT"
            Year = AddYear(ClientPanel)
            Grid = AddGrid(ClientPanel)
            AddButton(RibbonControl, "Consultar", Sub() Bind(Grid, New CLS_VisorSatNomina_DAL().GetConceptosCat(CInt(Year.Text))))
        End Sub
    End Class
End Namespace
