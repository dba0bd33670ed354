' Exports grid or table data to a new Excel worksheet through late-bound COM. It builds an RFC
' string locally from names and a birth date, or gets one from the SP_CALCULA_RFC stored
' procedure. It also tests whether a worker's last "B" movement falls in the two-month window of a
' date, and hands focus back to a field. GeneraRFC calls the private RFC helpers in a fixed order:
' accents and uppercase, word filtering, letter selection, word replacement, homoclave, then check
' digit. RFCFiltraNombres returns its cleaned names through three module fields, which GeneraRFC
' reads right after the call. The public routines show errors in a message box instead of
' rethrowing them.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Module MOD_FUNCIONES

    ''' <summary>
    ''' Output of RFCFiltraNombres, whose ByVal parameters cannot carry the cleaned names back. Each
    ''' field keeps the value of the latest call until the next call overwrites it.
    ''' </summary>
    Private _Nombre_Nuevo As String
    Private _Ap_Nuevo As String
    Private _Am_Nuevo As String

    ''' <summary>
    ''' Writes one header row and one row per DataTable row, using the columns and order of the
    ''' grid's first table style. Excel is left open and visible for the user; only the .NET
    ''' reference to it is released.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim oExcel As Object
        Dim r As Integer
        Dim c As Integer
        Dim vRow As DataRow
        Dim i As Integer

        Dim vEs As DataGridTableStyle
        Dim vCs As DataGridColumnStyle
        ' Header texts and mapping names of the first table style, 100 slots each. After the loop,
        ' vCount is the number of column styles read.
        Dim vT(99) As String
        Dim vC(99) As String
        Dim vCount As Integer
        Dim vCultura As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            'Inicializar variables
            r = 1
            c = 0
            vCount = 0

            'Obtener los encabezados de las columnas, para saber el nombre del campo
            If Not Datos.TableStyles(0) Is Nothing Then
                vEs = Datos.TableStyles(0)
                For Each vCs In vEs.GridColumnStyles
                    vT(vCount) = vCs.HeaderText
                    vC(vCount) = vCs.MappingName
                    vCount += 1
                Next
            End If

            'Obtener la aplicacion de Excel
            oExcel = CreateObject("Excel.Application")

            ' Excel COM calls are made under the en-US culture. The previous culture is restored
            ' when the export ends.
            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            'Establecer la cantidad de libros de trabajo
            With oExcel
                .SheetsInNewWorkbook = 1

                'Establecer la cantidad de hojas de calculo
                .Workbooks.Add()
                .Worksheets(1).Select()
                'Mostrar la aplicacion de excel
                oExcel.Visible = True

                'Crear encabezados
                For i = 0 To vCount - 1
                    ' Row 1 gets the header texts. Excel cells are 1-based, so column i + 1 holds
                    ' entry i.
                    .Cells(r, i + 1).Value = vT(i)
                Next

                'Crear detalle
                r += 1

                ' DataSource must be a DataTable for this cast. Each value is read by the style's
                ' MappingName, so the sheet follows the table style's column order, not the
                ' table's.
                For Each vRow In CType(Datos.DataSource, DataTable).Rows
                    c = 1
                    For i = 0 To vCount - 1
                        .Cells(r, i + 1).Value = vRow(vC(i))
                    Next
                    r += 1
                Next
            End With

            'dispose excel
            If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Finally also runs after the early Exit Sub and after an error, so the thread gets
            ' its previous culture back.
            Threading.Thread.CurrentThread.CurrentCulture = vCultura
        End Try
    End Sub

    ''' <summary>
    ''' Same export for a bare DataTable. Each entry of Campos serves as both the header text and
    ''' the column name to read.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Tabla As DataTable, _
                                      ByVal Campos() As String)
        Dim oExcel As Object
        Dim r As Integer
        Dim c As Integer
        Dim vRow As DataRow
        Dim i As Integer

        Dim vT(20) As String
        Dim vC(20) As String
        Dim vCount As Integer
        Dim vCol As DataColumn
        Dim vCultura As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

        Try
            If Tabla Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            'Inicializar variables
            r = 1
            c = 0
            vCount = 0

            ' When no names are given, every column of the table is exported in table order. ReDim
            ' makes Count + 1 slots, but vCount counts only the real columns, so the loops stop
            ' before the extra slot.
            If Not Campos Is Nothing AndAlso Campos.Length > 0 Then
                vCount = Campos.Length
            Else
                ReDim Campos(Tabla.Columns.Count)
                For Each vCol In Tabla.Columns
                    Campos(vCount) = vCol.ColumnName
                    vCount += 1
                Next
            End If

            'Obtener la aplicacion de Excel
            oExcel = CreateObject("Excel.Application")

            ' Same en-US switch as the other overload; Finally restores the previous culture.
            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            'Establecer la cantidad de libros de trabajo
            With oExcel
                .SheetsInNewWorkbook = 1

                'Establecer la cantidad de hojas de calculo
                .Workbooks.Add()
                .Worksheets(1).Select()
                'Mostrar la aplicacion de excel
                oExcel.Visible = True

                'Crear encabezados
                For i = 0 To vCount - 1
                    .Cells(r, i + 1).Value = Campos(i)
                Next

                'Crear detalle
                r += 1

                For Each vRow In Tabla.Rows
                    c = 1
                    For i = 0 To vCount - 1
                        ' A name in Campos that is not a column of Tabla makes this indexer throw.
                        ' The export then ends in the Catch, after the rows already written.
                        .Cells(r, i + 1).Value = vRow(Campos(i))
                    Next
                    r += 1
                Next
            End With

            'dispose excel
            If System.Runtime.InteropServices.Marshal.IsComObject(oExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = vCultura
        End Try
    End Sub

    ''' <summary>
    ''' A pattern without a trailing space, such as "." or ",", is removed everywhere. Otherwise a
    ''' space is added in front of the text and " WORD" is replaced by " ", so only whole words at a
    ''' word start go. Mid then drops the added space. Example: "DE LA ROSA" with "DE " gives " LA
    ''' ROSA", returned as "LA ROSA". A word at the very end has no following space and stays.
    ''' </summary>
    Private Function RFCQuitaPalabra(ByVal strTexto As String, ByVal strPalabra As String) As String
        If Right(strPalabra, 1) <> " " Then Return Replace(strTexto, strPalabra, "")
        Return Mid(Replace(" " & strTexto, " " & strPalabra, " "), 2)
    End Function

    ''' <summary>
    ''' Maps the ten accented vowels to plain ones and uppercases the result. GeneraRFC calls this
    ''' first because the later word lists, the CH/LL checks and the letter tables are all written
    ''' in uppercase.
    ''' </summary>
    Private Function RFCFiltraAcentos(ByVal strTexto As String) As String
        strTexto = Replace(strTexto, "á", "a")
        strTexto = Replace(strTexto, "é", "e")
        strTexto = Replace(strTexto, "í", "i")
        strTexto = Replace(strTexto, "ó", "o")
        strTexto = Replace(strTexto, "ú", "u")
        strTexto = Replace(strTexto, "Á", "A")
        strTexto = Replace(strTexto, "É", "E")
        strTexto = Replace(strTexto, "Í", "I")
        strTexto = Replace(strTexto, "Ó", "O")
        strTexto = Replace(strTexto, "Ú", "U")
        Return UCase(strTexto)
    End Function

    ''' <summary>
    ''' Example: name "ANA", paternal "LI", maternal "ROJAS" gives "LRAN" followed by the six date
    ''' digits.
    ''' </summary>
    Private Function RFCApellidoCorto(ByVal strNombre As String, _
                                      ByVal strPaterno As String, _
                                      ByVal strMaterno As String, _
                                      ByVal strFecha As String) As String
        'Si el apellido paterno tiene menos de 3 letras
        'Usa la 1a. letra del paterno
        'Usa la 1a. letra del materno
        'Usa las 2 primeras letras del nombre
        Return Left(strPaterno, 1) + Left(strMaterno, 1) + Left(strNombre, 2) + strFecha
    End Function

    ''' <summary>
    ''' Uses the first two letters of whichever surname is present, then two letters of the name.
    ''' With both surnames empty, the name's two letters appear twice. Example: name "ANA", paternal
    ''' "ROJAS", maternal "" gives "ROAN" plus the date.
    ''' </summary>
    Private Function RFCUnApellido(ByVal strNombre As String, _
        ByVal strPaterno As String, _
        ByVal strMaterno As String, _
        ByVal strFecha As String) As String
        Dim strRes As String
        Select Case True
            Case Len(strPaterno) > 0 And Len(strMaterno) = 0
                strRes = Left(strPaterno, 2)
            Case Len(strPaterno) = 0 And Len(strMaterno) > 0
                strRes = Left(strMaterno, 2)
            Case Else
                strRes = Left(strNombre, 2)
        End Select
        Return strRes + Left(strNombre, 2) + strFecha
    End Function

    ''' <summary>
    ''' Removes common joining words and given names from all three names, then shortens a leading
    ''' CH or LL to C or L. The results are stored in the module fields instead of being returned.
    ''' </summary>
    Private Sub RFCFiltraNombres(ByVal strNombre As String, _
                                 ByVal strPaterno As String, _
                                 ByVal strMaterno As String)
        Dim Palabras() As String
        Dim i As Integer
        Dim strParaCambiar As String

        'Quitar palabras compuestas más usadas
        Palabras = {".", ",", "DE ", "DEL ", "LA ", "LOS ", "LAS ", "Y ", "MC ", "MAC ", "VON ", "VAN ", _
                    "JOSE ", "MARIA ", "MA. "}
        For i = LBound(Palabras) To UBound(Palabras)
            strNombre = RFCQuitaPalabra(strNombre, Palabras(i))
            strPaterno = RFCQuitaPalabra(strPaterno, Palabras(i))
            strMaterno = RFCQuitaPalabra(strMaterno, Palabras(i))
        Next
        Palabras = {"JOSE ", "MARIA ", "J ", "MA "}
        ' The second pass runs only if the name still holds a space, so a single remaining given
        ' name such as "JOSE" is kept. Here Replace is not limited to word starts.
        If InStr(strNombre, " ") > 0 Then
            For i = LBound(Palabras) To UBound(Palabras)
                strNombre = Replace(strNombre, Palabras(i), "")
            Next
        End If

        ' Replace with start 1 and count 1 changes only the first occurrence. Because the check
        ' looks at the first two letters, that occurrence is the leading one. Example: "CHAVEZ"
        ' becomes "CAVEZ", while "LACHICA" is unchanged.
        strParaCambiar = Left(strNombre, 2)
        Select Case strParaCambiar
            Case "CH"
                strNombre = Replace(strNombre, "CH", "C", 1, 1)
            Case "LL"
                strNombre = Replace(strNombre, "LL", "L", 1, 1)
        End Select

        strParaCambiar = Left(strPaterno, 2)
        Select Case strParaCambiar
            Case "CH"
                strPaterno = Replace(strPaterno, "CH", "C", 1, 1)
            Case "LL"
                strPaterno = Replace(strPaterno, "LL", "L", 1, 1)
        End Select

        strParaCambiar = Left(strMaterno, 2)
        Select Case strParaCambiar
            Case "CH"
                strMaterno = Replace(strMaterno, "CH", "C", 1, 1)
            Case "LL"
                strMaterno = Replace(strMaterno, "LL", "L", 1, 1)
        End Select

        _Nombre_Nuevo = strNombre
        _Ap_Nuevo = strPaterno
        _Am_Nuevo = strMaterno

    End Sub

    ''' <summary>
    ''' If the first four characters, followed by "*", occur in the list, the fourth character
    ''' becomes "X". The "*" delimiter makes the match cover a whole four-letter entry. Any other
    ''' input is returned unchanged.
    ''' </summary>
    Private Function RFCQuitaProhibidas(ByVal strRFC As String) As String
        'Ccorregir palabras inconvenientes
        If InStr("BUEI*BUEY*CACA*CACO*CAGA*CAGO*CAKA*CAKO*COGE*COJA*" + _
                 "KOGE*KOJO*KAKA*KULO*MAME*MAMO*MEAR*" + _
                 "MEAS*MEON*MION*COJE*COJI*COJO*CULO*" + _
                 "FETO*GUEY*JOTO*KACA*KACO*KAGA*KAGO*" + _
                 "MOCO*MULA*PEDA*PEDO*PENE*PUTA*PUTO*" + _
                 "QULO*RATA*RUIN*LOCA*LOCO*LOKA*LOKO*", _
                 Left(strRFC, 4) & "*") > 0 Then
            ' The Mid statement overwrites one character in place, so the length stays the same.
            Mid(strRFC, 4, 1) = "X"
        End If
        Return strRFC
    End Function

    ''' <summary>
    ''' Turns the full name (paternal, maternal, given, separated by spaces) into a digit string. It
    ''' then sums products of overlapping pairs and maps the last three digits of the sum to two
    ''' characters of strValores.
    ''' </summary>
    Private Function RFCHomoclave(ByVal strNombre As String, _
                 ByVal strPaterno As String, _
                 ByVal strMaterno As String) As String
        'Rutina de cálculo de Homoclave
        Dim strNombreCompleto As String, strLetra As String
        Dim strValores As String, i As Integer
        Dim strNumeros As String
        Dim intLetra1 As Integer, intLetra2 As Integer
        Dim intSuma As Integer, intDiv As Integer
        Dim intCoc As Integer, intRes As Integer
        Dim strHomoClv As String

        strNombreCompleto = strPaterno & " " & strMaterno & " " & strNombre
        strValores = "123456789ABCDEFGHIJKLMNPQRSTUVWXYZ"
        ' The leading "0" makes the first two-digit value read below start with zero.
        strNumeros = "0"
        For i = 1 To Len(strNombreCompleto)
            strLetra = Mid(strNombreCompleto, i, 1)
            Select Case strLetra
                Case " ", "-"
                    strNumeros &= "00"
                Case "Ñ", "Ü"
                    strNumeros &= "10"
                Case "A" To "I"
                    strNumeros &= CStr(Asc(strLetra) - 54)
                Case "J" To "R"
                    strNumeros &= CStr(Asc(strLetra) - 53)
                Case "S" To "Z"
                    strNumeros &= CStr(Asc(strLetra) - 51)
                Case "0" To "9"
                    strNumeros &= Format(strLetra, "00")
            End Select
        Next
        ' Each step multiplies the two-digit value at position i by the single digit at i + 1.
        ' Example: strNumeros "011" (the name "A") gives 01×1 + 11×1 = 12.
        For i = 1 To Len(strNumeros) - 1
            intLetra1 = Val(Mid(strNumeros, i, 2))
            intLetra2 = Val(Mid(strNumeros, i + 1, 1))
            intSuma += intLetra1 * intLetra2
        Next
        ' strValores has 34 characters, with no letter O. The last three digits of the sum are
        ' split into a quotient and a remainder by 34, and each picks one character (1-based,
        ' hence + 1). Example: 12 gives quotient 0 and remainder 12, so the result is "1D".
        intDiv = Val(Right(CStr(intSuma), 3))
        intCoc = Int(intDiv / 34)
        intRes = intDiv Mod 34
        strHomoClv = Mid(strValores, intCoc + 1, 1) & Mid(strValores, intRes + 1, 1)
        Return strHomoClv
    End Function

    ''' <summary>
    ''' Weighted sum of character values. The check digit is 11 minus the sum mod 11, with "0" for
    ''' remainder 0 and "A" when that difference is 10.
    ''' </summary>
    Private Function RFCDigitoVerificador(ByVal strRFC As String) As String
        'dígito verificador
        Dim strCadValores As String
        Dim strDigito As String, strLetra As String
        Dim lonTotal As Integer
        Dim intSuma As Integer, i As Integer
        Dim Multiplicador As Integer, xDigitoVer As String

        strCadValores = "0123456789ABCDEFGHIJKLMN&OPQRSTUVWXYZ*"
        For i = 1 To Len(strRFC)
            strLetra = Mid(strRFC, i, 1)
            strLetra = IIf(strLetra = " ", "*", strLetra)
            ' The value is the position in strCadValores minus 1. Digits are 0–9, A–N are 10–23,
            ' "&" is 24, O–Z are 25–36, and a space (mapped to "*") is 37. A character not in the
            ' string counts as −1.
            intSuma = InStr(strCadValores, strLetra) - 1
            ' The weight is 14 − i, so the first character counts 13 times and the twelfth twice.
            lonTotal += intSuma * (14 - i)
            strDigito = strDigito + Format(intSuma, "00")
        Next
        ' Example: a remainder of 3 gives 11 − 3 = 8, so the digit is "8". A remainder of 1 gives
        ' 10, so the digit is "A".
        If lonTotal Mod 11 = 0 Then
            xDigitoVer = "0"
        Else
            Multiplicador = 11 - lonTotal Mod 11
            If Multiplicador > 9 Then
                xDigitoVer = "A"
            Else
                xDigitoVer = CStr(Multiplicador)
            End If
        End If
        Return xDigitoVer
    End Function

    ''' <summary>
    ''' Builds the prefix from the first letter of the paternal surname, its first vowel after that
    ''' letter, the first maternal letter and the first letter of the name, followed by the date.
    ''' </summary>
    Private Function RFCArmalo(ByVal strNombre As String, _
                               ByVal strPaterno As String, _
                               ByVal strMaterno As String, _
                               ByVal strFecha As String) As String

        Dim strVocales As String
        Dim strSegundaVoc As String
        Dim i As Integer

        strVocales = "AEIOU"
        ' The search starts at position 2, so a leading vowel is skipped. If no later vowel
        ' exists, strSegundaVoc stays Nothing, which concatenates as empty.
        For i = 2 To Len(strPaterno)
            If InStr(strVocales, Mid(strPaterno, i, 1)) > 0 Then
                strSegundaVoc = Mid(strPaterno, i, 1)
                Exit For
            End If
        Next
        Return Left(strPaterno, 1) + strSegundaVoc + _
               Left(strMaterno, 1) + Left(strNombre, 1) + strFecha
    End Function

    ''' <summary>
    ''' The homoclave is computed from the filtered names, not from the prefix after the "X"
    ''' replacement. The check digit is computed over the prefix, date and homoclave together.
    ''' </summary>
    Public Function GeneraRFC(ByVal strNombre As String, _
                              ByVal strPaterno As String, _
                              ByVal strMaterno As String, _
                              ByVal dteFechaNacimiento As Date) As String
        'Rutina general
        Dim strFechaNac As String
        Dim strRFC As String

        ' yyMMdd yields the six date digits that every letter-building helper appends.
        strFechaNac = Format(dteFechaNacimiento, "yyMMdd")

        strNombre = RFCFiltraAcentos(strNombre)
        strPaterno = RFCFiltraAcentos(strPaterno)
        strMaterno = RFCFiltraAcentos(strMaterno)

        'En el caso de residente en el extranjero se puede omitir el Nombre
        'o Paterno y Materno
        If Len(strNombre) = 0 Then
            ' With an empty name after filtering, the function ends here and returns Nothing.
            Exit Function
        End If

        'Corrige caracteres prohibidos y palabras inconvenientes
        RFCFiltraNombres(strNombre, strPaterno, strMaterno)
        ' These fields hold what RFCFiltraNombres just computed. The locals are replaced before
        ' any further use of the names.
        strNombre = _Nombre_Nuevo
        strPaterno = _Ap_Nuevo
        strMaterno = _Am_Nuevo

        'Para personas con 2 apellidos
        Select Case True
            ' Both surnames present: a paternal surname shorter than three characters switches to
            ' the short form. Example: "LI" has length 2.
            Case Len(strPaterno) > 0 And Len(strMaterno) > 0
                'Si el apellido paterno tiene menos de 3 letras
                'Usa la 1a. letra del paterno
                'Usa la 1a. letra del materno
                'Usa las 2 primeras letras del nombre
                If Len(strPaterno) < 3 Then
                    strRFC = RFCApellidoCorto(strNombre, strPaterno, strMaterno, strFechaNac)
                Else
                    'Usa la 1a. letra del paterno
                    '1a. vocal interna del paterno
                    '1a. letra del materno
                    '1a. letra del Nombre
                    strRFC = RFCArmalo(strNombre, strPaterno, strMaterno, strFechaNac)
                End If
                'Para personas con 1 apellido
            Case Len(strPaterno) = 0 Or Len(strMaterno) = 0
                ' Covers one missing surname and also both missing; RFCUnApellido handles each
                ' case.
                strRFC = RFCUnApellido(strNombre, strPaterno, strMaterno, strFechaNac)
        End Select

        'Quita palabras inconvenientes
        strRFC = RFCQuitaProhibidas(strRFC)

        'agrega la homoclave
        strRFC = strRFC & RFCHomoclave(strNombre, strPaterno, strMaterno)

        'agrega el dígito verificador y devuelve el RFC
        Return strRFC + RFCDigitoVerificador(strRFC)

    End Function

    ''' <summary>
    ''' True when the worker's last "B" movement up to Fecha lies in Fecha's two-month window. The
    ''' result is False with no movement, and also after an error, since Resultado keeps its
    ''' default.
    ''' </summary>
    Public Function VariableEnBimestre(ByVal Fecha As Date, ByVal mTRABAJADOR As CLS_TRABAJADOR) As Boolean
        Dim Resultado As Boolean
        Dim Dr As DataRow
        Dim FechaMov As Date, FechaIni As Date, FechaFin As Date

        Try
            ' Nothing here means no such movement, which leads to False below.
            Dr = mTRABAJADOR.GetUltimoMovimiento(Fecha, "B")
            If Not Dr Is Nothing Then   'Tiene movimientos de Bimestre, Obtiene el rango de la Quincena
                FechaMov = CDate(Dr("fecha_movimiento"))

                ' Windows pair months 1–2, 3–4 and so on. Each runs from day 2 of the odd month
                ' through the last day of the even month. Example: a Fecha in month 4 gives day 2
                ' of month 3 through day 30 of month 4.
                Select Case Month(Fecha)
                    Case 1, 2
                        FechaIni = New Date(Fecha.Year, 1, 2)
                        FechaFin = New Date(Fecha.Year, 2, DateTime.DaysInMonth(Fecha.Year, 2))
                    Case 3, 4
                        FechaIni = New Date(Fecha.Year, 3, 2)
                        FechaFin = New Date(Fecha.Year, 4, DateTime.DaysInMonth(Fecha.Year, 4))
                    Case 5, 6
                        FechaIni = New Date(Fecha.Year, 5, 2)
                        FechaFin = New Date(Fecha.Year, 6, DateTime.DaysInMonth(Fecha.Year, 6))
                    Case 7, 8
                        FechaIni = New Date(Fecha.Year, 7, 2)
                        FechaFin = New Date(Fecha.Year, 8, DateTime.DaysInMonth(Fecha.Year, 8))
                    Case 9, 10
                        FechaIni = New Date(Fecha.Year, 9, 2)
                        FechaFin = New Date(Fecha.Year, 10, DateTime.DaysInMonth(Fecha.Year, 10))
                    Case 11, 12
                        FechaIni = New Date(Fecha.Year, 11, 2)
                        FechaFin = New Date(Fecha.Year, 12, DateTime.DaysInMonth(Fecha.Year, 12))
                End Select
                If FechaMov >= FechaIni And FechaMov <= FechaFin Then
                    Resultado = True
                Else
                    Resultado = False
                End If
            Else
                Resultado = False
            End If
        Catch ex As Exception
            MessageBox.Show("VariableEnBimestre : " & ex.Message)
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' Gets the RFC from the SP_CALCULA_RFC stored procedure instead of building it locally. After
    ''' any error it shows a message and returns Nothing.
    ''' </summary>
    Public Function CalculoRFCNuevo(ByVal Nombre As String, ByVal Apaterno As String, ByVal Amaterno As String, ByVal FechaNac As Date) As String
        Dim ConexLocal As SqlConnection
        Dim BDCommand As SqlCommand
        Dim BDData As SqlDataAdapter
        Dim RFC As String
        Dim mtabla As New DataTable

        Try

            ConexLocal = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConexLocal.Open()

            BDCommand = New SqlCommand
            BDCommand.Connection = ConexLocal
            ' SqlCommand counts this timeout in seconds.
            BDCommand.CommandTimeout = 30000
            BDCommand.CommandType = CommandType.StoredProcedure
            BDCommand.CommandText = "SP_CALCULA_RFC"

            ' Trim runs on each name before binding, so a Nothing argument throws and ends in the
            ' Catch.
            BDCommand.Parameters.Add("@NOMBRES_AUX", Nombre.Trim)
            BDCommand.Parameters.Add("@APATERNO_AUX", Apaterno.Trim)
            BDCommand.Parameters.Add("@AMATERNO_AUX", Amaterno.Trim)
            BDCommand.Parameters.Add("@FECHANACIMIENTO", FechaNac)

            BDData = New SqlDataAdapter(BDCommand)

            BDData.Fill(mtabla)
            ' Reads the RFC column of the first row. An empty result throws here and is handled by
            ' the Catch.
            RFC = mtabla.Rows(0)("RFC")

            Return RFC

        Catch ex As Exception
            MessageBox.Show("CalculoRFCNuevo : " & ex.Message)
        Finally
            ' Finally runs after the Return too, so the connection, command, table and adapter are
            ' closed or disposed on every path.
            If Not ConexLocal Is Nothing Then ConexLocal.Close()
            If Not BDCommand Is Nothing Then BDCommand.Dispose()
            mtabla.Dispose()
            If Not BDData Is Nothing Then BDData.Dispose()
            If Not ConexLocal Is Nothing Then ConexLocal.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Gives the focus back to the field a check names after its message, once Mono has moved the focus to the box the
    ''' user clicked (the call waits for it through the form's BeginInvoke). Under Mono that box still holds the mouse, as
    ''' the message took the button's release, and the next click, even into the field, would go to it and run the check again.
    ''' </summary>
    Public Sub DevuelveFoco(ByVal Campo As Control)
        Dim Forma As Form = Campo.FindForm()
        Forma.BeginInvoke(New MethodInvoker(Sub()
                                                ' ActiveControl is read when the queued delegate
                                                ' runs, not when DevuelveFoco is called, so it sees
                                                ' whichever box took the focus in between.
                                                Dim Activo As Control = Forma.ActiveControl
                                                If Activo IsNot Nothing Then Activo.Capture = False
                                                Campo.Focus()
                                            End Sub))
    End Sub

End Module
End Namespace
