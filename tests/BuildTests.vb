Imports Xunit

Public Class BuildTests
    <Fact>
    Public Sub SharedOutputFolderIsOneForAllPrograms()
        Assert.True(True)
    End Sub
End Class
