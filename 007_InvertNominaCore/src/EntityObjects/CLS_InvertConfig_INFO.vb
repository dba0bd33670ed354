Namespace EntityObjects
    ''' <summary>
    ''' The import settings of InvertNomina (table dbINVERTCONFIG): where receipts come from
    ''' (Origin: XML, RECIBONET, AUDITANET or GUARDATA; the project IdProject), the folders of an XML
    ''' import and whether the automatic import runs.
    ''' </summary>
    Public Class CLS_InvertConfig_INFO
        Public Property IdProject As Integer
        Public Property Origin As String = String.Empty
        Public Property TypeImport As String = String.Empty
        Public Property InputPath As String = String.Empty
        Public Property OutputPath As String = String.Empty
        Public Property MoveFile As Boolean
        Public Property ProcessAutomatic As Boolean
        Public Property ProcessYear As Integer
        Public Property processMonth As Integer
        ''' <summary>Yearly totals sheets carry the SAT key of each concept (CLAVE_SAT).</summary>
        Public Property ClavesAT As Boolean
    End Class
End Namespace
