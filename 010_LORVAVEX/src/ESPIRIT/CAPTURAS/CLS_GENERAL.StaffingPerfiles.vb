' Wraps a set of SQL Server stored procedures, mostly catalog reads and updates, behind one method
' each. Most methods open their own connection from gCONFIG.CONN_STRING_SIST, run one stored
' procedure through a SqlDataAdapter into a DataTable, and close and dispose everything in
' Finally, so no connection or transaction is shared between calls. Instance methods such as
' ActualizaPerfiles take their values from underscore fields like _CvePerfil and _Usuario, which
' must be assigned before the call, while the Shared methods take everything as arguments. Errors
' are never rethrown: each Catch shows a MessageBox and a function then returns the default of its
' type (0, False or Nothing). ActualizaPerfilesGral is the only path that walks a TreeView,
' running one procedure for the profile and then recursing through the nodes via InsertDataAccess2
' to write only the permissions whose checked state differs from the supplied DataTable.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CAPTURAS
Imports MINETRA.NEGOCIO.CLS_UTILS




Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

#Region "Variables"

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Runs sp_integra_staffinggral_ with no parameters and discards any rows it returns; it
    ''' returns 0 on success and also 0 after a caught error, because the function result is
    ''' otherwise left at its default, so the message box is the only failure signal.
    ''' </summary>
    Public Function IntegraStaffingGral() As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable


        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            ' CommandTimeout is in seconds, so 30000 allows about eight hours and twenty minutes;
            ' every command in this class uses the same value.
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_integra_staffinggral_"


            ' The connection is already open, so Fill runs the procedure and leaves it open for
            ' the Finally block to close.
            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            IntegraStaffingGral = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.IntegraStaffingGral : " & ex.Message)
        Finally
            ' These lines run whether or not the call succeeded; the command and adapter are
            ' tested for Nothing because an exception before their creation leaves them
            ' unassigned.
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Shared counterpart of IntegraStaffingGral for sp_Integra_ReplicaStaffingGral_; it needs no
    ''' instance, and its 0 result likewise does not tell success from a caught error.
    ''' </summary>
    Public Shared Function IntegraReplicaStaffingGral() As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable


        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_Integra_ReplicaStaffingGral_"


            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            IntegraReplicaStaffingGral = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.IntegraReplicaStaffingGral : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends trimmed company, position and department keys to sp_CAT_BorraPuestos_ and turns the
    ''' EXISTE_REGISTRO column of the first returned row into a Boolean.
    ''' </summary>
    Function BorraPuestos(CveEmp As String, CvePue As String, CveDepto As String) As Boolean

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable
        Dim result As Boolean

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_BorraPuestos_"
            ' Trim is called on each argument first, so a Nothing argument raises
            ' NullReferenceException here; the Catch shows it and the function returns False.
            SQLcm.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim())
            SQLcm.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())
            SQLcm.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            ' result starts False and becomes True only when a row exists and its EXISTE_REGISTRO
            ' equals "SI"; a row holding "NO", or no rows at all, gives False.
            If (Not DtTemp Is Nothing) AndAlso (DtTemp.Rows.Count > 0) Then
                result = IIf(DtTemp.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
            End If

            BorraPuestos = result

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraPuestos : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same check as BorraPuestos, but it is keyed only by company and position and calls
    ''' sp_CAT_BorraPuestosUnicos_.
    ''' </summary>
    Function BorraPuestosUnico(CveEmp As String, CvePue As String) As Boolean

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable
        Dim result As Boolean

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_BorraPuestosUnicos_"
            SQLcm.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim())
            SQLcm.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            If (Not DtTemp Is Nothing) AndAlso (DtTemp.Rows.Count > 0) Then
                ' Only row 0 is read; any further rows returned by the procedure are ignored.
                result = IIf(DtTemp.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
            End If

            BorraPuestosUnico = result

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraPuestosUnico : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns every row that sp_CAT_GetPerfiles_ yields for the trimmed profile key; after a
    ''' caught error the caller gets Nothing rather than an empty table, so callers must handle
    ''' Nothing.
    ''' </summary>
    Shared Function GetCatPerfiles(Clave As String) As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_GetPerfiles_"
            SQLcm.Parameters.Add("@CLAVE_PERFIL", Clave.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetCatPerfiles = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPerfiles : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            ' DtTemp is the same object that was just returned; disposing a DataTable does not
            ' clear its rows, so the caller still receives the data.
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Saves a profile from _CvePerfil, _Descripcion and _Usuario; a field holding Nothing makes
    ''' Trim throw, so the call ends in the message box with result 0.
    ''' </summary>
    Function ActualizaPerfiles() As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable


        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_ActualizaPerfiles_"
            SQLcm.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim())
            SQLcm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            SQLcm.Parameters.Add("@USUARIO", _Usuario.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            ActualizaPerfiles = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfiles : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends the screen values held in the five instance fields to sp_ActualizaBloqueoPantalla_;
    ''' like the other updaters, it ignores any returned rows and returns 0.
    ''' </summary>
    Function ActualizaBloqueoPantalla() As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable


        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_ActualizaBloqueoPantalla_"
            SQLcm.Parameters.Add("@CVE_EMP", _CveEmpresa.Trim())
            SQLcm.Parameters.Add("@CVE_PAN", _CvePantalla.Trim())
            SQLcm.Parameters.Add("@DES_PAN", _DesPantalla.Trim())
            SQLcm.Parameters.Add("@BLQ_PAN", _BlqPantalla.Trim())
            SQLcm.Parameters.Add("@USUARIO", _Usuario.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            ActualizaBloqueoPantalla = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaBloqueoPantalla : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_CAT_LlenaPerfiles_ for the trimmed profile key, or Nothing after a
    ''' caught error.
    ''' </summary>
    Shared Function LlenaPerfiles(Perfil As String) As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_LlenaPerfiles_"
            SQLcm.Parameters.Add("@CLAVE_PERFIL", Perfil.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            LlenaPerfiles = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.LlenaPerfiles : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Saves the profile tree in two steps: it first runs sp_CAT_ActualizaPerfilesGral_ for
    ''' _CvePerfil, then compares each node under the first root with data and writes only the
    ''' permissions that changed.
    ''' </summary>
    Function ActualizaPerfilesGral(Tree As TreeView, data As DataTable) As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_ActualizaPerfilesGral_"
            SQLcm.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            ' Only Tree.Nodes(0) is passed, so other root nodes are never visited, and the root
            ' itself is not compared because InsertDataAccess2 loops over the children of the node
            ' it receives; an empty tree throws here and the function returns 0 after the
            ' procedure has already run.
            InsertDataAccess2(_CvePerfil.Trim(), Tree.Nodes(0), data)
            ActualizaPerfilesGral = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfilesGral : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Recursive walk: for each child of Parent, it compares the checked state with the PERMISO
    ''' value of the data row whose ID equals the node's Tag, calls sp_AfectaPerfiles_ only when
    ''' they differ, and then descends into that child.
    ''' </summary>
    Private Shared Sub InsertDataAccess2(Perfil As String, Parent As TreeNode, Data As DataTable)

        Dim Nodo As TreeNode
        Dim DtTemp As New DataTable
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim Rows As DataRow()
        Dim NEW_PERMISO As Boolean
        Dim OLD_PERMISO As Boolean

        Try
            ' Each recursion level opens its own connection and keeps it open while its children
            ' are processed, so a chain of five nested calls holds up to five connections at once.
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure

            For Each Nodo In Parent.Nodes
                ' IIf yields 1 or 0, and Option Strict Off converts it implicitly to True or
                ' False; a PERMISO of 1 likewise becomes True, so a checked node whose PERMISO is
                ' 1 causes no write.
                NEW_PERMISO = IIf(Nodo.Checked, 1, 0)
                ' The filter is built by concatenating the Tag, so the Tag must form a valid
                ' DataTable expression: a Tag of 42 gives "ID = 42", while a node with no Tag
                ' gives "ID = " and Select throws.
                Rows = Data.Select("ID = " & Nodo.Tag)

                ' A node with no matching row is not written, but its children are still visited
                ' by the recursive call below.
                If Rows.Length > 0 Then
                    OLD_PERMISO = Rows(0)("PERMISO")

                    If NEW_PERMISO <> OLD_PERMISO Then
                        ' A single command is reused for every changed node, so its parameters are
                        ' cleared first; otherwise the parameters of earlier nodes would
                        ' accumulate on it.
                        SQLcm.Parameters.Clear()
                        SQLcm.CommandText = "sp_AfectaPerfiles_"
                        SQLcm.Parameters.Add("@CVEPERFIL", Perfil.Trim())
                        SQLcm.Parameters.Add("@ID", Nodo.Tag)
                        SQLcm.Parameters.Add("@PERMISO", IIf(Nodo.Checked, 1, 0))
                        Dim SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
                        SQLdt.Fill(DtTemp)
                    End If
                End If
                ' The recursive call catches its own errors, so a failure deep in one branch shows
                ' a message and this loop carries on with the next sibling.
                InsertDataAccess2(Perfil, Nodo, Data)
            Next

        Catch ex As Exception
            MessageBox.Show("InsertDataAccess2 : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            SQLcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Unconditional variant of the walk: for each child node, it runs a text UPDATE on
    ''' dbPERFILES_DET that sets permiso to 1 or 0 from the checked state, whether or not the value
    ''' changed, and then recurses.
    ''' </summary>
    Private Shared Sub InsertDataAccess(Perfil As String, Parent As TreeNode)

        Dim Nodo As TreeNode
        Dim Query As String
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.Text

            For Each Nodo In Parent.Nodes
                Query = "update dbPERFILES_DET set permiso = @PERMISO where (CLAVE_PERFIL=@CLAVE_PERFIL) and (ID=@ID) "
                SQLcm.CommandText = Query
                SQLcm.Parameters.Clear()
                SQLcm.Parameters.Add("@PERMISO", IIf(Nodo.Checked, 1, 0))
                SQLcm.Parameters.Add("@CLAVE_PERFIL", Perfil.Trim())
                ' ToString is called on the Tag, so a node without a Tag throws
                ' NullReferenceException here and the rest of this level is skipped.
                SQLcm.Parameters.Add("@ID", Nodo.Tag.ToString())
                ' The UPDATE returns no rows, so ExecuteNonQuery is used; its affected-row count
                ' is not checked, so an ID that matches no row passes without notice.
                SQLcm.ExecuteNonQuery()

                InsertDataAccess(Perfil, Nodo)
            Next

        Catch ex As Exception
            MessageBox.Show("CLS_ESTUDER.InsertDataAccess : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            SQLcn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the rows of sp_CAT_GetPerfilesUsuarios_ for a user key, an operation code and a
    ''' third value, all trimmed; the procedure decides what Operacion selects.
    ''' </summary>
    Shared Function GetCatPerfilesUsuario(Clave As String, Operacion As String, dbPASS As String) As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_GetPerfilesUsuarios_"
            SQLcm.Parameters.Add("@CLAVE_USUARIO", Clave.Trim())
            SQLcm.Parameters.Add("@OPERACION", Operacion.Trim())
            SQLcm.Parameters.Add("@DBPASS", dbPASS.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetCatPerfilesUsuario = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPerfilesUsuario : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Saves a user-to-profile assignment from _CveLogin, _CvePerfil, _Usuario, _ReqAcceso and
    ''' _ReqModificar, which must all be set before the call.
    ''' </summary>
    Function ActualizaPerfilesUsuario() As Int32

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable


        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CAT_ActualizaPerfilesUsuarios_"
            SQLcm.Parameters.Add("@CLAVE_USUARIO", _CveLogin.Trim())
            SQLcm.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim())
            ' gCONFIG.DbPass is the only value here passed without Trim, so it reaches the
            ' procedure exactly as configured.
            SQLcm.Parameters.Add("@DBPASS", gCONFIG.DbPass)
            SQLcm.Parameters.Add("@USUARIO", _Usuario.Trim())
            SQLcm.Parameters.Add("@REQ_ACCESO", _ReqAcceso.Trim())
            SQLcm.Parameters.Add("@REQ_MODIFICAR", _ReqModificar.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            ActualizaPerfilesUsuario = 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfilesUsuario : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function




    '//CONCEPTOS DE REFERENCIAS VIATICOS/GASTOS DE SAT
    Public Shared Function GetCatalogoConceptosReferenciasSAT(Tipo As String) As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_"
            ' Tipo is the only filter; a Nothing Tipo throws on Trim and the caller then receives
            ' Nothing.
            SQLcm.Parameters.Add("@TIPO", Tipo.Trim())
            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetCatalogoConceptosReferenciasSAT = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatalogoConceptosReferenciasSAT : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Parameterless read of sp_CLS_DECLARACION_GetCatalogoRenglonesDEM_; it returns the full
    ''' result set, or Nothing after a caught error.
    ''' </summary>
    Public Shared Function GetCatalogoRenglonesDEM() As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_CLS_DECLARACION_GetCatalogoRenglonesDEM_"
            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetCatalogoRenglonesDEM = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatalogoRenglonesDEM : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try
    End Function


    'MOVIMIENTOS MASIVOS
    Public Shared Function GetSucursalesMasivos() As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            ' No parameters are sent, so the procedure alone decides which rows come back; Nothing
            ' is returned after a caught error.
            SQLcm.CommandText = "sp_CAT_GetSucursalesMasivos_"

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetSucursalesMasivos = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetSucursalesMasivos : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Passes eleven filter and target values to sp_GetTrabajadoresMovsMasivos_ and returns its
    ''' rows, or Nothing after a caught error.
    ''' </summary>
    Public Shared Function GetTrabajadoresMovsMasivos(ByVal CveEmpresa As String, ByVal Operacion As Integer, ByVal SUCURSAL_ORI As String, ByVal BAJ_PERSONAL As Integer, ByVal Antiguedad As String, ByVal BAJ_FECHA As Date, ByVal REIN_FECHA As Date, ByVal REIN_SUCURSAL As String, ByVal usuario As String, ByVal regPatOri As String, ByVal regPatDes As String) As DataTable

        'Inicializacion de Variables
        Dim SQLcn As SqlClient.SqlConnection
        Dim SQLcm As SqlClient.SqlCommand
        Dim SQLdt As SqlClient.SqlDataAdapter
        Dim DtTemp As New DataTable

        Try
            SQLcn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcn.Open()

            SQLcm = New SqlClient.SqlCommand
            SQLcm.Connection = SQLcn
            SQLcm.CommandTimeout = 30000
            SQLcm.CommandType = CommandType.StoredProcedure
            SQLcm.CommandText = "sp_GetTrabajadoresMovsMasivos_"
            SQLcm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            ' Integer and Date arguments go in unchanged while every string argument is trimmed;
            ' the parameter type is inferred from the value, so Operacion is sent as an int and
            ' the two dates as datetime.
            SQLcm.Parameters.Add("@OPERACION", Operacion)
            SQLcm.Parameters.Add("@SUCURSAL_ORI", SUCURSAL_ORI.Trim())
            SQLcm.Parameters.Add("@BAJ_PERSONAL", BAJ_PERSONAL)
            SQLcm.Parameters.Add("@ANTIGUEDAD", Antiguedad.Trim())
            SQLcm.Parameters.Add("@BAJ_FECHA", BAJ_FECHA)
            SQLcm.Parameters.Add("@REIN_FECHA", REIN_FECHA)
            SQLcm.Parameters.Add("@REIN_SUCURSAL", REIN_SUCURSAL.Trim())
            SQLcm.Parameters.Add("@USUARIO", usuario.Trim())
            SQLcm.Parameters.Add("@REGPATORI", regPatOri.Trim())
            SQLcm.Parameters.Add("@REGPATDES", regPatDes.Trim())

            SQLdt = New SqlClient.SqlDataAdapter(SQLcm)
            SQLdt.Fill(DtTemp)

            GetTrabajadoresMovsMasivos = DtTemp

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTrabajadoresMovsMasivos : " & ex.Message)
        Finally
            SQLcn.Close()
            If SQLcm IsNot Nothing Then SQLcm.Dispose()
            DtTemp.Dispose()
            If SQLdt IsNot Nothing Then SQLdt.Dispose()
            SQLcn.Dispose()
        End Try

    End Function

#End Region

End Class
End Namespace
