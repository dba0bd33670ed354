Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.REPRH
''' <summary>
''' What the payroll calculation reads of a period besides its dates and flags: its type (NOMINA,
''' AGUINALDO, PTU …), frequency, fiscal year and sequence, loaded from the SIST connection.
''' </summary>
Partial Public Class CLS_PERIODO

  Public Property Tipo_Periodo As String = "NOMINA"
  Public Property Categoria As String = ""
  Public Property Ejercicio As Integer
  Public Property Bimestre As Integer
  Public Property Tabla_Ispt As String = ""
  Public Property Incluye_Bajas As String = ""
  Public Property SecuenciaActual As Integer
  Public Property SecuenciasMes As Integer
  Public Property PeriodosBimestre As Integer
  Public Property Dias_Bim As Integer
  Public Property Dias_Mes As Integer
  Public Property Aplica_Subs As Boolean
  Public Property IsBisiesto As Boolean

  Public ReadOnly Property IsMesInicio As Boolean
    Get
      Return MesInicio
    End Get
  End Property

  Public ReadOnly Property IsMesFin As Boolean
    Get
      Return MesFin
    End Get
  End Property

  Public ReadOnly Property IsBimestreInicio As Boolean
    Get
      Return BimestreInicio
    End Get
  End Property

  Public ReadOnly Property IsBimestreFin As Boolean
    Get
      Return BimestreFin
    End Get
  End Property

  Public ReadOnly Property IsAnioInicio As Boolean
    Get
      Return AnioInicio
    End Get
  End Property

  Public ReadOnly Property IsAnioFin As Boolean
    Get
      Return AnioFin
    End Get
  End Property

  Public ReadOnly Property IsEspecial As Boolean
    Get
      Return Especial
    End Get
  End Property

  Public ReadOnly Property IsEspecial2 As Boolean
    Get
      Return Tipo_Periodo.Trim = "ESPECIAL 2"
    End Get
  End Property

  Public ReadOnly Property IsPtu As Boolean
    Get
      Return Tipo_Periodo.Trim = "PTU"
    End Get
  End Property

  Public ReadOnly Property IsAguinaldo As Boolean
    Get
      Return Tipo_Periodo.Trim = "AGUINALDO"
    End Get
  End Property

  Public ReadOnly Property IsFondoAhorro As Boolean
    Get
      Return Tipo_Periodo.Trim = "FONDO DE AHORRO"
    End Get
  End Property

  ''' <summary>The period with this key, or Nothing when none has it.</summary>
  Public Shared Function GetPeriodoByClave(ClavePeriodo As String) As CLS_PERIODO
    Return GetPeriodo("sp_CLS_PERIODO_GetPeriodoByClave_", New SqlParameter("@CLAVE_PERIODO", ClavePeriodo.Trim))
  End Function

  ''' <summary>The period with this key in a company, or Nothing when none has it.</summary>
  Public Shared Function GetPeriodoByClaveEmpresa(ClavePeriodo As String, CveEmpresa As String) As CLS_PERIODO
    Return GetPeriodo("sp_CLS_PERIODO_GetPeriodoByClaveEmpresa_", New SqlParameter("@CLAVE_PERIODO", ClavePeriodo.Trim), New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim))
  End Function

  ''' <summary>The open period of a payroll type in a company.</summary>
  Public Shared Function GetPeriodoByTipoNominaByCveEmpresa(TipoNomina As String, CveEmpresa As String) As CLS_PERIODO
    Return GetPeriodo("sp_CLS_PERIODO_GetPeriodoByTipoNominaByCveEmpresa_", New SqlParameter("@TIPONOMINA", TipoNomina.Trim), New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim))
  End Function

  ''' <summary>The period of the payroll type that holds the date, in the company of the worker in calculation.</summary>
  Public Shared Function GetPeriodoByFecha(TipoNomina As String, Fecha As Date) As CLS_PERIODO
    Return GetPeriodoByFechaEmpresa(TipoNomina, Fecha, gPARAMS02.ClaveCompania)
  End Function

  ''' <summary>
  ''' The period of a payroll type in a company that holds the date. When none holds it, a period with
  ''' no key, as CLS_FINIQUITO.CalculoFiniquito checks before it aborts, and no accumulation month, so
  ''' that NC620010_01's monthly totals stay at zero.
  ''' </summary>
  Public Shared Function GetPeriodoByFechaEmpresa(TipoNomina As String, Fecha As Date, CveEmpresa As String) As CLS_PERIODO
    Return If(GetPeriodo("sp_CLS_PERIODO_GetPeriodoByFechaEmpresa_", New SqlParameter("@TIPONOMINA", TipoNomina.Trim), New SqlParameter("@FECHA", Fecha), New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)),
              New CLS_PERIODO With {.MesAcumula = 0})
  End Function

  ''' <summary>
  ''' Runs the procedure on the SIST connection and fills a period from the first row, each column
  ''' into the property of its name. No row returns Nothing; an error is shown and returns Nothing.
  ''' </summary>
  Private Shared Function GetPeriodo(Procedimiento As String, ParamArray Parametros() As SqlParameter) As CLS_PERIODO
    Try
      Dim dt As New DataTable
      Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim cmd As New SqlCommand(Procedimiento, cn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30000}
        cmd.Parameters.AddRange(Parametros)
        Using da As New SqlDataAdapter(cmd)
          da.Fill(dt)
        End Using
      End Using
      If dt.Rows.Count = 0 Then Return Nothing
      Dim p As New CLS_PERIODO
      For Each col As DataColumn In dt.Columns
        If Not IsDBNull(dt.Rows(0)(col)) Then CallByName(p, col.ColumnName, CallType.Let, dt.Rows(0)(col))
      Next
      Return p
    Catch ex As Exception
      MessageBox.Show("CLS_PERIODO." & Procedimiento & " : " & ex.Message)
    End Try
  End Function

End Class
End Namespace
