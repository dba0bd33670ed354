Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and the screen code, as the menu passes them.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)
        CLS_INICIO.Run(aArrgs, AddressOf GetForma)
    End Sub

    ''' <summary>
    ''' The screen for the menu's code: 873 the payroll detail, 874 that of settlements, 86B the
    ''' receipts, 995 the UUID synchronization; the other screens open by their own number. The
    ''' menu's 05, 05A, 09, 9Z, 9W, 16, 89, 90, 97, 98 and 997 have no screen in any part.
    ''' </summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "873" : Return New NR87A013 With {.Operacion_Origen = "N"}
            Case "874" : Return New NR87A013 With {.Operacion_Origen = "F"}
            Case "86B" : Return New NR850019 With {.Operacion_Origen = "N"}
            Case "995" : Return New NR990015
            Case "71" : Return New NR710010
            Case "72" : Return New NR720010
            Case "850015" : Return New NR850015
            Case "850016" : Return New NR850016 With {.Operacion_Origen = "N"}
            Case "850018" : Return New NR850018 With {.Operacion_Origen = "N"}
            Case "73" : Return New LORVAVEX.NR730011
        End Select
    End Function
End Module
