' Turns named reference tables that ship as embedded resources into DataTables, and runs fixed
' maintenance steps on permissions and book identifiers. GetDataFijo maps a table name to a
' resource and writes it to a temporary .xlsx in the current working directory. It then reads that
' file back through the Excel reader and deletes it before returning the first table. The
' permission and book-id routines hand all their work to CLS_PermissionBAL and CLS_MAESTRA,
' passing hard-coded arguments in a fixed order. Each routine that catches an error logs a message
' to the console and rethrows it as a plain Exception that carries only that message text.
Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.LORVAVEX3.DataLayer
Imports LORVAVEX.LORVAVEX3.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eFACTURAS.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eFACTURAS.BusinessLayer
Imports System.Xml.XPath
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.CoreServices
Imports LORVAVEX.Espirit.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.CoreServices

Namespace Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure


#Region "Fijos"

    ''' <summary>
    ''' Returns the first table of the spreadsheet stored in the resource that matches Archivo. For
    ''' example, "dbUMA" writes dbUMA.xlsx from dbUMA_REG, reads it, deletes it and returns
    ''' Tables(0). The round trip through disk exists because the reader used below is given a file
    ''' path, not resource bytes.
    ''' </summary>
    Public Function GetDataFijo(ByVal Archivo As String) As DataTable

        ' The file name uses the trimmed Archivo, but the Select Case below compares the value as
        ' passed, so a name must match a case label exactly for its resource to be written.
        Dim NoCheck = String.Format("{0}.xlsx", Archivo.Trim())
        ' Environment.CurrentDirectory is process-wide and can differ from the executable's
        ' folder, so the file lands wherever the working directory points at call time. Two calls
        ' with the same name at once would share this path.
        Dim filePath = Path.Combine(Environment.CurrentDirectory, NoCheck)


        Try
            ' A name with no matching case writes nothing, and the read below still runs against
            ' whatever is, or is not, at filePath.
            Select Case Archivo
                Case "dbCAMPOS_DEM"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCAMPOS_DEM_REG)
                Case "dbCAT_BANCOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCAT_BANCOS_REG)
                Case "dbCAT_BANCOS_SAT"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCAT_BANCOS_SAT_REG)
                Case "dbCATEGORIASNOMINA"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCATEGORIASNOMINA_REG)
                Case "dbCATRESPALDOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCATRESPALDOS_REG)
                Case "dbCODIGOSPOSTALES"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCODIGOSPOSTALES_REG)
                Case "dbCON_CONFIG"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbCON_CONFIG_REG)
                Case "dbDEMCONFIG"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbDEMCONFIG_REG)
                Case "dbDEMRENGLON"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbDEMRENGLON_REG)
                Case "dbFESTIVOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbFESTIVOS_REG)
                Case "dbINSTITUCIONES"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbINSTITUCIONES_REG)
                Case "dbMETODOPAGO"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbMETODOPAGO_REG)
                Case "dbMODOOPERACION"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbMODOOPERACION_REG)
                Case "dbORIGENRECURSOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbORIGENRECURSOS_REG)
                Case "dbPERCDEDUSAT"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbPERCDEDUSAT_REG)
                Case "dbPOLIZA_Path"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbPOLIZA_PATH_REG)
                Case "dbRECIBOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbRECIBOS_REG)
                Case "dbREFUNICA"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbREFUNICA_REG)
                Case "dbREGIMENCONTRATA"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbREGIMENCONTRATA_REG)
                Case "dbREGIMENFISCALSAT"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbREGIMENFISCALSAT_REG)
                Case "dbRESPALDOS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbRESPALDOS_REG)
                Case "dbSTPSOcupaciones"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbSTPSOcupaciones_REG)
                Case "dbSTPSProbatorios"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbSTPSPROBATORIOS_REG)
                Case "dbSTPSTematicas"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbSTPSTEMATICAS_REG)
                Case "dbTABLASISR"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbTABLASISR_REG)
                Case "dbTIPOSCONTRATOSSAT"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbTIPOSCONTRATOSSAT_REG)
                Case "dbTIPOSJORNADAS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbTIPOSJORNADAS_REG)
                Case "dbTITULOSRE"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbTITULOSRE_REG)
                Case "dbUMA"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbUMA_REG)
                Case "dtCRITERIOSISR"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtCRITERIOSISR_REG)
                Case "dtENC_ESCOLARIDAD"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtENC_ESCOLARIDAD_REG)
                Case "dtDET_ESCOLARIDAD"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtDET_ESCOLARIDAD_REG)
                Case "dtENTIDADES"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtENTIDADES_REG)
                Case "dtRAMAIMSS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtRAMAIMSS_REG)
                Case "dtSECUELAS"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtSECUELAS_REG)
                Case "dtTPoRIESGO"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dtTPORIESGO_REG)
                Case "dbENC11"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC11_REG)
                Case "dbENC14"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC14_REG)
                Case "dbENC20"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC20_REG)
                Case "dbENC47"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC47_REG)
                Case "dbENC49"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC49_REG)
                Case "dbENC63"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC63_REG)
                Case "dbDET63"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbDET63_REG)
                Case "dbENC64"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC64_REG)
                Case "dbDET64"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbDET64_REG)
                Case "dbENC65"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC65_REG)
                Case "dbENC67"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC67_REG)
                Case "dbENC69"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC69_REG)
                Case "dbENC71"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC71_REG)
                Case "dbENC83"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC83_REG)
                Case "dbENC96"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC96_REG)
                Case "dbENC167"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC167_REG)
                Case "dbENC194"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC194_REG)
                Case "dbDET194"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbDET194_REG)
                Case "dbENC199"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC199_REG)
                Case "dbENC200"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbENC200_REG)
                Case "dbPERFILES"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbPERFILES_REG)
                Case "dbPERFILES_USUARIO"
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbPERFILES_USUARIO_REG)
                Case "dbTIPOSPAGO"
                    ' Adding a table means adding a case here and a matching resource. Labels and
                    ' resource names differ by the _REG suffix and sometimes by letter case, e.g.
                    ' "dbSTPSProbatorios" maps to dbSTPSPROBATORIOS_REG.
                    CLS_FileAccess.WriteFile(filePath, My.Resources.dbTIPOSPAGO_REG)
            End Select

            ' The read must finish before the delete, so the file stays in place until the reader
            ' returns. If the read throws, control jumps to Catch and the temporary file is left
            ' on disk.
            Dim Data = CLS_Excel.GetExcelDataXLSX(filePath)
            ' The file is removed only after a successful read, so a successful call leaves no
            ' spreadsheet behind in the working directory.
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
            ' Only the first table is returned, so a workbook read into several tables yields just
            ' Tables(0). A DataSet with no tables makes this line throw, and the Catch reports
            ' that like any other failure.
            Return Data.Tables.Item(0)
        Catch ex As Exception
            ' The message includes the full file path, so the console log shows both the failing
            ' table name and the directory it was written to.
            Dim mensaje = String.Format("GetDataFijo : {0} - Archivo : {1}", ex.Message, filePath)
            Console.WriteLine(mensaje)
            ' Rethrowing as a new Exception drops the original exception type and stack trace, so
            ' callers can only inspect the message text built above.
            Throw New Exception(mensaje)
        End Try
    End Function


