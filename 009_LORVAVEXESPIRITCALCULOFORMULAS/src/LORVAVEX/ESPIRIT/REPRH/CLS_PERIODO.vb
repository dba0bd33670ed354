' Holds one payroll period (dates, cut-off dates, day count, start and end flags for month,
' bimester and year, a special flag, an accumulation month and a payroll type) and provides shared
' lookups that return periods, period catalogues and concept lists. Data comes from two places:
' stored procedures on the gCONFIG.CONN_STRING_SIST connection, read into DataTables through a
' SqlDataAdapter, and inline SQL on gCONFIG.CONN_STRING_BOOK run through
' SqlHelper.ExecuteDatatable. The three period loaders share one mapping: the first result row is
' copied into a new instance, 'SI'/'S' text columns become booleans, and a Spanish month name
' becomes a month number. GetPeriodoByTipoNominaFromBook_ only finds a period key and then calls
' GetPeriodoByClaveFromBook_ to build the object. Every lookup catches its own exceptions, shows a
' message box and returns Nothing, or 0 for the delete call.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports Interfases.Exportar
Imports Conexiones
Namespace Global.LORVAVEX.ESPIRIT.REPRH
Partial Public Class CLS_PERIODO

#Region "Atributos_y_Propiedades"
  ''' <summary>
  ''' No loader here assigns this, so it stays 0 unless a caller sets it.
  ''' </summary>
  Private nID As Integer = 0
  Public Property Id() As Integer
    Get
      Return nID
    End Get
    Set(ByVal Value As Integer)
      nID = Value
    End Set
  End Property

  ''' <summary>
  ''' Loaded from detail column cve64 exactly as stored, without trimming;
  ''' GetPeriodoByTipoNominaFromBook_ trims it before reusing it as a lookup key.
  ''' </summary>
  Private cclave_periodo As String = ""
  Public Property Clave() As String
    Get
      Return cclave_periodo
    End Get
    Set(ByVal Value As String)
      cclave_periodo = Value
    End Set
  End Property

  ''' <summary>
  ''' Comes from fha64; GetPeriodoByFechaFromBook_ treats this and fha65 as inclusive bounds.
  ''' </summary>
  Private dfecha_i As Date
  Public Property FechaInicial() As Date
    Get
      Return dfecha_i
    End Get
    Set(ByVal Value As Date)
      dfecha_i = Value
    End Set
  End Property

  Private dfecha_f As Date
  Public Property FechaFinal() As Date
    Get
      Return dfecha_f
    End Get
    Set(ByVal Value As Date)
      dfecha_f = Value
    End Set
  End Property

  ''' <summary>
  ''' Cut-off range from fha538/fha539, copied directly; a NULL in either column cannot convert to
  ''' Date, so the loader lands in its Catch and returns Nothing.
  ''' </summary>
  Private dfechaCorte_i As Date
  Public Property FechaCorteInicial() As Date
    Get
      Return dfechaCorte_i
    End Get
    Set(ByVal Value As Date)
      dfechaCorte_i = Value
    End Set
  End Property

  Private dfechaCorte_f As Date
  Public Property FechaCorteFinal() As Date
    Get
      Return dfechaCorte_f
    End Get
    Set(ByVal Value As Date)
      dfechaCorte_f = Value
    End Set
  End Property

  ''' <summary>
  ''' Day count taken straight from detail column num48, not computed from the two dates.
  ''' </summary>
  Private ndias As Integer = 0
  Public Property Dias() As Integer
    Get
      Return ndias
    End Get
    Set(ByVal Value As Integer)
      ndias = Value
    End Set
  End Property

  ''' <summary>
  ''' Each of the seven flags is True only when its detail column, right-trimmed and upper-cased in
  ''' SQL, equals 'SI' or 'S': AnioInicio cve67, AnioFin cve68, MesInicio cve65, MesFin cve66,
  ''' BimestreInicio cve69, BimestreFin cve70, Especial cve71. For example 'si  ' gives True, while
  ''' 'NO', 'X' or NULL give False.
  ''' </summary>
  Private banio_inicio As Boolean = False
  Public Property AnioInicio() As Boolean
    Get
      Return banio_inicio
    End Get
    Set(ByVal Value As Boolean)
      banio_inicio = Value
    End Set
  End Property

  Private banio_fin As Boolean = False
  Public Property AnioFin() As Boolean
    Get
      Return banio_fin
    End Get
    Set(ByVal Value As Boolean)
      banio_fin = Value
    End Set
  End Property

  Private bmes_inicio As Boolean = False
  Public Property MesInicio() As Boolean
    Get
      Return bmes_inicio
    End Get
    Set(ByVal Value As Boolean)
      bmes_inicio = Value
    End Set
  End Property

  Private bmes_fin As Boolean = False
  Public Property MesFin() As Boolean
    Get
      Return bmes_fin
    End Get
    Set(ByVal Value As Boolean)
      bmes_fin = Value
    End Set
  End Property

  Private bbim_inicio As Boolean = False
  Public Property BimestreInicio() As Boolean
    Get
      Return bbim_inicio
    End Get
    Set(ByVal Value As Boolean)
      bbim_inicio = Value
    End Set
  End Property

  Private bbim_fin As Boolean = False
  Public Property BimestreFin() As Boolean
    Get
      Return bbim_fin
    End Get
    Set(ByVal Value As Boolean)
      bbim_fin = Value
    End Set
  End Property

  Private bespecial As Boolean = False
  Public Property Especial() As Boolean
    Get
      Return bespecial
    End Get
    Set(ByVal Value As Boolean)
      bespecial = Value
    End Set
  End Property

  ''' <summary>
  ''' A new instance starts at 1, but every loader overwrites it with 1 to 12 or with 0 when the
  ''' month name is not recognised.
  ''' </summary>
  Private nmes_acumula As Integer = 1
  Public Property MesAcumula() As Integer
    Get
      Return nmes_acumula
    End Get
    Set(ByVal Value As Integer)
      nmes_acumula = Value
    End Set
  End Property

  ''' <summary>
  ''' Set only by GetPeriodoActualFromBook_, from header column cve63; the key and date loaders
  ''' leave it at 0.
  ''' </summary>
  Private ntipo_nomina As Integer = 0
  Public Property TipoNomina() As Integer
    Get
      Return ntipo_nomina
    End Get
    Set(ByVal Value As Integer)
      ntipo_nomina = Value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Empty constructor; the field initialisers above provide the defaults.
  ''' </summary>
  Sub New()

  End Sub

