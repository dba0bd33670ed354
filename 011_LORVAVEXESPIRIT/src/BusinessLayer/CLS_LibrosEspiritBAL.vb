' Declares the Espirit books as subclasses of CLS_LibroEspiritBAL, each constructor giving a name,
' a tables argument and space-separated field lists. A numeric argument such as "46" yields
' dbENC46 and dbDET46, and any other is the header table itself, with _DET added for the detail.
' Extra methods query through the base's Execute, formatting HeaderTableName into the SQL and
' sending values as @p0, @p1 and so on. For a calculation, ResetCalculo zeroes every concept,
' GetConceptosCalculo lists a type's concepts in order, and Save writes each one's amounts back by
' NUM_DOC.
Imports LORVAVEX.ESPIRIT.EntityObjects
Namespace BusinessLayer

    ' The books of Espirit that the installer (CLS_CHKEspiritBAL.GetDefaultBookStruct) declares:
    ' name, tables (the book's number, or a table name) and header and detail fields.

    Public Class CLS_TipoCalculoBAL
        Inherits CLS_LibroEspiritBAL
        ''' <summary>
        ''' "dbTIPOCALCULO" is not numeric, so the header table is dbTIPOCALCULO and the detail is
        ''' dbTIPOCALCULO_DET; CLAVE and DESCRIPCION become TEXTO fields, having no num, fha or
        ''' FECHA prefix.
        ''' </summary>
        Public Sub New()
            MyBase.New("Conf. de Cal. ISPT", "dbTIPOCALCULO", "CLAVE DESCRIPCION")
        End Sub

        ''' <summary>
        ''' Writes the ISPT calculation types (HISTORICO, PROYECTA, PROYECTA SUBSIDIO MENSUAL) that the
        ''' book lacks.
        ''' </summary>
        Public Sub InsertaRegistrosDefault()
            Try
                ' Each type is checked on its own, so a rerun adds only the missing ones and never
                ' duplicates a CLAVE already present.
                For Each tipo As String In {"HISTORICO", "PROYECTA", "PROYECTA SUBSIDIO MENSUAL"}
                    If Execute(String.Format("SELECT NUM_DOC FROM {0} WHERE CLAVE = @p0", HeaderTableName), tipo).Rows.Count = 0 Then
                        ' The next NUM_DOC is MAX + 1, or 1 on an empty table, and it is reread on
                        ' each pass: on an empty table the three types get 1, 2 and 3; if only
                        ' HISTORICO exists, with NUM_DOC 5, the other two get 6 and 7.
                        Dim last As Object = Execute(String.Format("SELECT MAX(NUM_DOC) FROM {0}", HeaderTableName)).Rows(0)(0)
                        ' @p1 fills both CLAVE and DESCRIPCION, so each default row's description
                        ' is its type name.
                        Execute(String.Format("INSERT INTO {0} (NUM_DOC, CLAVE, DESCRIPCION) VALUES (@p0, @p1, @p1)", HeaderTableName), If(IsDBNull(last), 0, CInt(last)) + 1, tipo)
                    End If
                Next
            Catch ex As Exception
                ' Failures are rewrapped with the class and method names, and the original is kept
                ' as the inner exception.
                Throw New Exception(String.Format("CLS_TipoCalculoBAL.InsertaRegistrosDefault: {0}", ex.Message), ex)
            End Try
        End Sub
    End Class

    Public Class CLS_ConceptosCalculoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Conceptos de Calculo", "dbCONCEPTOSCALCULO", "CLAVE DESCRIPCION AYUDA")
        End Sub

        ''' <summary>
        ''' The calculation concepts with no help take their description as their help.
        ''' </summary>
        Public Sub SetHelpDefault()
            Try
                ' Rows with NULL AYUDA and rows with empty AYUDA are both caught; rows that
                ' already have help are untouched, so running it again changes nothing.
                Execute(String.Format("UPDATE {0} SET AYUDA = DESCRIPCION WHERE AYUDA IS NULL OR AYUDA = ''", HeaderTableName))
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ConceptosCalculoBAL.SetHelpDefault: {0}", ex.Message), ex)
            End Try
        End Sub

        ''' <summary>
        ''' The concepts of a calculation (TIPO_CALCULO: 1 payroll, 2 Christmas bonus, 3 savings fund,
        ''' 4 special period, 5 settlement, 6 profit sharing) in the order they are calculated.
        ''' </summary>
        Public Function GetConceptosCalculo(ByVal TipoCalculo As Integer) As List(Of CLS_ConceptosCalculoInfo)
            Dim Lista As New List(Of CLS_ConceptosCalculoInfo)
            ' Only rows of the requested TIPO_CALCULO are read; ORDEN sets the sequence and
            ' NUM_DOC breaks ties between equal ORDEN values, so the order is repeatable.
            For Each r As DataRow In Execute(String.Format("SELECT NUM_DOC, CLAVE, ID_PROCEDIMIENTO, CAP1, CAP2, CAP3, TOTAL FROM {0} WHERE TIPO_CALCULO = @p0 ORDER BY ORDEN, NUM_DOC", HeaderTableName), TipoCalculo).Rows
                ' NUM_DOC and ID_PROCEDIMIENTO go through CInt, which raises on a NULL, while the
                ' amounts go through Val of their text, so a NULL amount (empty text) reads as 0;
                ' CLAVE is trimmed of padding.
                Lista.Add(New CLS_ConceptosCalculoInfo With {.Id = CInt(r("NUM_DOC")), .Clave = Convert.ToString(r("CLAVE")).Trim, .IdProcedimiento = CInt(r("ID_PROCEDIMIENTO")),
                          .Cap1 = Val(r("CAP1").ToString), .Cap2 = Val(r("CAP2").ToString), .Cap3 = Val(r("CAP3").ToString), .Total = Val(r("TOTAL").ToString)})
            Next
            Return Lista
        End Function

        ''' <summary>Clears the values of the last calculation from every concept.</summary>
        Public Sub ResetCalculo()
            ' There is no WHERE clause: every concept of every calculation type is zeroed, so
            ' amounts left by an earlier run cannot reach the procedures that read them during the
            ' next one.
            Execute(String.Format("UPDATE {0} SET CAP1 = 0, CAP2 = 0, CAP3 = 0, TOTAL = 0", HeaderTableName))
        End Sub

        ''' <summary>Keeps the concept's calculated values in its row, where the next concepts' procedures read them.</summary>
        Public Sub Save(ByVal EntityObject As CLS_ConceptosCalculoInfo)
            With EntityObject
                ' The row is found by NUM_DOC, the Id that GetConceptosCalculo read; @p0 is the Id
                ' and @p1 to @p4 are the three amounts and the total, in that order.
                Execute(String.Format("UPDATE {0} SET CAP1 = @p1, CAP2 = @p2, CAP3 = @p3, TOTAL = @p4 WHERE NUM_DOC = @p0", HeaderTableName), .Id, .Cap1, .Cap2, .Cap3, .Total)
            End With
        End Sub
    End Class

    Public Class CLS_TrabajadoresCalculoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' Header fields only; CLAVE_TRABAJADOR and CLAVE_EMPRESA are the columns that Columna
            ' maps the Clave and ClaveCompania properties to.
            MyBase.New("Trabajadores de Calculo", "dbTRABAJADORESCALCULO", "CLAVE_TRABAJADOR CLAVE_EMPRESA")
        End Sub

        ''' <summary>The table's column of a property: Clave and ClaveCompania are the book's keys, the others their own names.</summary>
        Private Shared Function Columna(ByVal Propiedad As Reflection.PropertyInfo) As String
            ' Any other property needs a column with its name in upper case; GetEntityObject and
            ' Save both rely on this mapping, so a property with no such column makes their reads
            ' or SQL fail.
            Return If(Propiedad.Name = "Clave", "CLAVE_TRABAJADOR", If(Propiedad.Name = "ClaveCompania", "CLAVE_EMPRESA", Propiedad.Name.ToUpperInvariant))
        End Function

        ''' <summary>The worker's row as it was last saved (an empty one when there is none).</summary>
        Public Function GetEntityObject(ByVal Clave As String) As CLS_TrabajadoresCalculoInfo
            ' Clave is preset so that an unknown worker still comes back keyed, with every other
            ' property at its default.
            Dim EntityObject As New CLS_TrabajadoresCalculoInfo With {.Clave = Clave}
            Dim dt As DataTable = Execute(String.Format("SELECT * FROM {0} WHERE CLAVE_TRABAJADOR = @p0", HeaderTableName), Clave)
            If dt.Rows.Count > 0 Then
                ' Each public property of the info class is filled from its mapped column; the
                ' DataRow indexer raises when a column is missing.
                For Each p As Reflection.PropertyInfo In GetType(CLS_TrabajadoresCalculoInfo).GetProperties()
                    Dim v As Object = dt.Rows(0)(Columna(p))
                    ' NULL columns leave the property at its default; other values are converted
                    ' by Convert.ChangeType to the property's type, for instance a decimal column
                    ' into a Double property.
                    If Not IsDBNull(v) Then p.SetValue(EntityObject, Convert.ChangeType(v, p.PropertyType))
                Next
            End If
            Return EntityObject
        End Function

        ''' <summary>Writes the worker's row, added the first time; a date not set is stored as none.</summary>
        Public Sub Save(ByVal EntityObject As CLS_TrabajadoresCalculoInfo)
            Dim Propiedades As Reflection.PropertyInfo() = GetType(CLS_TrabajadoresCalculoInfo).GetProperties()
            ' Values and column names come from the same property array, so position i in both is
            ' parameter @pi; an unset Date, equal to Date.MinValue, becomes Nothing, which Execute
            ' sends as DBNull.
            Dim Valores As Object() = Propiedades.Select(Function(p) p.GetValue(EntityObject)).Select(Function(v) If(Date.MinValue.Equals(v), Nothing, v)).ToArray()
            Dim Columnas As String() = Propiedades.Select(Function(p) Columna(p)).ToArray()
            ' Whether a row with this worker key exists decides between update and insert.
            If Execute(String.Format("SELECT NUM_DOC FROM {0} WHERE CLAVE_TRABAJADOR = @p0", HeaderTableName), EntityObject.Clave).Rows.Count > 0 Then
                ' The SET list reads COL0 = @p0, COL1 = @p1 and so on, and the WHERE reuses the
                ' index of CLAVE_TRABAJADOR; if Clave is the third property, the filter is
                ' CLAVE_TRABAJADOR = @p2. This needs a property named Clave.
                Execute(String.Format("UPDATE {0} SET {1} WHERE CLAVE_TRABAJADOR = @p{2}", HeaderTableName,
                                      String.Join(", ", Columnas.Select(Function(c, i) c & " = @p" & i)), Array.IndexOf(Columnas, "CLAVE_TRABAJADOR")), Valores)
            Else
                ' A new row takes NUM_DOC = MAX + 1, or 1 on an empty table, written as a literal
                ' in the SQL text because @p0 onward are taken by the property values.
                Dim last As Object = Execute(String.Format("SELECT MAX(NUM_DOC) FROM {0}", HeaderTableName)).Rows(0)(0)
                Execute(String.Format("INSERT INTO {0} (NUM_DOC, {1}) VALUES ({2}, {3})", HeaderTableName, String.Join(", ", Columnas),
                                      If(IsDBNull(last), 0, CInt(last)) + 1, String.Join(", ", Columnas.Select(Function(c, i) "@p" & i))), Valores)
            End If
        End Sub
    End Class

    Public Class CLS_TiposNominaBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' The numeric tables argument "46" gives dbENC46 and dbDET46. In the detail, num49 and
            ' num48 are NUMERO; fha64, fha65, fha538, fha539 and FECHA_PAGO are FECHA; EJERCICIO,
            ' like every header field, is TEXTO.
            MyBase.New("tipo de nomina", "46", "cve63 CLAVE_EMPRESA CATEGORIA txt60 txt61", "cve64 num49 fha64 fha65 num48 fha538 fha539 txt388 FECHA_PAGO EJERCICIO")
        End Sub
    End Class

    Public Class CLS_ConceptosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' Header dbENC49 only, with no detail fields; num340 is the only NUMERO field.
            MyBase.New("Conceptos", "49", "cve93 cve94 cve95 txt79 txt80 txt81 txt82 num340 cve99 cve98 cve350 cve344 cve345")
        End Sub

        ''' <summary>The concepts of a type, P perceptions or D deductions (CLAVE_CONCEPTO, clave_nombre).</summary>
        Public Function GetConceptosByTipo(ByVal Tipo As String) As DataTable
            ' Tipo is matched against cve94; in SQL Server, clave_nombre comes back NULL for a row
            ' whose cve93 or txt79 is NULL, since + with a NULL operand yields NULL under the
            ' default setting.
            Return Execute(String.Format("SELECT cve93 AS CLAVE_CONCEPTO, cve93 + ' ' + txt79 AS clave_nombre FROM {0} WHERE cve94 = @p0 ORDER BY cve93", HeaderTableName), Tipo)
        End Function
    End Class

    Public Class CLS_Departamentos_BAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("departamentos", "2", "cve3 txt2 CLAVE_EMPRESA cve4 CVE_CATEGORIA")
        End Sub
    End Class

    Public Class CLS_TiposintegracionBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' Header fields go to dbENC4 and detail fields to dbDET4; num2, num3, num4 and num7
            ' are the detail's numbers.
            MyBase.New("tipos de integracion", "4", "cve6 cve7 txt4 CLAVE_EMPRESA", "cve9 num2 num3 num4 num7")
        End Sub
    End Class

    Public Class CLS_HistorialMinimosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' fha17 becomes a FECHA field, and num17 to num20 become NUMERO.
            MyBase.New("historial de minimos", "11", "fha17 num17 num18 num19 num20")
        End Sub
    End Class

    Public Class CLS_TipoIncapacidadBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' An empty field list splits into no entries, so this book's template holds no fields;
            ' the same holds for every book declared with "" below.
            MyBase.New("Tipo de Incapacidad", "96", "")
        End Sub
    End Class

    Public Class CLS_HistTrabTurnosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' One text field in the header; the detail holds a key and two dates.
            MyBase.New("Hist Trab Turnos", "203", "cve353", "cve354 fha584 fha585")
        End Sub
    End Class

    Public Class CLS_EscolaridadBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Escolaridad", "20", "")
        End Sub
    End Class

    Public Class CLS_CatalogoContratosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' Not numeric, so the tables are dbCATALOGOCONTRATOS and dbCATALOGOCONTRATOS_DET, and
            ' both fields are TEXTO.
            MyBase.New("Catalogo de Contratos", "dbCATALOGOCONTRATOS", "CLAVE DESCRIPCION")
        End Sub
    End Class

    Public Class CLS_ParametrosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("parametros", "45", "cve65 cve66 cve67 cve68 cve69 cve70 cve71 cve72 cve73")
        End Sub
    End Class

    Public Class CLS_TablaArt114BAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' dbENC64 and dbDET64; num51 is the header's only number, and the detail holds four
            ' numbers.
            MyBase.New("Tabla Art. 114", "64", "cve75 txt68 num51", "num137 num138 num139 num140")
        End Sub
    End Class

    Public Class CLS_ImssEInfonavitBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Imss e Infonavit", "70", "txt107 txt110")
        End Sub
    End Class

    Public Class CLS_DatosRecHumanosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Datos de Rec Humanos", "76", "fha146 txt143 txt138 txt145 txt147 txt586 CVE_INSTITUTO")
        End Sub
    End Class

    Public Class CLS_DatosNominaBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Datos de Nomina", "73", "cve116 cve117 txt123 BANCO")
        End Sub
    End Class

    Public Class CLS_DatosExtrasBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Datos Extras", "78", "")
        End Sub
    End Class

    Public Class CLS_ClasificacionBajaBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Clasificacion Baja", "84", "")
        End Sub
    End Class

    Public Class CLS_MovAfiliatoriosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Mov Afiliatorios", "89", "")
        End Sub
    End Class

    Public Class CLS_HistTrabSucursalesBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Hist Trab Sucursales", "121", "")
        End Sub
    End Class

    Public Class CLS_HistTrabDeptoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Hist Trab Depto", "123", "")
        End Sub
    End Class

    Public Class CLS_TipoAusentismoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tipo de Ausentismo", "129", "")
        End Sub
    End Class

    Public Class CLS_TipoDocumentoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tipo de Documento", "23", "")
        End Sub
    End Class

    Public Class CLS_EntidadFederativaBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' porcentaje is NUMERO through its exact-name rule, not through a prefix; PAIS and
            ' PAIS_SAT stay TEXTO.
            MyBase.New("Entidad Federativa", "194", "cve269 cve270 txt534 porcentaje PAIS PAIS_SAT")
        End Sub
    End Class

    Public Class CLS_HorasExtraBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Horas Extra", "196", "")
        End Sub
    End Class

    Public Class CLS_TiposFiniquitosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tipos de Finiquitos", "199", "")
        End Sub
    End Class

    Public Class CLS_CentroCostosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("centro de costos", "1", "")
        End Sub
    End Class

    Public Class CLS_PuestosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' num10 is the only NUMERO field; CLAVE_EMPRESA and CLAVE_DEPTO are TEXTO, like the
            ' cve and txt fields.
            MyBase.New("puestos", "5", "cve10 txt6 CLAVE_EMPRESA CLAVE_DEPTO txt342 num10")
        End Sub
    End Class

    Public Class CLS_SucursalBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("sucursal", "7", "cve16 cve349 txt12 txt163")
        End Sub

        ''' <summary>
        ''' The company's branches, or with "*" every company's, each keyed company|branch (CLAVE_SUCURSAL,
        ''' CLAVE_NOMBRE).
        ''' </summary>
        Public Function GetCatalogoSucursalTodoByEmpresa(ByVal Empresa As String) As DataTable
            ' With "*", the condition @p0 = '*' holds for every row, so all companies are
            ' returned; otherwise only rows with cve349 = Empresa. Company 01 with branch A gives
            ' CLAVE_SUCURSAL "01|A" and a CLAVE_NOMBRE of "01 A " followed by txt12.
            Return Execute(String.Format("SELECT cve349 + '|' + cve16 AS CLAVE_SUCURSAL, cve349 + ' ' + cve16 + ' ' + txt12 AS CLAVE_NOMBRE FROM {0} WHERE @p0 = '*' OR cve349 = @p0 ORDER BY cve349, cve16", HeaderTableName), Empresa)
        End Function
    End Class

    Public Class CLS_TiposBajasBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("tipos de bajas", "10", "")
        End Sub
    End Class

    Public Class CLS_CuotasImssBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' fha20 is FECHA, and the sixteen num fields are NUMERO.
            MyBase.New("cuotas imss", "14", "fha20 num26 num27 num28 num29 num30 num31 num32 num33 num34 num35 num36 num37 num38 num39 num40 num335")
        End Sub
    End Class

    Public Class CLS_MesesBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Meses", "47", "")
        End Sub
    End Class

    Public Class CLS_TablasArt113Y115BAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tablas Art. 113 y 115", "63", "")
        End Sub
    End Class

    Public Class CLS_ConceptosExcentosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Conceptos Excentos", "65", "")
        End Sub
    End Class

    Public Class CLS_TipoPagoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tipo de Pago", "71", "")
        End Sub
    End Class

    Public Class CLS_ABCTrabajadoresBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' fha90 and fha569 are FECHA; num316, num65, num66, num67, num273, num74, num75 and
            ' num76 are NUMERO; the rest are TEXTO.
            MyBase.New("ABC de Trabajadores", "77", "cve107 txt91 txt92 txt93 fha90 fha569 cve340 cve111 cve109 cve110 cve329 num316 num65 num66 num67 num273 cve343 num74 num75 num76")
        End Sub

        ''' <summary>
        ''' The worker's basic data with the names of its company (txt204), branch (txt576),
        ''' department (txt2) and job (txt6); no rows when the key is unknown.
        ''' </summary>
        Public Function GetTrabDataBasic(ByVal ClaveTrabajador As String) As DataTable
            ' The LEFT JOINs keep a worker whose company, branch, department or job key is absent
            ' from its catalog, with that name NULL; a key repeated in a catalog repeats the
            ' worker row. The branch name txt12 is renamed txt576.
            Return Execute(String.Format("SELECT t.*, e.txt204, s.txt12 AS txt576, d.txt2, p.txt6 FROM {0} t " &
                                         "LEFT JOIN dbENC102 e ON e.cve153 = t.cve340 LEFT JOIN dbENC7 s ON s.cve16 = t.cve111 " &
                                         "LEFT JOIN dbENC2 d ON d.cve3 = t.cve109 LEFT JOIN dbENC5 p ON p.cve10 = t.cve110 WHERE t.cve107 = @p0", HeaderTableName), ClaveTrabajador)
        End Function

        ''' <summary>
        ''' Adds the workers' photo column (FOTO) to the book's header table where it lacks it.
        ''' </summary>
        Public Sub CreaFoto()
            Try
                ' GetColumns returning Nothing is taken as a missing table, and then nothing is
                ' altered.
                Dim columns As DataColumnCollection = New CONSOFT.CoreFoundation.eBook.DataLayer.CLS_MAESTRA().GetColumns(HeaderTableName)
                If columns IsNot Nothing AndAlso Not columns.Contains("FOTO") Then
                    ' The Contains check makes a second run harmless; existing rows get NULL in
                    ' the new column.
                    Execute(String.Format("ALTER TABLE {0} ADD FOTO IMAGE NULL", HeaderTableName))
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ABCTrabajadoresBAL.CreaFoto: {0}", ex.Message), ex)
            End Try
        End Sub
    End Class

    Public Class CLS_TipoMovimientoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Tipo de Movimiento", "83", "")
        End Sub
    End Class

    Public Class CLS_AusentismoTrabajadorBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Ausentismo Trabajador", "97", "")
        End Sub
    End Class

    Public Class CLS_DatosEmpresasBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' All fields are TEXTO; CLAVE_GRUPO is the column that GetPeriodo's group filter
            ' reads.
            MyBase.New("Datos de Empresas", "102", "cve153 txt204 txt205 CLAVE_GRUPO CLAVE_EMPRESA")
        End Sub

        ''' <summary>The company of this key (cve153), with its name and RFC (txt205); Nothing when unknown.</summary>
        Public Function GetEntity(ByVal Clave As String) As EntityObjects.CLS_DatosEmpresasInfo
            ' Matches on cve153 only; if the key is duplicated, the first row returned is used.
            Dim dt As DataTable = Execute(String.Format("SELECT cve153, txt204, txt205 FROM {0} WHERE cve153 = @p0", HeaderTableName), Clave)
            If dt.Rows.Count = 0 Then Return Nothing
            Return New EntityObjects.CLS_DatosEmpresasInfo With {.Clave = Convert.ToString(dt.Rows(0)("cve153")),
                                                                 .Nombre = Convert.ToString(dt.Rows(0)("txt204")),
                                                                 .RFC = Convert.ToString(dt.Rows(0)("txt205"))}
        End Function
    End Class

    Public Class CLS_CausaCambioPuestoBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Causas de Cambio de Puesto", "105", "")
        End Sub
    End Class

    Public Class CLS_PeriodosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' The table is dbPERIODOS; CLAVE_PERIODO and TIPO_NOMINA are TEXTO, and FECHA_INICIAL
            ' and FECHA_FINAL are FECHA by their prefix.
            MyBase.New("Periodos", "dbPERIODOS", "CLAVE_PERIODO TIPO_NOMINA FECHA_INICIAL FECHA_FINAL")
        End Sub

        ''' <summary>Whether the period's payroll has been calculated, its kardex (EXISTE).</summary>
        Public Function VerificaExistePeriodo(ByVal Periodo As String) As DataTable
            ' Looks in dbTRABNOMI_ACT, not in this book's table, and always returns one row whose
            ' EXISTE is 1 or 0.
            Return Execute("SELECT CASE WHEN EXISTS (SELECT 1 FROM dbTRABNOMI_ACT WHERE CLAVE_PERIODO = @p0) THEN 1 ELSE 0 END AS EXISTE", Periodo)
        End Function

        ''' <summary>The payroll type's periods in the company, or with "*" in the group's companies (CLAVE_PERIODO).</summary>
        Public Function GetPeriodo(ByVal TipoNomina As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
            ' Periods are the detail key cve64 of the payroll types book, and the INNER JOIN to
            ' dbENC102 drops types whose company is not in that catalog. With Empresa "*" and
            ' Grupo G1, every company of group G1 counts; with a specific company, Grupo has no
            ' effect. DISTINCT removes repeats, and the sort is descending on cve64.
            Return Execute("SELECT DISTINCT D.cve64 AS CLAVE_PERIODO FROM dbENC46 E INNER JOIN dbDET46 D ON D.NUM_DOC = E.NUM_DOC INNER JOIN dbENC102 C ON C.cve153 = E.CLAVE_EMPRESA " &
                           "WHERE E.cve63 = @p0 AND (E.CLAVE_EMPRESA = @p1 OR (@p1 = '*' AND C.CLAVE_GRUPO = @p2)) ORDER BY D.cve64 DESC", TipoNomina, Empresa, Grupo)
        End Function
    End Class

    Public Class CLS_HistTrabPuestosBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Hist Trab Puestos", "122", "")
        End Sub
    End Class

    Public Class CLS_RegistrosPatronalesBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            ' cve13 and cve14 are TEXTO, and num156 is NUMERO.
            MyBase.New("registros patronales", "128", "cve13 cve14 num156")
        End Sub
    End Class

    Public Class CLS_CausasSeparacionBAL
        Inherits CLS_LibroEspiritBAL
        Public Sub New()
            MyBase.New("Causas de separación", "200", "")
        End Sub
    End Class
End Namespace
