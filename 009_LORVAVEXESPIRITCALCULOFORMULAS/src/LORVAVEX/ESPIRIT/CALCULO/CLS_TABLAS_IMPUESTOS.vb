Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' One bracket of a tax table (TABLAS_IMPUESTOS): the monthly income tax table ("113"), the
''' subsidy table ("114"), the employment credit table ("115"), and the tables of each period
''' length, keyed "113-" or "115-" and the period's Tabla_Ispt code.
''' </summary>
Public Class CLS_TABLAS_IMPUESTOS

    Public Property LimiteInferior As Double
    Public Property LimiteSuperior As Double
    Public Property CuotaFija As Double
    ''' <summary>The rate on the excess over LimiteInferior, in percent.</summary>
    Public Property Excedente As Double

    Public Shared Function GetTablaImpuestos113(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("113", Base)
    End Function

    Public Shared Function GetTablaImpuestos114(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("114", Base)
    End Function

    Public Shared Function GetTablaImpuestos115(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("115", Base)
    End Function

    ''' <summary>The same tables for a fortnight (the period's Tabla_Ispt "55"); the subsidy table has one form only.</summary>
    Public Shared Function GetTablaImpuestos113Q(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("113-55", Base)
    End Function

    Public Shared Function GetTablaImpuestos114Q(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("114", Base)
    End Function

    Public Shared Function GetTablaImpuestos115Q(ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return GetRenglon("115-55", Base)
    End Function

    ''' <summary>The highest employment credit of the monthly table ("115").</summary>
    Public Shared Function GetTopeCRED() As Double
        Dim dt As DataTable = Consulta("SELECT MAX(CUOTA_FIJA) AS TOPE FROM TABLAS_IMPUESTOS WHERE TABLA = @TABLA", New SqlParameter("@TABLA", "115"))
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("TOPE")) Then Return 0
        Return CDbl(dt.Rows(0)("TOPE"))
    End Function

    ''' <summary>
    ''' The bracket of the table whose limits hold the base; a base under every bracket gives a
    ''' bracket of zeros.
    ''' </summary>
    Public Shared Function GetRenglon(ByVal Tabla As String, ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Dim dt As DataTable = Consulta("SELECT LIMITE_INFERIOR, LIMITE_SUPERIOR, CUOTA_FIJA, EXCEDENTE FROM TABLAS_IMPUESTOS " &
                                       "WHERE TABLA = @TABLA AND LIMITE_INFERIOR <= @BASE ORDER BY LIMITE_INFERIOR DESC",
                                       New SqlParameter("@TABLA", Tabla), New SqlParameter("@BASE", Base))
        Dim renglon As New CLS_TABLAS_IMPUESTOS
        If dt.Rows.Count > 0 Then
            With dt.Rows(0)
                renglon.LimiteInferior = CDbl(.Item("LIMITE_INFERIOR"))
                renglon.LimiteSuperior = CDbl(.Item("LIMITE_SUPERIOR"))
                renglon.CuotaFija = CDbl(.Item("CUOTA_FIJA"))
                renglon.Excedente = CDbl(.Item("EXCEDENTE"))
            End With
        End If
        Return renglon
    End Function

    Private Shared Function Consulta(ByVal Query As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Dim cmd As New SqlCommand(Query, cn)
            cmd.Parameters.AddRange(Parametros)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

End Class
End Namespace
