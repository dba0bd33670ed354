' Builds a fixed query over dbENC49 that produces the catalog columns under the aliases the
' business object reads, and runs it through the base class's parameterless ExecuteDatatable.
Namespace Layers.DAL

    Public Class CLS_ConceptoDataObject
        Inherits CLS_BaseDataLayer


        Public Function GetCatalogoConceptos() As DataTable
            Dim CommandText As String
            ' Yes/no columns become 1 when their upper-cased text equals SI, and 0 otherwise,
            ' including when the value is null. Only rows with cve95 equal to V in any case and
            ' num_doc above zero are kept. Rows are ordered by the raw cve93 value, not by its
            ' nvarchar form.
            CommandText = "select " &
                            "CONVERT(nvarchar(10), cve93) as CLAVE_CONCEPTO, " &
                            "txt79 as descripcion," &
                            "txt80 as texto_cap1," &
                            "txt81 as texto_cap2," &
                            "txt82 as texto_cap3," &
                            "cve94 as concepto_pdc," &
                            "num340 as ordeninsert," &
                            "CONVERT(numeric(18,0), cve99) as reglamento," &
                            "(CASE WHEN UPPER(cve98)='SI' THEN 1 ELSE 0 END) as impresion," &
                            "(CASE WHEN UPPER(cve350)='SI' THEN 1 ELSE 0 END) as totaliza," &
                            "(CASE WHEN UPPER(cve344)='SI' THEN 1 ELSE 0 END) as maneja_saldo," &
                            "(CASE WHEN UPPER(cve345)='SI' THEN 1 ELSE 0 END) as resta_saldo " &
                         "from   " &
                            "dbo.dbENC49 C " &
                         "where  " &
                            "(UPPER(cve95)='V') and " &
                            "(num_doc>0) order by cve93"

            Return ExecuteDatatable(CommandText)
        End Function
    End Class

End Namespace
