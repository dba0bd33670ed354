' Seeds ribbon menu entries for the Espirit program and reloads fixed catalog tables from a data
' source. The two ribbon methods each look up a top-level item by description and program code
' and, only when it is absent, build a three-level tree: a top item, one group under it, and one
' child for each named menu option found in the option table. SaveCatalogoFijo reads source rows
' through GetDataFijo and decides whether to reload. When it does, it empties the target with
' TruncateLista, copies the rows into a table shaped like the target and writes them with BulkIns,
' and for some numbered books it then calls Actualiza_FOL_ACT. Catalog errors are written to the
' console and rethrown with the method name prefixed, while ribbon errors are shown in a message
' box.
Option Strict Off

Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure


    ''' <summary>
    ''' Builds the "Utilerias" ribbon tree for Espirit once, with the group "Utileria" and three
    ''' options under it.
    ''' </summary>
    Private Sub VerifyEspirit_Utileria_Ribbon()
        Dim Id_Utileria As Integer
        Dim Id_Utileria_Opciones As Integer
        Dim Lst_Utilerias As New List(Of String)
        Dim objRibbon As New CLS_RibbonConfiguration
        Dim objRibbonInfo As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = objRibbon.GetSimpleTable
        Try
            ' Only the top-level row is checked, so if it already exists nothing beneath it is
            ' inspected or added.
            If dt.Select("Description = 'Utilerias' and ProgramCode = 'Espirit'").Length <= 0 Then
                objRibbonInfo = New CLS_RibbonConfigurationInfo
                objRibbonInfo.Descripcion = "Utilerias"
                objRibbonInfo.ParentId = 0
                objRibbonInfo.Order = 0
                objRibbonInfo.ItemType = 0
                objRibbonInfo.ProgramCode = "Espirit"
                ' InsertParent returns the new id, which becomes the ParentId of the next level;
                ' ItemType 0, 1 and 2 mark the top, group and option levels, so these inserts must
                ' run in this order.
                Id_Utileria = objRibbon.InsertParent(objRibbonInfo)


                objRibbonInfo = New CLS_RibbonConfigurationInfo
                objRibbonInfo.Descripcion = "Utileria"
                objRibbonInfo.ParentId = Id_Utileria
                objRibbonInfo.Order = 0
                objRibbonInfo.ItemType = 1
                objRibbonInfo.ProgramCode = "Espirit"
                Id_Utileria_Opciones = objRibbon.InsertParent(objRibbonInfo)


                Lst_Utilerias.Clear()
                Lst_Utilerias.Add("Respaldo")
                Lst_Utilerias.Add("Bitacora")
                Lst_Utilerias.Add("Desbloqueo Trabajador")

                Dim dtOpciones As DataTable = objRibbon.GetOptionMenu
                For Each Option_Menu As String In Lst_Utilerias
                    objRibbonInfo = New CLS_RibbonConfigurationInfo
                    ' The first row whose Opcion equals the option name supplies the menu option
                    ' id from column 0 and the displayed text from column 1.
                    Dim Orden As DataRow = CType(dtOpciones.Select(String.Format("Opcion = '{0}'", Option_Menu)).GetValue(0), DataRow)
                    Dim Id_option As Integer = CType(Orden.Item(0), Integer)
                    Dim Option_Description As String = CType(Orden.Item(1), String)
                    objRibbonInfo.Descripcion = Option_Description
                    objRibbonInfo.ItemType = 2
                    objRibbonInfo.MenuOptionId = Id_option
                    objRibbonInfo.Order = 0
                    objRibbonInfo.ParentId = Id_Utileria_Opciones
                    objRibbonInfo.ProgramCode = "Espirit"
                    ' Every child gets Order 0, so no explicit ordering is stored among the
                    ' options.
                    objRibbon.InsertChild(objRibbonInfo)
                Next
            End If
        Catch ex As Exception
            ' The error is shown rather than rethrown, so the caller carries on after a failed
            ' insert.
            MessageBox.Show(ex.Message, "VerifyEspirit_Utileria_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Same steps as the Utilerias tree, but with top item "Fiscales", group "Interfaces SAT" and
    ''' four options.
    ''' </summary>
    Private Sub VerifyEspirit_Fiscales_Ribbon()
        Dim Id_Utileria As Integer
        Dim Id_Utileria_Opciones As Integer
        Dim Lst_Utilerias As New List(Of String)
        Dim objRibbon As New CLS_RibbonConfiguration
        Dim objRibbonInfo As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = objRibbon.GetSimpleTable
        Try
            If dt.Select("Description = 'Fiscales' and ProgramCode = 'Espirit'").Length <= 0 Then
                objRibbonInfo = New CLS_RibbonConfigurationInfo
                objRibbonInfo.Descripcion = "Fiscales"
                objRibbonInfo.ParentId = 0
                objRibbonInfo.Order = 0
                objRibbonInfo.ItemType = 0
                objRibbonInfo.ProgramCode = "Espirit"
                Id_Utileria = objRibbon.InsertParent(objRibbonInfo)


                objRibbonInfo = New CLS_RibbonConfigurationInfo
                objRibbonInfo.Descripcion = "Interfaces SAT"
                objRibbonInfo.ParentId = Id_Utileria
                objRibbonInfo.Order = 0
                objRibbonInfo.ItemType = 1
                objRibbonInfo.ProgramCode = "Espirit"
                Id_Utileria_Opciones = objRibbon.InsertParent(objRibbonInfo)

                Lst_Utilerias.Clear()
                Lst_Utilerias.Add("Timbrado Recibos")
                Lst_Utilerias.Add("Sincronizar UUID")
                Lst_Utilerias.Add("Poliza Electronica")
                Lst_Utilerias.Add("Resumen Anual")

                Dim dtOpciones As DataTable = objRibbon.GetOptionMenu
                For Each Option_Menu As String In Lst_Utilerias
                    objRibbonInfo = New CLS_RibbonConfigurationInfo
                    Dim Orden As DataRow = CType(dtOpciones.Select(String.Format("Opcion = '{0}'", Option_Menu)).GetValue(0), DataRow)
                    Dim Id_option As Integer = CType(Orden.Item(0), Integer)
                    Dim Option_Description As String = CType(Orden.Item(1), String)
                    objRibbonInfo.Descripcion = Option_Description
                    objRibbonInfo.ItemType = 2
                    objRibbonInfo.MenuOptionId = Id_option
                    objRibbonInfo.Order = 0
                    objRibbonInfo.ParentId = Id_Utileria_Opciones
                    objRibbonInfo.ProgramCode = "Espirit"
                    objRibbon.InsertChild(objRibbonInfo)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Fiscales_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Actualizar "SI" forces a reload, "NO" reloads only when the target table is empty, and any
    ''' other value skips the work; every path that does not throw returns 1.
    ''' </summary>
    Public Function SaveCatalogoFijo(ByVal BookName As String, ByVal Actualizar As String) As Integer
        Try
            Dim Folio As DataTable
            Dim dt As DataTable = GetDataFijo(BookName)
            ' Takes up to four characters after the "dbENC" prefix as the book number, e.g.
            ' "dbENC14" gives "14"; other names give "0".
            Dim num As String = CType(IIf(Mid(BookName, 1, 5) = "dbENC", Mid(BookName, 6, 4), "0"), String)
            Dim NewTable As String
            Dim strSQL As String
            NewTable = BookName
            strSQL = String.Format("select * from {0}", NewTable)
            If Actualizar = "NO" Then
                Folio = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
                ' Example: a target holding 5 rows keeps "NO" and nothing is written, while an
                ' empty target turns the flag into "SI".
                Actualizar = CType(IIf(Folio IsNot Nothing AndAlso Folio.Rows.Count > 0, "NO", "SI"), String)
            End If
            If Actualizar = "SI" Then
                ' Truncating before Fill means dt2 receives the target's schema with no rows, so
                ' it ends up holding only the copied source rows.
                TruncateLista(NewTable)
                Dim data_adapter As New SqlClient.SqlDataAdapter(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
                Using builder As New SqlClient.SqlCommandBuilder(data_adapter)
                    data_adapter.InsertCommand = builder.GetInsertCommand(True).Clone
                    Dim dt2 As New DataTable("Search")
                    data_adapter.Fill(dt2)
                    For Each RowSource As DataRow In dt.Rows
                        Dim RowTarget = dt2.NewRow
                        ' Columns are matched by name from the source; each source column must
                        ' exist in the target or the assignment throws, and target columns missing
                        ' from the source are left at their defaults.
                        For Each column As DataColumn In RowSource.Table.Columns
                            RowTarget(column.ColumnName) = RowSource(column.ColumnName)
                        Next
                        dt2.Rows.Add(RowTarget)
                    Next
                    ' dt2 has the target's own column order from "select *", so the bulk copy's
                    ' default mapping by position lines up with the destination.
                    BulkIns(BookName, dt2)
                End Using
                ' The book number is wrapped in commas and searched for in the list, e.g. "14"
                ' becomes ",14," and matches, while "0" never does.
                If InStr(",11,14,20,47,49,63,64,65,71,83,96,194,199,200,", "," + num.Trim + ",") > 0 Then Actualiza_FOL_ACT(num.Trim)
            End If
            Return 1
        Catch ex As Exception
            Dim msg As String = String.Format("SaveCatalogoFijo.Save {0}: {1}", BookName, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Passes the book number to the data layer and wraps any failure with this method's name.
    ''' </summary>
    Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
        Try
            Dim objChkEspiritDAL As New CLS_CHKEspiritDAL
            objChkEspiritDAL.Actualiza_FOL_ACT(BookNumber)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CHKEspiritBAL.Actualiza_FOL_ACT: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
    Public Sub BulkIns(ByVal BookName As String, dt As DataTable)
        Try
            Dim DataId As String = BookName
            ' The destination table is named directly by BookName, so the rows in dt must already
            ' be in that table's column order.
            Using bulkCopy As New SqlClient.SqlBulkCopy([GLOBAL].CONFIG.SystemConnectionString)
                bulkCopy.DestinationTableName = DataId
                bulkCopy.WriteToServer(dt)
                bulkCopy.Close()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format("BulkIns {0} : {1}", BookName, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub
    ''' <summary>
    ''' Removes every row of the named table on its own connection, ahead of the bulk copy in
    ''' SaveCatalogoFijo.
    ''' </summary>
    Public Sub TruncateLista(ByVal BookName As String)
        Try
            Dim DataId As String = BookName
            Dim conn As New SqlClient.SqlConnection()
            conn.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            conn.Open()
            Dim cmd As New SqlClient.SqlCommand("Truncate table " + DataId, conn)
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As Exception
            Dim msg As String = String.Format("TruncateLista {0} : {1}", BookName, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub


End Class
End Namespace
