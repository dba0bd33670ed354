' Runs stored procedures that produce payroll "desacumulado" results and returns each result set
' as a DataTable: one for the general payroll of a period and year, one for a single worker's
' settlement as of an application date, and one that applies monthly, bimonthly and annual flags
' to a worker's settlement. All three methods follow the same sequence: show the wait cursor, open
' a connection from gCONFIG.CONN_STRING_SIST, run one procedure through a SqlDataAdapter, restore
' the cursor and return the table. The methods share no state and can be called in any order.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.ACCESODATOS
Imports LORVAVEX.ESPIRIT.FUNC
Imports LORVAVEX.ESPIRIT.OBJ
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Reflection.MethodBase

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
    Partial Public Class CLS_CALCULO

        ''' <summary>
        ''' Calcula el Desacumulado de Nomina General
        ''' </summary>
        ''' <param name="Periodo"></param>
        ''' <param name="Anio"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CalculaDesacumNominaGral(ByVal Periodo As String, ByVal Anio As Integer) As DataTable
            ' These are declared outside the Try so the Finally block can reach them after either
            ' a return or an error.
            Dim dtDatos As DataTable
            Dim objDataAdapter As SqlDataAdapter
            Dim objSqlConnection As SqlConnection
            Dim objSqlCommand As SqlCommand

            dtDatos = New DataTable
            Try
                ' The wait cursor stays visible while the procedure runs, because the call blocks
                ' the UI thread.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                objSqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                objSqlConnection.Open()

                objSqlCommand = New SqlCommand
                objSqlCommand.Connection = objSqlConnection
                ' CommandTimeout is measured in seconds, so 30000 allows roughly 8 hours 20
                ' minutes before the command is cancelled.
                objSqlCommand.CommandTimeout = 30000
                objSqlCommand.CommandType = CommandType.StoredProcedure
                objSqlCommand.CommandText = "sp_CAL_CalculaDesacumNominaGral_"
                ' This overload of Parameters.Add takes the SQL type from the value's .NET type: a
                ' String Periodo is sent as NVarChar and an Integer Anio as Int.
                objSqlCommand.Parameters.Add("@p_Periodo", Periodo)
                objSqlCommand.Parameters.Add("@p_Anio", Anio)

                objDataAdapter = New SqlDataAdapter(objSqlCommand)
                ' The connection was opened explicitly, so Fill leaves it open and the Finally
                ' block has to close it.
                objDataAdapter.Fill(dtDatos)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Return (dtDatos)
            Catch ex As Exception
                ' No value is returned on this path, so the caller receives Nothing and must check
                ' for it before reading rows.
                MessageBox.Show("CalculaDesacumNominaGral : " + ex.Message)
            Finally
                ' Finally runs after the Return above has produced its value, so the connection is
                ' closed on both success and failure.
                If objSqlConnection IsNot Nothing Then objSqlConnection.Close()
                If objSqlCommand IsNot Nothing Then objSqlCommand.Dispose()
                dtDatos.Dispose()
                If objDataAdapter IsNot Nothing Then objDataAdapter.Dispose()
                If objSqlConnection IsNot Nothing Then objSqlConnection.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Calcula Desacumulado por Trabajador de Finiquitos
        ''' </summary>
        ''' <param name="Clave"></param>
        ''' <param name="Fecha_Aplicacion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CalculaDesacumFiniquitos(ByVal Clave As String, ByVal Fecha_Aplicacion As Date) As DataTable
            Dim dtDatos As DataTable
            Dim objDataAdapter As SqlDataAdapter
            Dim objSqlConnection As SqlConnection
            Dim objSqlCommand As SqlCommand

            dtDatos = New DataTable
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' Each call opens its own connection, so nothing is carried over from
                ' CalculaDesacumNominaGral.
                objSqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                objSqlConnection.Open()

                objSqlCommand = New SqlCommand
                objSqlCommand.Connection = objSqlConnection
                objSqlCommand.CommandTimeout = 30000
                objSqlCommand.CommandType = CommandType.StoredProcedure
                ' The result depends on one worker key plus a date, not on a period and year like
                ' the general payroll calculation.
                objSqlCommand.CommandText = "sp_CAL_CalculaDesacumFiniquitos_"
                objSqlCommand.Parameters.Add("@p_Clave_Trabajador", Clave)
                ' Fecha_Aplicacion is a Date, so it is sent as a DateTime parameter and not as
                ' text.
                objSqlCommand.Parameters.Add("@p_Fecha_Aplicacion", Fecha_Aplicacion)

                objDataAdapter = New SqlDataAdapter(objSqlCommand)
                ' The table gets whatever columns the procedure returns, with no schema defined
                ' here.
                objDataAdapter.Fill(dtDatos)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Return (dtDatos)
            Catch ex As Exception
                ' The prefix names this method so that the user can tell which calculation failed.
                MessageBox.Show("CalculaDesacumFiniquitos : " + ex.Message)
            Finally
                If objSqlConnection IsNot Nothing Then objSqlConnection.Close()
                If objSqlCommand IsNot Nothing Then objSqlCommand.Dispose()
                dtDatos.Dispose()
                If objDataAdapter IsNot Nothing Then objDataAdapter.Dispose()
                If objSqlConnection IsNot Nothing Then objSqlConnection.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Desacumula Totales en Finiquitos
        ''' </summary>
        ''' <param name="Tipo_Desacumule"></param>
        ''' <param name="Des_Mensual"></param>
        ''' <param name="Des_Bimestral"></param>
        ''' <param name="Des_Anual"></param>
        ''' <param name="Periodo"></param>
        ''' <param name="Clave"></param>
        ''' <param name="FechaAplicacion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function DesacumulaTotalesFiniquitos(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, _
                                                           ByVal Des_Anual As String, ByVal Periodo As String, ByVal Clave As String, _
                                                           ByVal FechaAplicacion As Date) As DataTable
            ' The same open, execute, fill and close pattern is used here under different variable
            ' names.
            Dim objDt_ As SqlDataAdapter
            Dim SQLConn_ As SqlConnection
            Dim SQLComm_ As SqlCommand
            Dim lDatos As New DataTable

            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                SQLConn_ = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                SQLConn_.Open()

                SQLComm_ = New SqlCommand
                SQLComm_.Connection = SQLConn_
                SQLComm_.CommandTimeout = 30000
                SQLComm_.CommandType = CommandType.StoredProcedure
                ' This procedure applies the results to the worker's settlement, while
                ' CalculaDesacumFiniquitos only calculates them.
                SQLComm_.CommandText = "sp_CAL_DesacumulaFiniquitos_"
                ' The three Des_ flags are passed as strings exactly as received, so the procedure
                ' alone interprets their values.
                SQLComm_.Parameters.Add("@p_Des_Mensual", Des_Mensual)
                SQLComm_.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
                SQLComm_.Parameters.Add("@p_Des_Anual", Des_Anual)
                SQLComm_.Parameters.Add("@p_Clave_Trabajador", Clave)
                ' The worker key and application date together select the settlement the flags
                ' apply to.
                SQLComm_.Parameters.Add("@p_FechaAplicacion", FechaAplicacion)

                objDt_ = New SqlDataAdapter(SQLComm_)
                objDt_.Fill(lDatos)

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Return (lDatos)
            Catch ex As Exception
                MessageBox.Show("DesacumulaTotalesNominaIndiv : " + ex.Message)
            Finally
                ' The close and dispose steps match the other two methods, so the connection is
                ' released even when Fill throws.
                If SQLConn_ IsNot Nothing Then SQLConn_.Close()
                If SQLComm_ IsNot Nothing Then SQLComm_.Dispose()
                lDatos.Dispose()
                If objDt_ IsNot Nothing Then objDt_.Dispose()
                If SQLConn_ IsNot Nothing Then SQLConn_.Dispose()
            End Try
        End Function

    End Class

End Namespace
