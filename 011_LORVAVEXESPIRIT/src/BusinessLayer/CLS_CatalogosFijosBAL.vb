' Gives each fixed catalog a business object whose only work is to create its structure: every
' subclass constructor builds its own data-layer object and hands it to the base, and
' CreaEstructura forwards the call to it and rewraps any failure.
Imports LORVAVEX.ESPIRIT.DataLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Only forwards structure creation to its data-layer object: the fixed catalogs that the
    ''' installer creates besides those of their own files (CLS_dbFESTIVOSBAL, ...).
    ''' </summary>
    Public MustInherit Class CLS_CatalogoFijoBAL
        ''' <summary>
        ''' Set once through the protected constructor; which catalog gets created depends only on
        ''' the DAL object a subclass passes here.
        ''' </summary>
        Private ReadOnly m_EntityObjectDAL As CLS_CatalogoFijoDAL

        Protected Sub New(ByVal EntityObjectDAL As CLS_CatalogoFijoDAL)
            m_EntityObjectDAL = EntityObjectDAL
        End Sub

        Public Sub CreaEstructura()
            Try
                m_EntityObjectDAL.CreaEstructura()
            Catch ex As Exception
                ' The message is prefixed with the runtime class, so a failure in
                ' CLS_dbCAT_BANCOSBAL reads "CLS_dbCAT_BANCOSBAL.CreaEstructura: ...", and the
                ' original exception is kept as the inner one.
                Throw New Exception(String.Format("{0}.CreaEstructura: {1}", Me.GetType.Name, ex.Message), ex)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' The subclasses below differ only in the DAL object they create.
    ''' </summary>
    Public Class CLS_dbCATRESPALDOSBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCATRESPALDOSDAL)
        End Sub
    End Class

    Public Class CLS_dbCAT_BANCOSBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCAT_BANCOSDAL)
        End Sub
    End Class

    Public Class CLS_dbCAMPOS_DEMBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCAMPOS_DEMDAL)
        End Sub
    End Class

    Public Class CLS_dbCAT_BANCOS_SATBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCAT_BANCOS_SATDAL)
        End Sub
    End Class

    Public Class CLS_dbCATEGORIASNOMINABAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCATEGORIASNOMINADAL)
        End Sub
    End Class

    Public Class CLS_dbCODIGOSPOSTALESBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbCODIGOSPOSTALESDAL)
        End Sub
    End Class

    Public Class CLS_dbSTPSOPROBATORIOSBAL
        Inherits CLS_CatalogoFijoBAL
        Public Sub New()
            MyBase.New(New CLS_dbSTPSOPROBATORIOSDAL)
        End Sub
    End Class
End Namespace
