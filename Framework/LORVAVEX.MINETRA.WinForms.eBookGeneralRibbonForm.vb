Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace LORVAVEX.MINETRA.WinForms
    ''' <summary>
    ''' The base of the ribbon screens: the ribbon on top, with its image collection, the client
    ''' panel that each screen fills and a status line for the program's messages. bEnableEvents
    ''' tells the screen's handlers whether to act.
    ''' </summary>
    Public Class eBookGeneralRibbonForm
        Inherits RibbonForm

        Protected Friend WithEvents RibbonControl As RibbonControl
        Protected Friend WithEvents ClientPanel As PanelControl
        Protected Friend GeneralSmallImageCollection As DevExpress.Utils.ImageCollection
        Protected Friend RepositoryItemProgressBar1 As RepositoryItemProgressBar
        Protected Friend WithEvents FormNameBarStaticItem As BarStaticItem
        Protected Friend bEnableEvents As Boolean = True
        Private ReadOnly m_Message As New ToolStripStatusLabel

        Public Sub New()
            RibbonControl = New RibbonControl
            ClientPanel = New PanelControl With {.Dock = DockStyle.Fill}
            GeneralSmallImageCollection = New DevExpress.Utils.ImageCollection
            RepositoryItemProgressBar1 = New RepositoryItemProgressBar
            FormNameBarStaticItem = New BarStaticItem
            Ribbon = RibbonControl
            Dim status As New StatusStrip
            status.Items.Add(m_Message)
            Controls.Add(ClientPanel)
            Controls.Add(RibbonControl)
            Controls.Add(status)
        End Sub

        ''' <summary>Shows the message in the status line.</summary>
        Public Sub SetProgramMessage(ByVal Message As String)
            m_Message.Text = Message
        End Sub
    End Class
End Namespace
