' Catalog and helper routines for the settlement calculation. Two routines run stored procedures
' on the gCONFIG.CONN_STRING_SIST database and return the result set as a DataTable, two read and
' write a block's current folio in the gCONFIG.CONN_STRING_BOOK database, and one finds the latest
' hiring anniversary. Both connection strings are filled in by the startup module. Every routine
' except the anniversary one shows a message box on failure instead of throwing, and then returns
' Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports System.Data.SqlClient
Namespace ESPIRIT.CALCULO.FINIQUITOS
Module MOD_FUNCIONES

    ''' <summary>
    ''' Runs the catalog procedure with the given key and returns its rows, or Nothing after a
    ''' failure.
    ''' </summary>
    Public Function GetTipoFiniquitos(ByVal Clave As String) As DataTable
        Dim dt As New DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetTipoFiniquito_"
            cmd.Parameters.Add("@CLAVE", Clave)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetTipoFiniquitos : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Trims the key, description and user login, sends the fixed and variable day, month and
    ''' amount values and the seniority premium unchanged, and returns whatever rows the procedure
    ''' selects back.
    ''' </summary>
    Public Function ActualizaTipoFiniquitos(ByVal Clave As String, _
                                    ByVal Descripcion As String, _
                                    ByVal DiasFijos As Double, _
                                    ByVal MesesFijos As Double, _
                                    ByVal ImporteFijo As Double, _
                                    ByVal PrimaAntiguedad As Double, _
                                    ByVal DiasVar As Double, _
                                    ByVal MesesVar As Double, _
                                    ByVal ImporteVar As Double) As DataTable

        Dim dt As New DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_ActualizaTipoFiniquito_"
            cmd.Parameters.Add("@CLAVE", Clave.Trim)
            cmd.Parameters.Add("@DESCRIPCION", Descripcion.Trim)
            cmd.Parameters.Add("@DIASFIJOS", DiasFijos)
            cmd.Parameters.Add("@MESEFIJOS", MesesFijos)
            cmd.Parameters.Add("@IMPORTEFIJO", ImporteFijo)
            cmd.Parameters.Add("@PRIMAANT", PrimaAntiguedad)
            cmd.Parameters.Add("@DIASVAR", DiasVar)
            cmd.Parameters.Add("@MESESVAR", MesesVar)
            cmd.Parameters.Add("@IMPORTEVAR", ImporteVar)
            ' Takes the user who made the change from the user that startup loaded. If no user was
            ' loaded, this line raises and control goes to the Catch.
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaTipoFiniquitos : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so the folio comes back as an Object holding an Integer.
    ''' </summary>
    Public Function GetNextFolioBloque_(ByVal IdBloque As Integer)
        Try
            Return CInt(SqlHelper.ExecuteScalar("SELECT FOL_ACT FROM dbCONF_BLOQ WHERE CVE_BLOQ=" & IdBloque.ToString & ";", gCONFIG.CONN_STRING_BOOK))
        Catch ex As Exception
            MessageBox.Show("GetNextFolioBloque_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes to the same FOL_ACT column that GetNextFolioBloque_ reads, so a caller can read a
    ''' folio and then store its successor. Returns the affected row count.
    ''' </summary>
    Public Function SetNextFolioBloque_(ByVal IdBloque As Integer, ByVal valor As Integer)
        Try
            Return SqlHelper.ExecuteNonQuery("UPDATE dbCONF_BLOQ SET FOL_ACT=" & valor.ToString & " WHERE CVE_BLOQ=" & IdBloque.ToString & ";", gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("SetNextFolioBloque_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it lies at least one full day before now,
    ''' otherwise last year's.
    ''' </summary>
    Public Function getUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim dd, mm As Integer
        mm = FechaIngreso.Month
        dd = FechaIngreso.Day

        Dim ultimoAniversario As DateTime
        Dim stAniversario As String


        ' A hire on 29 February has no anniversary in a common year, so the 28th is used there. A
        ' leap year keeps the 29th.
        If mm = 2 And dd = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                stAniversario = dd - 1 & "/" & mm & "/" & Date.Now.Year.ToString
            Else
                stAniversario = dd & "/" & mm & "/" & Date.Now.Year.ToString
            End If
        Else
            stAniversario = dd & "/" & mm & "/" & Date.Now.Year.ToString
        End If


        ' The string is day/month/year and is parsed with the current culture, which startup sets
        ' to es-MX, so the first part is read as the day.
        ultimoAniversario = Convert.ToDateTime(stAniversario)

        ' DateDiff counts whole days from the anniversary at midnight to now, so on the
        ' anniversary day itself the result is 0 and last year is used. Example: hired on 15 March
        ' and today is 10 March, so the difference is -5 and last year's 15 March is returned.
        If CInt(DateDiff(DateInterval.Day, ultimoAniversario, Date.Now)) > 0 Then
            Return ultimoAniversario
        Else
            ' Same 29 February fallback, checked against the previous year.
            If mm = 2 And dd = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    stAniversario = dd - 1 & "/" & mm & "/" & (Date.Now.Year - 1)
                Else
                    stAniversario = dd & "/" & mm & "/" & (Date.Now.Year - 1)
                End If
            Else
                stAniversario = dd & "/" & mm & "/" & (Date.Now.Year - 1)
            End If

            Return Convert.ToDateTime(stAniversario)
        End If


    End Function


End Module
End Namespace
