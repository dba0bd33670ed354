' Reads the concepts catalog from the data object and turns each row into a CLS_ConceptoInfo
' inside a CLS_ConceptosCollection, or returns the raw table. Each call creates a new data object
' and stores it in the shared field before querying.
Imports LORVAVEX.ESPIRIT.Layers.DAL
Imports LORVAVEX.ESPIRIT.Layers.Interfases

Namespace Layers.BAL


    Public Class CLS_ConceptoBusinessObject
        Private m_ConceptoDAO As CLS_ConceptoDataObject

        Public Function GetConceptosCollection() As CLS_ConceptosCollection
            Try
                Dim dt As DataTable
                Dim dr As DataRow
                Dim xCol As CLS_ConceptosCollection = Nothing
                Dim xInfo As CLS_ConceptoInfo

                m_ConceptoDAO = New CLS_ConceptoDataObject
                dt = m_ConceptoDAO.GetCatalogoConceptos()

                ' The base layer always returns a DataTable, so an empty result gives an empty
                ' collection rather than Nothing.
                If dt IsNot Nothing Then
                    xCol = New CLS_ConceptosCollection

                    For Each dr In dt.Rows
                        xInfo = New CLS_ConceptoInfo()
                        ' These columns are cast directly, so a DBNull in any of them throws
                        ' InvalidCastException.
                        xInfo.Clave = CType(dr("CLAVE_CONCEPTO"), String)
                        xInfo.Descripcion = CType(dr("descripcion"), String)
                        ' Capture amounts and the total start at zero; the query's texto_cap
                        ' columns are not read here.
                        xInfo.Cap1 = 0
                        xInfo.Cap2 = 0
                        xInfo.Cap3 = 0
                        xInfo.Cap4 = 0
                        xInfo.Total = 0

                        xInfo.TipoConcepto = CType(dr("concepto_pdc"), String)
                        xInfo.Orden = CType(dr("ordeninsert"), Integer)

                        ' The SQL CASE returns 1 or 0 for these flags, and CType turns them into
                        ' True or False.
                        xInfo.Totaliza = CType(dr("totaliza"), Boolean)
                        xInfo.Impresion = CType(dr("impresion"), Boolean)

                        ' On DBNull, reglamento defaults to 0, maneja_saldo to False and
                        ' resta_saldo to True. With the shown query only reglamento can be null,
                        ' because each CASE falls back to 0.
                        xInfo.Reglamento = CType(IIf(Not IsDBNull(dr("reglamento")), dr("reglamento"), 0), Integer)
                        xInfo.IsManejaSaldo = CType(IIf(Not IsDBNull(dr("maneja_saldo")), dr("maneja_saldo"), False), Boolean)
                        xInfo.IsRestaSaldo = CType(IIf(Not IsDBNull(dr("resta_saldo")), dr("resta_saldo"), True), Boolean)

                        xCol.Add(xInfo)
                    Next
                End If

                Return xCol
            Catch ex As Exception
                ' A bare Throw rethrows the exception and keeps its original stack trace.
                Throw
            End Try

        End Function

        Public Function GetCatalogoConceptos() As DataTable
            Try
                m_ConceptoDAO = New CLS_ConceptoDataObject
                Return (m_ConceptoDAO.GetCatalogoConceptos)
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class

End Namespace
