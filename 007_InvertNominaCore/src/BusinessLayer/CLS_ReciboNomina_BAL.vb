' Describes the payroll-receipt book to the eBook framework and passes data requests from the rest
' of the program to the payroll data-access classes. GetBookStructure and GetBookStructureINV wrap
' one shared field template, built by GetTemplateFieldCollection, in two different table layouts.
' Three GetOrCreate methods register SQL-statement reports with their prompts and return a report
' id. The remaining methods read from CLS_NOMINA_DAL or CLS_ReciboNomina_DAL: some return tables
' or strings directly, while the background ones report progress and results as
' CLS_BackgroundCallBack events told apart by StepCustom. Two background methods read the public
' CallBack field instead of taking a callback parameter, so that field must be set before they
' run.
Imports LORVAVEX.CONSOFT
Imports LORVAVEX.CONSOFT.CoreFoundation
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook
Imports InvertNominaCore.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
    ''' <summary>
    ''' Keeps no connection or cache: every data method creates its own DAL object on each call, and
    ''' the only caller-supplied state is the public CallBack field.
    ''' </summary>
    Public Class CLS_ReciboNomina_BAL
        Public Const m_BookDescription As String = ""
        ''' <summary>
        ''' Stamped on both templates, so changing it changes the template version of the plain book
        ''' and of the _INV book alike.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.7"
        Public Const BookName As String = "ReciboNomina"
        ''' <summary>
        ''' Base name for the second book's header and detail tables; GetBookStructureINV shows the
        ''' table names it yields.
        ''' </summary>
        Public Const BookNameINVERT As String = "ReciboNomina_INV"
        Public Type As String = "TMP"
        ''' <summary>
        ''' Read only by GetRecibosDuplicados and GetOnlyImpuestos. Methods that declare a CallBack
        ''' parameter hide this field behind the parameter of the same name and never touch it.
        ''' </summary>
        Public CallBack As CLS_BackgroundCallBack

        ''' <summary>
        ''' Builds the book definition for the plain receipt tables: header ReciboNomina, detail
        ''' ReciboNominaDet, module taken from AssemblyName. GetTemplateFieldCollection returns
        ''' Nothing instead of throwing when it fails, so such a failure leaves Fields set to
        ''' Nothing rather than reaching this Catch. Any exception raised here is rethrown with a
        ''' GetBookStructure prefix and the original kept as the inner exception.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim m_BookStructure As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim m_BookInfo As New eBook.EntityObjects.CLS_BookInfo
                Dim m_Template As eBook.BusinessLayer.CLS_Template

                'HEADER
                m_BookInfo.Description = BookName
                m_BookInfo.Name = BookName
                m_BookInfo.ModuleName = AssemblyName
                m_BookInfo.HeaderTableName = BookName
                ' The detail name is the book name plus Det with no separator, giving
                ' ReciboNominaDet; the _INV builder puts an underscore before Det.
                m_BookInfo.DetailTableName = String.Format("{0}Det", BookName)
                m_Template = New eBook.BusinessLayer.CLS_Template
                m_Template.Description = BookName
                ' A new field collection is built on every call, so the two books never share one
                ' collection object.
                m_Template.Fields = Me.GetTemplateFieldCollection
                m_Template.Version = TemplateVersion
                ' The description text passed here is the same in both book builders.
                m_BookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, m_BookInfo, "Book para el registro de ABCTrabajadores", m_Template)
                'HEADER
            Catch ex As Exception
                Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return m_BookStructure
        End Function
        ''' <summary>
        ''' Builds the same kind of structure as GetBookStructure but uses BookNameINVERT for the
        ''' name, the description and the tables, giving header ReciboNomina_INV and detail
        ''' ReciboNomina_INV_Det. The template is not changed for this book: its description stays
        ''' BookName, and its fields and version match the plain book's, so both books describe one
        ''' column set.
        ''' </summary>
        Public Function GetBookStructureINV(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim m_BookStructure As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim nBookInfo As New eBook.EntityObjects.CLS_BookInfo
                Dim nTemplate As eBook.BusinessLayer.CLS_Template

                'HEADER
                nBookInfo.Description = BookNameINVERT
                nBookInfo.Name = BookNameINVERT
                nBookInfo.ModuleName = AssemblyName
                ' Formatting with a single {0} returns BookNameINVERT unchanged.
                nBookInfo.HeaderTableName = String.Format("{0}", BookNameINVERT)
                nBookInfo.DetailTableName = String.Format("{0}_Det", BookNameINVERT)
                nTemplate = New eBook.BusinessLayer.CLS_Template
                nTemplate.Description = BookName
                nTemplate.Fields = Me.GetTemplateFieldCollection
                nTemplate.Version = TemplateVersion
                m_BookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, nBookInfo, "Book para el registro de ABCTrabajadores", nTemplate)
                'HEADER
            Catch ex As Exception
                ' Wraps the error with the same prefix text as the plain builder and keeps the
                ' original as the inner exception.
                Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
            End Try
            Return m_BookStructure
        End Function
        ''' <summary>
        ''' Returns the header field list shared by both books, laid out as one vertical column.
        ''' Each block creates a fresh CLS_Template_Fields, fills it in and adds it. It then
        ''' advances the running position and tab index, so a field's place depends only on how many
        ''' blocks come before it. Every field uses Coord_X 5, width 112 and section E, and is
        ''' editable. If anything throws, the empty Catch falls through to Return Nothing, so
        ''' callers get Nothing instead of an exception.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Try

                Dim nFields As New eBOOK.BusinessLayer.CLS_Template_Field_Collection
                Dim m_TemplateField As New eBook.BusinessLayer.CLS_Template_Fields
                ' x_Pos is the running vertical position written to Coord_Y and starts at 20.
                ' y_Pos stays at 20 and serves only as the step added after each field.
                Dim x_Pos As Int32 = 20
                Dim y_Pos As Int32 = 20
                ' TabIndex starts at 5 and grows by TabIndexSEP, also 5, for each field, which
                ' keeps tab order the same as top-to-bottom order.
                Dim TabIndex As Int32 = 5
                Dim TabIndexSEP As Int32 = 5

                'HEADER
                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' The first field lands at Y 20 with TabIndex 5.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Version"
                m_TemplateField.FieldName = "Version"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                ' The advance comes after each Add, so the field at zero-based position k ends up
                ' at Y = 20 + 20k with TabIndex = 5 + 5k.
                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' The second field is placed at Y 40 with TabIndex 10.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Serie"
                m_TemplateField.FieldName = "Serie"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Folio"
                m_TemplateField.FieldName = "Folio"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Fecha"
                m_TemplateField.FieldName = "Fecha"
                ' FECHA marks a date field. The other type codes used in this list are TEXTO and
                ' NUMERO.
                m_TemplateField.FieldType = "FECHA"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "UUID"
                m_TemplateField.FieldName = "UUID"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' Sixth field (k = 5): Y is 20 + 100 = 120 and TabIndex is 5 + 25 = 30.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "SATSello"
                m_TemplateField.FieldName = "SATSello"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP


                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "NoCertificado"
                m_TemplateField.FieldName = "NoCertificado"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "FechaTimbrado"
                m_TemplateField.FieldName = "FechaTimbrado"
                m_TemplateField.FieldType = "FECHA"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Subtotal"
                m_TemplateField.FieldName = "Subtotal"
                ' Subtotal, Descuento, Total and TipodeCambio are the only fields in this list
                ' typed NUMERO; the rest are TEXTO or FECHA.
                m_TemplateField.FieldType = "NUMERO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Descuento"
                m_TemplateField.FieldName = "Descuento"
                m_TemplateField.FieldType = "NUMERO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Total"
                m_TemplateField.FieldName = "Total"
                m_TemplateField.FieldType = "NUMERO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Moneda"
                m_TemplateField.FieldName = "Moneda"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "TipodeCambio"
                m_TemplateField.FieldName = "TipodeCambio"
                m_TemplateField.FieldType = "NUMERO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "TipoComprobante"
                m_TemplateField.FieldName = "TipoComprobante"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "MetodoPago"
                m_TemplateField.FieldName = "MetodoPago"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "LugarExpedicion"
                m_TemplateField.FieldName = "LugarExpedicion"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "TipoRelacion"
                m_TemplateField.FieldName = "TipoRelacion"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "CfdiRelacionadoUUID"
                m_TemplateField.FieldName = "CfdiRelacionadoUUID"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "LugarExpedicion"
                m_TemplateField.FieldName = "LugarExpedicion"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' Twentieth field (k = 19): Y 400, TabIndex 100.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "EmisorRFC"
                m_TemplateField.FieldName = "EmisorRFC"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 20
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "EmisorRazonSocial"
                m_TemplateField.FieldName = "EmisorRazonSocial"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 100
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "RegimenFiscal"
                m_TemplateField.FieldName = "RegimenFiscal"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ReceptorRFC"
                m_TemplateField.FieldName = "ReceptorRFC"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 20
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' Twenty-fourth field (k = 23): Y 480, TabIndex 120.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Nombre"
                m_TemplateField.FieldName = "Nombre"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 200
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "SNombre"
                m_TemplateField.FieldName = "SNombre"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 100
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ApellidoP"
                m_TemplateField.FieldName = "ApellidoP"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 100
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ApellidoM"
                m_TemplateField.FieldName = "ApellidoM"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 100
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "UsoCFDI"
                m_TemplateField.FieldName = "UsoCFDI"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' Twenty-ninth field (k = 28): Y 600, TabIndex 145.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ClaveProdServ"
                m_TemplateField.FieldName = "ClaveProdServ"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 25
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Cantidad"
                m_TemplateField.FieldName = "Cantidad"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 25
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ClaveUnidad"
                m_TemplateField.FieldName = "ClaveUnidad"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 25
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Descripcion"
                m_TemplateField.FieldName = "Descripcion"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ValorUnitario"
                m_TemplateField.FieldName = "ValorUnitario"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Importe"
                m_TemplateField.FieldName = "Importe"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 500
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' Thirty-fifth field (k = 34): Y 720, TabIndex 175.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "Cancelado"
                m_TemplateField.FieldName = "Cancelado"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 10
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "FechaCancelacion"
                m_TemplateField.FieldName = "FechaCancelacion"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 100
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                x_Pos += y_Pos
                TabIndex += TabIndexSEP

                m_TemplateField = New eBook.BusinessLayer.CLS_Template_Fields
                m_TemplateField.Coord_X = 5
                ' The last field lands at Y 740 with TabIndex 185. No advance follows because
                ' nothing is placed after it.
                m_TemplateField.Coord_Y = x_Pos
                m_TemplateField.Description = "ClaveEntFed"
                m_TemplateField.FieldName = "ClaveEntFed"
                m_TemplateField.FieldType = "TEXTO"
                m_TemplateField.Length = 50
                m_TemplateField.Read_Only = False
                m_TemplateField.SectionType = "E"c
                m_TemplateField.TabIndex = TabIndex
                m_TemplateField.Width = 112
                nFields.Add(m_TemplateField)

                'HEADER

                Return nFields
            Catch ex As Exception
            End Try
            ' Reached only after an exception was caught above; the success path returns from
            ' inside the Try.
            Return Nothing
        End Function

        ''' <summary>
        ''' Makes sure a stored SQL report named NOMIEXCELRECIBO exists and returns its id. The
        ''' query text comes from the NOMIEXCEL_RECIBOV2 resource. The report asks for a start date,
        ''' an end date and a company RFC, all required. A report found by title is rewritten and
        ''' saved only when its ActualizarPorChk flag is set. A report that is not found is created
        ''' with the flag set, so it is saved on the first call.
        ''' </summary>
        Public Function GetOrCreateGetGenericGetNominaExcel() As Integer
            Dim idReporte As Integer = 0
            Dim oMaestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim sSQL As String = My.Resources.NOMIEXCEL_RECIBOV2
            Dim oReportBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim sTitulo = "NOMIEXCELRECIBO"

            ' A missing result and a result with Id 0 or below are handled the same way: both are
            ' replaced by a new CLS_ReportInfo flagged for saving.
            Dim oReporte = oReportBal.GetReport(sTitulo)
            If oReporte Is Nothing OrElse oReporte.Id <= 0 Then
                oReporte = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                oReporte.ActualizarPorChk = True
            End If
            ' These properties are overwritten on every call. For a stored report whose
            ' ActualizarPorChk is False, they change only the in-memory copy, because Save is
            ' skipped below.
            oReporte.Name = sTitulo
            oReporte.Description = "Nomina Excel Recibo"
            oReporte.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.SQLSTATEMENT
            oReporte.SQLStatement = sSQL
            ' The question list is rebuilt from scratch on each call and handed to Save together
            ' with the report, so it reaches storage only when Save runs.
            Dim CLS_ReportQuestions As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)

            Dim pregunta As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            ' FilterName uses the @ form of a SQL parameter name. FieldType FECHA asks for a date,
            ' and Obligatorio True makes the answer required.
            pregunta.FilterName = "@FECHA_I"
            pregunta.FilterPrompt = "Fecha Inicial"
            pregunta.FieldType = "FECHA"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            pregunta = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@FECHA_F"
            pregunta.FilterPrompt = "Fecha Final"
            pregunta.FieldType = "FECHA"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            pregunta = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@RFC"
            pregunta.FilterPrompt = "RFC de la empresa"
            pregunta.FieldType = "TEXTO"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            ' Example: a stored report with Id 12 and the flag False skips Save and returns 12.
            ' With the flag True, Save runs, and the Id check below still returns 12.
            If oReporte.ActualizarPorChk Then
                idReporte = oReportBal.Save(oReporte, CLS_ReportQuestions)
            End If

            ' A positive Id always takes precedence over Save's return value. For a newly created
            ' report the result is Save's return value unless the report object has a positive Id
            ' afterwards. If neither gives a value, the method returns 0.
            If oReporte.Id > 0 Then
                idReporte = oReporte.Id
            End If
            Return idReporte
        End Function
        Public Function GetOrCreateGetGenericGetNominaExcelSAT() As Integer
            Dim idReporte As Integer = 0
            Dim oMaestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim sSQL As String = My.Resources.NOMIEXCEL_RECIBOV2_SAT
            Dim oReportBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim sTitulo = "NOMIEXCELRECIBOSAT"

            Dim oReporte = oReportBal.GetReport(sTitulo)
            If oReporte Is Nothing OrElse oReporte.Id <= 0 Then
                oReporte = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                oReporte.ActualizarPorChk = True
            End If
            oReporte.Name = sTitulo
            oReporte.Description = "Nomina Excel Recibo"
            oReporte.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.SQLSTATEMENT
            oReporte.SQLStatement = sSQL
            Dim CLS_ReportQuestions As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)

            Dim pregunta As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@FECHA_I"
            pregunta.FilterPrompt = "Fecha Inicial"
            pregunta.FieldType = "FECHA"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            pregunta = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@FECHA_F"
            pregunta.FilterPrompt = "Fecha Final"
            pregunta.FieldType = "FECHA"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            pregunta = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@RFC"
            pregunta.FilterPrompt = "RFC de la empresa"
            pregunta.FieldType = "TEXTO"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            CLS_ReportQuestions.Add(pregunta)

            ' Save runs only for new reports, or for stored ones whose ActualizarPorChk is set.
            ' The positive-Id check that follows decides the returned id, as in the plain version.
            If oReporte.ActualizarPorChk Then
                idReporte = oReportBal.Save(oReporte, CLS_ReportQuestions)
            End If

            If oReporte.Id > 0 Then
                idReporte = oReporte.Id
            End If
            Return idReporte
        End Function
        ''' <summary>
        ''' Get-or-create for the NOMINASIMPORTADAS report, whose SQL comes from the
        ''' NOMINASIMPORTADASPORFECHAPAGO resource. Unlike the two Excel reports, it asks for a
        ''' numeric month and year instead of a date range and RFC. Each prompt carries a HelpId
        ''' taken from CLS_MesesBAL.
        ''' </summary>
        Public Function GetOrCreateGetNominasImmportadas() As Integer
            ' Created before the report lookup because both HelpId values below are fetched from
            ' it.
            Dim oMeses As New CLS_MesesBAL
            Dim idReporte As Integer = 0
            Dim oMaestra As New eBOOK.DataLayer.CLS_MAESTRA
            Dim sSQL As String = My.Resources.NOMINASIMPORTADASPORFECHAPAGO
            Dim oReportBal As New CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim sTitulo = "NOMINASIMPORTADAS"

            Dim oReporte = oReportBal.GetReport(sTitulo)
            If oReporte Is Nothing OrElse oReporte.Id <= 0 Then
                oReporte = New CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                oReporte.ActualizarPorChk = True
            End If
            oReporte.Name = sTitulo
            oReporte.Description = "RECIBOS DE NOMINA POR FECHA DE PAGO "
            oReporte.ReportType = CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.SQLSTATEMENT
            oReporte.SQLStatement = sSQL
            Dim CLS_ReportQuestions As New List(Of CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)

            Dim pregunta As New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@MES"
            pregunta.FilterPrompt = "MES"
            pregunta.FieldType = "NUMERO"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            ' HelpId ties the MES prompt to the id returned by GetHelpIdMeses. The @ANIO prompt
            ' below gets GetHelpIdAnio the same way.
            pregunta.HelpId = oMeses.GetHelpIdMeses
            CLS_ReportQuestions.Add(pregunta)

            pregunta = New CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            pregunta.FilterName = "@ANIO"
            pregunta.FilterPrompt = "AÑO"
            pregunta.FieldType = "NUMERO"
            pregunta.CompareOperator = "="
            pregunta.Obligatorio = True
            pregunta.HelpId = oMeses.GetHelpIdAnio
            CLS_ReportQuestions.Add(pregunta)

            If oReporte.ActualizarPorChk Then
                idReporte = oReportBal.Save(oReporte, CLS_ReportQuestions)
            End If

            If oReporte.Id > 0 Then
                idReporte = oReporte.Id
            End If
            Return idReporte
        End Function
        ''' <summary>
        ''' Background query for the receipts of one month. It fires Load, reads the table from
        ''' CLS_NOMINA_DAL.GetRecibosFecha with every filter passed through unchanged, then fires
        ''' FINISHED with the table in TableValue. Any exception becomes an ERROR event instead of
        ''' propagating, so the caller learns of failures only through the callback. The CallBack
        ''' parameter hides the class field of the same name.
        ''' </summary>
        Public Sub GetRecibosFecha(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, Type As Int32, Business As String, ShowCancel As Boolean, Origen As Integer)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                ' Load is sent before the query starts, so the listener gets a signal while the
                ' DAL call is still running.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetRecibosFecha(Anio, Mes, Type, Business, ShowCancel, Origen)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = oTable})
            Catch ex As Exception
                ' Every ERROR event in this class sets MssgGral to the fixed text Error and
                ' MssgError to the exception message, and sends no table.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Returns the XmlSat column of the first row found for one UUID, or an empty string when
        ''' no row comes back. The UUID is wrapped in single quotes with each embedded quote doubled
        ''' before it reaches the DAL, and Nothing is treated as an empty string. For example, abc
        ''' becomes 'abc', a'b becomes 'a''b' and Nothing becomes ''. Errors are rethrown as a new
        ''' Exception that holds only the original message.
        ''' </summary>
        Public Function GetXMLRecibo(ByVal uuID As String, Origen As Integer) As String
            Try

                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                Dim oTable As DataTable = NominaDAL.GetXMLRecibo($"'{If(uuID, String.Empty).Replace("'", "''")}'", Origen)
                If oTable.Rows.Count <> 0 Then
                    ' CStr on a DBNull value raises InvalidCastException, which lands in the
                    ' Catch. Only row 0 is read, even if several rows match.
                    Return CStr(oTable.Rows(0).Item("XmlSat"))
                Else
                    Return String.Empty
                End If

            Catch ex As Exception
                Throw New Exception($"GetRecibosFecha:{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Passes uuIDs to the same DAL method unchanged, so any quoting that the single-UUID
        ''' version adds must already be in the string. Returns the whole table, or Nothing instead
        ''' of an empty table when no rows come back.
        ''' </summary>
        Public Function GetXMLRecibos(ByVal uuIDs As String, Origen As Integer) As DataTable
            Try

                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                Dim oTable As DataTable = NominaDAL.GetXMLRecibo(uuIDs, Origen)
                If oTable.Rows.Count <> 0 Then
                    Return oTable
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Throw New Exception($"GetRecibosFecha:{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Returns the table of years from CLS_NOMINA_DAL.GetYears for one RFC, or Nothing when the
        ''' table has no rows. Callers must check for Nothing before binding or iterating.
        ''' </summary>
        Public Function GetYearImport(ByVal RFC As String) As DataTable
            Try

                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                Dim oTable As DataTable = NominaDAL.GetYears(RFC)
                If oTable.Rows.Count <> 0 Then
                    Return oTable
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Throw New Exception($"GetYearImport:{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Overload that also forwards tIPO to the two-argument GetYears; an empty result likewise
        ''' becomes Nothing.
        ''' </summary>
        Public Function GetYearImport(ByVal RFC As String, Optional tIPO As Integer = 0) As DataTable
            Try

                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                Dim oTable As DataTable = NominaDAL.GetYears(RFC, tIPO)
                If oTable.Rows.Count <> 0 Then
                    Return oTable
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Throw New Exception($"GetYearImport:{ex.Message}")
            End Try
        End Function
        ''' <summary>
        ''' Passes the status and UUID to CLS_ReciboNomina_DAL.EstatusRecibo and ignores what it
        ''' returns. This function only ever returns Nothing, so callers learn of a failure only
        ''' through the rethrown exception.
        ''' </summary>
        Public Function EstatusRecibo(Estatus As String, UUID As String) As DataTable
            Try

                Dim r As New CLS_ReciboNomina_DAL

                r.EstatusRecibo(Estatus, UUID)

            Catch ex As Exception
                Throw New Exception($"GetYearImport:{ex.Message}")
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Background duplicate-receipt query for one year and business, reported as Load, then
        ''' FINISHED with the table, or ERROR. It takes no callback parameter and uses the CallBack
        ''' field, which must be assigned first. The Catch also calls that field, so if it is unset
        ''' the exception escapes instead of arriving as an ERROR event.
        ''' </summary>
        Public Sub GetRecibosDuplicados(Anio As Integer, Business As String, ShowCancel As Boolean)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                ' Only the year and business reach the DAL call.
                Dim oTable As DataTable = NominaDAL.Duplicadosv2(Anio, Business)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Background tax-only query that signals in three steps: INIT with display texts, LOADDATA
        ''' carrying the table, then FINISHED with no table. A listener that reads TableValue on
        ''' FINISHED, as the other background methods allow, gets nothing here. Like
        ''' GetRecibosDuplicados, it depends on the CallBack field being set.
        ''' </summary>
        Public Sub GetOnlyImpuestos(Anio As Integer, Mes As Integer, Business As String)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Consultando Recibos", .MssgDet = "Calculando Conceptos"})
                ' The DAL takes Business first and then year and month, the reverse of this
                ' method's parameter order.
                Dim oTable As DataTable = NominaDAL.GetOnlyImpuestos(Business, Anio, Mes)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = oTable})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Month query for the XML layout summary. It follows the same Load, FINISHED-with-table,
        ''' ERROR sequence as GetRecibosFecha, using the CallBack parameter.
        ''' </summary>
        Public Sub GetResumen_XML_LAYOUT(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, Type As Int32, Business As String)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetRecibos_XML_LAYOUT(Anio, Mes, Type, Business)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Reports its result under OPENXML and echoes CveConcepto in StrValue, so the listener
        ''' knows which concept the table belongs to without keeping its own state.
        ''' </summary>
        Public Sub GetRecibosXML_RESUMEN(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, Type As String, CveConcepto As String, Business As String)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetRecibosXML_RESUMEN(Anio, Mes, Type, CveConcepto, Business)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENXML", .TableValue = oTable, .StrValue = CveConcepto})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Loads concept detail and fires OPENVARIACION with the table. StrValue holds a
        ''' hyphen-joined key built from the year, the month, a type index, CveSAT and CveConcepto.
        ''' </summary>
        Public Sub GetRecibosXML_RESUMENConcepto(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, CveSAT As String,
                                                 CveConcepto As String, TipoConcepto As String)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetRecibosXML_RESUMENConcepto(Anio, Mes, CveSAT, CveConcepto, TipoConcepto)
                ' TipoConcepto codes 01, 02 and 03 map to indexes 0, 1 and 2. Any other code,
                ' including Nothing, leaves -1.
                Dim itipo As Integer = -1
                Select Case TipoConcepto
                    Case "01"
                        itipo = 0
                    Case "02"
                        itipo = 1
                    Case "03"
                        itipo = 2
                End Select
                ' Example: year Y, Mes 3, TipoConcepto 02, CveSAT 001 and CveConcepto P10 give
                ' Y-3-1-001-P10. The month is not zero-padded, and a listener splitting on hyphens
                ' must allow for hyphens inside the codes.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENVARIACION", .TableValue = oTable, .StrValue = $"{Anio}-{Mes}-{itipo}-{CveSAT}-{CveConcepto}"})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Layout query with an optional employee filter that defaults to an empty string. It fires
        ''' OPENLAYOUT with the table and echoes CveConcepto in StrValue.
        ''' </summary>
        Public Sub GetResumeLayout(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, Type As String, CveConcepto As String, Optional CveEmpleado As String = "")
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                ' The DAL expects type and concept first and year and month after them, unlike
                ' this method's own parameter order.
                Dim oTable As DataTable = NominaDAL.GetResumeLayout(Type, CveConcepto, Anio, Mes, CveEmpleado)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENLAYOUT", .TableValue = oTable, .StrValue = CveConcepto})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Loads GetResumeTimbrado for one year and month and delivers the table under OPENTOTALES.
        ''' </summary>
        Public Sub GetResumeTimbrado(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetResumeTimbrado(Anio, Mes)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENTOTALES", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Detail counterpart of GetResumeTimbrado, delivered under OPENRESUME so a listener can
        ''' tell the two tables apart by step name.
        ''' </summary>
        Public Sub GetResumeDETTimbrado(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetResumeDETTimbrado(Anio, Mes)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENRESUME", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Per-employee query for one month, filtered by concept type and key, delivered under
        ''' OPENRESUMEXML. All arguments pass through to GetNominaPorEmpleado in the same order.
        ''' </summary>
        Public Sub GetNominaPorEmpleadoMes(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, NumEmpleado As String, TipoConcepto As String, CveConcepto As String)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.GetNominaPorEmpleado(Anio, Mes, NumEmpleado, TipoConcepto, CveConcepto)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENRESUMEXML", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Synchronous lookup that returns the DAL table as it comes, which may be empty. On error
        ''' it rethrows a new Exception with only the message, so the original exception is not
        ''' attached as inner.
        ''' </summary>
        Public Function getXMLPorEmpleado(NumEmpleado As String, Anio As Integer, UUID As String) As DataTable
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                Dim oTable As DataTable = NominaDAL.getXMLPorEmpleado(NumEmpleado, Anio, UUID)
                Return oTable
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Totals query delivered under OPENTOTNOM; SoloTotales and ConViaticos pass straight
        ''' through to the DAL.
        ''' </summary>
        Public Sub getTotNom(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32, SoloTotales As Integer, ConViaticos As Boolean)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                ' The DAL's getTotNom takes the month before the year, the reverse of this
                ' method's parameters.
                Dim oTable As DataTable = NominaDAL.getTotNom(Mes, Anio, SoloTotales, ConViaticos)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENTOTNOM", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Per-employee ISR query for one year and month, delivered under OPENISREMP with the same
        ''' Load and ERROR handling as the other background methods.
        ''' </summary>
        Public Sub getISREmpleados(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Int32, ByVal Mes As Int32)
            Try
                Dim NominaDAL As New DataLayer.CLS_NOMINA_DAL
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})

                Dim oTable As DataTable = NominaDAL.getISREmpleados(Anio, Mes)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENISREMP", .TableValue = oTable})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
            End Try
        End Sub

    End Class

End Namespace