#End Region

#Region "Verificación de permisos"

    ''' <summary>
    ''' Runs both permission checks through one CLS_PermissionBAL instance, Espirit first and then
    ''' Estuder. There is no handler here, so an exception from either reaches the caller directly,
    ''' and an Espirit failure skips the Estuder check.
    ''' </summary>
    Private Sub VerifyEspiritPermissions()
        Dim dal = New CLS_PermissionBAL
        dal.VerifyEspiritPermissions()
        dal.VerifyEstuderPermissions()
    End Sub

#End Region

#Region "Book Id's fijos"

    ''' <summary>
    ''' Assigns a fixed book id to each named book through one CLS_MAESTRA instance. The names are
    ''' passed exactly as written, including mixed case and accents such as "Causas de separación".
    ''' </summary>
    Private Sub ChangeBookId()
        Try
            Dim cls = New CLS_MAESTRA
            ' The calls run one after another with no rollback here. If one throws, the calls
            ' before it have already been made and the rest are skipped.
            cls.ChangeBookId("Meses", 47)
            cls.ChangeBookId("centro de costos", 1)
            cls.ChangeBookId("departamentos", 2)
            cls.ChangeBookId("tipos de integracion", 4)
            cls.ChangeBookId("puestos", 5)
            cls.ChangeBookId("sucursal", 7)
            cls.ChangeBookId("tipos de bajas", 10)
            cls.ChangeBookId("historial de minimos", 11)
            cls.ChangeBookId("cuotas imss", 14)
            cls.ChangeBookId("Escolaridad", 20)
            cls.ChangeBookId("Tipo de Documento", 23)
            cls.ChangeBookId("parametros", 45)
            cls.ChangeBookId("tipo de nomina", 46)
            cls.ChangeBookId("Conceptos", 49)
            cls.ChangeBookId("Tablas Art. 113 y 115", 63)
            cls.ChangeBookId("Tabla Art. 114", 64)
            cls.ChangeBookId("Conceptos Excentos", 65)
            cls.ChangeBookId("Imss e Infonavit", 70)
            cls.ChangeBookId("Tipo de Pago", 71)
            cls.ChangeBookId("Datos de Nomina", 73)
            cls.ChangeBookId("Datos de Rec Humanos", 76)
            cls.ChangeBookId("ABC de Trabajadores", 77)
            cls.ChangeBookId("Datos Extras", 78)
            cls.ChangeBookId("Tipo de Movimiento", 83)
            cls.ChangeBookId("Clasificacion Baja", 84)
            cls.ChangeBookId("Mov Afiliatorios", 89)
            cls.ChangeBookId("Tipo de Incapacidad", 96)
            cls.ChangeBookId("Ausentismo Trabajador", 97)
            cls.ChangeBookId("Datos de Empresas", 102)
            cls.ChangeBookId("Causas de Cambio de Puesto", 105)
            cls.ChangeBookId("Hist Trab Sucursales", 121)
            cls.ChangeBookId("Hist Trab Puestos", 122)
            cls.ChangeBookId("Hist Trab Depto", 123)
            cls.ChangeBookId("registros patronales", 128)
            cls.ChangeBookId("Tipo de Ausentismo", 129)
            cls.ChangeBookId("Entidad Federativa", 194)
            cls.ChangeBookId("Horas Extra", 196)
            cls.ChangeBookId("Tipos de Finiquitos", 199)
            cls.ChangeBookId("Causas de separación", 200)
        Catch ex As Exception
            ' The prefix names this routine so the console line shows which step failed. The
            ' specific book name that was being processed is not included.
            Dim mensaje = String.Format("ChangeBookId: {0}", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the header table name for the "Meses" book, id 47, only. That pair is also the
    ''' first one ChangeBookId assigns, and both routines build their own CLS_MAESTRA instance.
    ''' </summary>
    Private Sub ChangeBookHeaderTableName()
        Try
            Dim cls = New CLS_MAESTRA
            cls.RestoreBookHeaderTableName("Meses", 47)
        Catch ex As Exception
            ' Follows the same log-and-rethrow pattern as the other routines. Callers receive a
            ' plain Exception whose message starts with this routine's name.
            Dim mensaje = String.Format("ChangeBookHeaderTableName: {0}", ex.Message)
            Console.WriteLine(mensaje)
            Throw New Exception(mensaje)
        End Try
    End Sub

#End Region


End Class
End Namespace
