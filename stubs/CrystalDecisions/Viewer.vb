' Stands in for the Crystal Reports runtime (CrystalDecisions.Windows.Forms): a plain stand-in, not
' the product and no renderer. The viewer shows the rows of its report in a grid, and prints the
' report as text.

Imports System.Drawing
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports WinForms = System.Windows.Forms

Namespace CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None
        GroupTree
        ParameterPanel
    End Enum

    Public Class CrystalReportViewer
        Inherits WinForms.UserControl

        Private ReadOnly mGrid As New WinForms.DataGridView With {.Dock = WinForms.DockStyle.Fill, .ReadOnly = True,
                                                                  .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        Private mReportSource As Object

        Public Sub New()
            Controls.Add(mGrid)
        End Sub

        ''' <summary>The report shown; a ReportDocument's rows fill the grid.</summary>
        Public Property ReportSource As Object
            Get
                Return mReportSource
            End Get
            Set(ByVal value As Object)
                mReportSource = value
                Dim report = TryCast(value, ReportDocument)
                mGrid.DataSource = If(report Is Nothing, Nothing, report.GetRows())
            End Set
        End Property

        ''' <summary>
        ''' These settings are only stored: the stub draws no toolbar or tool panel, so unlike the
        ''' Crystal viewer, hiding a button or choosing a panel changes nothing on screen.
        ''' </summary>
        Public Property ActiveViewIndex As Integer
        Public Property EnableDrillDown As Boolean = True
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowCopyButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowParameterPanelButton As Boolean = True
        Public Property ShowPrintButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType = ToolPanelViewType.GroupTree

        ''' <summary>Prints the report's text on its printer (PrintOptions.PrinterName), or the default one.</summary>
        Public Sub PrintReport()
            Dim report = TryCast(mReportSource, ReportDocument)
            If report Is Nothing Then Return
            Dim lines = report.ToText().Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Dim index = 0
            Using doc As New PrintDocument, font As New Font("Courier New", 8)
                doc.DocumentName = report.ReportName
                If report.PrintOptions.PrinterName <> "" Then doc.PrinterSettings.PrinterName = report.PrintOptions.PrinterName
                AddHandler doc.PrintPage,
                    Sub(sender, e)
                        Dim y As Single = e.MarginBounds.Top
                        While index < lines.Length AndAlso y + font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                            e.Graphics.DrawString(lines(index), font, Brushes.Black, e.MarginBounds.Left, y)
                            y += font.GetHeight(e.Graphics)
                            index += 1
                        End While
                        e.HasMorePages = index < lines.Length
                    End Sub
                ' Prints at once on the chosen printer with no print dialog, whereas the Crystal
                ' viewer's PrintReport shows a print dialog first.
                doc.Print()
            End Using
        End Sub
    End Class

End Namespace
