' Reads and writes the concept catalog through stored procedures on the system connection string.
' The properties hold the attributes of one concept's capture. InsertCatalogoConceptosByConcepto
' sends them, together with the key and the other properties of the class, as named parameters.
' The shared functions return the catalog as DataTables. Every call goes through Catalogo, which
' opens its own connection, runs one procedure and hands back whatever rows it returns.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' The concept catalog as the concept screens of CAPTURAS_INVERT keep it (NC510010 lists it, NC510011
''' adds and edits a concept): each attribute of the capture, and the declaration (DEM) line the
''' concepts point at.
''' </summary>
Partial Public Class CLS_CONCEPTO

    ''' <summary>
    ''' The string attributes start as empty strings rather than Nothing, so the insert sends a
    ''' string for each of them even when the capture never set one.
    ''' </summary>
    Public Property Estado As String = ""
    Public Property Finiquitos As String = ""
    Public Property Variabilidad As String = ""
    Public Property texto_cap1 As String = ""
    Public Property texto_cap2 As String = ""
    Public Property texto_cap3 As String = ""
    Public Property Saldos As String = ""
    Public Property Resta As String = ""
    Public Property CtaCargo As String = ""
    Public Property CtaCredito As String = ""
    ''' <summary>
    ''' The numeric attributes are not initialized, so an unset one is sent to the procedure as 0.
    ''' </summary>
    Public Property ExPesos As Double
    Public Property ExSM As Double
    Public Property seImprime As String = ""
    Public Property SeTotaliza As String = ""
    Public Property DEMRenglon As Integer
    Public Property DEMRubro As String = ""
    Public Property EGPGrupo As Integer
    Public Property GastosAusentismo As String = ""
    Public Property AplicaPSN As String = ""
    Public Property AplicaIETU As String = ""
    Public Property RefCruzada As String = ""
    Public Property CapturasCeros As String = ""
    Public Property ReferenciaSAT As String = ""
    Public Property AplicaPoliza As String = ""
    Public Property AplicaNomina As String = ""
    Public Property AplicaPtu As String = ""
    Public Property AplicaAguinaldo As String = ""
    Public Property AplicaFondoAhorro As String = ""
    Public Property AplicaEspecial As String = ""
    Public Property AplicaContingencia As String = ""
    Public Property AplicaEspecial2 As String = ""
    Public Property CriterioCalculo As String = ""
    Public Property Rec_NOM As String = ""
    Public Property Rec_PA As String = ""
    Public Property Rec_SIN As String = ""
    Public Property Categoria As String = ""
    Public Property AplicaDepto As String = ""
    Public Property Auxiliar1 As String = ""
    Public Property Auxiliar2 As String = ""
    Public Property Desglozar As String = ""
    Public Property TopeCap1 As Double
    Public Property TopeCap2 As Double
    Public Property TopeCap3 As Double
    Public Property Segmento_Finiquito As Integer
    Public Property RefNeg As String = ""
    Public Property ExentoUMA As String = ""
    Public Property Atnom As String = ""
    Public Property Atfin As String = ""

    ''' <summary>The whole catalog with every attribute (CLAVE_CONCEPTO, DESCRIPCION, CATEGORIA, CONCEPTO_PDC, CTA_CARGO, …).</summary>
    Public Shared Function GetCatalogoConceptosTodos() As DataTable
        ' This runs without parameters, so the procedure alone decides which rows and columns come
        ' back.
        Return Catalogo("sp_CLS_CONCEPTO_GetCatalogoConceptosTodos_")
    End Function

    ''' <summary>The concept with the key and every attribute its capture shows (none when there is no such concept).</summary>
    Public Shared Function GetCatalogoConceptosByConcepto(ByVal Clave As String) As DataTable
        ' When no concept has the key, the table comes back with no rows instead of raising an
        ' error.
        Return Catalogo("sp_CLS_CONCEPTO_GetCatalogoConceptosByConcepto_", New SqlParameter("@CLAVE_CONCEPTO", Clave))
    End Function

    ''' <summary>Points each concept's declaration line (dbDEMCONFIG) at the line and the taxed or exempt part its capture names.</summary>
    Public Shared Sub ActualizaReferenciaDEM_()
        ' The DataTable that Catalogo fills is discarded, so the procedure runs only for its
        ' effect on the database.
        Catalogo("sp_CLS_CONCEPTO_ActualizaReferenciaDEM_")
    End Sub

    ''' <summary>Adds the concept (Clave), or changes it when it exists, with every attribute of the capture.</summary>
    Public Sub InsertCatalogoConceptosByConcepto()
        ' Parameters are matched to the procedure by name, not by position. Several names differ
        ' from their property, for example CtaCredito goes to @CTA_ABONO, Finiquitos to @FINIQUITO
        ' and seImprime to @IMPRESION. Renaming either side therefore means checking the pairing
        ' here.
        Catalogo("sp_CLS_CONCEPTO_InsertCatalogoConceptosByConcepto_", New SqlParameter("@CLAVE_CONCEPTO", Clave), New SqlParameter("@DESCRIPCION", Descripcion),
                 New SqlParameter("@CONCEPTO_PDC", TipoConcepto), New SqlParameter("@ORDEN", Orden), New SqlParameter("@FRECUENCIA", Frecuencia),
                 New SqlParameter("@REGLAMENTO", Reglamento), New SqlParameter("@APLICA_FINIQUITO", AplicaFiniquito), New SqlParameter("@CLASE", ClaseCon),
                 New SqlParameter("@PS_FISCAL", PS_Fiscal), New SqlParameter("@APLICA_UMA", AplicaUma),
                 New SqlParameter("@TEXTO_CAP1", texto_cap1), New SqlParameter("@TEXTO_CAP2", texto_cap2), New SqlParameter("@TEXTO_CAP3", texto_cap3),
                 New SqlParameter("@ESTADO", Estado), New SqlParameter("@FINIQUITO", Finiquitos), New SqlParameter("@VARIABILIDAD", Variabilidad),
                 New SqlParameter("@SALDOS", Saldos), New SqlParameter("@RESTA", Resta), New SqlParameter("@CTA_CARGO", CtaCargo),
                 New SqlParameter("@CTA_ABONO", CtaCredito), New SqlParameter("@EX_PESOS", ExPesos), New SqlParameter("@EX_SM", ExSM),
                 New SqlParameter("@IMPRESION", seImprime), New SqlParameter("@TOTALIZA", SeTotaliza), New SqlParameter("@RENGLONDEM", DEMRenglon),
                 New SqlParameter("@RUBRODEM", DEMRubro), New SqlParameter("@EGPGRUPO", EGPGrupo), New SqlParameter("@GTOAUSE", GastosAusentismo),
                 New SqlParameter("@APLICA_PSN", AplicaPSN), New SqlParameter("@APLICA_IETU", AplicaIETU), New SqlParameter("@REF_CRUZADA", RefCruzada),
                 New SqlParameter("@CAPTURAS_CEROS", CapturasCeros), New SqlParameter("@REFERENCIA_SAT", ReferenciaSAT), New SqlParameter("@APLICA_POLIZA", AplicaPoliza),
                 New SqlParameter("@APLICAR_NOMINA", AplicaNomina), New SqlParameter("@APLICAR_PTU", AplicaPtu), New SqlParameter("@APLICAR_AGUINALDO", AplicaAguinaldo),
                 New SqlParameter("@APLICAR_FONDOAHORRO", AplicaFondoAhorro), New SqlParameter("@APLICAR_ESPECIAL", AplicaEspecial), New SqlParameter("@APLICA_CONTINGENCIA", AplicaContingencia),
                 New SqlParameter("@APLICA_ESPECIAL2", AplicaEspecial2), New SqlParameter("@CRITERIO_CALCULO", CriterioCalculo), New SqlParameter("@REC_NOM", Rec_NOM),
                 New SqlParameter("@REC_PA", Rec_PA), New SqlParameter("@REC_SIN", Rec_SIN), New SqlParameter("@CATEGORIA", Categoria),
                 New SqlParameter("@APLICA_DEPTO", AplicaDepto), New SqlParameter("@AUXILIAR1", Auxiliar1), New SqlParameter("@AUXILIAR2", Auxiliar2),
                 New SqlParameter("@DESGLOZAR", Desglozar), New SqlParameter("@TOPECAP1", TopeCap1), New SqlParameter("@TOPECAP2", TopeCap2),
                 New SqlParameter("@TOPECAP3", TopeCap3), New SqlParameter("@SEGMENTO_FINIQUITO", Segmento_Finiquito), New SqlParameter("@REF_NEG", RefNeg),
                 New SqlParameter("@EXENTO_UMA", ExentoUMA), New SqlParameter("@AT_NOM", Atnom), New SqlParameter("@AT_FIN", Atfin))
    End Sub

    ''' <summary>
    ''' ParamArray lets the callers that take no input pass nothing, and Parametros is then an empty
    ''' array. Every caller builds new SqlParameter objects on each call, because the parameters are
    ''' attached to a new command each time.
    ''' </summary>
    Private Shared Function Catalogo(ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' CommandTimeout is counted in seconds, so 30000 allows a procedure to run for more
            ' than eight hours before the call fails.
            Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
            ' A SqlParameter can belong to only one command's collection at a time, so reusing a
            ' parameter object across calls would make this line throw.
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                ' Fill opens the closed connection itself and closes it when done. The Using
                ' blocks dispose the adapter and the connection even when the procedure fails, and
                ' the SqlException then reaches the caller.
                da.Fill(dt)
            End Using
        End Using
        ' The table is disconnected data, so it stays readable after the connection has been
        ' disposed.
        Return dt
    End Function
End Class
End Namespace
