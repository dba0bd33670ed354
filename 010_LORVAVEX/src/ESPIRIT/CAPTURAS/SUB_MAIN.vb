Namespace ESPIRIT.CAPTURAS
Public Module SUB_MAIN

    ''' <summary>
    ''' Arguments are login, password and an optional screen code, as the menu passes them. Code NN
    ''' opens NCNN0010, P2x the NP2x0010 screens; a screen that no code and no other screen opens is
    ''' opened by its own number. With no code, the employee capture NC100010 opens.
    ''' </summary>
    Public Sub Main(ByVal aArrgs() As String)
        Argumentos = aArrgs
        CLS_INICIO.Run(aArrgs, AddressOf GetForma)
    End Sub

    ''' <summary>The arguments of the start; 300011 reads the worker, company and year after its code.</summary>
    Public Argumentos() As String = {}

    ''' <summary>
    ''' NC300011 prints the totals of the worker, company and year that its caller gives it, here the
    ''' arguments after the code (e.g. 300011 1001 01 2024); without them, nothing opens.
    ''' </summary>
    Private Function GetNC300011() As Form
        If Argumentos.Length < 6 Then
            MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If
        Return New NC300011 With {.ClaveTrab = Argumentos(3), .ClaveEmp = Argumentos(4), .Anio = CInt(Argumentos(5))}
    End Function

    ''' <summary>The screen for the menu's code; an empty or unknown code gives NC100010.</summary>
    Public Function GetForma(ByVal Forma As String) As Form
        Select Case Forma.ToUpper.Trim
            Case "27" : Return New NC270010
            Case "30" : Return New NC300010
            Case "37" : Return New NC370010
            Case "44" : Return New NC440010
            Case "49" : Return New NC490010
            Case "54" : Return New NC540010
            Case "55" : Return New NC550010
            Case "57" : Return New NC570010
            Case "58" : Return New NC580010
            Case "60" : Return New NC600010
            Case "61" : Return New NC610010
            Case "62" : Return New NC620010
            Case "63" : Return New NC630010
            Case "64" : Return New NC640010
            Case "66" : Return New NC660010
            Case "68" : Return New NC680010
            Case "69" : Return New NC690010
            Case "70" : Return New NC700010
            Case "71" : Return New NC710010
            Case "72" : Return New NC720010
            Case "73" : Return New NC730010
            Case "74" : Return New NC740010
            Case "76" : Return New NC760010
            Case "78" : Return New NC780010
            Case "79" : Return New NC790010
            Case "83" : Return New NC830010
            Case "84" : Return New NC840010
            Case "86" : Return New NC860010
            Case "87" : Return New NC870010
            Case "88" : Return New NC880010
            Case "89" : Return New NC890010
            Case "90" : Return New NC900010
            Case "P20" : Return New NP200010
            Case "P21" : Return New NP210010
            Case "P23" : Return New NP230010
            Case "R20" : Return New NR200010
            Case "80" : Return New NC800010
            Case "P200011" : Return New NP200011
            Case "P22" : Return New NP220010
            Case "82" : Return New NC820010
            Case "ESC" : Return New NCESC0010
            Case "300011" : Return GetNC300011()
            Case "430011" : Return New NC430011
            Case "430012" : Return New NC430012
            Case "430013" : Return New NC430013
            Case "COMPRIME_FOTOS" : Return New COMPRIME_FOTOS
            Case "ELIMINANOMINA" : Return New EliminaNomina
            Case "RRRELOJ" : Return New RRReloj
            Case "32" : Return New NC320010
            Case "39" : Return New NC390010
            Case "11" : Return New NC110010
            Case "650011" : Return New NC650011
            Case "R34" : Return New NR340010
            Case "340011" : Return New NC340011
            Case "340012" : Return New NC340012
            Case "51" : Return New NC510010
            Case "45" : Return New NC450010
            Case "50" : Return New NC500010
            Case "52" : Return New NC520010
            Case "38" : Return New NC380010
            Case "42" : Return New NC420010
            Case "53" : Return New NC530010
            Case "67" : Return New NC670010
            Case "75" : Return New NC750010
            Case "85" : Return New NC850010
            Case "91" : Return New NC910010
            Case "29" : Return New NC290010
            Case "25" : Return New NC250010
            Case "26" : Return New NC260010
            Case "390011" : Return New NC390011
            Case "56" : Return New NC560010
            Case "33" : Return New NC330010
            Case "330011" : Return New NC330011
            Case "330012" : Return New NC330012
            Case "43" : Return New NC430010
            Case "31" : Return New NC310010
            Case "59" : Return New NC590010
            Case "21" : Return New NC210010
            Case Else : Return New NC100010
        End Select
    End Function
End Module
End Namespace
