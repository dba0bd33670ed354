' Holds one employee's overtime, holiday and rest-day figures for a single week, and builds a
' per-week collection of them from the rows of gdtTIEMPoEXTRA. GetTrabajadorTiempoExtraToCalculo
' filters that table by employee key. It then walks the matching rows, creating one
' CLS_TIEMPoEXTRA for each distinct SEMANA value and adding every later row of the same week into
' the object already created. The result is a CLS_TIEMPoEXTRA_COLLECTION tagged with the employee
' key, ordered by the first appearance of each week in the rows. The properties are plain get/set
' wrappers over the private fields, so the loader holds the only logic in the class.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
   Public NotInheritable Class CLS_TIEMPoEXTRA

#Region " AUTOMAPEO "
        ''' <summary>
        ''' Key compared by the string indexer of CLS_TIEMPoEXTRA_COLLECTION, trimmed and
        ''' case-insensitively; it starts as an empty string.
        ''' </summary>
        Private _CLAVE_CONCEPTO As String = ""
        Private _CLAVE_PERIODO As String = ""
        Private _semana As Integer = 0
        ''' <summary>
        ''' Holidays (fvo), rest days (des) and overtime hours (hrExtra) each come as a
        ''' previous/current/total triple. The loader fills them from the FVO*, DES* and HRS*
        ''' columns and sums them when a week repeats.
        ''' </summary>
        Private _fvo_anterior As Double = 0.0
        Private _fvo_actual As Double = 0.0
        Private _fvo_total As Double = 0.0
        Private _des_anterior As Double = 0.0
        Private _des_actual As Double = 0.0
        Private _des_total As Double = 0.0
        Private _hrExtra_anterior As Double = 0.0
        Private _hrExtra_actual As Double = 0.0
        Private _hrExtra_total As Double = 0.0
        Private _hrExtra_dobles As Double = 0.0
        Private _hrExtra_triples As Double = 0.0
        ''' <summary>
        ''' Has no initializer, but as a Double field it still starts at 0 like the others.
        ''' </summary>
        Private _hrExtra_fijas As Double
        ''' <summary>
        ''' When several rows of the same week are merged, this becomes True if any of them was
        ''' flagged.
        ''' </summary>
        Private _semana_trunca As Boolean = False
        Private _clave As String = ""
        Private _total As Double

    Public Property ClaveConcepto() As String
        Get
            Return Me._CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            Me._CLAVE_CONCEPTO = Value
        End Set
    End Property

      Public Property ClavePeriodo() As String
         Get
            Return Me._CLAVE_PERIODO
         End Get
         Set(ByVal Value As String)
            Me._CLAVE_PERIODO = Value
         End Set
      End Property

      Public Property Semana() As Integer
         Get
            Return Me._semana
         End Get
         Set(ByVal Value As Integer)
            Me._semana = Value
         End Set
      End Property

      Public Property HorasExtraTotales() As Double
         Get
            Return Me._hrExtra_total
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_total = Value
         End Set
      End Property

      Public Property HorasExtraAnteriores() As Double
         Get
            Return Me._hrExtra_anterior
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_anterior = Value
         End Set
      End Property

      Public Property HorasExtraActuales() As Double
         Get
            Return Me._hrExtra_actual
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_actual = Value
         End Set
      End Property

      Public Property HorasExtraDobles() As Double
         Get
            Return Me._hrExtra_dobles
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_dobles = Value
         End Set
      End Property

      Public Property HorasExtraTriples() As Double
         Get
            Return Me._hrExtra_triples
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_triples = Value
         End Set
      End Property

      Public Property HorasExtra_fijas() As Double
         Get
            Return Me._hrExtra_fijas
         End Get
         Set(ByVal Value As Double)
            Me._hrExtra_fijas = Value
         End Set
      End Property

      Public Property FestivoAnteriores() As Double
         Get
            Return Me._fvo_anterior
         End Get
         Set(ByVal Value As Double)
            Me._fvo_anterior = Value
         End Set
      End Property

      Public Property FestivoActual() As Double
         Get
            Return Me._fvo_actual
         End Get
         Set(ByVal Value As Double)
            Me._fvo_actual = Value
         End Set
      End Property

      Public Property FestivoTotal() As Double
         Get
            Return Me._fvo_total
         End Get
         Set(ByVal Value As Double)
            Me._fvo_total = Value
         End Set
      End Property

      Public Property DescansoAnteriores() As Double
         Get
            Return Me._des_anterior
         End Get
         Set(ByVal Value As Double)
            Me._des_anterior = Value
         End Set
      End Property

      Public Property DescansoActuales() As Double
         Get
            Return Me._des_actual
         End Get
         Set(ByVal Value As Double)
            Me._des_actual = Value
         End Set
      End Property

      Public Property DescansoTotal() As Double
         Get
            Return Me._des_total
         End Get
         Set(ByVal Value As Double)
            Me._des_total = Value
         End Set
      End Property

      Public Property Total() As Double
         Get
            Return Me._total
         End Get
         Set(ByVal Value As Double)
            Me._total = Value
         End Set
      End Property

      Public Property IsSemanaTrunca() As Boolean
         Get
            Return Me._semana_trunca
         End Get
         Set(ByVal Value As Boolean)
            Me._semana_trunca = Value
         End Set
      End Property

