Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
    ''' <summary>
    ''' An entry of a program's ribbon: a tab (ItemType 0), a group (1) or a button (2) bound to a
    ''' menu option.
    ''' </summary>
    Public Class CLS_RibbonConfigurationInfo
        Public Property Descripcion As String
        Public Property ParentId As Integer
        Public Property Order As Integer
        Public Property ItemType As Integer
        Public Property MenuOptionId As Integer
        Public Property ProgramCode As String
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>
    ''' The programs' ribbons, in table dbRIBBON (Id, Description, ParentId, ItemOrder, ItemType,
    ''' MenuOptionId, ProgramCode) of the system database.
    ''' </summary>
    Public Class CLS_RibbonConfiguration

        Private Function Execute(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Using cn As New SqlConnection(CONFIG.SystemConnectionString)
                Dim cm As New SqlCommand(Sql, cn)
                For i As Integer = 0 To Values.Length - 1
                    cm.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        ''' <summary>Every ribbon entry.</summary>
        Public Function GetSimpleTable() As DataTable
            Return Execute("SELECT Id, Description, ParentId, ItemOrder, ItemType, MenuOptionId, ProgramCode FROM dbRIBBON")
        End Function

        ''' <summary>The menu options: their id, then their name (Opcion).</summary>
        Public Function GetOptionMenu() As DataTable
            Return Execute("SELECT Id, Name AS Opcion FROM dbMENU WHERE OptionType <> 'MENU'")
        End Function

        ''' <summary>Saves a tab or a group; returns its id, the parent of what goes inside it.</summary>
        Public Function InsertParent(ByVal Item As CLS_RibbonConfigurationInfo) As Integer
            Dim last As Object = Execute("SELECT MAX(Id) FROM dbRIBBON").Rows(0)(0)
            Dim id As Integer = If(IsDBNull(last), 0, CInt(last)) + 1
            Execute("INSERT INTO dbRIBBON (Id, Description, ParentId, ItemOrder, ItemType, MenuOptionId, ProgramCode) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                    id, Item.Descripcion, Item.ParentId, Item.Order, Item.ItemType, Item.MenuOptionId, Item.ProgramCode)
            Return id
        End Function

        ''' <summary>Saves a button.</summary>
        Public Function InsertChild(ByVal Item As CLS_RibbonConfigurationInfo) As Integer
            Return InsertParent(Item)
        End Function
    End Class
End Namespace
