' Prepares an ESPIRIT database by creating its fixed catalog tables and loading their records,
' running bundled SQL scripts, rebuilding stored procedures and finally building the menus.
' InsertProcessDefault runs every stage in a fixed order under a DevExpress wait form. Before each
' step it sets a stage label, so a failure can be reported by stage name. Each script resource
' goes through SplitGO, which cuts it at every line break followed by GO, and each resulting batch
' is sent on its own through SqlHelper.ExecuteNonQuery on the system connection.
' InsertaSubSetDefault and InsertaRegistrosDefault are small helpers that hand default-data
' creation to the calculation business classes.
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook
Imports System.Xml
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer
Imports System.IO.Compression
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.CONSOFT.Eventos.BusinessLayer
Imports DevExpress.XtraSplashScreen

Namespace Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure


#Region "INICIAL NUEVO CHK ESPIRIT"
    ''' <summary>
    ''' Runs the whole default setup as one linear sequence: table structures with their catalog
    ''' records, the fixed-table script, new fields, XML migration, fixed records, dropping and
    ''' recreating stored procedures, three setup procedures by name, then the menus. Each catalog
    ''' is saved right after its own CreaEstructura call, and every script batch has run before the
    ''' three named procedures are called. This method opens no transaction of its own, so when a
    ''' step throws, the stages already executed stay applied and the rest are skipped.
    ''' </summary>
    Private Sub InsertProcessDefault()

        ' sT_SPName is reassigned before every step so the catch block can name the stage that
        ' failed. ht_Resultados is passed to the three stored-procedure calls near the end, and
        ' nothing is ever added to it in this method.
        Dim sT_SPName As String, ht_Resultados As Hashtable
        ' A fresh list is assigned to this variable before every script, because SplitGO appends
        ' to whatever list it gets. Reusing the old list would run the previous resource's batches
        ' again.
        Dim oSqlFileStore As List(Of String)


        ' Showing the wait form is inside the Try too, so any failure closes it and is reported.
        ' If the failure comes before the first label is set, sT_SPName is still Nothing and
        ' String.Format prints it as empty.
        Try

            ht_Resultados = New Hashtable

            'Activando. 
            SplashScreenManager.ShowForm(New Form, GetType(LORVAVEX.CONSOFT.WinForms.WaitForm1), True, True, False)
            ' The last ShowForm argument tells DevExpress not to throw when a wait form is already
            ' open. The description text is changed at each major stage so the user sees which
            ' group is running.
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Tablas Fijas con Registros.")

            '------------------------
            '------------------------ CREAR TABLAS FIJAS.
            '------------------------
            sT_SPName = "CreaFoto"
            ' CreaFoto runs first and is the only setup call in this list that is not followed by
            ' SaveCatalogoFijo.
            Dim oCLS_CatXMLBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_ABCTrabajadoresBAL()
            oCLS_CatXMLBAL.CreaFoto()

            sT_SPName = "dbCATRESPALDOS"
            Dim oCLS_dbCATRESPALDOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCATRESPALDOSBAL()
            oCLS_dbCATRESPALDOSBAL.CreaEstructura()
            ' This pattern repeats for every catalog down to dbTIPOSPAGO: build the table's
            ' business object, call CreaEstructura, then call SaveCatalogoFijo with the table
            ' name. Every table in this first group passes "NO" as the second argument.
            SaveCatalogoFijo("dbCATRESPALDOS", "NO")

            sT_SPName = "dbFESTIVOS"
            Dim oCLS_dbFESTIVOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbFESTIVOSBAL()
            oCLS_dbFESTIVOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbFESTIVOS", "NO")

            sT_SPName = "dbINSTITUCIONES"
            Dim oCLS_dbINSTITUCIONESBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbINSTITUCIONESBAL()
            oCLS_dbINSTITUCIONESBAL.CreaEstructura()
            SaveCatalogoFijo("dbINSTITUCIONES", "NO")

            sT_SPName = "dbPOLIZA_Path"
            Dim oCLS_dbPOLIZA_PATHBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbPOLIZA_PATHBAL()
            oCLS_dbPOLIZA_PATHBAL.CreaEstructura()
            SaveCatalogoFijo("dbPOLIZA_Path", "NO")

            sT_SPName = "dbRECIBOS"
            Dim oCLS_dbRECIBOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbRECIBOSBAL()
            oCLS_dbRECIBOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbRECIBOS", "NO")

            sT_SPName = "dbREFUNICA"
            Dim oCLS_dbREFUNICABAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbREFUNICABAL()
            oCLS_dbREFUNICABAL.CreaEstructura()
            SaveCatalogoFijo("dbREFUNICA", "NO")

            sT_SPName = "dbRESPALDOS"
            Dim oCLS_dbRESPALDOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbRESPALDOSBAL()
            oCLS_dbRESPALDOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbRESPALDOS", "NO")

            sT_SPName = "dbTABLASISR"
            Dim oCLS_dbTABLASISRBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbTABLASISRBAL()
            oCLS_dbTABLASISRBAL.CreaEstructura()
            SaveCatalogoFijo("dbTABLASISR", "NO")

            sT_SPName = "dbTITULOSRE"
            Dim oCLS_dbTITULOSREBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbTITULOSREBAL()
            oCLS_dbTITULOSREBAL.CreaEstructura()
            SaveCatalogoFijo("dbTITULOSRE", "NO")

            sT_SPName = "dtENTIDADES"
            Dim oCLS_dtENTIDADESBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtENTIDADESBAL()
            oCLS_dtENTIDADESBAL.CreaEstructura()
            SaveCatalogoFijo("dtENTIDADES", "NO")

            '-----------
            'dbCON_CONFIG
            'Del tipo FIJO.
            '-----------
            sT_SPName = "dbCON_CONFIG"
            Dim oCLS_dbCON_CONFIGBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCON_CONFIGBAL()
            oCLS_dbCON_CONFIGBAL.CreaEstructura()
            SaveCatalogoFijo("dbCON_CONFIG", "NO")

            '-----------
            'dbCAT_BANCOS
            'Del tipo FIJO.
            '-----------
            sT_SPName = "dbCAT_BANCOS"
            Dim oCLS_dbCAT_BANCOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCAT_BANCOSBAL()
            oCLS_dbCAT_BANCOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS", "NO")

            sT_SPName = "dtENC_ESCOLARIDAD"
            Dim oCLS_dtENC_ESCOLARIDADBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtENC_ESCOLARIDADBAL()
            oCLS_dtENC_ESCOLARIDADBAL.CreaEstructura()
            ' From here to dbTIPOSPAGO the same create-then-save pattern passes "SI" instead of
            ' "NO". The flag is the only thing that differs between the two groups, so moving a
            ' table between them changes only what SaveCatalogoFijo receives.
            SaveCatalogoFijo("dtENC_ESCOLARIDAD", "SI")

            sT_SPName = "dbCAMPOS_DEM"
            Dim oCLS_dbCAMPOS_DEMBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCAMPOS_DEMBAL()
            oCLS_dbCAMPOS_DEMBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAMPOS_DEM", "SI")

            sT_SPName = "dbDEMCONFIG"
            Dim oCLS_dbDEMCONFIGBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbDEMCONFIGBAL()
            oCLS_dbDEMCONFIGBAL.CreaEstructura()
            SaveCatalogoFijo("dbDEMCONFIG", "SI")

            sT_SPName = "dbDEMRENGLON"
            Dim oCLS_dbDEMRENGLONBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbDEMRENGLONBAL()
            oCLS_dbDEMRENGLONBAL.CreaEstructura()
            SaveCatalogoFijo("dbDEMRENGLON", "SI")

            sT_SPName = "dbCAT_BANCOS_SAT"
            Dim oCLS_dbCAT_BANCOS_SATBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCAT_BANCOS_SATBAL()
            oCLS_dbCAT_BANCOS_SATBAL.CreaEstructura()
            SaveCatalogoFijo("dbCAT_BANCOS_SAT", "SI")

            sT_SPName = "dbCATEGORIASNOMINA"
            Dim oCLS_dbCATEGORIASNOMINABAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCATEGORIASNOMINABAL()
            oCLS_dbCATEGORIASNOMINABAL.CreaEstructura()
            SaveCatalogoFijo("dbCATEGORIASNOMINA", "SI")

            sT_SPName = "dbCODIGOSPOSTALES"
            Dim oCLS_dbCODIGOSPOSTALESBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbCODIGOSPOSTALESBAL()
            oCLS_dbCODIGOSPOSTALESBAL.CreaEstructura()
            SaveCatalogoFijo("dbCODIGOSPOSTALES", "SI")

            sT_SPName = "dbMETODOPAGO"
            Dim oCLS_dbMETODOPAGOBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbMETODOPAGOBAL()
            oCLS_dbMETODOPAGOBAL.CreaEstructura()
            SaveCatalogoFijo("dbMETODOPAGO", "SI")

            sT_SPName = "dbMODOOPERACION"
            Dim oCLS_dbMODOOPERACIONBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbMODOOPERACIONBAL()
            oCLS_dbMODOOPERACIONBAL.CreaEstructura()
            SaveCatalogoFijo("dbMODOOPERACION", "SI")

            sT_SPName = "dbORIGENRECURSOS"
            Dim oCLS_dbORIGENRECURSOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbORIGENRECURSOSBAL()
            oCLS_dbORIGENRECURSOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbORIGENRECURSOS", "SI")

            sT_SPName = "dbPERCDEDUSAT"
            Dim oCLS_dbPERCDEDUSATBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbPERCDEDUSATBAL()
            oCLS_dbPERCDEDUSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbPERCDEDUSAT", "SI")

            sT_SPName = "dbREGIMENCONTRATA"
            Dim oCLS_dbREGIMENCONTRATABAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbREGIMENCONTRATABAL()
            oCLS_dbREGIMENCONTRATABAL.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENCONTRATA", "SI")

            sT_SPName = "dbREGIMENFISCALSAT"
            Dim oCLS_dbREGIMENFISCALSATBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbREGIMENFISCALSATBAL()
            oCLS_dbREGIMENFISCALSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbREGIMENFISCALSAT", "SI")

            sT_SPName = "dbSTPSOcupaciones"
            Dim oCLS_dbSTPSOCUPACIONESBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbSTPSOCUPACIONESBAL()
            oCLS_dbSTPSOCUPACIONESBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSOcupaciones", "SI")

            sT_SPName = "dbSTPSProbatorios"
            Dim oCLS_dbSTPSOPROBATORIOSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbSTPSOPROBATORIOSBAL()
            oCLS_dbSTPSOPROBATORIOSBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSProbatorios", "SI")

            sT_SPName = "dbSTPSTematicas"
            Dim oCLS_dbSTPSTEMATICASBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbSTPSTEMATICASBAL()
            oCLS_dbSTPSTEMATICASBAL.CreaEstructura()
            SaveCatalogoFijo("dbSTPSTematicas", "SI")

            sT_SPName = "dbTIPOSCONTRATOSSAT"
            Dim oCLS_dbTIPOSCONTRATOSSATBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbTIPOSCONTRATOSSATBAL()
            oCLS_dbTIPOSCONTRATOSSATBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSCONTRATOSSAT", "SI")

            sT_SPName = "dbTIPOSJORNADAS"
            Dim oCLS_dbTIPOSJORNADASBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbTIPOSJORNADASBAL()
            oCLS_dbTIPOSJORNADASBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSJORNADAS", "SI")

            sT_SPName = "dbUMA"
            Dim oCLS_dbUMABAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbUMABAL()
            oCLS_dbUMABAL.CreaEstructura()
            SaveCatalogoFijo("dbUMA", "SI")

            sT_SPName = "dtCRITERIOSISR"
            Dim oCLS_dtCRITERIOSISRBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtCRITERIOSISRBAL()
            oCLS_dtCRITERIOSISRBAL.CreaEstructura()
            SaveCatalogoFijo("dtCRITERIOSISR", "SI")

            sT_SPName = "dtRAMAIMSS"
            Dim oCLS_dtRAMAIMSSBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtRAMAIMSSBAL()
            oCLS_dtRAMAIMSSBAL.CreaEstructura()
            SaveCatalogoFijo("dtRAMAIMSS", "SI")

            sT_SPName = "dtSECUELAS"
            Dim oCLS_dtSECUELASBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtSECUELASBAL()
            oCLS_dtSECUELASBAL.CreaEstructura()
            SaveCatalogoFijo("dtSECUELAS", "SI")

            sT_SPName = "dtTPoRIESGO"
            Dim oCLS_dtTPORIESGOBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dtTPORIESGOBAL()
            oCLS_dtTPORIESGOBAL.CreaEstructura()
            SaveCatalogoFijo("dtTPoRIESGO", "SI")

            '.................
            'Renglones / Columnas Dinamicos.
            '.................
            sT_SPName = "dbTIPOSPAGO"
            ' The business class is CLS_dbTIPOPAGOBAL, while the step label and the name passed to
            ' SaveCatalogoFijo are dbTIPOSPAGO. This is the last table created and saved before
            ' the script stages start.
            Dim oCLS_dbTIPOPAGOBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_dbTIPOPAGOBAL()
            oCLS_dbTIPOPAGOBAL.CreaEstructura()
            SaveCatalogoFijo("dbTIPOSPAGO", "SI")


            '------------------------
            '------------------------ CREAR TABLAS FIJAS CON VALORES DE FONDO.
            '------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creacion de Tablas Fijas.")
            sT_SPName = "tablas fijas"
            oSqlFileStore = New List(Of String)
            ' SplitGO returns the same list it was given, so the list just recreated above now
            ' holds only this resource's batches, in script order.
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Scrips_Tablas_Fijas_, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                ' Blank batches are skipped. They occur when a script ends with a GO line or has
                ' two GO lines in a row, because SplitGO then adds an empty piece. Each remaining
                ' batch is a separate command, so a failing batch throws out of the loop and
                ' leaves the earlier batches applied.
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next


            '------------------------
            '------------------------  CREAR TABLAS NUEVAS EN TABLAS FIJAS existentes.
            '------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creacion de Campos Nuevos.")
            sT_SPName = "campos nuevos en tablas fijas existentes"
            ' Runs after the fixed-table script batches and before the XML migration script.
            ActualizaTablasCamposEspirit()


            '------------------------
            '------------------------  MIGRA XML de Auditanet.
            '------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Migracion de XML.")
            sT_SPName = "migracion de xml"
            oSqlFileStore = New List(Of String)
            ' This is the same split-and-execute loop as the fixed-table script, applied to the
            ' XML migration resource.
            oSqlFileStore = SplitGO(My.Resources.sps_MigraXML_AuditaNET_Espirit, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next


            '------------------------
            '------------------------  DOBRA22.-VALORES FIJOS PARA LAS TABLAS.
            '------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Registros Fijos.")
            sT_SPName = "Registros Fijos, Actualizar : NO"
            ' These tables get only SaveCatalogoFijo, with no CreaEstructura call in this method.
            ' They run after all the scripts above, with "NO" as the flag.
            SaveCatalogoFijo("dbENC20", "NO")
            SaveCatalogoFijo("dbENC49", "NO")
            SaveCatalogoFijo("dbENC63", "NO")
            SaveCatalogoFijo("dbDET63", "NO")
            SaveCatalogoFijo("dbENC64", "NO")
            SaveCatalogoFijo("dbDET64", "NO")
            SaveCatalogoFijo("dbENC199", "NO")
            SaveCatalogoFijo("dbENC200", "NO")
            SaveCatalogoFijo("dbPERFILES", "NO")
            SaveCatalogoFijo("dbPERFILES_USUARIO", "NO")
            SaveCatalogoFijo("dtDET_ESCOLARIDAD", "NO")

            'Siempre se deben de actualizar.
            sT_SPName = "Registros Fijos, Actualizar : SI"
            ' This second group passes "SI". In both groups each dbENC table is saved before the
            ' dbDET table with the same number.
            SaveCatalogoFijo("dbENC11", "SI")
            SaveCatalogoFijo("dbENC14", "SI")
            SaveCatalogoFijo("dbENC47", "SI")
            SaveCatalogoFijo("dbENC65", "SI")
            SaveCatalogoFijo("dbENC71", "SI")
            SaveCatalogoFijo("dbENC83", "SI")
            SaveCatalogoFijo("dbENC96", "SI")
            SaveCatalogoFijo("dbENC167", "SI")
            SaveCatalogoFijo("dbENC194", "SI")
            SaveCatalogoFijo("dbDET194", "SI")

            '------------------------
            '------------------------ BORRANDO SPs y CREANDO nuevos SPs.
            '------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT BORRAR Store Procedures.")
            sT_SPName = "BORRAR Store Procedures 1/2"

            oSqlFileStore = New List(Of String)
            ' The two drop resources and the inactive-procedure resource all run before any create
            ' resource. Part labels 1/2 and 2/2 let an error message say which drop file failed.
            oSqlFileStore = SplitGO(My.Resources.sp_Drop_Store_Procedures1, oSqlFileStore)
            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            sT_SPName = "BORRAR Store Procedures 2/2"
            oSqlFileStore = New List(Of String)
            oSqlFileStore = SplitGO(My.Resources.sp_Drop_Store_Procedures2, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            '------------------------
            '------------------------  BORRAR PROCEDIMIENTOS INACTIVOS.
            '------------------------
            sT_SPName = "BORRAR Store Procedures Inactivos"
            oSqlFileStore = New List(Of String)
            ' This is the third drop pass, using the same loop over the Drop_Varios resource.
            oSqlFileStore = SplitGO(My.Resources.Drop_Varios, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (1/5).")
            sT_SPName = "ESPIRIT... PARTE 1 / 5"

            oSqlFileStore = New List(Of String)
            ' Creation is split over five resources run in order 1 to 5. Each part has its own
            ' wait-form text and step label, so a failure names its part.
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Store_Procedures1, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (2/5).")
            sT_SPName = "ESPIRIT... PARTE 2 / 5"

            oSqlFileStore = New List(Of String)
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Store_Procedures2, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (3/5).")
            sT_SPName = "ESPIRIT... PARTE 3 / 5"

            oSqlFileStore = New List(Of String)
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Store_Procedures3, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (4/5).")
            sT_SPName = "ESPIRIT... PARTE 4 / 5"

            oSqlFileStore = New List(Of String)
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Store_Procedures4, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT CREA Store Procedures (5/5).")
            sT_SPName = "ESPIRIT... PARTE 5 / 5"

            oSqlFileStore = New List(Of String)
            oSqlFileStore = SplitGO(My.Resources.sp_Create_Store_Procedures5, oSqlFileStore)

            For Each sSqlCmd As String In oSqlFileStore
                If sSqlCmd.Trim <> String.Empty Then
                    SqlHelper.ExecuteNonQuery(sSqlCmd, CONFIG.SystemConnectionString)
                End If
            Next

            '---------------------------
            '---------------------------  Estableciendo mapeo de campos.
            '---------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Historicos DT.")
            sT_SPName = "Historicos DT"
            ' This call goes through GetTableFromStoredProcedure with the shared ht_Resultados,
            ' and the returned table is not kept, so only the procedure's effect on the database
            ' matters here. It is the first of three named procedures, all run after every script
            ' batch.
            SqlHelper.GetTableFromStoredProcedure("sp_IntegraCamposHistoricos_",
                                                  ht_Resultados,
                                                  CONFIG.SystemConnectionString)

            '---------------------------
            '------------------------  Creando indices.
            '---------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Integra Indices.")
            sT_SPName = "Integra Indices"
            ' Index generation runs after the field-mapping procedure and before new-field values
            ' are filled.
            SqlHelper.GetTableFromStoredProcedure("sp_GeneraIndicesEspirit_",
                                                  ht_Resultados,
                                                  CONFIG.SystemConnectionString)

            '---------------------------
            '------------------------  Creando valores iniciales en campos nuevos.
            '---------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Integra Valores.")
            sT_SPName = "Integra Valores"
            ' This is the last of the three named procedures, filling initial values once the
            ' mapping and index steps have finished.
            SqlHelper.GetTableFromStoredProcedure("sp_IntegraValoresCamposNuevosEspirit_",
                                                  ht_Resultados,
                                                  CONFIG.SystemConnectionString)

            '---------------------------
            '------------------------  Creando Menu ESPIRIT.
            '---------------------------
            SplashScreenManager.Default.SetWaitFormDescription("ESPIRIT Creando Menu Estandar.")
            sT_SPName = "Menu Estadar"
            ' The menu steps come last, after all database objects are in place. The wait-form
            ' text set here stays on screen during the ribbon step too, because no new text is set
            ' for it.
            VerifyEspiritMenu()

            '---------------------------
            '------------------------  Creando menu de Reportes.
            '---------------------------
            sT_SPName = "Menu Ribbon"
            ' Only the step label changes for the ribbon menu, so an error here is reported as
            ' "Menu Ribbon".
            CreaMenuRibbon()


            'Cerrando.
            SplashScreenManager.CloseForm()

        Catch oEx As Exception

            'Cerrando.
            SplashScreenManager.CloseForm()

            ' The message joins the method name, the stage label and the original message. For
            ' example, a failure in the second drop resource reads
            ' "CLS_CHKEspiritBAL.InsertProcessDefault: -- BORRAR Store Procedures 2/2 -- "
            ' followed by the error text.
            Dim sT_ErrorDesc As String = String.Format("CLS_CHKEspiritBAL.InsertProcessDefault: -- {0} -- {1}", sT_SPName, oEx.Message)
            Console.WriteLine(sT_ErrorDesc)
            ' The new exception carries only that text and does not wrap the caught exception, so
            ' callers get the stage and message but not the original exception type.
            Throw New Exception(sT_ErrorDesc)
        End Try


    End Sub

    ''' <summary>
    ''' Splits a T-SQL script into batches at each carriage return plus line feed followed by GO,
    ''' appends them to Scripts and returns that same list. It recurses once per separator and adds
    ''' the tail at the end, so a script with n separators yields n + 1 entries, some of which may
    ''' be empty.
    ''' </summary>
    Private Function SplitGO(ByVal oScript As String, ByVal Scripts As List(Of String)) As List(Of String)
        Dim nGO As Integer = 0
        Dim newScript As String = String.Empty

        ' InStr is 1-based and returns 0 when the text is absent, so a non-zero result means a
        ' separator exists. nGO then holds the position of the carriage return that starts it.
        If InStr(oScript, String.Format("{0}GO", vbCrLf)) Then
            nGO = InStr(oScript, String.Format("{0}GO", vbCrLf))
            If nGO > 0 Then
                ' Substring is 0-based, so length nGO - 1 takes everything before the carriage
                ' return. For example, for "A" CR LF "GO" CR LF "B", InStr returns 2 and the first
                ' batch is "A" (trimmed).
                newScript = oScript.Substring(0, nGO - 1).Trim
                Scripts.Add(newScript)
            End If

            ' Skips the four separator characters CR, LF, G and O. With nGO = 2, the remainder
            ' starts at index 5 and is CR LF "B", which is then searched again for the next
            ' separator.
            Dim nextScript As String = oScript.Substring(nGO + 3)
            SplitGO(nextScript, Scripts)
        Else
            ' The tail with no further separator is added without trimming, unlike the earlier
            ' batches; in the example it is CR LF "B". A script with no separator at all becomes a
            ' single batch.
            Scripts.Add(oScript)
        End If

        ' Returns the caller's own list, now holding the new batches after any entries it already
        ' had.
        Return Scripts
    End Function

    ''' <summary>
    ''' Ensures default subsets exist, first for calculation types and then for calculation
    ''' concepts, by calling GetOrCreateDefaultSubset on a new business object of each class.
    ''' </summary>
    Private Sub InsertaSubSetDefault()


        Dim oCLS_TipoCalculoBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_TipoCalculoBAL()
        oCLS_TipoCalculoBAL.GetOrCreateDefaultSubset()

        Dim oCLS_ConceptosCalculoBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_ConceptosCalculoBAL()
        oCLS_ConceptosCalculoBAL.GetOrCreateDefaultSubset()

    End Sub
    ''' <summary>
    ''' Hands default record insertion to the calculation-type business class; this method inserts
    ''' nothing else itself.
    ''' </summary>
    Private Sub InsertaRegistrosDefault()

        Dim oCLS_TipoCalculoBAL As New LORVAVEX.Espirit.BusinessLayer.CLS_TipoCalculoBAL()
        oCLS_TipoCalculoBAL.InsertaRegistrosDefault()

    End Sub
#End Region

End Class
End Namespace