#End Region

#Region "Funciones"

      ''' <summary>
      ''' Returns the employee's entries, one per week. When no row matches, the collection comes
      ''' back empty but with ClaveTrabajador set. If anything throws, the error is shown in a
      ''' message box and the function returns Nothing, so callers get no collection in that case.
      ''' </summary>
      Public Shared Function GetTrabajadorTiempoExtraToCalculo(ByVal ClaveTrabajador As String) As CLS_TIEMPoEXTRA_COLLECTION
         Try
            Dim odata_tiempoExtra() As DataRow

            Dim tiempoExtraColl As New CLS_TIEMPoEXTRA_COLLECTION
            tiempoExtraColl.ClaveTrabajador = ClaveTrabajador

            Dim oTiempoExtra As CLS_TIEMPoEXTRA

            ' indice is the running position during the search. indiceExistente keeps the position
            ' of the matched week, so the Else branch can fetch that same object.
            Dim indice As Integer = 0
            Dim indiceExistente As Integer = 0
            Dim existe As Boolean = False

            ' The key is trimmed and each single quote is doubled, so a key like A'1 becomes the
            ' literal 'A''1' and stays inside the quotes of the DataTable filter expression.
            odata_tiempoExtra = gdtTIEMPoEXTRA.Select("CLAVE_TRABAJADOR = '" & ClaveTrabajador.Trim.Replace("'", "''") & "'")

            If odata_tiempoExtra.Length > 0 Then

               For Each oRowTiempoExtra As DataRow In odata_tiempoExtra
                  ' Both are reset for each row. The inner loop is a linear search, so the work
                  ' grows with the number of rows times the number of distinct weeks.
                  existe = False
                  indice = 0
                  For Each objTiempoExtra As CLS_TIEMPoEXTRA In tiempoExtraColl
                     ' A null SEMANA counts as week 0, so all rows without a week collapse into
                     ' one entry. IIf evaluates both branches and returns Object, so this
                     ' comparison relies on late-bound conversion of the column value to a number.
                     If objTiempoExtra.Semana = IIf(Not IsDBNull(oRowTiempoExtra("SEMANA")), oRowTiempoExtra("SEMANA"), 0) Then
                        existe = True
                        indiceExistente = indice
                        Exit For
                     End If
                     indice += 1
                  Next

                  If Not existe Then
                     ' First row for this week. Each null column falls back to 0, "" or False, and
                     ' the Object result of IIf is converted to the property's type on assignment.
                     oTiempoExtra = New CLS_TIEMPoEXTRA
                     oTiempoExtra.Semana = IIf(Not IsDBNull(oRowTiempoExtra("SEMANA")), oRowTiempoExtra("SEMANA"), 0)
                     oTiempoExtra.HorasExtraTotales = IIf(Not IsDBNull(oRowTiempoExtra("HRSTOTALES")), oRowTiempoExtra("HRSTOTALES"), 0)
                     oTiempoExtra.HorasExtraAnteriores = IIf(Not IsDBNull(oRowTiempoExtra("HRSANTERIORES")), oRowTiempoExtra("HRSANTERIORES"), 0)
                     oTiempoExtra.HorasExtraActuales = IIf(Not IsDBNull(oRowTiempoExtra("HRSACTUALES")), oRowTiempoExtra("HRSACTUALES"), 0)
                     oTiempoExtra.HorasExtra_fijas = IIf(Not IsDBNull(oRowTiempoExtra("EXTRA_FIJOS")), oRowTiempoExtra("EXTRA_FIJOS"), 0)

                     oTiempoExtra.FestivoAnteriores = IIf(Not IsDBNull(oRowTiempoExtra("FVOANTERIORES")), oRowTiempoExtra("FVOANTERIORES"), 0)
                     oTiempoExtra.FestivoActual = IIf(Not IsDBNull(oRowTiempoExtra("FVOACTUALES")), oRowTiempoExtra("FVOACTUALES"), 0)
                     oTiempoExtra.FestivoTotal = IIf(Not IsDBNull(oRowTiempoExtra("FVOTOTALES")), oRowTiempoExtra("FVOTOTALES"), 0)

                     oTiempoExtra.DescansoAnteriores = IIf(Not IsDBNull(oRowTiempoExtra("DESANTERIORES")), oRowTiempoExtra("DESANTERIORES"), 0)
                     oTiempoExtra.DescansoActuales = IIf(Not IsDBNull(oRowTiempoExtra("DESACTUALES")), oRowTiempoExtra("DESACTUALES"), 0)
                     oTiempoExtra.DescansoTotal = IIf(Not IsDBNull(oRowTiempoExtra("DESTOTALES")), oRowTiempoExtra("DESTOTALES"), 0)

                     ' The period is taken from the first row of the week only; the merge branch
                     ' below never changes ClavePeriodo.
                     oTiempoExtra.ClavePeriodo = IIf(Not IsDBNull(oRowTiempoExtra("PERIODO")), oRowTiempoExtra("PERIODO"), "")
                     oTiempoExtra.IsSemanaTrunca = IIf(Not IsDBNull(oRowTiempoExtra("SEMANA_TRUNCA")), oRowTiempoExtra("SEMANA_TRUNCA"), False)

                     tiempoExtraColl.Add(oTiempoExtra)

                  Else
                     ' Repeat week: each numeric column is added to the stored value. For example,
                     ' rows for week 3 with HRSTOTALES 2 and 1.5 give HorasExtraTotales 3.5, and a
                     ' null HRSTOTALES adds 0.
                     oTiempoExtra = tiempoExtraColl(indiceExistente)
                     With oTiempoExtra
                        .HorasExtraTotales += IIf(Not IsDBNull(oRowTiempoExtra("HRSTOTALES")), oRowTiempoExtra("HRSTOTALES"), 0)
                        .HorasExtraAnteriores += IIf(Not IsDBNull(oRowTiempoExtra("HRSANTERIORES")), oRowTiempoExtra("HRSANTERIORES"), 0)
                        .HorasExtraActuales += IIf(Not IsDBNull(oRowTiempoExtra("HRSACTUALES")), oRowTiempoExtra("HRSACTUALES"), 0)

                        .HorasExtra_fijas += IIf(Not IsDBNull(oRowTiempoExtra("EXTRA_FIJOS")), oRowTiempoExtra("EXTRA_FIJOS"), 0)

                        .FestivoAnteriores += IIf(Not IsDBNull(oRowTiempoExtra("FVOANTERIORES")), oRowTiempoExtra("FVOANTERIORES"), 0)
                        .FestivoActual += IIf(Not IsDBNull(oRowTiempoExtra("FVOACTUALES")), oRowTiempoExtra("FVOACTUALES"), 0)
                        .FestivoTotal += IIf(Not IsDBNull(oRowTiempoExtra("FVOTOTALES")), oRowTiempoExtra("FVOTOTALES"), 0)

                        .DescansoAnteriores += IIf(Not IsDBNull(oRowTiempoExtra("DESANTERIORES")), oRowTiempoExtra("DESANTERIORES"), 0)
                        .DescansoActuales += IIf(Not IsDBNull(oRowTiempoExtra("DESACTUALES")), oRowTiempoExtra("DESACTUALES"), 0)
                        .DescansoTotal += IIf(Not IsDBNull(oRowTiempoExtra("DESTOTALES")), oRowTiempoExtra("DESTOTALES"), 0)
                        ' Or accumulates the flag: False followed by True gives True, and it stays
                        ' True whatever later rows hold.
                        .IsSemanaTrunca = .IsSemanaTrunca Or IIf(Not IsDBNull(oRowTiempoExtra("SEMANA_TRUNCA")), oRowTiempoExtra("SEMANA_TRUNCA"), False)
                     End With
                  End If
               Next
            End If
            Return tiempoExtraColl
         Catch ex As Exception
            ' The method name is joined directly to the exception text. Execution then falls out
            ' of the function, which returns Nothing.
            MessageBox.Show("CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo" & ex.Message)
         End Try

      End Function
#End Region
   End Class
End Namespace
