Namespace ESPIRIT.REPRH
Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the screen code, as the menu passes them: 30 the expiry
    ''' report, 70 the catalog import, 71 the incidence import, 72 the catalog transfer.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)
        CLS_INICIO.Run(aArrgs, AddressOf GetForma)
    End Sub

    ''' <summary>
    ''' The screen for the menu's code: the menu's 70 (key 70IM) imports the catalogs; the other screens
    ''' open by their own number. The menu's other codes for this program (9F, 10, 17A, 40, 50, 60,
    ''' NR16) have no screen in any part; 20 is 010's NR200010.
    ''' </summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "30" : Return New NR300010
            Case "70" : Return New NR700010
            Case "71" : Return New NR710010
            Case "72" : Return New NR720010
            Case "20" : Return New CAPTURAS.NR200010
        End Select
    End Function
End Module
End Namespace
