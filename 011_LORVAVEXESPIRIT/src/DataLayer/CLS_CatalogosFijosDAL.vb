' Gives each fixed catalog table its own Data Access Layer class. Every class here only passes one
' table name to the CLS_CatalogoFijoDAL constructor, which stores it in TableName. All behaviour
' comes from the base class, which creates the structure through the stored procedure named
' sp_CreaEstructura_ followed by that name. The name string is used verbatim, so its spelling and
' case decide which procedure runs. Each name here is also spelled the same as a Case label in
' GetDataFijo, so one string can pick both the table's procedure and its built-in data.
Namespace DataLayer

    ' The Data Access Layers of the fixed catalogs, one a table (the names the installer loads).

    Public Class CLS_dbCON_CONFIGDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' The table name is the only state of an instance and is read-only, so one instance
            ' always addresses one table; this one calls sp_CreaEstructura_dbCON_CONFIG.
            MyBase.New("dbCON_CONFIG")
        End Sub
    End Class

    Public Class CLS_dbDEMCONFIGDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbDEMCONFIG")
        End Sub
    End Class

    Public Class CLS_dbDEMRENGLONDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbDEMRENGLON")
        End Sub
    End Class

    Public Class CLS_dbFESTIVOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbFESTIVOS")
        End Sub
    End Class

    Public Class CLS_dbINSTITUCIONESDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbINSTITUCIONES")
        End Sub
    End Class

    Public Class CLS_dbMETODOPAGODAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbMETODOPAGO")
        End Sub
    End Class

    Public Class CLS_dbMODOOPERACIONDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbMODOOPERACION")
        End Sub
    End Class

    Public Class CLS_dbORIGENRECURSOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbORIGENRECURSOS")
        End Sub
    End Class

    Public Class CLS_dbPERCDEDUSATDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbPERCDEDUSAT")
        End Sub
    End Class

    Public Class CLS_dbPOLIZA_PATHDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' The class name is upper-case, but the table name keeps the mixed case
            ' "dbPOLIZA_Path", giving sp_CreaEstructura_dbPOLIZA_Path. GetDataFijo's Case label
            ' uses the same mixed case, so a case change here has to be matched there.
            MyBase.New("dbPOLIZA_Path")
        End Sub
    End Class

    Public Class CLS_dbRECIBOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbRECIBOS")
        End Sub
    End Class

    Public Class CLS_dbREFUNICADAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbREFUNICA")
        End Sub
    End Class

    Public Class CLS_dbREGIMENCONTRATADAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbREGIMENCONTRATA")
        End Sub
    End Class

    Public Class CLS_dbREGIMENFISCALSATDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbREGIMENFISCALSAT")
        End Sub
    End Class

    Public Class CLS_dbRESPALDOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbRESPALDOS")
        End Sub
    End Class

    Public Class CLS_dbSTPSOCUPACIONESDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' The name is in mixed case ("dbSTPSOcupaciones"), as are dbSTPSTematicas and
            ' dbSTPSProbatorios below; keep that case when editing.
            MyBase.New("dbSTPSOcupaciones")
        End Sub
    End Class

    Public Class CLS_dbSTPSTEMATICASDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbSTPSTematicas")
        End Sub
    End Class

    Public Class CLS_dbTABLASISRDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbTABLASISR")
        End Sub
    End Class

    Public Class CLS_dbTIPOPAGODAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' The class name says TIPOPAGO, but the table passed is dbTIPOSPAGO, with an S, so
            ' CreaEstructura calls sp_CreaEstructura_dbTIPOSPAGO. Search by the table string, not
            ' the class name.
            MyBase.New("dbTIPOSPAGO")
        End Sub
    End Class

    Public Class CLS_dbTIPOSCONTRATOSSATDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbTIPOSCONTRATOSSAT")
        End Sub
    End Class

    Public Class CLS_dbTIPOSJORNADASDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbTIPOSJORNADAS")
        End Sub
    End Class

    Public Class CLS_dbTITULOSREDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbTITULOSRE")
        End Sub
    End Class

    Public Class CLS_dbUMADAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbUMA")
        End Sub
    End Class

    Public Class CLS_dtCRITERIOSISRDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dtCRITERIOSISR")
        End Sub
    End Class

    Public Class CLS_dtENC_ESCOLARIDADDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dtENC_ESCOLARIDAD")
        End Sub
    End Class

    Public Class CLS_dtENTIDADESDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dtENTIDADES")
        End Sub
    End Class

    Public Class CLS_dtRAMAIMSSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dtRAMAIMSS")
        End Sub
    End Class

    Public Class CLS_dtSECUELASDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dtSECUELAS")
        End Sub
    End Class

    Public Class CLS_dtTPORIESGODAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' "dtTPoRIESGO" has a lower-case o in the middle, while the class name is all
            ' upper-case; the string, not the class name, forms the procedure name.
            MyBase.New("dtTPoRIESGO")
        End Sub
    End Class

    Public Class CLS_dbCATRESPALDOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbCATRESPALDOS")
        End Sub
    End Class

    Public Class CLS_dbCAT_BANCOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' dbCAT_BANCOS and dbCAT_BANCOS_SAT below are separate tables, each with its own
            ' procedure, although one name is a prefix of the other.
            MyBase.New("dbCAT_BANCOS")
        End Sub
    End Class

    Public Class CLS_dbCAMPOS_DEMDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbCAMPOS_DEM")
        End Sub
    End Class

    Public Class CLS_dbCAT_BANCOS_SATDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbCAT_BANCOS_SAT")
        End Sub
    End Class

    Public Class CLS_dbCATEGORIASNOMINADAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbCATEGORIASNOMINA")
        End Sub
    End Class

    Public Class CLS_dbCODIGOSPOSTALESDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            MyBase.New("dbCODIGOSPOSTALES")
        End Sub
    End Class

    Public Class CLS_dbSTPSOPROBATORIOSDAL
        Inherits CLS_CatalogoFijoDAL
        Public Sub New()
            ' "dbSTPSProbatorios" differs in case from the class name CLS_dbSTPSOPROBATORIOSDAL,
            ' which also has an extra O; the procedure called is
            ' sp_CreaEstructura_dbSTPSProbatorios.
            MyBase.New("dbSTPSProbatorios")
        End Sub
    End Class
End Namespace