#Region "Personalizadas"
  ''' <summary>
  ''' Runs the stored procedure with the trimmed company and payroll-type keys and returns its
  ''' result set as a DataTable, or Nothing after the error message.
  ''' </summary>
  Public Shared Function GetConceptosNoCalculados(CveEmpresa As String, TipoNomina As String) As DataTable

    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()

      cmd = New SqlCommand()
      cmd.Connection = cn
      ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours before the call is
      ' abandoned.
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CLS_CONCEPTOS_NoCalculados_"
      cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
      cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

      da = New SqlDataAdapter(cmd)
      ' Fill opens no connection of its own here because cn is already open; it reads every
      ' returned row into dt.
      da.Fill(dt)

      Return dt

    Catch ex As Exception
      MessageBox.Show("GetConceptosNoCalculados : " & ex.Message)
    Finally
      ' The Finally block runs after the Return as well, so each call opens and releases its own
      ' connection and nothing is kept between calls.
      cn.Close()
      If Not cmd Is Nothing Then cmd.Dispose()
      dt.Dispose()
      If Not da Is Nothing Then da.Dispose()
      cn.Dispose()

    End Try

  End Function


  ''' <summary>
  ''' Executes the delete procedure for one id by calling Fill, which runs the command and discards
  ''' any result set. Success returns 0, and after the Catch the function also ends with the Integer
  ''' default 0, so the message box is the only sign of failure.
  ''' </summary>
  Public Shared Function BorraConceptosNoCalculados(id As Integer) As Integer

    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()

      cmd = New SqlCommand()
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CLS_CONCEPTOS_BorraNoCalculados_"
      cmd.Parameters.Add("@ID", id)

      da = New SqlDataAdapter(cmd)
      da.Fill(dt)

      Return 0

    Catch ex As Exception
      MessageBox.Show("GetConceptosNoCalculados : " & ex.Message)
    Finally
      cn.Close()
      If Not cmd Is Nothing Then cmd.Dispose()
      dt.Dispose()
      If Not da Is Nothing Then da.Dispose()
      cn.Dispose()

    End Try

  End Function


#End Region


#Region "Personalizadas_BOOK"

  ''' <summary>
  ''' Lists each payroll-type header that has a current period key in txt61. The LEFT OUTER JOIN
  ''' keeps headers whose key has no matching detail row, and for those FECHA_I and FECHA_F come
  ''' back NULL.
  ''' </summary>
  Public Shared Function GetTipoNominasFromBook_() As DataTable
    Try
      Dim sSQL As String = "SELECT E.cve63 AS CLAVE_TIPO_NOMINA, E.txt60 AS descripcion, E.txt61 AS CLAVE_PERIODO, D.fha64 AS FECHA_I, D.fha65 AS FECHA_F " & _
                           "FROM dbo.dbENC46 E LEFT OUTER JOIN " & _
                           "dbo.dbDET46 D ON E.NUM_DOC = D.NUM_DOC AND E.txt61 = D.cve64 " & _
                           "WHERE(E.txt61 Is Not NULL)"

      ' When ExecuteDatatable throws, the Catch shows the message and the function ends without a
      ' Return, giving Nothing.
      Return SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
    Catch ex As Exception
      MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Returns every detail period with NUM_DOC &gt; 0 in any state, across all payroll types, with
  ''' no ordering requested.
  ''' </summary>
  Public Shared Function GetCatalogoPeriodosFromBook_() As DataTable
    Try
      Dim sSQL As String = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, " & _
                           "txt388 AS estado " & _
                           "FROM dbo.dbDET46 " & _
                           "WHERE (NUM_DOC > 0)"

      Return SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
    Catch ex As Exception
      MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same columns as the full catalogue, but keeps only rows whose state reads CERRADO; UPPER makes
  ''' the match ignore letter case.
  ''' </summary>
  Public Shared Function GetCatalogoPeriodosCerradosFromBook_() As DataTable
    Try
      Dim sSQL As String = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, " & _
                           "txt388 AS estado " & _
                           "FROM dbo.dbDET46 " & _
                           "WHERE (NUM_DOC > 0) and (UPPER(txt388) = 'CERRADO')"

      Return SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
    Catch ex As Exception
      MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Narrows the closed-period catalogue to one payroll type by joining detail rows to their header
  ''' on NUM_DOC. LEN(cve64) &gt; 3 drops keys of three characters or fewer. Quotes in the key are
  ''' doubled so it stays one SQL literal, for example O'B becomes 'O''B'.
  ''' </summary>
  Public Shared Function GetCatalogoPeriodosCerradosFromBook2_(CveTipoNom As String) As DataTable
    Try
      Dim sSQL As String = "SELECT dn.cve64 AS CLAVE_PERIODO, dn.fha64 AS fecha_inicial, dn.fha65 AS fecha_final, dn.num48 AS dias, " & _
                           "dn.txt388 AS estado " & _
                           "FROM dbENC46 tn inner join dbDET46 dn ON tn.NUM_DOC = dn.NUM_DOC " & _
                           "WHERE (tn.cve63 = '" & CveTipoNom.Trim.Replace("'", "''") & "') and (dn.NUM_DOC > 0) and (UPPER(dn.txt388) = 'CERRADO') and (LEN(cve64 ) > 3) "

      Return SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
    Catch ex As Exception
      MessageBox.Show("GetTipoNominasFromBook_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Builds the current period as the detail row whose key equals the header's txt61. The inner
  ''' join to dbENC45 through num49 drops any period without an accumulation-month record, and with
  ''' no ORDER BY the first row the server returns wins when several headers qualify.
  ''' </summary>
  Public Shared Function GetPeriodoActualFromBook_() As CLS_PERIODO
    Try
      Dim sSQL As String = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                           "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' " & _
                           "THEN 1 ELSE 0 END) AS especial," & _
                           "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion, E.cve63 AS tipo_nomina " & _
                           "FROM dbo.dbENC46 E INNER JOIN dbo.dbDET46 D " & _
                           "ON E.NUM_DOC=D.NUM_DOC AND E.txt61=D.cve64 INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC " & _
                           "WHERE(E.NUM_DOC > 0)"

      Dim dtcat As DataTable = SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
      ' No matching row leaves the If without a Return, so the caller gets Nothing.
      If Not dtcat Is Nothing AndAlso dtcat.Rows.Count > 0 Then
        With dtcat.Rows(0)
          Dim p As New CLS_PERIODO
          p.Clave = .Item("CLAVE_PERIODO")
          p.FechaInicial = .Item("fecha_inicial")
          p.FechaFinal = .Item("fecha_final")
          p.Dias = .Item("dias")
          ' The SQL CASE yields the Integer 1 or 0, which converts to True or False on assignment
          ' to the Boolean property.
          p.MesInicio = .Item("mes_inicia")
          p.MesFin = .Item("mes_final")
          p.BimestreInicio = .Item("bim_inicia")
          p.BimestreFin = .Item("bim_final")
          p.AnioInicio = .Item("anio_inicia")
          p.AnioFin = .Item("anio_final")
          p.Especial = .Item("especial")
          p.FechaCorteInicial = .Item("fecha_corte_i")
          p.FechaCorteFinal = .Item("fecha_corte_f")
          ' The header's payroll-type key is converted to Integer on assignment; this is the only
          ' loader that fills TipoNomina.
          p.TipoNomina = .Item("tipo_nomina")

          ' A NULL month substitutes 0, which becomes the string "0" and falls to Case Else, so
          ' MesAcumula is 0.
          Dim mesStr As String = IIf(Not IsDBNull(.Item("mes_acumulacion")), .Item("mes_acumulacion"), 0)
          mesStr = mesStr.Trim

          ' Only the twelve listed upper-case Spanish month names map to 1 through 12 after
          ' trimming. For example "MARZO   " trims to "MARZO" and gives 3, while any spelling not
          ' listed gives 0.
          Select Case mesStr

            Case "ENERO"
              p.MesAcumula = 1

            Case "FEBRERO"
              p.MesAcumula = 2

            Case "MARZO"
              p.MesAcumula = 3

            Case "ABRIL"
              p.MesAcumula = 4

            Case "MAYO"
              p.MesAcumula = 5

            Case "JUNIO"
              p.MesAcumula = 6

            Case "JULIO"
              p.MesAcumula = 7

            Case "AGOSTO"
              p.MesAcumula = 8

            Case "SEPTIEMBRE"
              p.MesAcumula = 9

            Case "OCTUBRE"
              p.MesAcumula = 10

            Case "NOVIEMBRE"
              p.MesAcumula = 11

            Case "DICIEMBRE"
              p.MesAcumula = 12

            Case Else
              p.MesAcumula = 0

          End Select

          Return p
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("GetPeriodoActualFromBook_: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The lookup takes the current period key of the header row for that payroll type and reloads it through
  ''' GetPeriodoByClaveFromBook_. Flags and MesAcumula therefore follow that method's rules, and
  ''' TipoNomina is left at 0 on this path.
  ''' </summary>
  Public Shared Function GetPeriodoByTipoNominaFromBook_(TipoNomina As String) As CLS_PERIODO

    Try
      Dim sSQL As String = "SELECT dbo.dbENC46.cve63 AS CLAVE_TIPO_NOMINA, " & _
                           "dbo.dbDET46.cve64 AS CLAVE_PERIODO, " & _
                           "dbo.dbDET46.fha64 AS fecha_inicial, " & _
                           "dbo.dbDET46.fha65 AS fecha_final, " & _
                           "dbo.dbDET46.num48 AS dias, " & _
                           "dbo.dbDET46.fha538 AS fecha_corte_i, " & _
                           "dbo.dbDET46.fha539 AS fecha_corte_f " & _
                           "FROM dbo.dbENC46 " & _
                           "INNER JOIN dbo.dbDET46 " & _
                           "ON dbo.dbENC46.NUM_DOC = dbo.dbDET46.NUM_DOC " & _
                           "AND dbo.dbENC46.txt61 = dbo.dbDET46.cve64 " & _
                           "WHERE(dbo.dbENC46.NUM_DOC > 0) AND (dbo.dbENC46.cve63 = '" & TipoNomina.Trim.Replace("'", "''") & "') "

      ' Only CLAVE_PERIODO of the first row is used; the dates selected here are not read.
      Dim dtcat As DataTable = SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
      If Not dtcat Is Nothing AndAlso dtcat.Rows.Count > 0 Then

        ' Reloading by key supplies the flags and accumulation month this query does not select.
        ' The result is Nothing if the key has no detail row with a dbENC45 match.
        Dim p As CLS_PERIODO = GetPeriodoByClaveFromBook_(Trim(dtcat.Rows(0)("CLAVE_PERIODO")))
        Return p

      End If
    Catch ex As Exception
      MessageBox.Show("GetPeriodoByTipoNomina_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Finds the period by key directly in the detail table without the header join, so it works for
  ''' any period and not only the current one. A dbENC45 record is still required, and TipoNomina
  ''' stays 0.
  ''' </summary>
  Public Shared Function GetPeriodoByClaveFromBook_(ClavePeriodo As String) As CLS_PERIODO
    Try
      Dim sSQL As String = "SELECT   D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                           "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' " & _
                           "THEN 1 ELSE 0 END) AS especial," & _
                           "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " & _
                           "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC " & _
                           "WHERE(D.NUM_DOC > 0) AND (D.cve64='" & ClavePeriodo.Trim.Replace("'", "''") & "')"

      Dim dtcat As DataTable = SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
      If Not dtcat Is Nothing AndAlso dtcat.Rows.Count > 0 Then
        ' If the same key appears in several detail documents, only the first returned row is
        ' used.
        With dtcat.Rows(0)
          Dim p As New CLS_PERIODO
          p.Clave = .Item("CLAVE_PERIODO")
          p.FechaInicial = .Item("fecha_inicial")
          p.FechaFinal = .Item("fecha_final")
          p.Dias = .Item("dias")
          p.MesInicio = .Item("mes_inicia")
          p.MesFin = .Item("mes_final")
          p.BimestreInicio = .Item("bim_inicia")
          p.BimestreFin = .Item("bim_final")
          p.AnioInicio = .Item("anio_inicia")
          p.AnioFin = .Item("anio_final")
          p.Especial = .Item("especial")
          p.FechaCorteInicial = .Item("fecha_corte_i")
          p.FechaCorteFinal = .Item("fecha_corte_f")

          ' Same month-name mapping as in GetPeriodoActualFromBook_: NULL or an unlisted name
          ' gives 0.
          Dim mesStr As String = IIf(Not IsDBNull(.Item("mes_acumulacion")), .Item("mes_acumulacion"), 0)
          mesStr = mesStr.Trim

          Select Case mesStr

            Case "ENERO"
              p.MesAcumula = 1

            Case "FEBRERO"
              p.MesAcumula = 2

            Case "MARZO"
              p.MesAcumula = 3

            Case "ABRIL"
              p.MesAcumula = 4

            Case "MAYO"
              p.MesAcumula = 5

            Case "JUNIO"
              p.MesAcumula = 6

            Case "JULIO"
              p.MesAcumula = 7

            Case "AGOSTO"
              p.MesAcumula = 8

            Case "SEPTIEMBRE"
              p.MesAcumula = 9

            Case "OCTUBRE"
              p.MesAcumula = 10

            Case "NOVIEMBRE"
              p.MesAcumula = 11

            Case "DICIEMBRE"
              p.MesAcumula = 12

            Case Else
              p.MesAcumula = 0

          End Select

          Return p
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Returns the period whose inclusive range fha64..fha65 contains Fecha, skipping keys of three
  ''' characters or fewer. If ranges overlap, the first row returned is used.
  ''' </summary>
  Public Shared Function GetPeriodoByFechaFromBook_(Fecha As Date) As CLS_PERIODO
    Try
      ' Fecha is written month-first as MM/dd/yyyy with no time part, so its time of day plays no
      ' part in the range test.
      Dim sSQL As String = "SELECT D.cve64 AS CLAVE_PERIODO, D.fha64 AS fecha_inicial, D.fha65 AS fecha_final, D.num48 AS dias," & _
                           "(CASE WHEN UPPER(RTRIM(cve65))='SI' OR UPPER(RTRIM(cve65))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve66))='SI' OR UPPER(RTRIM(cve66))='S' " & _
                           "THEN 1 ELSE 0 END) AS mes_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve69))='SI' OR UPPER(RTRIM(cve69))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve70))='SI' OR UPPER(RTRIM(cve70))='S' " & _
                           "THEN 1 ELSE 0 END) AS bim_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve67))='SI' OR UPPER(RTRIM(cve67))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_inicia," & _
                           "(CASE WHEN UPPER(RTRIM(cve68))='SI' OR UPPER(RTRIM(cve68))='S' " & _
                           "THEN 1 ELSE 0 END) AS anio_final," & _
                           "(CASE WHEN UPPER(RTRIM(cve71))='SI' OR UPPER(RTRIM(cve71))='S' " & _
                           "THEN 1 ELSE 0 END) AS especial," & _
                           "D.fha538 AS fecha_corte_i, D.fha539 AS fecha_corte_f, P.cve73 AS mes_acumulacion " & _
                           "FROM dbo.dbDET46 D INNER JOIN dbo.dbENC45 P ON D.num49 = P.NUM_DOC " & _
                           "WHERE(D.NUM_DOC > 0) AND (D.fha64<='" & Format(Fecha, "MM/dd/yyyy") & "') " & _
                           "AND (D.fha65>='" & Format(Fecha, "MM/dd/yyyy") & "') AND (LEN(RTRIM(D.cve64))>3)"

      Dim dtcat As DataTable = SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
      If Not dtcat Is Nothing AndAlso dtcat.Rows.Count > 0 Then
        With dtcat.Rows(0)
          Dim p As New CLS_PERIODO
          p.Clave = .Item("CLAVE_PERIODO")
          p.FechaInicial = .Item("fecha_inicial")
          p.FechaFinal = .Item("fecha_final")
          p.Dias = .Item("dias")
          p.MesInicio = .Item("mes_inicia")
          p.MesFin = .Item("mes_final")
          p.BimestreInicio = .Item("bim_inicia")
          p.BimestreFin = .Item("bim_final")
          p.AnioInicio = .Item("anio_inicia")
          p.AnioFin = .Item("anio_final")
          p.Especial = .Item("especial")
          p.FechaCorteInicial = .Item("fecha_corte_i")
          p.FechaCorteFinal = .Item("fecha_corte_f")

          Dim mesStr As String = IIf(Not IsDBNull(.Item("mes_acumulacion")), .Item("mes_acumulacion"), 0)
          mesStr = mesStr.Trim

          Select Case mesStr

            Case "ENERO"
              p.MesAcumula = 1

            Case "FEBRERO"
              p.MesAcumula = 2

            Case "MARZO"
              p.MesAcumula = 3

            Case "ABRIL"
              p.MesAcumula = 4

            Case "MAYO"
              p.MesAcumula = 5

            Case "JUNIO"
              p.MesAcumula = 6

            Case "JULIO"
              p.MesAcumula = 7

            Case "AGOSTO"
              p.MesAcumula = 8

            Case "SEPTIEMBRE"
              p.MesAcumula = 9

            Case "OCTUBRE"
              p.MesAcumula = 10

            Case "NOVIEMBRE"
              p.MesAcumula = 11

            Case "DICIEMBRE"
              p.MesAcumula = 12

            Case Else
              p.MesAcumula = 0

          End Select

          Return p
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("GetPeriodoByClaveFromBook_: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Runs the report procedure with the trimmed payroll-type key and returns its rows, or Nothing
  ''' after the error message.
  ''' </summary>
  Public Shared Function GetPeriodosByTipoNomina(TipoNomina As String) As DataTable

    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()

      cmd = New SqlCommand()
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
      cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)

      da = New SqlDataAdapter(cmd)
      da.Fill(dt)

      Return dt

    Catch ex As Exception
      MessageBox.Show("GetConceptosPeriodoActual : " & ex.Message)
    Finally
      cn.Close()
      If Not cmd Is Nothing Then cmd.Dispose()
      dt.Dispose()
      If Not da Is Nothing Then da.Dispose()
      cn.Dispose()

    End Try
  End Function

  ''' <summary>
  ''' Same as GetPeriodosByTipoNomina, with the trimmed company key also passed to the procedure.
  ''' </summary>
  Public Shared Function GetPeriodosByTipoNominaEmpresa(TipoNomina As String, CveEmpresa As String) As DataTable

    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()

      cmd = New SqlCommand()
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"
      cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
      cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

      da = New SqlDataAdapter(cmd)
      da.Fill(dt)

      Return dt

    Catch ex As Exception
      MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
    Finally
      cn.Close()
      If Not cmd Is Nothing Then cmd.Dispose()
      dt.Dispose()
      If Not da Is Nothing Then da.Dispose()
      cn.Dispose()

    End Try
  End Function


#End Region

End Class
End Namespace
