' Stores the programs' menu entries in dbMENU: sections, and options hung under a parent's id.
' Every CreateMenuItem and CreateMenuOption overload fills a CLS_MenuInfo and hands it to Save.
' Save finds an existing row by Code and updates it, or inserts a row under the next id. Callers
' create a section first and pass the id it returns as the ParentId of what goes inside it. FindBy
' reads back the children of one parent. All statements go through Execute with named parameters,
' one connection per statement.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
    ''' <summary>
    ''' The programs' menus, in table dbMENU of the system database. An entry is known by its
    ''' Code: creating an entry whose Code exists updates it.
    ''' </summary>
    Public Class CLS_MENU
        ''' <summary>
        ''' Nothing when CONFIG is Nothing, because of the null-conditional access.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG?.SystemConnectionString

        ''' <summary>
        ''' Shared by the SELECT in FindBy and the INSERT in Save, whose VALUES list follows this
        ''' order.
        ''' </summary>
        Private Const Columns As String = "Id, Code, ParentId, Name, Description, OptionType, Command, Arguments, BookId, Image, Url, ProgramCode"

        Private Function Execute(ByVal Sql As String, ByVal Values As Dictionary(Of String, Object)) As DataTable
            Using cn As New SqlConnection(ConnectionString)
                Dim cm As New SqlCommand(Sql, cn)
                For Each v In Values
                    Dim p As SqlParameter = cm.Parameters.AddWithValue(v.Key, If(v.Value, DBNull.Value))
                    ' An image and a missing one (Nothing, sent as DBNull) both go as varbinary
                    ' rather than the type inferred from the value.
                    If v.Key = "@Image" Then p.SqlDbType = SqlDbType.VarBinary
                Next
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Function

        ''' <summary>The entries of the filter's ProgramCode (where set) under its ParentId.</summary>
        Public Function FindBy(ByVal Filter As CLS_MenuInfo) As List(Of CLS_MenuInfo)
            ' A ProgramCode of Nothing becomes NULL and matches entries of every program. An empty
            ' string matches only entries whose ProgramCode is empty. ParentId is always compared.
            Dim dt As DataTable = Execute("SELECT " & Columns & " FROM dbMENU WHERE ParentId = @ParentId AND (@ProgramCode IS NULL OR ProgramCode = @ProgramCode) ORDER BY Code",
                                          New Dictionary(Of String, Object) From {{"@ParentId", Filter.ParentId}, {"@ProgramCode", Filter.ProgramCode}})
            ' NULL text columns come back as empty strings, a NULL BookId as 0 and a NULL Image as
            ' Nothing.
            Return dt.Rows.Cast(Of DataRow).Select(Function(r) New CLS_MenuInfo With {
                .Id = CInt(r("Id")), .Code = Convert.ToString(r("Code")), .ParentId = CInt(r("ParentId")), .Name = Convert.ToString(r("Name")),
                .Description = Convert.ToString(r("Description")), .OptionType = Convert.ToString(r("OptionType")), .Command = Convert.ToString(r("Command")),
                .Arguments = Convert.ToString(r("Arguments")), .BookId = If(IsDBNull(r("BookId")), 0, CInt(r("BookId"))),
                .Image = If(IsDBNull(r("Image")), Nothing, CType(r("Image"), Byte())), .Url = Convert.ToString(r("Url")), .ProgramCode = Convert.ToString(r("ProgramCode"))}).ToList
        End Function

        ''' <summary>Saves the entry under its Code and returns its id.</summary>
        Public Function Save(ByVal Entry As CLS_MenuInfo) As Integer
            ' A Code of Nothing is sent as NULL, and Code = NULL matches no row, so an entry
            ' without a code is always inserted as new, never updated.
            Dim found As DataTable = Execute("SELECT Id FROM dbMENU WHERE Code = @Code", New Dictionary(Of String, Object) From {{"@Code", Entry.Code}})
            Dim sql As String
            If found.Rows.Count = 0 Then
                Dim last As DataTable = Execute("SELECT MAX(Id) FROM dbMENU", New Dictionary(Of String, Object))
                ' With no rows MAX gives NULL, so the first entry gets 1; otherwise it gets the
                ' largest id plus one. The id is written into Entry.
                Entry.Id = If(IsDBNull(last.Rows(0)(0)), 0, CInt(last.Rows(0)(0))) + 1
                sql = "INSERT INTO dbMENU (" & Columns & ") VALUES (@Id, @Code, @ParentId, @Name, @Description, @OptionType, @Command, @Arguments, @BookId, @Image, @Url, @ProgramCode)"
            Else
                ' The found row keeps its id, but every column is overwritten with the entry's
                ' values, so a field left unset clears the stored one and an unset BookId becomes
                ' 0.
                Entry.Id = CInt(found.Rows(0)(0))
                sql = "UPDATE dbMENU SET Code = @Code, ParentId = @ParentId, Name = @Name, Description = @Description, OptionType = @OptionType, Command = @Command, " &
                      "Arguments = @Arguments, BookId = @BookId, Image = @Image, Url = @Url, ProgramCode = @ProgramCode WHERE Id = @Id"
            End If
            ' The INSERT and the UPDATE both use these same twelve parameters.
            Execute(sql, New Dictionary(Of String, Object) From {{"@Id", Entry.Id}, {"@Code", Entry.Code}, {"@ParentId", Entry.ParentId}, {"@Name", Entry.Name},
                    {"@Description", Entry.Description}, {"@OptionType", Entry.OptionType}, {"@Command", Entry.Command}, {"@Arguments", Entry.Arguments},
                    {"@BookId", Entry.BookId}, {"@Image", Entry.Image}, {"@Url", Entry.Url}, {"@ProgramCode", Entry.ProgramCode}})
            Return Entry.Id
        End Function

        ''' <summary>A section; returns its id, the parent of what goes inside it.</summary>
        Public Function CreateMenuItem(ByVal Code As String, ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            ' Command, Arguments, BookId, Image and Url stay unset, so a section is stored with
            ' NULLs and a BookId of 0.
            Return Save(New CLS_MenuInfo With {.Code = Code, .ParentId = ParentId, .Name = Name, .Description = Description, .OptionType = "MENU", .ProgramCode = ProgramCode})
        End Function

        ''' <summary>An option that starts Command with Arguments ("EXE").</summary>
        Public Function CreateMenuOption(ByVal Code As String, ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal OptionType As String,
                                         ByVal Command As String, ByVal Arguments As String, ByVal Image As Byte(), ByVal Url As String, ByVal ProgramCode As String) As Integer
            ' OptionType is stored as the caller gives it, and BookId stays 0.
            Return Save(New CLS_MenuInfo With {.Code = Code, .ParentId = ParentId, .Name = Name, .Description = Description, .OptionType = OptionType,
                                               .Command = Command, .Arguments = Arguments, .Image = Image, .Url = Url, .ProgramCode = ProgramCode})
        End Function

        ''' <summary>An option that opens a book ("BOOK").</summary>
        Public Function CreateMenuOption(ByVal Code As String, ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal OptionType As String,
                                         ByVal BookId As Integer, ByVal Image As Byte(), ByVal Url As String, ByVal ProgramCode As String) As Integer
            ' Command and Arguments stay Nothing and are stored as NULL.
            Return Save(New CLS_MenuInfo With {.Code = Code, .ParentId = ParentId, .Name = Name, .Description = Description, .OptionType = OptionType,
                                               .BookId = BookId, .Image = Image, .Url = Url, .ProgramCode = ProgramCode})
        End Function

        ''' <summary>A section with no code of its own; returns its id.</summary>
        Public Function CreateMenuItem(ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            ' Passing Nothing as Code makes each call insert a new section, even with the same
            ' name and parent.
            Return CreateMenuItem(Nothing, ParentId, Name, Description, ProgramCode)
        End Function

        ''' <summary>An option ("EXE") given its code last, empty for none.</summary>
        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal OptionType As String, ByVal Command As String,
                                         ByVal Arguments As String, ByVal Image As Byte(), ByVal Url As String, ByVal ProgramCode As String, ByVal Code As String) As Integer
            ' In Visual Basic, Nothing = String.Empty is True, so both an empty and a missing code
            ' become Nothing, and the option is always inserted as new. The String first argument
            ' selects the Command overload.
            Return CreateMenuOption(If(Code = String.Empty, Nothing, Code), ParentId, Name, Description, OptionType, Command, Arguments, Image, Url, ProgramCode)
        End Function

        ''' <summary>An option that opens a book ("BOOK"), given its code last, empty for none.</summary>
        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Name As String, ByVal Description As String, ByVal OptionType As String, ByVal BookId As Integer,
                                         ByVal Image As Byte(), ByVal Url As String, ByVal ProgramCode As String, ByVal Code As String) As Integer
            ' This works as above, and the Integer BookId selects the book overload.
            Return CreateMenuOption(If(Code = String.Empty, Nothing, Code), ParentId, Name, Description, OptionType, BookId, Image, Url, ProgramCode)
        End Function
    End Class
End Namespace
