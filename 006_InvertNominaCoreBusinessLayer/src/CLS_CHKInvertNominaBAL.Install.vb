Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports InvertNominaCore.DataLayer

''' <summary>
''' The InvertNomina installer (the menu's CHK, CHK_INVERT and CHKAUTO options): installs the
''' receipt books, the reports and the menu.
''' </summary>
Partial Public Class CLS_CHKInvertNominaBAL
    Const m_Assembly As String = "InvertNomina"
    Const m_AssemblyDescription As String = "Importación y consulta de nómina timbrada (XML)."
    ''' <summary>The program the menu options start.</summary>
    Const m_InvertEXE As String = "InvertNomina.exe"

    Public ApplicationPath As String = ""
    ''' <summary>The kind of check the menu asked for (0 for the whole check).</summary>
    Public TypeCHK As Integer

    Public Overrides Function GetAssemblyName() As String
        Return m_Assembly
    End Function

    Public Overrides Function GetAssemblyDescription() As String
        Return m_AssemblyDescription
    End Function

    Public Overrides Function GetAssemblyIcon() As Image
        Return My.Resources.Importacion
    End Function

    Public Overrides Function GetAssemblyUrl() As String
        Return String.Empty
    End Function

    Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
        Dim recibo As New CLS_ReciboNomina_BAL
        Return New List(Of CLS_BookStructure) From {recibo.GetBookStructure(m_Assembly), recibo.GetBookStructureINV(m_Assembly)}
    End Function

    ''' <summary>Installs the books, then the reports and the import steps, then the menu; returns the books checked.</summary>
    Public Overrides Function ExecuteAssemblyBookStructure() As Integer
        Try
            Dim books As Integer = MyBase.ExecuteAssemblyBookStructure()

            Dim recibo As New CLS_ReciboNomina_BAL
            recibo.GetOrCreateGetGenericGetNominaExcel()
            recibo.GetOrCreateGetGenericGetNominaExcelSAT()
            recibo.GetOrCreateGetNominasImmportadas()

            Dim visor As New CLS_VisorSatNomina_DAL
            visor.CreateProcedureDetalleVisor()
            visor.CreateProcedureDetalleXconceptoNomVisor()

            Dim import As New CLS_ImportNomiva_BAL
            import.StoredMigration()
            import.StoredMigrationAcumuladosNomina()
            import.StoreSustituir()
            import.StoreCancelAcum()
            import.AddColumnTipo()

            MenuInvert()
            Return books
        Catch ex As Exception
            Throw New Exception(String.Format("CLS_CHKInvertNominaBAL.ExecuteAssemblyBookStructure: {0}", ex.Message))
        End Try
    End Function
End Class
