Imports System.IO
Imports System.Xml.Serialization
Imports LORVAVEX.CONSOFT.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

Namespace LORVAVEX.CONSOFT.CoreFoundation.Chk_Net.BusinessLayer
    ''' <summary>
    ''' The projects of the local project file, Projects.sys beside the program: an XML list of
    ''' CLS_ProjectInfo.
    ''' </summary>
    Public Class CLS_Project
        Public Shared Property FileName As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects.sys")

        ''' <summary>The projects of the file; none where there is no file.</summary>
        Public Function DeserializeProjects() As List(Of CLS_ProjectInfo)
            If Not File.Exists(FileName) Then Return New List(Of CLS_ProjectInfo)
            Using fs As FileStream = File.OpenRead(FileName)
                Return CType(New XmlSerializer(GetType(List(Of CLS_ProjectInfo))).Deserialize(fs), List(Of CLS_ProjectInfo))
            End Using
        End Function

        ''' <summary>The project of the file with that id, or Nothing.</summary>
        Public Function GetProjectFromSys(ByVal Id As Integer) As CLS_ProjectInfo
            Return DeserializeProjects().FirstOrDefault(Function(p) p.Id = Id)
        End Function

        ''' <summary>The configuration that connects to the project's system database.</summary>
        Public Function GetConnectionStringsObject(ByVal Project As CLS_ProjectInfo) As CLS_Config99
            Return New CLS_Config99(Project.Id.ToString) With {.Server = Project.EbookServer, .DbSystem = Project.EbookDatabase,
                                                                .Username = Project.EbookUser, .Password = Project.EbookPassword}
        End Function
    End Class
End Namespace
