' Loads payroll CFDI receipts of versions 3.3 and 4.0 into eight staging books, writes them
' through CLS_StructureBook_BAL.InsertBook, and leaves migration and cleanup to the data layer.
' GetRecibos and GetRecibosValidateAndImport take a DataTable of files and parse each XML. They
' turn its header, nomina12 complement and detail nodes into linked rows, and they log rejected
' files in the dbLogsErrorNomina book. ImportXMl() drives the folder route: it splits the output
' folder into lots, builds one DataTable per lot and passes it to GetRecibos. All progress goes
' through CallBack, which must be set first, and ConfigInvertInfo supplies Origin, MoveFile,
' OutputPath and ProcessAutomatic.
Imports System.Xml
Imports InvertNominaCore.DataLayer
Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces
Imports System.Xml.Serialization
Imports CFDLib.Entities.Complementos.Nomina12
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_3
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports System.Text.RegularExpressions
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace BusinessLayer
Public Class CLS_ImportNomiva_BAL

    ''' <summary>
    ''' Data-layer object that every truncate, duplicate-drop, cleanup and procedure-creation method
    ''' of this class forwards to. It is created once per instance in the constructor.
    ''' </summary>
    Dim ImportNominaDal As CLS_ImportINomina_DAL
    ''' <summary>
    ''' Configuration read once in the constructor through ConfigInvertBAL.GetConfig. Only
    ''' ImportXMl() reads it again, so the other methods see whatever was loaded last. Origin equal
    ''' to "XML" makes the parsers read files from FullName instead of the XML column.
    ''' ProcessAutomatic decides whether errors are rethrown or reported as events.
    ''' </summary>
    Dim ConfigInvertInfo As CLS_InvertConfig_INFO
    Dim ConfigInvertBAL As CLS_InvertConfig_BAL

    ''' <summary>
    ''' Progress counter used only by GetRecibosValidateAndImport. It is never reset, so when the
    ''' same instance handles several tables the Process events keep counting from where the
    ''' previous call stopped. For example, two tables of 3 rows each report 1 to 6.
    ''' </summary>
    Dim countGlobalRows As Integer = 0

    ''' <summary>
    ''' Builds both business and data-layer objects and loads the configuration at once, so an
    ''' exception from GetConfig propagates out of New and no instance is created.
    ''' </summary>
    Sub New()
        ImportNominaDal = New CLS_ImportINomina_DAL
        ConfigInvertBAL = New CLS_InvertConfig_BAL
        ConfigInvertInfo = ConfigInvertBAL.GetConfig()

    End Sub

    Private _CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Receiver for progress and error events. GetRecibos, GetRecibosValidateAndImport,
    ''' ExectStoredMigration, GetSummaryDetails and the ImportXMl overloads call FireEvent on it
    ''' without checking for Nothing, so it has to be assigned before any of them runs.
    ''' </summary>
    Public Property CallBack As CLS_BackgroundCallBack
        Get
            Return Me._CallBack
        End Get
        Set(ByVal value As CLS_BackgroundCallBack)
            Me._CallBack = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to ImportNominaDal.TrucateBooks. GetRecibos calls it first when trucatBook is True,
    ''' and ExectStoredMigration calls it after the import procedure reports success.
    ''' </summary>
    Sub TruncateBooks()
        ImportNominaDal.TrucateBooks()
    End Sub

    ''' <summary>
    ''' Forwards to the data layer with no handling of its own, so any exception reaches the caller
    ''' unchanged.
    ''' </summary>
    Sub ValidaReciboUNICO()
        ImportNominaDal.ValidaReciboUNICO()
    End Sub

    ''' <summary>
    ''' Parses every row of dtFiles and writes its receipt into the staging books. It flushes to the
    ''' database each time the ReciboNomina book reaches 2000 rows and once more at the end, then
    ''' runs DropDuplicates and fires FIN. Each row needs the columns Name, XML, FullName, CANCELADO
    ''' and FECHACANCELADO. Rows with a null XML, a type other than N, or a test-mode certificate
    ''' are skipped, and only the last two are logged. Any exception stops the whole loop.
    ''' </summary>
    Sub GetRecibos(ByVal dtFiles As DataTable, Optional ByVal trucatBook As Boolean = True)
        Try
            ' One helper instance performs every InsertBook call of this run; the books themselves
            ' live in ListaStruct.
            Dim EstructureBookBal As CLS_StructureBook_BAL = New CLS_StructureBook_BAL

            ' ImportXMl(dtFiles) always passes True, so when ImportXMl() processes several lots
            ' this runs once per lot, before that lot's first row is read.
            ' GetRecibosValidateAndImport has no such step.
            If trucatBook Then
                TruncateBooks()
            End If

            Dim ReciboBAL As CLS_ReciboBAL = New CLS_ReciboBAL

            'LOAD Lista por reporte           
            If Not ConfigInvertInfo.Origin.Equals("XML") Then
                ' The hide-step event is sent only when Origin is not "XML", that is when the
                ' receipt text arrives in the XML column rather than being read from disk.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            End If


            ' The eight books are created with the same arguments here and again after every
            ' 2000-receipt flush. The names must match the ones searched for below, because Find
            ' returns Nothing for a missing name and the first use of that book would then throw.
            Dim ListaStruct As List(Of CLS_StructureBook_BAL) = New List(Of CLS_StructureBook_BAL)

            ListaStruct.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
            ListaStruct.Add(New CLS_StructureBook_BAL("NominaXml", 1))

            ' Local handles into ListaStruct. They are reassigned after each flush, so every write
            ' in the loop goes to the books of the current batch.
            Dim bookReciboNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "ReciboNomina")
            Dim bookcomplemento As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "ComplementoNomina")
            Dim bookDeduccionesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "DeduccionesNomina")
            Dim bookPercepcionesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "PercepcionesNomina")
            Dim bookOtrosPagosNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "OtrosPagosNomina")
            Dim bookIncapacidadesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "IncapacidadesNomina")
            Dim bookLogsError As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "dbLogsErrorNomina")
            Dim bookNominaXml As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "NominaXml")


            ' Init carries the total row count. An empty table gets Init followed at once by FIN
            ' carrying ProcessAutomatic, and nothing is truncated again or inserted.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = dtFiles.Rows.Count, .MssgGral = "Procesando", .MssgDet = "Cargando..."})

            'FINISh
            If dtFiles.Rows.Count = 0 Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigInvertInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
                Exit Sub
            End If

            ' Rows are handled in order and each adds at most one ReciboNomina row, so the
            ' 2000-row check at the end of the body is met exactly rather than skipped over.
            For i As Integer = 0 To dtFiles.Rows.Count - 1
                Dim rowReciboNomina As DataRow
                Dim rowComplemento As DataRow
                Dim rowDeduccionesNomina As DataRow
                Dim rowPercepcionesNomina As DataRow
                Dim rowOtrosPagosNomina As DataRow
                Dim rowIncapacidadesNomina As DataRow
                Dim rowLogsError As DataRow
                Dim rowNominaXml As DataRow

                ' The progress index is 1-based: the first row reports 1 and the last reports
                ' dtFiles.Rows.Count. The event is sent even for rows that are skipped below.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Process", .StrValue = dtFiles.Rows(i)("Name"), .IntValue = i + 1})

                ' A null XML column skips the row without a log entry. The check is made even when
                ' Origin is "XML" and the text is later read from FullName, so such rows still
                ' need a non-null XML value.
                If dtFiles.Rows(i)("XML") Is System.DBNull.Value Then
                    Continue For
                End If

                'Capturamos XML
                Dim DocumentXMLTEXT As String = String.Empty

                If ConfigInvertInfo.Origin.Equals("XML") Then
                    ' Both sources get the same two replacements, which turn the sequences shown
                    ' into ü and Ü before the type check and the DataSet parse. The typed
                    ' deserializers below read the original file or column, not this repaired
                    ' text.
                    DocumentXMLTEXT = CLS_ImportCFDBAL.ReadTextFile(dtFiles.Rows(i)("FullName"), Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                Else
                    DocumentXMLTEXT = dtFiles.Rows(i)("XML").Replace("Ã¼", "ü").Replace("Ãœ", "Ü")

                End If

                ' A plain substring test for the attribute written exactly as
                ' TipoDeComprobante="N". Any other spacing or quote style fails it, and the file
                ' is logged with cause TipoComprobante and skipped before being parsed.
                If Not DocumentXMLTEXT.Contains("TipoDeComprobante=""N""") Then

                    rowLogsError = bookLogsError.Data.NewRow
                    rowLogsError("Fecha") = Date.Now
                    rowLogsError("UsuarioError") = gUsuario.Login
                    rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                    rowLogsError("Causa") = "TipoComprobante"
                    bookLogsError.AddRow(rowLogsError)

                    Continue For
                End If

                ' The whole document is loaded into a DataSet only to read Comprobante.Version and
                ' the TimbreFiscalDigital values by table name. A parse error here is not caught
                ' locally and ends the entire import through the outer Catch.
                Dim xmlReader As System.IO.StringReader = New System.IO.StringReader(DocumentXMLTEXT)
                Dim DsXmlSerie As DataSet = New DataSet
                ' Version is read from the first Comprobante row. Values 2.2 and 3.2 reach empty
                ' branches, and any version other than 3.3 or 4.0 matches nothing, so those files
                ' add no rows and no log entry.
                DsXmlSerie.ReadXml(xmlReader)

                'Validamos version de la nomina 

                If DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "2.2" Then

                ElseIf DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "3.2" Then


                ElseIf DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "3.3" Then

                    Dim objComprobante As New Comprobante


                    ' With Origin "XML" the typed Comprobante is loaded again from the file on
                    ' disk; otherwise the XML column is deserialized as it is.
                    If ConfigInvertInfo.Origin.Equals("XML") Then
                        objComprobante = objComprobante.LoadFromFile(dtFiles.Rows(i)("FullName"))
                    Else
                        objComprobante = objComprobante.Deserialize(dtFiles.Rows(i)("XML"))

                    End If

                    'Test
                    If DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString()(0) = "2" Then
                        ' The first character of NoCertificadoSAT decides this rejection. When it
                        ' is "2", the file is logged with the test-mode cause and skipped before
                        ' any receipt row exists. An empty NoCertificadoSAT makes the (0) index
                        ' throw, which ends the whole import.
                        rowLogsError = bookLogsError.Data.NewRow()
                        rowLogsError("Fecha") = Date.Now
                        rowLogsError("UsuarioError") = gUsuario.Login
                        rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                        rowLogsError("Causa") = "Recino modo Prueba"
                        bookLogsError.AddRow(rowLogsError)
                        Continue For
                    End If

                    'Obtener encabezados de reporte.
                    rowReciboNomina = bookReciboNomina.Data.NewRow()

                    ' Header values come from the typed Comprobante, while UUID, SATSello and
                    ' FechaTimbrado are read as strings from the first TimbreFiscalDigital row of
                    ' the DataSet.
                    rowReciboNomina("Version") = objComprobante.Version
                    rowReciboNomina("Serie") = objComprobante.Serie
                    rowReciboNomina("Folio") = objComprobante.Folio
                    rowReciboNomina("Fecha") = objComprobante.Fecha
                    rowReciboNomina("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowReciboNomina("SATSello") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("SelloSAT").ToString()
                    rowReciboNomina("NoCertificado") = objComprobante.NoCertificado
                    rowReciboNomina("FechaTimbrado") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString()
                    rowReciboNomina("Subtotal") = objComprobante.SubTotal
                    rowReciboNomina("Descuento") = objComprobante.Descuento
                    rowReciboNomina("Total") = objComprobante.Total
                    rowReciboNomina("Moneda") = objComprobante.Moneda
                    rowReciboNomina("TipodeCambio") = objComprobante.TipoCambio
                    rowReciboNomina("TipoComprobante") = objComprobante.TipoDeComprobante
                    rowReciboNomina("MetodoPago") = objComprobante.MetodoPago
                    rowReciboNomina("LugarExpedicion") = objComprobante.LugarExpedicion

                    ' TipoRelacion and CfdiRelacionadoUUID are set only when related documents
                    ' exist. The UUIDs are joined with commas and no spaces, so two related UUIDs
                    ' A and B give "A,B".
                    If Not objComprobante.CfdiRelacionados Is Nothing Then

                        rowReciboNomina("TipoRelacion") = objComprobante.CfdiRelacionados.TipoRelacion
                        Dim CadenaUuid As String = String.Empty

                        For Each objCfdiRelacionado As ComprobanteCfdiRelacionadosCfdiRelacionado In objComprobante.CfdiRelacionados.CfdiRelacionado
                            CadenaUuid += IIf(CadenaUuid.Length > 0, ",", "")
                            CadenaUuid += objCfdiRelacionado.UUID
                        Next
                        rowReciboNomina("CfdiRelacionadoUUID") = CadenaUuid

                    End If

                    rowReciboNomina("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowReciboNomina("EmisorRazonSocial") = objComprobante.Emisor.Nombre
                    rowReciboNomina("RegimenFiscal") = objComprobante.Emisor.RegimenFiscal

                    rowReciboNomina("ReceptorRFC") = objComprobante.Receptor.Rfc
                    ' Nombre is stored before the spacing cleanup below. This column keeps the
                    ' original text, while ApellidoP, ApellidoM and SNombre use the normalized
                    ' one.
                    rowReciboNomina("Nombre") = objComprobante.Receptor.Nombre
                    rowReciboNomina("UsoCFDI") = objComprobante.Receptor.UsoCFDI

                    Dim nameJoin As List(Of String) = New List(Of String)
                    Dim LenghtPosition As Integer = 0
                    If (Not objComprobante.Receptor.Nombre Is Nothing) Then

                        ' Runs of two or more spaces collapse to one before splitting, but Split("
                        ' ") still keeps empty pieces from leading or trailing spaces. "ANA PEREZ
                        ' " gives ANA, PEREZ and an empty piece, so ApellidoP becomes PEREZ and
                        ' ApellidoM is empty.
                        objComprobante.Receptor.Nombre = Regex.Replace(objComprobante.Receptor.Nombre, " {2,}", " ")
                        nameJoin.AddRange(objComprobante.Receptor.Nombre.Split(" "))
                        LenghtPosition = nameJoin.Count - 1

                        ' Needs at least two words. With one word LenghtPosition is 0 and the
                        ' ApellidoP, ApellidoM and SNombre columns are left unset.
                        If LenghtPosition > 0 Then
                            ' The last two words are the surnames and the rest is the given name.
                            ' "JUAN CARLOS PEREZ LOPEZ" gives LenghtPosition 3, ApellidoP PEREZ
                            ' and ApellidoM LOPEZ, and after two removals at index 2 SNombre is
                            ' "JUAN CARLOS". With exactly two words, ApellidoP gets the first word
                            ' and SNombre is an empty string.
                            rowReciboNomina("ApellidoP") = nameJoin(LenghtPosition - 1)
                            rowReciboNomina("ApellidoM") = nameJoin(LenghtPosition)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            rowReciboNomina("SNombre") = String.Join(" ", nameJoin)
                        End If

                    End If

                    ' The concept columns are overwritten on each pass, so a receipt with several
                    ' Conceptos keeps the values of the last one only.
                    For Each objConceptos As ComprobanteConcepto In objComprobante.Conceptos
                        rowReciboNomina("ClaveProdServ") = objConceptos.ClaveProdServ
                        rowReciboNomina("Cantidad") = objConceptos.Cantidad
                        rowReciboNomina("ClaveUnidad") = objConceptos.ClaveUnidad
                        rowReciboNomina("Descripcion") = objConceptos.Descripcion
                        rowReciboNomina("ValorUnitario") = objConceptos.ValorUnitario
                        rowReciboNomina("Importe") = objConceptos.Importe
                    Next


                    'Estructura del complemento nomina
                    Dim ComplementoNominaList As List(Of NominaEntity) = ReciboBAL.CreateNomina12Object3_3_List(DsXmlSerie, objComprobante)

                    ' Each NominaEntity built by CLS_ReciboBAL from the DataSet and the typed
                    ' Comprobante becomes one ComplementoNomina row. Its incapacity, deduction,
                    ' perception and other-payment rows are written first and the complement row
                    ' last.
                    For Each n As NominaEntity In ComplementoNominaList

                        rowComplemento = bookcomplemento.Data.NewRow()
                        ' Links are taken from Fol_Act before the parent row is added. The
                        ' complement reads bookReciboNomina.Fol_Act here, and the receipt is added
                        ' only after this loop. Detail rows read bookcomplemento.Fol_Act before
                        ' this complement is added at the end of the iteration. Keep this order
                        ' when moving AddRow calls, because each link is whatever Fol_Act holds at
                        ' the moment it is read.
                        rowComplemento("IdReciboNomina") = bookReciboNomina.Fol_Act
                        rowComplemento("Version") = n.Version
                        rowComplemento("TipoNomina") = n.TipoNomina
                        ' Dates are written as yyyy-MM-dd strings, so any time part is dropped.
                        rowComplemento("FechaPago") = n.FechaPago.ToString("yyyy-MM-dd")
                        rowComplemento("FechaInicialPago") = n.FechaInicialPago.ToString("yyyy-MM-dd")
                        rowComplemento("FechaFinalPago") = n.FechaFinalPago.ToString("yyyy-MM-dd")
                        rowComplemento("NumDiasPagados") = n.NumDiasPagados
                        rowComplemento("TotalDeducciones") = n.TotalDeducciones
                        rowComplemento("TotalPercepciones") = n.TotalPercepciones
                        rowComplemento("TotalOtrosPagos") = n.TotalOtrosPagos

                        ' Emisor, Receptor and RiesgoPuesto are optional. When one is missing, its
                        ' columns stay unset in the complement row.
                        If Not n.Emisor Is Nothing Then
                            rowComplemento("RegistroPatronal") = n.Emisor.RegistroPatronal
                        End If

                        If (Not n.Receptor Is Nothing) Then

                            rowComplemento("Curp") = n.Receptor.Curp
                            rowComplemento("NumSeguridadSocial") = n.Receptor.NumSeguridadSocial
                            rowComplemento("FechaInicioRelLaboral") = n.Receptor.FechaInicioRelLaboral.ToString("yyyy-MM-dd")
                            rowComplemento("Antiguedad") = n.Receptor.Antigüedad
                            rowComplemento("TipoContrato") = n.Receptor.TipoContrato
                            rowComplemento("Sindicalizado") = n.Receptor.Sindicalizado
                            rowComplemento("TipoJornada") = n.Receptor.TipoJornada
                            rowComplemento("TipoRegimen") = n.Receptor.TipoRegimen
                            rowComplemento("NumEmpleado") = n.Receptor.NumEmpleado
                            rowComplemento("Departamento") = n.Receptor.Departamento
                            rowComplemento("Puesto") = n.Receptor.Puesto
                            If Not n.Receptor.RiesgoPuesto Is Nothing Then
                                rowComplemento("RiesgoPuesto") = n.Receptor.RiesgoPuesto
                            End If

                            rowComplemento("SalarioBaseCotApor") = n.Receptor.SalarioBaseCotApor
                            rowComplemento("SalarioDiarioIntegrado") = n.Receptor.SalarioDiarioIntegrado
                            rowComplemento("PeriodicidadPago") = n.Receptor.PeriodicidadPago
                            rowComplemento("ClaveEntFed") = n.Receptor.ClaveEntFed
                            ' The receipt row also takes the trimmed ClaveEntFed. The
                            ' null-conditional chain yields Nothing instead of throwing when the
                            ' value is missing. With several complements, the last one with a
                            ' Receptor sets it.
                            rowReciboNomina("ClaveEntFed") = n?.Receptor?.ClaveEntFed?.Trim()
                            rowComplemento("Banco") = n.Receptor.Banco
                            rowComplemento("CuentaBancaria") = n.Receptor.CuentaBancaria

                        End If

                        'IMPORTAR INCAPACIDADES
                        If Not n.Incapacidades Is Nothing Then

                            ' One incapacity row per IncapacidadEntity, each linked to the
                            ' complement through bookcomplemento.Fol_Act and carrying no group
                            ' totals.
                            For Each incapacidad As IncapacidadEntity In n.Incapacidades
                                rowIncapacidadesNomina = bookIncapacidadesNomina.Data.NewRow()
                                rowIncapacidadesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowIncapacidadesNomina("TipoIncapacidad") = incapacidad.TipoIncapacidad
                                rowIncapacidadesNomina("DiasIncapacidad") = incapacidad.DiasIncapacidad
                                rowIncapacidadesNomina("ImporteMonetario") = incapacidad.ImporteMonetario
                                bookIncapacidadesNomina.AddRow(rowIncapacidadesNomina)
                            Next
                        End If

                        'Proceso deducciones y guardar a base de datos.
                        If Not n.Deducciones Is Nothing Then

                            ' Every deduction row repeats the group totals TotalImpuestosRetenidos
                            ' and TotalOtrasDeducciones next to its own type, key, concept and
                            ' amount. Three deductions therefore store the same two totals three
                            ' times.
                            For Each deduciones As DeduccionEntity In n.Deducciones.Deducciones

                                rowDeduccionesNomina = bookDeduccionesNomina.Data.NewRow()

                                rowDeduccionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowDeduccionesNomina("TotalImpuestosRetenidos") = n.Deducciones.TotalImpuestosRetenidos
                                rowDeduccionesNomina("TotalOtrasDeducciones") = n.Deducciones.TotalOtrasDeducciones
                                rowDeduccionesNomina("TipoDeduccion") = deduciones.TipoDeduccion
                                rowDeduccionesNomina("Clave") = deduciones.Clave
                                rowDeduccionesNomina("Concepto") = deduciones.Concepto
                                rowDeduccionesNomina("Importe") = deduciones.Importe
                                bookDeduccionesNomina.AddRow(rowDeduccionesNomina)

                            Next
                        End If

                        'PROCESO DE PERCEPCIONES
                        If Not n.Percepciones Is Nothing Then

                            ' Perception rows repeat TotalSueldos, TotalGravado and TotalExento
                            ' from the group. For three perceptions, the same totals appear on all
                            ' three rows beside each one's taxed and exempt amounts.
                            For Each percepciones As PercepcionEntity In n.Percepciones.Percepciones
                                rowPercepcionesNomina = bookPercepcionesNomina.Data.NewRow()
                                rowPercepcionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowPercepcionesNomina("TotalSueldos") = n.Percepciones.TotalSueldos
                                rowPercepcionesNomina("TotalGravado") = n.Percepciones.TotalGravado
                                rowPercepcionesNomina("TotalExento") = n.Percepciones.TotalExento
                                rowPercepcionesNomina("TipoPercepcion") = percepciones.TipoPercepcion
                                rowPercepcionesNomina("Clave") = percepciones.Clave
                                rowPercepcionesNomina("Concepto") = percepciones.Concepto
                                rowPercepcionesNomina("ImporteGravado") = percepciones.ImporteGravado
                                rowPercepcionesNomina("ImporteExento") = percepciones.ImporteExento
                                bookPercepcionesNomina.AddRow(rowPercepcionesNomina)


                            Next
                        End If

                        'PROCESO DE OTROS PAGOS

                        If Not n.OtrosPagos Is Nothing Then
                            For Each otrospagos As OtroPagoEntity In n.OtrosPagos
                                rowOtrosPagosNomina = bookOtrosPagosNomina.Data.NewRow
                                rowOtrosPagosNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowOtrosPagosNomina("TipoOtroPago") = otrospagos.TipoOtroPago
                                rowOtrosPagosNomina("Clave") = otrospagos.Clave
                                rowOtrosPagosNomina("Concepto") = otrospagos.Concepto
                                rowOtrosPagosNomina("Importe") = otrospagos.Importe

                                ' SubsidioCausado is filled only for other-payments that carry a
                                ' SubsidioAlEmpleo; the others leave the column unset.
                                If Not otrospagos.SubsidioAlEmpleo Is Nothing Then
                                    rowOtrosPagosNomina("SubsidioCausado") = otrospagos.SubsidioAlEmpleo.SubsidioCausado
                                End If

                                bookOtrosPagosNomina.AddRow(rowOtrosPagosNomina)
                            Next
                        End If

                        bookcomplemento.AddRow(rowComplemento)

                    Next

                    'Copia
                    rowReciboNomina("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    ' CANCELADO is copied as it is, and FechaCancelacion is written only for
                    ' non-blank FECHACANCELADO text. DateTime.TryParse sets its output to
                    ' DateTime.MinValue when parsing fails, so the Now default is never kept, and
                    ' unparseable text is stored as MinValue formatted as yyyy-MM-dd HH:mm.
                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If



                    ' NominaXml stores the XML column value, not DocumentXMLTEXT, together with
                    ' the receipt's Fol_Act, the issuer RFC, the stamp UUID and the cancel flag.
                    rowNominaXml = bookNominaXml.Data.NewRow()
                    rowNominaXml("IdReciboNomina") = bookReciboNomina.Fol_Act
                    rowNominaXml("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowNominaXml("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowNominaXml("XmlSat") = dtFiles.Rows(i)("XML")
                    rowNominaXml("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If


                    ' Both rows for this file are added last, after every complement and detail
                    ' row has read the Fol_Act values it needs.
                    bookNominaXml.AddRow(rowNominaXml)
                    bookReciboNomina.AddRow(rowReciboNomina)




                End If

                'Version nomina 4.0
                If DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "4.0" Then

                    ' Version 4.0 is handled by this separate If after the chain above. Its
                    ' complement is read node by node from the raw nomina12 elements in
                    ' Complemento.Any instead of through CLS_ReciboBAL.
                    Dim UUID As String = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    Dim objComprobante As New CFDlibSerializer.Entities.Cfd40.Comprobante

                    If ConfigInvertInfo.Origin.Equals("XML") Then
                        objComprobante = CFDlibSerializer.Serializer.V40.DeserializeFromFile(dtFiles.Rows(i)("FullName"))
                    Else
                        ' The column text is round-tripped through XmlDocument, and its InnerXml
                        ' is what gets deserialized. If loading fails, the raw text is passed on
                        ' and any error comes from the deserializer instead, ending the import
                        ' through the outer Catch.
                        Dim XmlFromSAT As String
                        Try
                            Dim doc As XmlDocument = New XmlDocument
                            doc.LoadXml(dtFiles.Rows(i)("XML"))
                            XmlFromSAT = doc.InnerXml
                        Catch ex As Exception
                            XmlFromSAT = dtFiles.Rows(i)("XML")
                        End Try
                        objComprobante = CFDlibSerializer.Serializer.V40.Deserialize(XmlFromSAT)
                    End If


                    ' Same test-certificate rejection as for 3.3. It comes after deserialization,
                    ' so a file that cannot be deserialized ends the import before reaching this
                    ' check.
                    If DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString()(0) = "2" Then
                        rowLogsError = bookLogsError.Data.NewRow()
                        rowLogsError("Fecha") = Date.Now
                        rowLogsError("UsuarioError") = gUsuario.Login
                        rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                        rowLogsError("Causa") = "Recino modo Prueba"
                        bookLogsError.AddRow(rowLogsError)
                        Continue For
                    End If

                    'HEADER
                    rowReciboNomina = bookReciboNomina.Data.NewRow()

                    ' Header columns are filled as in the 3.3 branch, but TipoRelacion and
                    ' CfdiRelacionadoUUID are not set for 4.0 receipts.
                    rowReciboNomina("Version") = objComprobante.Version
                    rowReciboNomina("Serie") = objComprobante.Serie
                    rowReciboNomina("Folio") = objComprobante.Folio
                    rowReciboNomina("Fecha") = objComprobante.Fecha
                    rowReciboNomina("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowReciboNomina("SATSello") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("SelloSAT").ToString()
                    rowReciboNomina("NoCertificado") = objComprobante.NoCertificado
                    rowReciboNomina("FechaTimbrado") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString()
                    rowReciboNomina("Subtotal") = objComprobante.SubTotal
                    rowReciboNomina("Descuento") = objComprobante.Descuento
                    rowReciboNomina("Total") = objComprobante.Total
                    rowReciboNomina("Moneda") = objComprobante.Moneda
                    rowReciboNomina("TipodeCambio") = objComprobante.TipoCambio
                    rowReciboNomina("TipoComprobante") = objComprobante.TipoDeComprobante
                    rowReciboNomina("MetodoPago") = objComprobante.MetodoPago
                    rowReciboNomina("LugarExpedicion") = objComprobante.LugarExpedicion

                    rowReciboNomina("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowReciboNomina("EmisorRazonSocial") = objComprobante.Emisor.Nombre
                    rowReciboNomina("RegimenFiscal") = objComprobante.Emisor.RegimenFiscal

                    rowReciboNomina("ReceptorRFC") = objComprobante.Receptor.Rfc
                    rowReciboNomina("Nombre") = objComprobante.Receptor.Nombre
                    rowReciboNomina("UsoCFDI") = objComprobante.Receptor.UsoCFDI

                    Dim nameJoin As List(Of String) = New List(Of String)
                    Dim LenghtPosition As Integer = 0
                    If (Not objComprobante.Receptor.Nombre Is Nothing) Then

                        objComprobante.Receptor.Nombre = Regex.Replace(objComprobante.Receptor.Nombre, " {2,}", " ")
                        nameJoin.AddRange(objComprobante.Receptor.Nombre.Split(" "))
                        LenghtPosition = nameJoin.Count - 1

                        ' Same surname split as in the 3.3 branch: the last two words become
                        ' ApellidoP and ApellidoM, and the rest becomes SNombre.
                        If LenghtPosition > 0 Then
                            rowReciboNomina("ApellidoP") = nameJoin(LenghtPosition - 1)
                            rowReciboNomina("ApellidoM") = nameJoin(LenghtPosition)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            rowReciboNomina("SNombre") = String.Join(" ", nameJoin)
                        End If

                    End If

                    ' As in 3.3, only the last concept's values remain in the receipt row.
                    For Each objConceptos As CFDlibSerializer.Entities.Cfd40.ComprobanteConcepto In objComprobante.Conceptos
                        rowReciboNomina("ClaveProdServ") = objConceptos.ClaveProdServ
                        rowReciboNomina("Cantidad") = objConceptos.Cantidad
                        rowReciboNomina("ClaveUnidad") = objConceptos.ClaveUnidad
                        rowReciboNomina("Descripcion") = objConceptos.Descripcion
                        rowReciboNomina("ValorUnitario") = objConceptos.ValorUnitario
                        rowReciboNomina("Importe") = objConceptos.Importe
                    Next

                    ' Elements are picked by their prefix text, not by their namespace URI. A
                    ' nomina complement written with any other prefix produces no complement row
                    ' and no log entry.
                    Dim namespaceNomina As String = "nomina12" '' ****** Se considera que siempre se usara nomina12
                    Dim listanomina As XmlElement() = objComprobante.Complemento.Any


                    ' Each matching element becomes one complement row, so a receipt with two
                    ' nomina12 complements gets two ComplementoNomina rows, both linked to the
                    ' same receipt Fol_Act.
                    For Each elemento As XmlElement In listanomina
                        If elemento.Prefix.Equals(namespaceNomina) Then
                            Dim elementsEmisor As XmlNodeList = elemento.GetElementsByTagName(namespaceNomina & "Emisor")

                            rowComplemento = bookcomplemento.Data.NewRow()
                            rowComplemento("IdReciboNomina") = bookReciboNomina.Fol_Act

                            ' Attribute names are lowered before matching, so case differences are
                            ' ignored and unknown attributes are dropped. The three pay dates go
                            ' through DateTime.Parse, which throws on an unreadable value and ends
                            ' the whole import through the outer Catch.
                            For Each att As XmlAttribute In elemento.Attributes
                                Dim AttName As String = att.Name.ToLower()

                                Select Case AttName
                                    Case "version"
                                        rowComplemento("Version") = att.Value
                                    Case "tiponomina"
                                        rowComplemento("TipoNomina") = att.Value
                                    Case "fechapago"
                                        rowComplemento("FechaPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "fechainicialpago"
                                        rowComplemento("FechaInicialPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "fechafinalpago"
                                        rowComplemento("FechaFinalPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "numdiaspagados"
                                        rowComplemento("NumDiasPagados") = att.Value
                                    Case "totaldeducciones"
                                        rowComplemento("TotalDeducciones") = att.Value
                                    Case "totalpercepciones"
                                        rowComplemento("TotalPercepciones") = att.Value
                                    Case "totalotrospagos"
                                        rowComplemento("TotalOtrosPagos") = att.Value
                                End Select

                            Next

                            ' Direct children are dispatched by their qualified name, such as
                            ' nomina12:Receptor; children with any other name are ignored.
                            If elemento.HasChildNodes Then
                                For Each nodo As XmlNode In elemento.ChildNodes


                                    If nodo.Name.Equals(namespaceNomina & ":Emisor") Then
                                        For Each att As XmlAttribute In nodo.Attributes
                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "registropatronal"
                                                    rowComplemento("RegistroPatronal") = att.Value
                                            End Select
                                        Next
                                        'Procesar Nodos Emisores
                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Receptor") Then

                                        ' Receptor values are copied as raw strings.
                                        ' FechaInicioRelLaboral therefore keeps the form found in
                                        ' the XML, unlike the yyyy-MM-dd formatting used in the
                                        ' 3.3 branch.
                                        For Each att As XmlAttribute In nodo.Attributes

                                            Dim AttName As String = att.Name.ToLower

                                            Select Case AttName

                                                Case "Curp".ToLower
                                                    rowComplemento("Curp") = att.Value
                                                Case "NumSeguridadSocial".ToLower
                                                    rowComplemento("NumSeguridadSocial") = att.Value
                                                Case "FechaInicioRelLaboral".ToLower
                                                    rowComplemento("FechaInicioRelLaboral") = att.Value
                                                Case "Antiguedad".ToLower
                                                    'Error en SAT su nombre
                                                    rowComplemento("Antiguedad") = att.Value
                                                ' Either spelling fills the same Antiguedad column;
                                                ' if both appear, the attribute that comes later
                                                ' wins.
                                                Case "Antigüedad".ToLower
                                                    rowComplemento("Antiguedad") = att.Value
                                                Case "TipoContrato".ToLower
                                                    rowComplemento("TipoContrato") = att.Value
                                                Case "Sindicalizado".ToLower
                                                    rowComplemento("Sindicalizado") = att.Value
                                                Case "TipoJornada".ToLower
                                                    rowComplemento("TipoJornada") = att.Value
                                                Case "TipoRegimen".ToLower
                                                    rowComplemento("TipoRegimen") = att.Value
                                                Case "NumEmpleado".ToLower
                                                    rowComplemento("NumEmpleado") = att.Value
                                                Case "Departamento".ToLower
                                                    rowComplemento("Departamento") = att.Value
                                                Case "Puesto".ToLower
                                                    rowComplemento("Puesto") = att.Value
                                                Case "RiesgoPuesto".ToLower
                                                    rowComplemento("RiesgoPuesto") = att.Value
                                                Case "SalarioBaseCotApor".ToLower
                                                    rowComplemento("SalarioBaseCotApor") = att.Value
                                                Case "SalarioDiarioIntegrado".ToLower
                                                    rowComplemento("SalarioDiarioIntegrado") = att.Value
                                                Case "PeriodicidadPago".ToLower
                                                    rowComplemento("PeriodicidadPago") = att.Value
                                                Case "ClaveEntFed".ToLower
                                                    rowComplemento("ClaveEntFed") = att.Value
                                                    ' The receipt also receives the trimmed ClaveEntFed,
                                                    ' so with several complements the last Receptor seen
                                                    ' sets it.
                                                    rowReciboNomina("ClaveEntFed") = att?.Value?.Trim()
                                                Case "Banco".ToLower
                                                    rowComplemento("Banco") = att.Value
                                                Case "CuentaBancaria".ToLower
                                                    rowComplemento("CuentaBancaria") = att.Value
                                            End Select

                                        Next

                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Percepciones") Then

                                        ' Group totals default to "0" when the Percepciones node
                                        ' lacks them, and they are copied onto each perception row
                                        ' of the group.
                                        Dim TotalSueldos As String = "0"
                                        Dim TotalGravado As String = "0"
                                        Dim TotalExento As String = "0"

                                        For Each att As XmlAttribute In nodo.Attributes
                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "TotalSueldos".ToLower
                                                    TotalSueldos = att.Value
                                                Case "TotalGravado".ToLower
                                                    TotalGravado = att.Value
                                                Case "TotalExento".ToLower
                                                    TotalExento = att.Value
                                            End Select
                                        Next

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS PERCEPCION
                                            For Each nPercepcion As XmlNode In nodo.ChildNodes
                                                ' Any child with an attribute collection becomes a
                                                ' perception row, whatever its element name.
                                                ' XmlNode.Attributes is Nothing for text and comment
                                                ' nodes, which are skipped.
                                                If nPercepcion.Attributes IsNot Nothing Then
                                                    rowPercepcionesNomina = bookPercepcionesNomina.Data.NewRow()
                                                    rowPercepcionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act


                                                    rowPercepcionesNomina("TotalSueldos") = TotalSueldos
                                                    rowPercepcionesNomina("TotalGravado") = TotalGravado
                                                    rowPercepcionesNomina("TotalExento") = TotalExento

                                                    For Each attr As XmlAttribute In nPercepcion.Attributes
                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName
                                                            Case "TipoPercepcion".ToLower
                                                                rowPercepcionesNomina("TipoPercepcion") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowPercepcionesNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowPercepcionesNomina("Concepto") = attr.Value
                                                            Case "ImporteGravado".ToLower
                                                                rowPercepcionesNomina("ImporteGravado") = attr.Value
                                                            Case "ImporteExento".ToLower
                                                                rowPercepcionesNomina("ImporteExento") = attr.Value
                                                        End Select
                                                    Next
                                                    bookPercepcionesNomina.AddRow(rowPercepcionesNomina)
                                                End If
                                            Next
                                        End If



                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Deducciones") Then

                                        ' Deduction totals likewise default to "0" and are
                                        ' repeated on every deduction row of the group.
                                        Dim TotalOtrasDeducciones As String = "0"
                                        Dim TotalImpuestosRetenidos As String = "0"

                                        For Each att As XmlAttribute In nodo.Attributes

                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "TotalOtrasDeducciones".ToLower
                                                    TotalOtrasDeducciones = att.Value
                                                Case "TotalImpuestosRetenidos".ToLower
                                                    TotalImpuestosRetenidos = att.Value
                                            End Select
                                        Next

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS DEDUCCIONES
                                            For Each nDeduccion As XmlNode In nodo.ChildNodes
                                                If nDeduccion.Attributes IsNot Nothing Then

                                                    rowDeduccionesNomina = bookDeduccionesNomina.Data.NewRow()
                                                    rowDeduccionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                                    rowDeduccionesNomina("TotalImpuestosRetenidos") = TotalImpuestosRetenidos
                                                    rowDeduccionesNomina("TotalOtrasDeducciones") = TotalOtrasDeducciones

                                                    For Each attr As XmlAttribute In nDeduccion.Attributes()
                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName
                                                            Case "TipoDeduccion".ToLower
                                                                rowDeduccionesNomina("TipoDeduccion") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowDeduccionesNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowDeduccionesNomina("Concepto") = attr.Value
                                                            Case "Importe".ToLower
                                                                rowDeduccionesNomina("Importe") = attr.Value
                                                        End Select
                                                    Next
                                                    bookDeduccionesNomina.AddRow(rowDeduccionesNomina)
                                                End If
                                            Next
                                        End If

                                    ElseIf nodo.Name.Equals(namespaceNomina & ":OtrosPagos") Then

                                        If nodo.HasChildNodes Then
                                            For Each nOtrosPagos As XmlNode In nodo.ChildNodes
                                                ' Here the row is created before the Attributes
                                                ' check. A child without attributes still yields an
                                                ' OtrosPagos row holding only IdComplementoNomina
                                                ' and any SubsidioCausado found beneath it.
                                                rowOtrosPagosNomina = bookOtrosPagosNomina.Data.NewRow
                                                rowOtrosPagosNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                                'BUSCAR NODOS DEDUCCIONES OTROS PAGOS

                                                If nOtrosPagos.Attributes IsNot Nothing Then
                                                    For Each attr As XmlAttribute In nOtrosPagos.Attributes

                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName
                                                            Case "TipoOtroPago".ToLower
                                                                rowOtrosPagosNomina("TipoOtroPago") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowOtrosPagosNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowOtrosPagosNomina("Concepto") = attr.Value
                                                            Case "Importe".ToLower
                                                                rowOtrosPagosNomina("Importe") = attr.Value
                                                        End Select
                                                    Next

                                                End If

                                                If nOtrosPagos.HasChildNodes Then
                                                    ' SubsidioCausado is taken from any grandchild
                                                    ' carrying that attribute; the grandchild's element
                                                    ' name is not checked.
                                                    For Each nOtrosPagosSubsidioEmpleo As XmlNode In nOtrosPagos.ChildNodes
                                                        If nOtrosPagosSubsidioEmpleo.Attributes IsNot Nothing Then
                                                            For Each attr As XmlAttribute In nOtrosPagosSubsidioEmpleo.Attributes

                                                                If attr.Name.ToLower = "SubsidioCausado".ToLower Then
                                                                    rowOtrosPagosNomina("SubsidioCausado") = attr.Value
                                                                End If
                                                            Next

                                                        End If
                                                    Next
                                                End If

                                                bookOtrosPagosNomina.AddRow(rowOtrosPagosNomina)
                                            Next

                                        End If


                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Incapacidades") Then

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS INCAPACIDADES
                                            For Each nIncapacidad As XmlNode In nodo.ChildNodes


                                                ' One incapacity row per child node, filled from
                                                ' TipoIncapacidad, DiasIncapacidad and
                                                ' ImporteMonetario matched case-insensitively.
                                                rowIncapacidadesNomina = bookIncapacidadesNomina.Data.NewRow()
                                                rowIncapacidadesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act

                                                For Each attr As XmlAttribute In nIncapacidad.Attributes()
                                                    Dim attName As String = attr.Name.ToLower
                                                    Select Case attName
                                                        Case "TipoIncapacidad".ToLower
                                                            rowIncapacidadesNomina("TipoIncapacidad") = attr.Value
                                                        Case "DiasIncapacidad".ToLower
                                                            rowIncapacidadesNomina("DiasIncapacidad") = attr.Value
                                                        Case "ImporteMonetario".ToLower
                                                            rowIncapacidadesNomina("ImporteMonetario") = attr.Value
                                                    End Select
                                                Next


                                                bookIncapacidadesNomina.AddRow(rowIncapacidadesNomina)
                                            Next

                                        End If

                                    End If
                                Next
                            End If
                            ' The complement row is added only after every detail row has read
                            ' bookcomplemento.Fol_Act.
                            bookcomplemento.AddRow(rowComplemento)
                        End If

                    Next

                    'Copia
                    rowReciboNomina("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If


                    rowNominaXml = bookNominaXml.Data.NewRow()
                    rowNominaXml("IdReciboNomina") = bookReciboNomina.Fol_Act
                    rowNominaXml("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowNominaXml("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowNominaXml("XmlSat") = dtFiles.Rows(i)("XML")
                    rowNominaXml("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If


                    ' In this branch the receipt row is added before its NominaXml row, the
                    ' reverse of the 3.3 branch; NominaXml already read the receipt's Fol_Act
                    ' above.
                    bookReciboNomina.AddRow(rowReciboNomina)
                    bookNominaXml.AddRow(rowNominaXml)

                End If

                'Aqui se ejecutara la migraciones
                If bookReciboNomina.Data.Rows.Count = 2000 Then
                    ' A flush happens exactly when the receipt book holds 2000 rows. The batch of
                    ' all eight books is inserted together, whatever the other books hold, and the
                    ' books are rebuilt empty. With 4500 accepted receipts, inserts happen after
                    ' the 2000th and the 4000th, and the InsertBook after the loop writes the
                    ' remaining 500.
                    EstructureBookBal.InsertBook(ListaStruct)

                    'Eliminar para realizar un nuevo book
                    ListaStruct.Clear()
                    ListaStruct.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
                    ListaStruct.Add(New CLS_StructureBook_BAL("NominaXml", 1))

                    ' The local handles must be pointed at the new objects; without these Find
                    ' calls they would still reference the books just inserted.
                    bookReciboNomina = ListaStruct.Find(Function(item) item.BookName = "ReciboNomina")
                    bookcomplemento = ListaStruct.Find(Function(item) item.BookName = "ComplementoNomina")
                    bookDeduccionesNomina = ListaStruct.Find(Function(item) item.BookName = "DeduccionesNomina")
                    bookPercepcionesNomina = ListaStruct.Find(Function(item) item.BookName = "PercepcionesNomina")
                    bookOtrosPagosNomina = ListaStruct.Find(Function(item) item.BookName = "OtrosPagosNomina")
                    bookIncapacidadesNomina = ListaStruct.Find(Function(item) item.BookName = "IncapacidadesNomina")
                    bookLogsError = ListaStruct.Find(Function(item) item.BookName = "dbLogsErrorNomina")
                    bookNominaXml = ListaStruct.Find(Function(item) item.BookName = "NominaXml")

                    ' The freshly created books are also cleared before the next file is
                    ' processed.
                    bookReciboNomina.Data.Clear()
                    bookcomplemento.Data.Clear()
                    bookDeduccionesNomina.Data.Clear()
                    bookPercepcionesNomina.Data.Clear()
                    bookOtrosPagosNomina.Data.Clear()
                    bookIncapacidadesNomina.Data.Clear()
                    bookLogsError.Data.Clear()
                    bookNominaXml.Data.Clear()

                End If
            Next

            'Se inserta si hay registros sin migrar
            EstructureBookBal.InsertBook(ListaStruct)
            ' DropDuplicates runs once, after the last partial batch is inserted, so it follows
            ' every batch written by this call. FIN then carries ProcessAutomatic to the receiver.
            ImportNominaDal.DropDuplicates()

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigInvertInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})

        Catch ex As Exception
            ' Only the stack trace is written to the log file under logs\f in the current
            ' directory; the message goes into the rethrown exception or the ERROR event. Batches
            ' already inserted stay in the books, while rows buffered since the last flush are
            ' never inserted.
            CLS_EventLog.AppendToLogFile(String.Format("funcion getRecibos: error :{0}", ex.StackTrace), Path.Combine(Environment.CurrentDirectory, "logs\f"))

            ' In automatic mode the error propagates wrapped with the GetRecibos prefix; otherwise
            ' it is reported as ERROR and not rethrown.
            If ConfigInvertInfo.ProcessAutomatic Then
                Throw New Exception(String.Format("GetRecibos:{0}", ex.Message))
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub


    ''' <summary>
    ''' Variant of GetRecibos for tables that also carry a ClaveEntFed column, which sets the
    ''' receipt's ClaveEntFed for both versions. It does not truncate the books, sends no Init or
    ''' FIN event, and counts progress in countGlobalRows. It buffers every row until a single
    ''' InsertBook at the end. It catches corrupt XML per file, moves processed files when
    ''' configured, and destroys the input table on success.
    ''' </summary>
    Sub GetRecibosValidateAndImport(ByVal dtFiles As DataTable)
        ' Holds the UUID of the latest 4.0 receipt reached, so the error log can name it. It stays
        ' empty when only 3.3 files were processed.
        Dim UUID As String = String.Empty
        Try
            Dim EstructureBookBal As CLS_StructureBook_BAL = New CLS_StructureBook_BAL
            Dim ReciboBAL As CLS_ReciboBAL = New CLS_ReciboBAL

            'LOAD Lista por reporte           
            If Not ConfigInvertInfo.Origin.Equals("XML") Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos..."})
            End If

            ' The same eight books as in GetRecibos, built with a collection initializer. They are
            ' never rebuilt during this call, so all rows stay in memory until the end.
            Dim ListaStruct As List(Of CLS_StructureBook_BAL) = New List(Of CLS_StructureBook_BAL) From {New CLS_StructureBook_BAL("ReciboNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("ComplementoNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("DeduccionesNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("PercepcionesNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("OtrosPagosNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("IncapacidadesNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("dbLogsErrorNomina", 1),
                                                                                                         New CLS_StructureBook_BAL("NominaXml", 1)}

            Dim bookReciboNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "ReciboNomina")
            Dim bookcomplemento As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "ComplementoNomina")
            Dim bookDeduccionesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "DeduccionesNomina")
            Dim bookPercepcionesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "PercepcionesNomina")
            Dim bookOtrosPagosNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "OtrosPagosNomina")
            Dim bookIncapacidadesNomina As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "IncapacidadesNomina")
            Dim bookLogsError As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "dbLogsErrorNomina")
            Dim bookNominaXml As CLS_StructureBook_BAL = ListaStruct.Find(Function(item) item.BookName = "NominaXml")

            For i As Integer = 0 To dtFiles.Rows.Count - 1
                Dim rowReciboNomina As DataRow
                Dim rowComplemento As DataRow
                Dim rowDeduccionesNomina As DataRow
                Dim rowPercepcionesNomina As DataRow
                Dim rowOtrosPagosNomina As DataRow
                Dim rowIncapacidadesNomina As DataRow
                Dim rowLogsError As DataRow
                Dim rowNominaXml As DataRow

                ' Incremented before the skip checks, so rows that are skipped still advance the
                ' reported count.
                countGlobalRows += 1
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Process", .StrValue = dtFiles.Rows(i)("Name"), .IntValue = countGlobalRows})

                If dtFiles.Rows(i)("XML") Is System.DBNull.Value Then
                    Continue For
                End If

                'Capturamos XML
                Dim DocumentXMLTEXT As String = String.Empty

                If ConfigInvertInfo.Origin.Equals("XML") Then
                    DocumentXMLTEXT = CLS_ImportCFDBAL.ReadTextFile(dtFiles.Rows(i)("FullName"), Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                Else
                    DocumentXMLTEXT = dtFiles.Rows(i)("XML").Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                End If

                Dim DsXmlSerie As DataSet = New DataSet
                ' Unlike GetRecibos, the parse comes before the type check and is guarded.
                ' Malformed XML is logged as ContenidoXMLCorrupto, and the loop moves to the next
                ' row instead of aborting.
                Try
                    DsXmlSerie.ReadXml(New System.IO.StringReader(DocumentXMLTEXT))
                Catch ex As Exception
                    rowLogsError = bookLogsError.Data.NewRow()
                    rowLogsError("Fecha") = Date.Now
                    rowLogsError("UsuarioError") = gUsuario.Login
                    rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                    rowLogsError("Causa") = "ContenidoXMLCorrupto"
                    bookLogsError.LoadDataRow(rowLogsError)

                    Continue For
                End Try

                ' The substring check for type N follows the parse, so a non-payroll file that is
                ' also malformed is logged as corrupt rather than as TipoComprobante.
                If Not DocumentXMLTEXT.Contains("TipoDeComprobante=""N""") Then

                    rowLogsError = bookLogsError.Data.NewRow
                    rowLogsError("Fecha") = Date.Now
                    rowLogsError("UsuarioError") = gUsuario.Login
                    rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                    rowLogsError("Causa") = "TipoComprobante"
                    bookLogsError.LoadDataRow(rowLogsError)
                    Continue For
                End If

                'Validamos version de la nomina 
                If DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "3.3" Then

                    ' Version 3.3 path, mapped as in GetRecibos. Versions 2.2 and 3.2 have no
                    ' branch here and, like any other unmatched version, add no rows.
                    Dim objComprobante As New Comprobante

                    If ConfigInvertInfo.Origin.Equals("XML") Then
                        objComprobante = objComprobante.LoadFromFile(dtFiles.Rows(i)("FullName"))
                    Else
                        objComprobante = objComprobante.Deserialize(dtFiles.Rows(i)("XML"))

                    End If

                    'Test
                    If DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString()(0) = "2" Then
                        rowLogsError = bookLogsError.Data.NewRow()
                        rowLogsError("Fecha") = Date.Now
                        rowLogsError("UsuarioError") = gUsuario.Login
                        rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                        rowLogsError("Causa") = "Recibo Modo Prueba"
                        bookLogsError.LoadDataRow(rowLogsError)
                        Continue For
                    End If

                    'Obtener encabezados de reporte.
                    rowReciboNomina = bookReciboNomina.Data.NewRow()

                    rowReciboNomina("Version") = objComprobante.Version
                    rowReciboNomina("Serie") = objComprobante.Serie
                    rowReciboNomina("Folio") = objComprobante.Folio
                    rowReciboNomina("Fecha") = objComprobante.Fecha
                    rowReciboNomina("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowReciboNomina("SATSello") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("SelloSAT").ToString()
                    rowReciboNomina("NoCertificado") = objComprobante.NoCertificado
                    rowReciboNomina("FechaTimbrado") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString()
                    rowReciboNomina("Subtotal") = objComprobante.SubTotal
                    rowReciboNomina("Descuento") = objComprobante.Descuento
                    rowReciboNomina("Total") = objComprobante.Total
                    rowReciboNomina("Moneda") = objComprobante.Moneda
                    rowReciboNomina("TipodeCambio") = objComprobante.TipoCambio
                    rowReciboNomina("TipoComprobante") = objComprobante.TipoDeComprobante
                    rowReciboNomina("MetodoPago") = objComprobante.MetodoPago
                    rowReciboNomina("LugarExpedicion") = objComprobante.LugarExpedicion
                    ' The receipt's ClaveEntFed comes from the input table's ClaveEntFed column,
                    ' so dtFiles must have that column. A missing column makes the DataRow indexer
                    ' throw ArgumentException, which ends the whole call.
                    rowReciboNomina("ClaveEntFed") = dtFiles.Rows(i)("ClaveEntFed")

                    If Not objComprobante.CfdiRelacionados Is Nothing Then

                        rowReciboNomina("TipoRelacion") = objComprobante.CfdiRelacionados.TipoRelacion
                        Dim CadenaUuid As String = String.Empty

                        For Each objCfdiRelacionado As ComprobanteCfdiRelacionadosCfdiRelacionado In objComprobante.CfdiRelacionados.CfdiRelacionado
                            CadenaUuid += IIf(CadenaUuid.Length > 0, ",", "")
                            CadenaUuid += objCfdiRelacionado.UUID
                        Next
                        rowReciboNomina("CfdiRelacionadoUUID") = CadenaUuid

                    End If

                    rowReciboNomina("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowReciboNomina("EmisorRazonSocial") = objComprobante.Emisor.Nombre
                    rowReciboNomina("RegimenFiscal") = objComprobante.Emisor.RegimenFiscal

                    rowReciboNomina("ReceptorRFC") = objComprobante.Receptor.Rfc
                    rowReciboNomina("Nombre") = objComprobante.Receptor.Nombre
                    rowReciboNomina("UsoCFDI") = objComprobante.Receptor.UsoCFDI

                    Dim nameJoin As List(Of String) = New List(Of String)
                    Dim LenghtPosition As Integer = 0
                    If (Not objComprobante.Receptor.Nombre Is Nothing) Then

                        objComprobante.Receptor.Nombre = Regex.Replace(objComprobante.Receptor.Nombre, " {2,}", " ")
                        nameJoin.AddRange(objComprobante.Receptor.Nombre.Split(" "))
                        LenghtPosition = nameJoin.Count - 1

                        If LenghtPosition > 0 Then
                            rowReciboNomina("ApellidoP") = nameJoin(LenghtPosition - 1)
                            rowReciboNomina("ApellidoM") = nameJoin(LenghtPosition)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            rowReciboNomina("SNombre") = String.Join(" ", nameJoin)
                        End If

                    End If

                    For Each objConceptos As ComprobanteConcepto In objComprobante.Conceptos
                        rowReciboNomina("ClaveProdServ") = objConceptos.ClaveProdServ
                        rowReciboNomina("Cantidad") = objConceptos.Cantidad
                        rowReciboNomina("ClaveUnidad") = objConceptos.ClaveUnidad
                        rowReciboNomina("Descripcion") = objConceptos.Descripcion
                        rowReciboNomina("ValorUnitario") = objConceptos.ValorUnitario
                        rowReciboNomina("Importe") = objConceptos.Importe
                    Next

                    'Estructura del complemento nomina
                    Dim ComplementoNominaList As List(Of NominaEntity) = ReciboBAL.CreateNomina12Object3_3_List(DsXmlSerie, objComprobante)

                    ' Same complement mapping as in GetRecibos; the only difference is that the
                    ' Receptor's ClaveEntFed goes to the complement row only.
                    For Each n As NominaEntity In ComplementoNominaList
                        rowComplemento = bookcomplemento.Data.NewRow()
                        rowComplemento("IdReciboNomina") = bookReciboNomina.Fol_Act
                        rowComplemento("Version") = n.Version
                        rowComplemento("TipoNomina") = n.TipoNomina
                        rowComplemento("FechaPago") = n.FechaPago.ToString("yyyy-MM-dd")
                        rowComplemento("FechaInicialPago") = n.FechaInicialPago.ToString("yyyy-MM-dd")
                        rowComplemento("FechaFinalPago") = n.FechaFinalPago.ToString("yyyy-MM-dd")
                        rowComplemento("NumDiasPagados") = n.NumDiasPagados
                        rowComplemento("TotalDeducciones") = n.TotalDeducciones
                        rowComplemento("TotalPercepciones") = n.TotalPercepciones
                        rowComplemento("TotalOtrosPagos") = n.TotalOtrosPagos

                        If Not n.Emisor Is Nothing Then
                            rowComplemento("RegistroPatronal") = n.Emisor.RegistroPatronal
                        End If

                        If (Not n.Receptor Is Nothing) Then

                            rowComplemento("Curp") = n.Receptor.Curp
                            rowComplemento("NumSeguridadSocial") = n.Receptor.NumSeguridadSocial
                            rowComplemento("FechaInicioRelLaboral") = n.Receptor.FechaInicioRelLaboral.ToString("yyyy-MM-dd")
                            rowComplemento("Antiguedad") = n.Receptor.Antigüedad
                            rowComplemento("TipoContrato") = n.Receptor.TipoContrato
                            rowComplemento("Sindicalizado") = n.Receptor.Sindicalizado
                            rowComplemento("TipoJornada") = n.Receptor.TipoJornada
                            rowComplemento("TipoRegimen") = n.Receptor.TipoRegimen
                            rowComplemento("NumEmpleado") = n.Receptor.NumEmpleado
                            rowComplemento("Departamento") = n.Receptor.Departamento
                            rowComplemento("Puesto") = n.Receptor.Puesto
                            If Not n.Receptor.RiesgoPuesto Is Nothing Then
                                rowComplemento("RiesgoPuesto") = n.Receptor.RiesgoPuesto
                            End If

                            rowComplemento("SalarioBaseCotApor") = n.Receptor.SalarioBaseCotApor
                            rowComplemento("SalarioDiarioIntegrado") = n.Receptor.SalarioDiarioIntegrado
                            rowComplemento("PeriodicidadPago") = n.Receptor.PeriodicidadPago
                            ' Written to the complement row alone; the receipt row already took
                            ' its ClaveEntFed from dtFiles.
                            rowComplemento("ClaveEntFed") = n.Receptor.ClaveEntFed
                            rowComplemento("Banco") = n.Receptor.Banco
                            rowComplemento("CuentaBancaria") = n.Receptor.CuentaBancaria

                        End If

                        'IMPORTAR INCAPACIDADES
                        If Not n.Incapacidades Is Nothing Then

                            For Each incapacidad As IncapacidadEntity In n.Incapacidades
                                rowIncapacidadesNomina = bookIncapacidadesNomina.Data.NewRow()
                                rowIncapacidadesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowIncapacidadesNomina("TipoIncapacidad") = incapacidad.TipoIncapacidad
                                rowIncapacidadesNomina("DiasIncapacidad") = incapacidad.DiasIncapacidad
                                rowIncapacidadesNomina("ImporteMonetario") = incapacidad.ImporteMonetario
                                bookIncapacidadesNomina.LoadDataRow(rowIncapacidadesNomina)
                            Next
                        End If

                        'Proceso deducciones y guardar a base de datos.
                        If Not n.Deducciones Is Nothing Then

                            For Each deduciones As DeduccionEntity In n.Deducciones.Deducciones

                                rowDeduccionesNomina = bookDeduccionesNomina.Data.NewRow()

                                rowDeduccionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowDeduccionesNomina("TotalImpuestosRetenidos") = n.Deducciones.TotalImpuestosRetenidos
                                rowDeduccionesNomina("TotalOtrasDeducciones") = n.Deducciones.TotalOtrasDeducciones
                                rowDeduccionesNomina("TipoDeduccion") = deduciones.TipoDeduccion
                                rowDeduccionesNomina("Clave") = deduciones.Clave
                                rowDeduccionesNomina("Concepto") = deduciones.Concepto
                                rowDeduccionesNomina("Importe") = deduciones.Importe
                                bookDeduccionesNomina.LoadDataRow(rowDeduccionesNomina)
                            Next
                        End If

                        'PROCESO DE PERCEPCIONES
                        If Not n.Percepciones Is Nothing Then

                            For Each percepciones As PercepcionEntity In n.Percepciones.Percepciones
                                rowPercepcionesNomina = bookPercepcionesNomina.Data.NewRow()
                                rowPercepcionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowPercepcionesNomina("TotalSueldos") = n.Percepciones.TotalSueldos
                                rowPercepcionesNomina("TotalGravado") = n.Percepciones.TotalGravado
                                rowPercepcionesNomina("TotalExento") = n.Percepciones.TotalExento
                                rowPercepcionesNomina("TipoPercepcion") = percepciones.TipoPercepcion
                                rowPercepcionesNomina("Clave") = percepciones.Clave
                                rowPercepcionesNomina("Concepto") = percepciones.Concepto
                                rowPercepcionesNomina("ImporteGravado") = percepciones.ImporteGravado
                                rowPercepcionesNomina("ImporteExento") = percepciones.ImporteExento
                                bookPercepcionesNomina.LoadDataRow(rowPercepcionesNomina)


                            Next
                        End If
                        'PROCESO DE OTROS PAGOS

                        If Not n.OtrosPagos Is Nothing Then
                            For Each otrospagos As OtroPagoEntity In n.OtrosPagos
                                rowOtrosPagosNomina = bookOtrosPagosNomina.Data.NewRow
                                rowOtrosPagosNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                rowOtrosPagosNomina("TipoOtroPago") = otrospagos.TipoOtroPago
                                rowOtrosPagosNomina("Clave") = otrospagos.Clave
                                rowOtrosPagosNomina("Concepto") = otrospagos.Concepto
                                rowOtrosPagosNomina("Importe") = otrospagos.Importe

                                If Not otrospagos.SubsidioAlEmpleo Is Nothing Then
                                    rowOtrosPagosNomina("SubsidioCausado") = otrospagos.SubsidioAlEmpleo.SubsidioCausado
                                End If

                                bookOtrosPagosNomina.LoadDataRow(rowOtrosPagosNomina)
                            Next
                        End If
                        bookcomplemento.LoadDataRow(rowComplemento)
                    Next

                    'Copia
                    rowReciboNomina("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If

                    ' NominaXml keeps the XML column value with the receipt's Fol_Act, issuer RFC,
                    ' UUID and cancel flag, as in GetRecibos.
                    rowNominaXml = bookNominaXml.Data.NewRow()
                    rowNominaXml("IdReciboNomina") = bookReciboNomina.Fol_Act
                    rowNominaXml("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowNominaXml("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowNominaXml("XmlSat") = dtFiles.Rows(i)("XML")
                    rowNominaXml("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If

                    bookReciboNomina.LoadDataRow(rowReciboNomina)
                    bookNominaXml.LoadDataRow(rowNominaXml)
                End If
                'End 3.3

                'Version nomina 4.0
                If DsXmlSerie.Tables("Comprobante").Rows(0)("Version").ToString() = "4.0" Then
                    ' Captured before deserialization, so any exception from this point on is
                    ' logged together with this UUID.
                    UUID = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()

                    Dim objComprobante As New CFDlibSerializer.Entities.Cfd40.Comprobante

                    If ConfigInvertInfo.Origin.Equals("XML") Then
                        objComprobante = CFDlibSerializer.Serializer.V40.DeserializeFromFile(dtFiles.Rows(i)("FullName"))
                    Else
                        Dim XmlFromSAT As String
                        Try
                            Dim doc As XmlDocument = New XmlDocument
                            doc.LoadXml(dtFiles.Rows(i)("XML"))
                            XmlFromSAT = doc.InnerXml
                        Catch ex As Exception
                            XmlFromSAT = dtFiles.Rows(i)("XML")
                        End Try
                        objComprobante = CFDlibSerializer.Serializer.V40.Deserialize(XmlFromSAT)
                    End If

                    'Test
                    If DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString()(0) = "2" Then
                        ' The Causa text here differs from the one used in this method's 3.3
                        ' branch, so anything filtering dbLogsErrorNomina by Causa has to match
                        ' both.
                        rowLogsError = bookLogsError.Data.NewRow()
                        rowLogsError("Fecha") = Date.Now
                        rowLogsError("UsuarioError") = gUsuario.Login
                        rowLogsError("NombreArchivo") = dtFiles.Rows(i)("Name")
                        rowLogsError("Causa") = "Recino modo Prueba"
                        bookLogsError.AddRow(rowLogsError)
                        Continue For
                    End If

                    'Obtener encabezados de reporte.
                    rowReciboNomina = bookReciboNomina.Data.NewRow()

                    rowReciboNomina("Version") = objComprobante.Version
                    rowReciboNomina("Serie") = objComprobante.Serie
                    rowReciboNomina("Folio") = objComprobante.Folio
                    rowReciboNomina("Fecha") = objComprobante.Fecha
                    rowReciboNomina("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowReciboNomina("SATSello") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("SelloSAT").ToString()
                    rowReciboNomina("NoCertificado") = objComprobante.NoCertificado
                    rowReciboNomina("FechaTimbrado") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString()
                    rowReciboNomina("Subtotal") = objComprobante.SubTotal
                    rowReciboNomina("Descuento") = objComprobante.Descuento
                    rowReciboNomina("Total") = objComprobante.Total
                    rowReciboNomina("Moneda") = objComprobante.Moneda
                    rowReciboNomina("TipodeCambio") = objComprobante.TipoCambio
                    rowReciboNomina("TipoComprobante") = objComprobante.TipoDeComprobante
                    rowReciboNomina("MetodoPago") = objComprobante.MetodoPago
                    rowReciboNomina("LugarExpedicion") = objComprobante.LugarExpedicion
                    ' ClaveEntFed again comes from the input table; the Receptor attribute below
                    ' fills only the complement row.
                    rowReciboNomina("ClaveEntFed") = dtFiles.Rows(i)("ClaveEntFed")

                    rowReciboNomina("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowReciboNomina("EmisorRazonSocial") = objComprobante.Emisor.Nombre
                    rowReciboNomina("RegimenFiscal") = objComprobante.Emisor.RegimenFiscal

                    rowReciboNomina("ReceptorRFC") = objComprobante.Receptor.Rfc
                    rowReciboNomina("Nombre") = objComprobante.Receptor.Nombre
                    rowReciboNomina("UsoCFDI") = objComprobante.Receptor.UsoCFDI

                    Dim nameJoin As List(Of String) = New List(Of String)
                    Dim LenghtPosition As Integer = 0

                    If (Not objComprobante.Receptor.Nombre Is Nothing) Then

                        objComprobante.Receptor.Nombre = Regex.Replace(objComprobante.Receptor.Nombre, " {2,}", " ")
                        nameJoin.AddRange(objComprobante.Receptor.Nombre.Split(" "))
                        LenghtPosition = nameJoin.Count - 1

                        If LenghtPosition > 0 Then
                            rowReciboNomina("ApellidoP") = nameJoin(LenghtPosition - 1)
                            rowReciboNomina("ApellidoM") = nameJoin(LenghtPosition)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            nameJoin.RemoveAt(LenghtPosition - 1)
                            rowReciboNomina("SNombre") = String.Join(" ", nameJoin)
                        End If

                    End If

                    For Each objConceptos As CFDlibSerializer.Entities.Cfd40.ComprobanteConcepto In objComprobante.Conceptos
                        rowReciboNomina("ClaveProdServ") = objConceptos.ClaveProdServ
                        rowReciboNomina("Cantidad") = objConceptos.Cantidad
                        rowReciboNomina("ClaveUnidad") = objConceptos.ClaveUnidad
                        rowReciboNomina("Descripcion") = objConceptos.Descripcion
                        rowReciboNomina("ValorUnitario") = objConceptos.ValorUnitario
                        rowReciboNomina("Importe") = objConceptos.Importe
                    Next

                    Dim namespaceNomina As String = "nomina12"
                    Dim listanomina As XmlElement() = objComprobante.Complemento.Any

                    ' Complement parsing mirrors the 4.0 branch of GetRecibos: prefix match on
                    ' nomina12, lowered attribute names, and DateTime.Parse on the three pay
                    ' dates.
                    For Each elemento As XmlElement In listanomina
                        If elemento.Prefix.Equals(namespaceNomina) Then
                            Dim elementsEmisor As XmlNodeList = elemento.GetElementsByTagName(namespaceNomina & "Emisor")

                            rowComplemento = bookcomplemento.Data.NewRow()
                            rowComplemento("IdReciboNomina") = bookReciboNomina.Fol_Act

                            For Each att As XmlAttribute In elemento.Attributes
                                Dim AttName As String = att.Name.ToLower()

                                Select Case AttName
                                    Case "version"
                                        rowComplemento("Version") = att.Value
                                    Case "tiponomina"
                                        rowComplemento("TipoNomina") = att.Value
                                    Case "fechapago"
                                        rowComplemento("FechaPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "fechainicialpago"
                                        rowComplemento("FechaInicialPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "fechafinalpago"
                                        rowComplemento("FechaFinalPago") = DateTime.Parse(att.Value).ToString("yyyy-MM-dd")
                                    Case "numdiaspagados"
                                        rowComplemento("NumDiasPagados") = att.Value
                                    Case "totaldeducciones"
                                        rowComplemento("TotalDeducciones") = att.Value
                                    Case "totalpercepciones"
                                        rowComplemento("TotalPercepciones") = att.Value
                                    Case "totalotrospagos"
                                        rowComplemento("TotalOtrosPagos") = att.Value
                                End Select

                            Next

                            If elemento.HasChildNodes Then
                                For Each nodo As XmlNode In elemento.ChildNodes

                                    If nodo.Name.Equals(namespaceNomina & ":Emisor") Then

                                        For Each att As XmlAttribute In nodo.Attributes
                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "registropatronal"
                                                    rowComplemento("RegistroPatronal") = att.Value
                                            End Select
                                        Next

                                        'Procesar Nodos Emisores
                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Receptor") Then

                                        For Each att As XmlAttribute In nodo.Attributes

                                            Dim AttName As String = att.Name.ToLower

                                            Select Case AttName
                                                Case "Curp".ToLower
                                                    rowComplemento("Curp") = att.Value
                                                Case "NumSeguridadSocial".ToLower
                                                    rowComplemento("NumSeguridadSocial") = att.Value
                                                Case "FechaInicioRelLaboral".ToLower
                                                    rowComplemento("FechaInicioRelLaboral") = att.Value
                                                Case "Antiguedad".ToLower
                                                    'Error en SAT su nombre
                                                    rowComplemento("Antiguedad") = att.Value
                                                Case "Antigüedad".ToLower
                                                    rowComplemento("Antiguedad") = att.Value
                                                Case "TipoContrato".ToLower
                                                    rowComplemento("TipoContrato") = att.Value
                                                Case "Sindicalizado".ToLower
                                                    rowComplemento("Sindicalizado") = att.Value
                                                Case "TipoJornada".ToLower
                                                    rowComplemento("TipoJornada") = att.Value
                                                Case "TipoRegimen".ToLower
                                                    rowComplemento("TipoRegimen") = att.Value
                                                Case "NumEmpleado".ToLower
                                                    rowComplemento("NumEmpleado") = att.Value
                                                Case "Departamento".ToLower
                                                    rowComplemento("Departamento") = att.Value
                                                Case "Puesto".ToLower
                                                    rowComplemento("Puesto") = att.Value
                                                Case "RiesgoPuesto".ToLower
                                                    rowComplemento("RiesgoPuesto") = att.Value
                                                Case "SalarioBaseCotApor".ToLower
                                                    rowComplemento("SalarioBaseCotApor") = att.Value
                                                Case "SalarioDiarioIntegrado".ToLower
                                                    rowComplemento("SalarioDiarioIntegrado") = att.Value
                                                Case "PeriodicidadPago".ToLower
                                                    rowComplemento("PeriodicidadPago") = att.Value
                                                Case "ClaveEntFed".ToLower
                                                    rowComplemento("ClaveEntFed") = att.Value
                                                Case "Banco".ToLower
                                                    rowComplemento("Banco") = att.Value
                                                Case "CuentaBancaria".ToLower
                                                    rowComplemento("CuentaBancaria") = att.Value
                                            End Select

                                        Next

                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Percepciones") Then

                                        Dim TotalSueldos As String = "0"
                                        Dim TotalGravado As String = "0"
                                        Dim TotalExento As String = "0"

                                        For Each att As XmlAttribute In nodo.Attributes
                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "TotalSueldos".ToLower
                                                    TotalSueldos = att.Value
                                                Case "TotalGravado".ToLower
                                                    TotalGravado = att.Value
                                                Case "TotalExento".ToLower
                                                    TotalExento = att.Value
                                            End Select
                                        Next

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS PERCEPCION
                                            For Each nPercepcion As XmlNode In nodo.ChildNodes

                                                If nPercepcion.Attributes IsNot Nothing Then
                                                    rowPercepcionesNomina = bookPercepcionesNomina.Data.NewRow()
                                                    rowPercepcionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act

                                                    rowPercepcionesNomina("TotalSueldos") = TotalSueldos
                                                    rowPercepcionesNomina("TotalGravado") = TotalGravado
                                                    rowPercepcionesNomina("TotalExento") = TotalExento

                                                    For Each attr As XmlAttribute In nPercepcion.Attributes

                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName

                                                            Case "TipoPercepcion".ToLower
                                                                rowPercepcionesNomina("TipoPercepcion") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowPercepcionesNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowPercepcionesNomina("Concepto") = attr.Value
                                                            Case "ImporteGravado".ToLower
                                                                rowPercepcionesNomina("ImporteGravado") = attr.Value
                                                            Case "ImporteExento".ToLower
                                                                rowPercepcionesNomina("ImporteExento") = attr.Value

                                                        End Select
                                                    Next
                                                    bookPercepcionesNomina.AddRow(rowPercepcionesNomina)
                                                End If

                                            Next
                                        End If



                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Deducciones") Then
                                        Dim TotalOtrasDeducciones As String = "0"
                                        Dim TotalImpuestosRetenidos As String = "0"

                                        For Each att As XmlAttribute In nodo.Attributes

                                            Dim AttName As String = att.Name.ToLower
                                            Select Case AttName
                                                Case "TotalOtrasDeducciones".ToLower
                                                    TotalOtrasDeducciones = att.Value
                                                Case "TotalImpuestosRetenidos".ToLower
                                                    TotalImpuestosRetenidos = att.Value
                                            End Select
                                        Next

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS DEDUCCIONES
                                            For Each nDeduccion As XmlNode In nodo.ChildNodes
                                                If nDeduccion.Attributes IsNot Nothing Then

                                                    rowDeduccionesNomina = bookDeduccionesNomina.Data.NewRow()
                                                    rowDeduccionesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                                    rowDeduccionesNomina("TotalImpuestosRetenidos") = TotalImpuestosRetenidos
                                                    rowDeduccionesNomina("TotalOtrasDeducciones") = TotalOtrasDeducciones

                                                    For Each attr As XmlAttribute In nDeduccion.Attributes()
                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName
                                                            Case "TipoDeduccion".ToLower
                                                                rowDeduccionesNomina("TipoDeduccion") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowDeduccionesNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowDeduccionesNomina("Concepto") = attr.Value
                                                            Case "Importe".ToLower
                                                                rowDeduccionesNomina("Importe") = attr.Value
                                                        End Select
                                                    Next
                                                    bookDeduccionesNomina.AddRow(rowDeduccionesNomina)
                                                End If

                                            Next
                                        End If

                                    ElseIf nodo.Name.Equals(namespaceNomina & ":OtrosPagos") Then

                                        If nodo.HasChildNodes Then
                                            For Each nOtrosPagos As XmlNode In nodo.ChildNodes
                                                ' Here the row is created only for children with
                                                ' attributes, so text or comment nodes under
                                                ' OtrosPagos add no row.
                                                If nOtrosPagos.Attributes IsNot Nothing Then
                                                    rowOtrosPagosNomina = bookOtrosPagosNomina.Data.NewRow
                                                    rowOtrosPagosNomina("IdComplementoNomina") = bookcomplemento.Fol_Act
                                                    'BUSCAR NODOS DEDUCCIONES OTROS PAGOS
                                                    For Each attr As XmlAttribute In nOtrosPagos.Attributes

                                                        Dim attName As String = attr.Name.ToLower
                                                        Select Case attName
                                                            Case "TipoOtroPago".ToLower
                                                                rowOtrosPagosNomina("TipoOtroPago") = attr.Value
                                                            Case "Clave".ToLower
                                                                rowOtrosPagosNomina("Clave") = attr.Value
                                                            Case "Concepto".ToLower
                                                                rowOtrosPagosNomina("Concepto") = attr.Value
                                                            Case "Importe".ToLower
                                                                rowOtrosPagosNomina("Importe") = attr.Value
                                                        End Select
                                                    Next
                                                    If nOtrosPagos.HasChildNodes Then
                                                        For Each nOtrosPagosSubsidioEmpleo As XmlNode In nOtrosPagos.ChildNodes
                                                            If nOtrosPagosSubsidioEmpleo.Attributes IsNot Nothing Then
                                                                For Each attr As XmlAttribute In nOtrosPagosSubsidioEmpleo.Attributes

                                                                    If attr.Name.ToLower = "SubsidioCausado".ToLower Then
                                                                        rowOtrosPagosNomina("SubsidioCausado") = attr.Value
                                                                    End If
                                                                Next

                                                            End If
                                                        Next
                                                    End If

                                                    bookOtrosPagosNomina.AddRow(rowOtrosPagosNomina)
                                                End If
                                            Next

                                        End If


                                    ElseIf nodo.Name.Equals(namespaceNomina & ":Incapacidades") Then

                                        If nodo.HasChildNodes Then
                                            'BUSCAR NODOS INCAPACIDADES
                                            For Each nIncapacidad As XmlNode In nodo.ChildNodes


                                                rowIncapacidadesNomina = bookIncapacidadesNomina.Data.NewRow()
                                                rowIncapacidadesNomina("IdComplementoNomina") = bookcomplemento.Fol_Act

                                                For Each attr As XmlAttribute In nIncapacidad.Attributes()
                                                    Dim attName As String = attr.Name.ToLower
                                                    Select Case attName
                                                        Case "TipoIncapacidad".ToLower
                                                            rowIncapacidadesNomina("TipoIncapacidad") = attr.Value
                                                        Case "DiasIncapacidad".ToLower
                                                            rowIncapacidadesNomina("DiasIncapacidad") = attr.Value
                                                        Case "ImporteMonetario".ToLower
                                                            rowIncapacidadesNomina("ImporteMonetario") = attr.Value
                                                    End Select
                                                Next


                                                bookIncapacidadesNomina.AddRow(rowIncapacidadesNomina)
                                            Next

                                        End If

                                    End If
                                Next
                            End If
                            bookcomplemento.AddRow(rowComplemento)
                        End If

                    Next

                    'Copia
                    rowReciboNomina("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If

                    rowNominaXml = bookNominaXml.Data.NewRow()
                    rowNominaXml("IdReciboNomina") = bookReciboNomina.Fol_Act
                    rowNominaXml("EmisorRFC") = objComprobante.Emisor.Rfc
                    rowNominaXml("UUID") = DsXmlSerie.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString()
                    rowNominaXml("XmlSat") = dtFiles.Rows(i)("XML")
                    rowNominaXml("Cancelado") = dtFiles.Rows(i)("CANCELADO")

                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString()) Then
                        Dim Fecha_Cancelacion As DateTime = DateTime.Now
                        DateTime.TryParse((dtFiles.Rows(i)("FECHACANCELADO")), Fecha_Cancelacion)

                        rowReciboNomina("FechaCancelacion") = Fecha_Cancelacion.ToString("yyyy-MM-dd HH:mm")
                    End If

                    bookReciboNomina.AddRow(rowReciboNomina)
                    bookNominaXml.AddRow(rowNominaXml)

                End If

                'Si se esta haciendo migracion Por XML
                If ConfigInvertInfo.Origin.Equals("XML") Then
                    ' Moving runs only for files that passed every skip check above. Files that
                    ' ended with Continue For (null, corrupt, non-N or test-mode) stay in place,
                    ' while files with an unmatched version are still moved. The copy overwrites
                    ' any same-named file in OutputPath, and the source is deleted only after the
                    ' copy returns.
                    If ConfigInvertInfo.MoveFile Then
                        ' The target is OutputPath, the literal separator text and the bare file
                        ' name, so any subfolder structure under the source is flattened into
                        ' OutputPath.
                        System.IO.File.Copy(dtFiles.Rows(i)("FullName"), String.Format("{0}\\{1}", ConfigInvertInfo.OutputPath, dtFiles.Rows(i)("Name")), True)
                        If System.IO.File.Exists(dtFiles.Rows(i)("FullName")) Then
                            System.IO.File.Delete(dtFiles.Rows(i)("FullName"))
                        End If
                    End If
                End If
            Next

            'Se inserta si hay registros sin migrar
            EstructureBookBal.InsertBook(ListaStruct)
            ' Everything buffered is written with one InsertBook, then DropDuplicates runs, then
            ' the input table is destroyed. On an exception none of the buffered rows are inserted
            ' and dtFiles is left intact.
            ImportNominaDal.DropDuplicates()

            'Eliminar datatable
            DestroyDatatable(dtFiles)

        Catch ex As Exception
            ' The log line joins the last 4.0 UUID reached, the message and the stack trace with
            ' no separators between them.
            CLS_EventLog.AppendToLogFile("Error en getrecibosvalidateandimport uuid: " & UUID & ex.Message & ex.StackTrace, Path.Combine(Environment.CurrentDirectory, "logs\f"))

            If ConfigInvertInfo.ProcessAutomatic Then
                Throw New Exception(String.Format("GetRecibosValidateAndImport: {0}", ex.Message))
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Empties and disposes a DataTable and then forces a garbage collection with GC.Collect.
    ''' Passing Nothing does nothing.
    ''' </summary>
    Public Sub DestroyDatatable(ByVal dt As DataTable)
        If Not dt Is Nothing Then
            dt.Rows.Clear()
            For Each dtColumn As DataColumn In dt.Columns
                dtColumn.Dispose()
            Next

            dt.Columns.Clear()
            dt.Dispose()
            ' dt is passed ByVal, so this clears only the parameter; the caller still holds a
            ' reference to the emptied, disposed table.
            dt = Nothing
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Public forwarder to ImportNominaDal.DropDuplicates. Both import methods call the data layer
    ''' directly after their final insert, so this is for callers outside them.
    ''' </summary>
    Sub DropDuplicates()
        ImportNominaDal.DropDuplicates()
    End Sub

    ''' <summary>
    ''' Moves every subdirectory of OutputPath\keyDirectorio up one level into OutputPath, and only
    ''' when Origin is "XML" and MoveFile is set. Directory.Move throws if a directory of the same
    ''' name already exists there, and GetDirectories throws if the key folder is missing.
    ''' </summary>
    Sub MoveXMl(ByVal keyDirectorio As String)
        If ConfigInvertInfo.Origin.Equals("XML") Then
            If ConfigInvertInfo.MoveFile Then
                For Each subdir As String In Directory.GetDirectories(Path.Combine(ConfigInvertInfo.OutputPath, keyDirectorio))
                    Directory.Move(subdir, Path.Combine(ConfigInvertInfo.OutputPath, Path.GetFileName(subdir)))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps any data-layer error with the StoredMigration prefix, so the caller sees which setup
    ''' step failed.
    ''' </summary>
    Sub StoredMigration()
        Try
            ImportNominaDal.CreateProcedureImport()
        Catch ex As Exception
            Throw New Exception(String.Format("StoredMigration:{0}", ex.Message))
        End Try
    End Sub

    Sub StoredMigrationAcumuladosNomina()
        ' The two data-layer calls run in order. If the first throws, the second is not attempted,
        ' and either error is rethrown with the StoredMigrationAcumuladosNomina prefix.
        Try
            'Consulta el Acum de acuerdo al xml
            ImportNominaDal.CreateProcedureImportAcumuladosNomina()

            'Genera los Acum de aciuerdo a las columnas excel
            ImportNominaDal.CreateProcedureImportAcumuladosNominaTMP()
        Catch ex As Exception
            Throw New Exception(String.Format("StoredMigrationAcumuladosNomina:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Deserializes the file at path into T with a new XmlSerializer on each call. TryCast returns
    ''' Nothing if the result is not a T, malformed content makes XmlSerializer throw
    ''' InvalidOperationException, and Using closes the reader either way.
    ''' </summary>
    Public Shared Function LoadFromXML(Of T As Class)(ByVal path As String) As T
        Dim ser As XmlSerializer = New XmlSerializer(GetType(T))

        Using reader As XmlReader = XmlReader.Create(path)
            Return TryCast(ser.Deserialize(reader), T)
        End Using
    End Function

    ''' <summary>
    ''' Same as LoadFromXML, but it reads from an in-memory string through a StringReader instead of
    ''' opening a file.
    ''' </summary>
    Shared Function LoadDeserializarText(Of T As Class)(ByVal cadena As String) As T
        Dim ser As XmlSerializer = New XmlSerializer(GetType(T))

        Using txtreader As TextReader = New StringReader(cadena)
            Return TryCast(ser.Deserialize(txtreader), T)
        End Using
    End Function

    ''' <summary>
    ''' Errors are wrapped with the StoredMigrationAcumuladosNomina prefix, which StoreCancelAcum
    ''' and AddColumnTipo use too, so the message text alone does not say which of the three failed.
    ''' </summary>
    Sub StoreSustituir()
        Try
            ImportNominaDal.CreateStoreSustituirAcum()
        Catch ex As Exception
            Throw New Exception(String.Format("StoredMigrationAcumuladosNomina:{0}", ex.Message))
        End Try
    End Sub

    Sub StoreCancelAcum()
        Try
            ImportNominaDal.CreateProcedureCancelAcum()
        Catch ex As Exception
            Throw New Exception(String.Format("StoredMigrationAcumuladosNomina:{0}", ex.Message))
        End Try
    End Sub

    Sub AddColumnTipo()
        Try
            ImportNominaDal.AddColumnTipo()
        Catch ex As Exception
            Throw New Exception(String.Format("StoredMigrationAcumuladosNomina:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Runs usp_RPT_IMPORTNOMINAMAX on the system connection and reads column Res of its first row.
    ''' The text "1" means success: FINISHED is fired with ProcessAutomatic and the books are
    ''' truncated. Any other text becomes the error message of ERRORIMPORT. Exceptions, including an
    ''' empty result where Rows(0) throws, are reported the same way and never rethrown, even in
    ''' automatic mode.
    ''' </summary>
    Sub ExectStoredMigration()
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ProcessM", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})

            Dim result As String = LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString, 9999).Rows(0)("Res")

            If result.Equals("1") Then
                ' Truncation comes after the FINISHED event, so a failure in TruncateBooks is
                ' reported as ERRORIMPORT after FINISHED has already been sent.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .BoolValue = ConfigInvertInfo.ProcessAutomatic})
                'Limpiar catalogos de base de datos.
                TruncateBooks()
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = result, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            End If

        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the summary table for the chosen report type and the totals list, and then delivers
    ''' both in one LOADDATA event. Errors become ERROR events and are never rethrown.
    ''' </summary>
    Sub GetSummaryDetails(ByVal TypeReporte As Boolean)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CHECKDATA", .MssgGral = "Verificando datos", .MssgDet = "....."})

            Dim tableData As DataTable = ImportNominaDal.GetSummaryDetails(TypeReporte)
            Dim dicts As List(Of DictionaryEntry) = ImportNominaDal.GetTotals()

            ' The table and the totals travel together in a single event, so the receiver gets
            ' both or, on failure, neither.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = tableData, .DictionaryList = dicts, .BoolValue = ConfigInvertInfo.ProcessAutomatic})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for importing from the output folder. It reloads the configuration, lets
    ''' ImportacionM.Segmentar split OutputPath into lot subfolders under a new GUID directory, and
    ''' imports the lots in turn. TOTALLOTES announces the lot count and SETLOTES the 1-based lot
    ''' number.
    ''' </summary>
    Sub ImportXMl()
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Consultando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})

            ' Reloading here means configuration changes saved since construction apply to this
            ' run and to every later call on the same instance.
            ConfigInvertInfo = ConfigInvertBAL.GetConfig()

            'Test editado empezamos a mover xml en carpeta aaa-bbb-ddd

            Dim ImportacionM As ImportacionM = New ImportacionM
            ImportacionM.CallBack = CallBack
            ' A fresh GUID per run gives this run's lots their own folder under OutputPath, which
            ' MoveXMl can later flatten with the same key.
            Dim KeyDirectorio As String = Guid.NewGuid().ToString()
            ImportacionM.Segmentar(ConfigInvertInfo.OutputPath, KeyDirectorio)

            ' Only subdirectories of the key folder are treated as lots; if the folder does not
            ' exist, nothing is imported and no further event is sent.
            If Directory.Exists(Path.Combine(ConfigInvertInfo.OutputPath, KeyDirectorio)) Then

                Dim dirs As String() = Directory.GetDirectories(Path.Combine(ConfigInvertInfo.OutputPath, KeyDirectorio))
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "TOTALLOTES", .IntValue = dirs.Length})

                Dim countDir As Integer = 1
                For Each dir As String In dirs
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETLOTES", .IntValue = countDir})
                    ' Lots run one after another, and each goes through GetRecibos with truncation
                    ' enabled. An error in automatic mode stops the remaining lots.
                    ImportXMl(dir, KeyDirectorio)
                    countDir += 1
                Next

            End If
        Catch ex As Exception
            If ConfigInvertInfo.ProcessAutomatic Then
                Throw New Exception(String.Format("ImportXMl:{0}", ex.Message))
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Reads every .xml file under InputPath, subfolders included, into a table shaped for
    ''' GetRecibos. CANCELADO is set to 0 and FECHACANCELADO left empty, so none of these receipts
    ''' is marked cancelled. GetRecibos asks for Name and FullName, which DataTable resolves
    ''' case-insensitively to NAME and FULLNAME.
    ''' </summary>
    Sub ImportXMl(ByVal InputPath As String, ByVal KeyPath As String)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Consultando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})

            Dim dir As New DirectoryInfo(InputPath)
            ' All file contents are read before parsing starts, so the whole lot is held in memory
            ' at once.
            Dim arrays As FileInfo() = dir.GetFiles("*.xml", SearchOption.AllDirectories).ToArray()

            Dim dtFiles As DataTable = New DataTable
            dtFiles.Columns.Add("NAME")
            dtFiles.Columns.Add("XML")
            dtFiles.Columns.Add("FULLNAME")
            dtFiles.Columns.Add("CANCELADO")
            dtFiles.Columns.Add("FECHACANCELADO")

            For i As Integer = 0 To arrays.Count() - 1
                ' The same character repair as in GetRecibos is applied before storing the text in
                ' the XML column.
                Dim txt = CLS_ImportCFDBAL.ReadTextFile(arrays(i).FullName, Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                Dim rowSerie As DataRow = dtFiles.NewRow()
                rowSerie("XML") = txt
                rowSerie("FULLNAME") = arrays(i).FullName
                rowSerie("NAME") = arrays(i).Name
                rowSerie("CANCELADO") = 0
                rowSerie("FECHACANCELADO") = String.Empty
                dtFiles.Rows.Add(rowSerie)
            Next

            ' The hide event is sent only after every file of the lot has been read, just before
            ' parsing begins.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE"})
            ImportXMl(dtFiles)

        Catch ex As Exception
            If ConfigInvertInfo.ProcessAutomatic Then
                Throw New Exception(String.Format("ImportXMl:{0}", ex.Message))
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Imports a prepared table with truncation enabled. In automatic mode GetRecibos already
    ''' rethrows with its own prefix, so a failure reaches callers as "ImportXMl:GetRecibos:..." and
    ''' gains one more ImportXMl prefix when it passes through the directory overload.
    ''' </summary>
    Sub ImportXMl(ByVal dtFiles As DataTable)
        Try
            GetRecibos(dtFiles, True)
        Catch ex As Exception
            If ConfigInvertInfo.ProcessAutomatic Then
                Throw New Exception(String.Format("ImportXMl:{0}", ex.Message))
            End If

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Splits a name at its first two spaces into P (text before the first space), M (text between
    ''' the first and second) and N (the rest). It inserts % and $ markers and cuts the pieces out
    ''' with Mid and InStr. "PEREZ LOPEZ JUAN" becomes "PEREZ%LOPEZ$JUAN", giving P PEREZ, M LOPEZ
    ''' and N JUAN. Any other Parte value returns Nothing.
    ''' </summary>
    Function SeparaNombre(ByVal Cadena As String, ByVal Parte As String) As String
        Dim Longitud, XX As Integer
        Dim Cadena1, Cadena2, Cadena3 As String
        Dim BandP, BandO, BandCC As Boolean

        ' A Nothing Cadena throws at Trim, outside the Try. Longitud is the trimmed length, while
        ' the scan below indexes the untrimmed string.
        Longitud = Len(Cadena.Trim())

        BandP = False
        BandO = False
        BandCC = False

        XX = 1
        ' The scan starts at index 1 of the 0-based string and stops once both markers are placed.
        ' Each Replace removes the space after its marker, so the length stays Longitud. Two
        ' adjacent spaces put the markers side by side: "PEREZ  LOPEZ JUAN" gives M empty and N
        ' "LOPEZ JUAN".
        Do While XX <= Longitud - 1
            If String.Equals(Cadena(XX), " ") And BandP = False And BandO = False Then
                Cadena = Cadena.Insert(XX, "%")
                Cadena = Cadena.Replace("% ", "%")
                BandP = True
            ElseIf String.Equals(Cadena(XX), " ") And BandP = True And BandO = False Then
                Cadena = Cadena.Insert(XX, "$")
                Cadena = Cadena.Replace("$ ", "$")
                BandO = True
            End If
            If BandP = True And BandO = True Then
                XX = Longitud
            End If
            XX = XX + 1
        Loop

        XX = 1
        Do While XX <= Longitud - 1
            If String.Equals(Cadena(XX), "%") Then
            End If
            If String.Equals(Cadena(XX), "$") Then
                BandCC = True
            End If
            XX = XX + 1
        Loop

        ' Without a second space a $X tail is appended: "PEREZ JUAN" becomes "PEREZ%JUAN$X", so P
        ' gives PEREZ, M gives JUAN and N gives X.
        If BandCC = False Then
            Cadena = Cadena.Trim() & "$X"
            Longitud = Len(Cadena.Trim())
        End If

        Try
            Select Case Parte
                Case "N"
                    ' Mid is 1-based and InStr returns 1-based positions, so the given name starts
                    ' one character after the $ marker.
                    Return Mid(Cadena, InStr(Cadena, "$") + 1, Longitud)
                Case "P"
                    Return Mid(Cadena, 1, InStr(Cadena, "%") - 1)
                Case "M"
                    Return Mid(Cadena, InStr(Cadena, "%") + 1, InStr(Cadena, "$") - InStr(Cadena, "%") - 1)
            End Select
        Catch ex As Exception
            ' Mid throws for a negative length. For P on a one-word name, InStr finds no % and
            ' returns 0, the length becomes -1, and this branch returns an empty string.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' This and the cleanup methods below each forward to one data-layer call with no error
    ''' handling, so exceptions reach the caller unchanged.
    ''' </summary>
    Sub LimpiaTablas()
        ImportNominaDal.LimpiaTablas()
    End Sub

    ''' <summary>
    ''' Forwards to ImportNominaDal.ReiniciarMonitor, a data-layer method whose name differs from
    ''' this one.
    ''' </summary>
    Sub LimpiarMonitorr()
        ImportNominaDal.ReiniciarMonitor()
    End Sub

    Sub LimpiarVisorSAT()
        ImportNominaDal.LimpiarVisorSAT()
    End Sub

    Sub LimpiarAcumuladosNomina()
        ImportNominaDal.LimpiarAcumuladosNomina()
    End Sub

    Sub LimpiarTablasXML()
        ImportNominaDal.LimpiarTablasXML()
    End Sub

End Class
End Namespace
