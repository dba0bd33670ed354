' Reads, inserts and updates a yearly accumulated-amounts record made of one header row and a list
' of detail rows, stored in a "book" whose physical tables are found at run time from BookName.
' GetEntityObject resolves the header and detail table names, reads the header by document number,
' then reads every matching detail row into the entity's Detalle list. Insert and Update flatten
' the same entity into a list of header field values plus one list of field values per detail row,
' and hand them to the book's insert or update routine. All three use the shared system connection
' string and, on failure, write a message prefixed with the method name to the console and rethrow
' it.
Imports LORVAVEX.CONSOFT.CoreFoundation

Namespace DataLayer

    Public Class CLS_AcumuladosAnualDAL

#Region " Variables "

        ''' <summary>
        ''' BookName is the key every method here passes to the eBOOK functions to find the tables
        ''' and perform the insert or update.
        ''' </summary>
        Public Const BookName As String = "Acumulados Anual"
        Public Const SubSetName As String = "SubSet-Acumulados Anual"
        Public Const HeaderTableName As String = "dbENC164"
        Public Const DetailTableName As String = "dbDET164"

#End Region

#Region " Metodos/Functions "

        ''' <summary>
        ''' Returns a new entity even when no header row matches Id; in that case the header
        ''' properties keep their defaults, while the detail query still runs on its own.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcumuladosAnualInfo
            Try

                Dim oTableH As String
                Dim oTableD As String
                ' Table names are looked up on every call, so the SQL below targets whatever
                ' tables the book is currently mapped to.
                oTableH = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                oTableD = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim DT As DataTable
                'recupera infomacion de encabzado
                DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", oTableH, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim Reg As EntityObjects.CLS_AcumuladosAnualInfo = New EntityObjects.CLS_AcumuladosAnualInfo
                ' Only the first header row is read, as num_doc is expected to identify one
                ' document. IIf evaluates both arguments before choosing, so the row item is
                ' always read; the DBNull test only decides which value is assigned.
                If Not (DT Is Nothing) AndAlso DT.Rows.Count > 0 Then
                    Reg.Id = IIf(IsDBNull(DT.Rows(0).Item("Num_Doc")), "", DT.Rows(0).Item("Num_Doc"))
                    Reg.ClaveTrabajador = IIf(IsDBNull(DT.Rows(0).Item("cve212")), "", DT.Rows(0).Item("cve212"))
                    Reg.Ano = IIf(IsDBNull(DT.Rows(0).Item("num208")), "", DT.Rows(0).Item("num208"))
                End If
                'recupera informacion del detalle
                DT = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", oTableD, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim lista As New List(Of EntityObjects.CLS_AcumuladosAnualDETInfo)
                Dim oConcepto As EntityObjects.CLS_AcumuladosAnualDETInfo
                ' Because the detail query also requires num_doc > 0, an Id of zero or less
                ' returns no detail rows at all.
                If Not (DT Is Nothing) AndAlso DT.Rows.Count > 0 Then
                    For Each row As DataRow In DT.Rows

                        oConcepto = New EntityObjects.CLS_AcumuladosAnualDETInfo
                        ' Null detail columns fall back to 0, whereas null header columns fall
                        ' back to "".
                        oConcepto.ClaveConcepto = IIf(IsDBNull(row.Item("cve213")), 0, row.Item("cve213"))
                        oConcepto.Anual = IIf(IsDBNull(row.Item("num209")), 0, row.Item("num209"))
                        oConcepto.PTU = IIf(IsDBNull(row.Item("num210")), 0, row.Item("num210"))
                        oConcepto.Aguinaldo = IIf(IsDBNull(row.Item("num211")), 0, row.Item("num211"))
                        oConcepto.Finiquito = IIf(IsDBNull(row.Item("num212")), 0, row.Item("num212"))
                        oConcepto.Especial = IIf(IsDBNull(row.Item("num213")), 0, row.Item("num213"))
                        ' Rows are appended in the order the query returns them; the SQL has no
                        ' ORDER BY.
                        Reg.Detalle.Add(oConcepto)
                    Next
                End If
                Return Reg
            Catch ex As Exception
                ' The rethrown exception carries only the prefixed message, not the caught
                ' exception as its inner exception.
                Dim s As String = String.Format("CLS_AcumuladosAnualDAL.GetEntityObject: {0}", ex.Message)

                Console.WriteLine(s)
                Throw New Exception(s)
            End Try
        End Function
        ''' <summary>
        ''' Sends only cve212 and num208 for the header; Id is not sent, and the method returns
        ''' whatever InsertinBook returns.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_AcumuladosAnualInfo) As Integer
            Try


                If Not (EntityObject Is Nothing) Then


                    Dim headValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        ' Column names and field types here must match what GetEntityObject reads
                        ' back: ClaveTrabajador is tagged Numero, and Ano is converted to text and
                        ' tagged Decimales.
                        headValues.Add(New Common.DataLayer.CLS_FieldValues("cve212", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numero))
                        headValues.Add(New Common.DataLayer.CLS_FieldValues("num208", CStr(.Ano), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                    End With

                    Dim detValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    Dim detRow As List(Of Common.DataLayer.CLS_FieldValues)
                    ' Each detail becomes its own list of six field values in a fixed column
                    ' order; an empty Detalle passes an empty outer list.
                    For Each renglon In EntityObject.Detalle
                        detRow = New List(Of Common.DataLayer.CLS_FieldValues)
                        With renglon
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("num209", CStr(.Anual), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("num210", CStr(.PTU), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("num211", CStr(.Aguinaldo), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("num212", CStr(.Finiquito), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                            detRow.Add(New Common.DataLayer.CLS_FieldValues("num213", CStr(.Especial), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))

                        End With
                        detValues.Add(detRow)

                    Next


                    Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, headValues, detValues, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' A Nothing entity throws here, and the Catch below rethrows it with the
                    ' method prefix, so the caller sees "CLS_AcumuladosAnualDAL.Insert: No recibí
                    ' un parámetro valido para Acumulados Anual."
                    Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")

                End If

            Catch ex As Exception
                Dim s As String = String.Format("CLS_AcumuladosAnualDAL.Insert: {0}", ex.Message)
                Console.WriteLine(s)
                Throw New Exception(s)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert; it differs only in passing the
        ''' entity's Id so UpdateinBook knows which document to change. Column lists must stay in
        ''' step with Insert and GetEntityObject.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_AcumuladosAnualInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        Dim headValues As New List(Of Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            headValues.Add(New Common.DataLayer.CLS_FieldValues("cve212", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numero))
                            headValues.Add(New Common.DataLayer.CLS_FieldValues("num208", CStr(.Ano), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                        End With

                        Dim detValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                        Dim detRow As List(Of Common.DataLayer.CLS_FieldValues)
                        For Each renglon In EntityObject.Detalle
                            detRow = New List(Of Common.DataLayer.CLS_FieldValues)
                            With renglon
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numero))
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("num209", CStr(.Anual), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("num210", CStr(.PTU), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("num211", CStr(.Aguinaldo), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("num212", CStr(.Finiquito), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))
                                detRow.Add(New Common.DataLayer.CLS_FieldValues("num213", CStr(.Especial), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimales))

                            End With
                            detValues.Add(detRow)
                        Next
                        ' .Id resolves against EntityObject through the enclosing With block.
                        Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, headValues, detValues, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")

                End If

            Catch ex As Exception
                ' Same wrapping as Insert, including for a Nothing entity, which surfaces as
                ' "CLS_AcumuladosAnualDAL.Update: No recibí un parámetro valido para Acumulados
                ' Anual."
                Dim s As String = String.Format("CLS_AcumuladosAnualDAL.Update: {0}", ex.Message)
                Console.WriteLine(s)
                Throw New Exception(s)
            End Try
        End Function

#End Region

    End Class

End Namespace
