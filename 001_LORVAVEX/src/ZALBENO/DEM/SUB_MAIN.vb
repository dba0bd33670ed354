Namespace ZALBENO.DEM
Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the screen code, as the menu passes them: 92 opens the
    ''' declaration's lines (ND920010), 93 its configuration (ND930010).
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)
        CLS_INICIO.Run(aArrgs, AddressOf GetForma)
    End Sub

    ''' <summary>The screen for the menu's code: 93 the configuration, any other the lines.</summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "93" : Return New ND930010
            Case Else : Return New ND920010
        End Select
    End Function
End Module
End Namespace
