' Reads and writes one worker's vacation-history document, which is stored as a single header row
' with no detail rows. GetEntityObject resolves the header table for BookName and reads the first
' row matching the document number. It copies Num_Doc and seven further columns into a
' CLS_HistTrabVacacionesInfo. Insert and Update map the same seven properties to field values
' tagged as reference, date, number or text, then call the book insert or update with
' DetailnFieldsValues set to Nothing. All three methods use the global system connection string
' and rewrap any exception with the class and method name after writing it to the console.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.Espirit.BusinessLogicLayer
Imports LORVAVEX.Espirit.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer


Namespace DataLayer

    Public Class CLS_HistTrabVacacionesDAL
        ' --------------------------------------------------------------------------------------------------------------
        Public Const BookName As String = "Hist Trab Vacaciones"
        Public Const SubSetName As String = "SubSet-Hist Trab Vacaciones"
        ''' <summary>
        ''' GetEntityObject looks up its header table by BookName rather than reading this constant.
        ''' No detail table is queried or written.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC124"
        Public Const DetailTableName As String = "dbDET124"


        ' --------------------------------------------------------------------------------------------------------------
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_HistTrabVacacionesInfo
            ' If no row matches Id, a default entity is returned rather than Nothing or an error.
            Try
                Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is an Integer, so the SQL holds only digits. For example, Id 7 gives "where
                ' num_doc = 7".
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim c As CLS_HistTrabVacacionesInfo
                c = New CLS_HistTrabVacacionesInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only row 0 is read. Any DBNull column, including the date fha301 and the
                    ' numbers num131 and num132, is replaced by an empty string rather than 0,
                    ' then assigned to the property.
                    c.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    c.ClavedeTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve179")), "", dt.Rows(0).Item("cve179"))
                    c.FechaInicial = IIf(IsDBNull(dt.Rows(0).Item("fha301")), "", dt.Rows(0).Item("fha301"))
                    c.Duracion = IIf(IsDBNull(dt.Rows(0).Item("num131")), "", dt.Rows(0).Item("num131"))
                    c.Prima = IIf(IsDBNull(dt.Rows(0).Item("num132")), "", dt.Rows(0).Item("num132"))
                    c.D1 = IIf(IsDBNull(dt.Rows(0).Item("txt302")), "", dt.Rows(0).Item("txt302"))
                    c.D2 = IIf(IsDBNull(dt.Rows(0).Item("txt303")), "", dt.Rows(0).Item("txt303"))
                    c.VacAlantadas = IIf(IsDBNull(dt.Rows(0).Item("txt304")), "", dt.Rows(0).Item("txt304"))
                End If
                Return c
            Catch ex As Exception
                ' The rethrown exception keeps only the prefixed message and drops the inner
                ' exception.
                Dim lsMsg As String = String.Format("CLS_HistTrabVacacionesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try

        End Function

        Public Function Insert(ByVal EntityObject As CLS_HistTrabVacacionesInfo) As Integer
            ' -----------------------------------------------------------------------
            Try
                ' A Nothing entity throws, and the Catch below rewraps that error with the Insert
                ' prefix.
                If Not EntityObject Is Nothing Then
                    Dim lstFV As List(Of CLS_FieldValues)       ' Un objeto FieldsValues por cada Campo de la Tabla
                    ' -----------------------------------------------------------------------
                    ' Llenar FieldsValues objects con valores Entity Objtect
                    lstFV = New List(Of CLS_FieldValues)
                    ' These seven field names must match the columns GetEntityObject reads, and
                    ' Update uses the same list. Only header fields are written, because Nothing
                    ' is passed for the detail set.
                    With EntityObject
                        ' Add (FieldName, FieldValue, FieldType)
                        lstFV.Add(New CLS_FieldValues("cve179", .ClavedeTrabajador, ModEnums.FieldType.Referencia))
                        ' The tags select how each value is handled: Fecha for the start date,
                        ' Numero for duration and premium, Texto for the three text columns.
                        lstFV.Add(New CLS_FieldValues("fha301", .FechaInicial, ModEnums.FieldType.Fecha))
                        lstFV.Add(New CLS_FieldValues("num131", .Duracion, ModEnums.FieldType.Numero))
                        lstFV.Add(New CLS_FieldValues("num132", .Prima, ModEnums.FieldType.Numero))
                        lstFV.Add(New CLS_FieldValues("txt302", .D1, ModEnums.FieldType.Texto))
                        lstFV.Add(New CLS_FieldValues("txt303", .D2, ModEnums.FieldType.Texto))
                        lstFV.Add(New CLS_FieldValues("txt304", .VacAlantadas, ModEnums.FieldType.Texto))

                    End With
                    ' -----------------------------------------------------------------------
                    Return Functions.InsertinBook(BookName,
                                                  fieldsValues:=lstFV,
                                                  DetailnFieldsValues:=Nothing,
                                                  connectionString:=LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
                End If
            Catch ex As Exception
                Dim lsMsg As String = String.Format("CLS_HistTrabVacacionesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_HistTrabVacacionesInfo) As Integer
            ' -----------------------------------------------------------------------
            Try
                ' A Nothing entity throws, and the Catch below rewraps that error with the Update
                ' prefix.
                If Not EntityObject Is Nothing Then
                    Dim lstFV As List(Of CLS_FieldValues)       ' Un objeto FieldsValues por cada Campo de la Tabla
                    ' -----------------------------------------------------------------------
                    ' Llenar FieldsValues objects con valores Entity Objtect
                    lstFV = New List(Of CLS_FieldValues)
                    ' The mapping matches Insert field for field. EntityObject.Id is passed as reg
                    ' to choose the document, so it must hold the number read from Num_Doc.
                    With EntityObject
                        ' Add (FieldName, FieldValue, FieldType)
                        lstFV.Add(New CLS_FieldValues("cve179", .ClavedeTrabajador, ModEnums.FieldType.Referencia))
                        lstFV.Add(New CLS_FieldValues("fha301", .FechaInicial, ModEnums.FieldType.Fecha))
                        lstFV.Add(New CLS_FieldValues("num131", .Duracion, ModEnums.FieldType.Numero))
                        lstFV.Add(New CLS_FieldValues("num132", .Prima, ModEnums.FieldType.Numero))
                        lstFV.Add(New CLS_FieldValues("txt302", .D1, ModEnums.FieldType.Texto))
                        lstFV.Add(New CLS_FieldValues("txt303", .D2, ModEnums.FieldType.Texto))
                        lstFV.Add(New CLS_FieldValues("txt304", .VacAlantadas, ModEnums.FieldType.Texto))

                    End With
                    ' -----------------------------------------------------------------------
                    Return Functions.UpdateinBook(BookName,
                                                  fieldsValues:=lstFV,
                                                  DetailnFieldsValues:=Nothing,
                                                  reg:=EntityObject.Id,
                                                  connectionString:=LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
                End If
            Catch ex As Exception
                ' The message is logged and rewrapped in the same form as in the other two
                ' methods.
                Dim lsMsg As String = String.Format("CLS_HistTrabVacacionesDAL.Update: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try
        End Function

        ' --------------------------------------------------------------------------------------------------------------
    End Class

End Namespace
