Imports LORVAVEX.Espirit.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports System.Drawing

Namespace Layers.BAL

    Partial Public Class CLS_CHKEspiritBAL
        Inherits CLS_AssemblyStructure

#Region "Atributos"
        ''' <summary>
        ''' m_Assembly is the value passed to every GetBookStructure call in GetDefaultBookStruct,
        ''' so all table structures of the book are requested under it. It is kept apart from the
        ''' display name returned by GetAssemblyName, although both hold the same text.
        ''' </summary>
        Const m_Assembly As String = "Espirit"
        Const m_AssemblyName As String = "Espirit"
        Const m_AssemblyDescription As String = "Sistema de nómina y Recursos Humanos."
        Const m_AssemblyCode As String = "Espirit"

        Const mDefaultExe As String = "Espirit1.exe"
        Public ApplicationPath As String = ""


        Public Const TemplateVersion As String = "4.4.6.1"
#End Region



#Region "Metodos"
        ''' <summary>
        ''' Ejecución del método de instalación y actualización del Assembly.
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks></remarks>
        Public Overrides Function ExecuteAssemblyBookStructure() As Integer
            ' The result is always 0. Failures are reported only by the exception thrown from the
            ' Catch block, never through this value.
            Dim xRet As Integer = 0

            Try
                ' The inherited installation runs before any module-specific step. If it throws,
                ' none of the updates below run, and the error is rethrown with this method's
                ' prefix.
                Call MyBase.ExecuteAssemblyBookStructure()

                'Se deben ejecutar las actualizaciones necesarias

                'Actualiza el ID del Libro del Espirit
                Call ChangeBookId()

                'Actualiza el nombre de la tabla de encabezado del libro
                Call ChangeBookHeaderTableName()

                'inserta los registros default de un libro
                Call InsertaRegistrosDefault()

                'Ingresa el archivo de ayuda a la tabla correspondiente 
                Call InsertHelpDefault()

                'Agrega el id del libro para el subset de nómina
                Call InsertaSubSetDefault()

                'Inserta los procesos default del libro de nómina
                Call InsertProcessDefault()

                'Da de alta los permisos de los trabajadores tipo ABC
                Call VerifyEspiritPermissions()

                ' The background image is installed last. A failure in any earlier step,
                ' permissions included, leaves the book without it.
                Call InstallBackgroundImage() 'Instalación de la imagen-fondo del libro



            Catch ex As Exception
                ' Any step that throws stops the sequence. Steps already done are not undone, and
                ' the steps after it do not run. Running this again repeats every step from the
                ' start.
                Dim strEx As String = String.Format("CLS_CHKEspiritBAL.ExecuteAssemblyBookStructure: {0}", ex.Message)
                Console.WriteLine(strEx)
                ' The new exception carries only the prefixed message text. The original exception
                ' type and stack trace are not attached, so the console line is the only record of
                ' which step failed.
                Throw New System.Exception(strEx)
            End Try

            Return xRet

        End Function

        Public Overrides Function GetAssemblyDescription() As String

            ' The description is a fixed constant and is not localized. The host shows the same
            ' text on every installation.
            Return m_AssemblyDescription

        End Function

        Public Overrides Function GetAssemblyIcon() As Image

            ' My.Resources builds a new Image on each access, so every call returns a separate
            ' instance that the caller owns.
            Return My.Resources.espirit_02

        End Function

        Public Overrides Function GetAssemblyName() As String

            Return m_AssemblyName

        End Function

        Public Overrides Function GetAssemblyUrl() As String

            Return "http://www.nomina.example"

        End Function

        ''' <summary>
        ''' Retorna la estructura de datos de las Tablas de Espirit
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)

            Try
                ' The list gets one structure per table, 45 in all, each built by a new BAL
                ' instance. A new table is included only if its structure is added here the same
                ' way.
                Dim xList As New List(Of CLS_BookStructure)

                '*** Tipos de Calculo
                Dim BALTipoCalculo As New CLS_TipoCalculoBAL
                ' Calculation types come first, followed by calculation concepts and calculation
                ' workers. The remaining catalogs, histories and worker data follow, each with its
                ' own BAL.
                xList.Add(BALTipoCalculo.GetBookStructure(m_Assembly))

                '*** Conceptos de Calculo
                Dim BALConceptosCalculo As New CLS_ConceptosCalculoBAL
                xList.Add(BALConceptosCalculo.GetBookStructure(m_Assembly))

                '*** Trabajadores de Calculo
                Dim BALTrabajadoresCalculo As New CLS_TrabajadoresCalculoBAL
                xList.Add(BALTrabajadoresCalculo.GetBookStructure(m_Assembly))

                '*** Tipo de Nomina
                Dim BALTipo_Nomina As New CLS_TiposNominaBAL
                xList.Add(BALTipo_Nomina.GetBookStructure(m_Assembly))

                '*** Conceptos
                Dim BALConceptos As New CLS_ConceptosBAL
                xList.Add(BALConceptos.GetBookStructure(m_Assembly))

                '*** Departamentos
                Dim BALDepartamentos_BAL As New CLS_Departamentos_BAL
                xList.Add(BALDepartamentos_BAL.GetBookStructure(m_Assembly))

                '*** Tipos de Integración
                Dim BALTipos_Integracion As New CLS_TiposintegracionBAL
                xList.Add(BALTipos_Integracion.GetBookStructure(m_Assembly))

                '*** Historial de Minimos
                Dim Bal_Historial As New CLS_HistorialMinimosBAL
                xList.Add(Bal_Historial.GetBookStructure(m_Assembly))

                '*** Tipo de Incapacidad
                Dim bal_Incapacidad As New CLS_TipoIncapacidadBAL
                xList.Add(bal_Incapacidad.GetBookStructure(m_Assembly))

                '*** Historial de Turnos
                Dim bal_Turnos As New CLS_HistTrabTurnosBAL
                xList.Add(bal_Turnos.GetBookStructure(m_Assembly))

                '*** Nivel Escolar
                Dim bal_Escolaridad As New CLS_EscolaridadBAL
                xList.Add(bal_Escolaridad.GetBookStructure(m_Assembly))

                '*** Catalogo de Contratos
                Dim bal_Contrato As New CLS_CatalogoContratosBAL
                xList.Add(bal_Contrato.GetBookStructure(m_Assembly))

                '*** Parametros
                Dim bal_Param As New CLS_ParametrosBAL
                xList.Add(bal_Param.GetBookStructure(m_Assembly))

                '*** Tabla del Art114
                Dim bal_tabla114 As New CLS_TablaArt114BAL
                xList.Add(bal_tabla114.GetBookStructure(m_Assembly))

                '*** Datos del IMSS y INFONAVIT 
                Dim bal_datosIMSS As New CLS_ImssEInfonavitBAL
                xList.Add(bal_datosIMSS.GetBookStructure(m_Assembly))

                '*** Datos del Rec. Humanos
                Dim bal_datosHum As New CLS_DatosRecHumanosBAL
                xList.Add(bal_datosHum.GetBookStructure(m_Assembly))

                '*** Datos del tabla de Nomina
                Dim bal_DatosNom As New CLS_DatosNominaBAL
                xList.Add(bal_DatosNom.GetBookStructure(m_Assembly))

                '*** Datos extras
                Dim bal_Extras As New CLS_DatosExtrasBAL
                xList.Add(bal_Extras.GetBookStructure(m_Assembly))

                '*** Datos de Clasificación de bajas
                Dim bal_ClasificaBajas As New CLS_ClasificacionBajaBAL
                xList.Add(bal_ClasificaBajas.GetBookStructure(m_Assembly))

                '*** Datos de movimientos Afiliatorios
                Dim bal_MovAfiliatorios As New CLS_MovAfiliatoriosBAL
                xList.Add(bal_MovAfiliatorios.GetBookStructure(m_Assembly))

                '*** Datos de Sucursales del Trabajador
                Dim bal_SucursRech As New CLS_HistTrabSucursalesBAL
                xList.Add(bal_SucursRech.GetBookStructure(m_Assembly))

                '*** Datos Departamentos del Trabajador
                Dim bal_DeptoRech As New CLS_HistTrabDeptoBAL
                xList.Add(bal_DeptoRech.GetBookStructure(m_Assembly))

                '*** Datos Tipo de ausentismo
                Dim bal_TipoAusen As New CLS_TipoAusentismoBAL
                xList.Add(bal_TipoAusen.GetBookStructure(m_Assembly))

                '*** Datos Tipo Docuemento
                Dim bal_TipoDoc As New CLS_TipoDocumentoBAL
                xList.Add(bal_TipoDoc.GetBookStructure(m_Assembly))

                '*** Datos Entidad Federativas
                Dim bal_EntidadFed As New CLS_EntidadFederativaBAL
                xList.Add(bal_EntidadFed.GetBookStructure(m_Assembly))

                '*** Datos Horas Extra
                Dim bal_HorasExtra As New CLS_HorasExtraBAL
                xList.Add(bal_HorasExtra.GetBookStructure(m_Assembly))

                '*** Datos Tipo de Finiquito
                Dim bal_TipoFiniquito As New CLS_TiposFiniquitosBAL
                xList.Add(bal_TipoFiniquito.GetBookStructure(m_Assembly))

                '*** Datos Centro de Costos
                Dim bal_CentroCostos As New CLS_CentroCostosBAL
                xList.Add(bal_CentroCostos.GetBookStructure(m_Assembly))

                '*** Datos Puestos
                Dim bal_Puestos As New CLS_PuestosBAL
                xList.Add(bal_Puestos.GetBookStructure(m_Assembly))

                '*** Datos Sucursales
                Dim bal_Sucursales As New CLS_SucursalBAL
                xList.Add(bal_Sucursales.GetBookStructure(m_Assembly))

                '*** Datos Tipo de Bajas
                Dim bal_TiposBajas As New CLS_TiposBajasBAL
                xList.Add(bal_TiposBajas.GetBookStructure(m_Assembly))

                '*** Datos Cuotas Obrero Patronales del IMSS
                Dim bal_CuotasImss As New CLS_CuotasImssBAL
                xList.Add(bal_CuotasImss.GetBookStructure(m_Assembly))

                '*** Datos de Meses
                Dim bal_Meses As New CLS_MesesBAL
                xList.Add(bal_Meses.GetBookStructure(m_Assembly))

                '*** Datos de las tablas Art113 y Art115
                Dim bal_tabla113Y115 As New CLS_TablasArt113Y115BAL
                xList.Add(bal_tabla113Y115.GetBookStructure(m_Assembly))

                '*** Datos de Conceptos Excentos
                Dim bal_ConcExcentos As New CLS_ConceptosExcentosBAL
                xList.Add(bal_ConcExcentos.GetBookStructure(m_Assembly))

                '*** Datos de Tipos de Pagos
                Dim bal_TipoPago As New CLS_TipoPagoBAL
                xList.Add(bal_TipoPago.GetBookStructure(m_Assembly))

                '*** Datos de los ABC
                Dim bal_ABCs As New CLS_ABCTrabajadoresBAL
                xList.Add(bal_ABCs.GetBookStructure(m_Assembly))

                '*** Datos de Tipos de movimientos
                Dim bal_TipoMov As New CLS_TipoMovimientoBAL
                xList.Add(bal_TipoMov.GetBookStructure(m_Assembly))

                '*** Datos de Ausentimos
                Dim bal_Ausent As New CLS_AusentismoTrabajadorBAL
                xList.Add(bal_Ausent.GetBookStructure(m_Assembly))

                Dim bal_Empresa As New CLS_DatosEmpresasBAL
                ' Company data is added without a heading comment, but it follows the same
                ' pattern: a new BAL, whose structure is requested under m_Assembly.
                xList.Add(bal_Empresa.GetBookStructure(m_Assembly))

                '*** Datos de Causas de Cambio de Puesto
                Dim bal_CausaCambioP As New CLS_CausaCambioPuestoBAL
                xList.Add(bal_CausaCambioP.GetBookStructure(m_Assembly))

                '*** Datos de periodos
                Dim bal_Periodos As New CLS_PeriodosBAL
                xList.Add(bal_Periodos.GetBookStructure(m_Assembly))

                '*** Datos del historial de puestos del trabajador
                Dim bal_DocPres As New CLS_HistTrabPuestosBAL
                xList.Add(bal_DocPres.GetBookStructure(m_Assembly))

                '*** Datos de Registros Patronales
                Dim bal_RegPat As New CLS_RegistrosPatronalesBAL
                xList.Add(bal_RegPat.GetBookStructure(m_Assembly))

                '*** Datos de Causas de Separación
                Dim bal_CauSep As New CLS_CausasSeparacionBAL
                xList.Add(bal_CauSep.GetBookStructure(m_Assembly))

                Return xList

            Catch ex As Exception
                ' A failure while building any single table structure aborts the whole call. No
                ' partial list is returned, and the caller gets the prefixed message.
                Dim strEx As String = String.Format("CLS_CHKEspiritBAL.GetDefaultBookStruct: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New System.Exception(strEx)
            End Try
        End Function

        ''' <summary>
        ''' Ingresa la ayuda default de los conceptos de cálculo
        ''' </summary>
        Private Sub InsertHelpDefault()
            ' Help text is loaded only through the calculation concepts BAL. This instance is
            ' separate from the one used in GetDefaultBookStruct, and it runs after the default
            ' records have been inserted.
            Dim BALConceptosCalculo As New CLS_ConceptosCalculoBAL
            BALConceptosCalculo.SetHelpDefault()
        End Sub
#End Region


    End Class
End Namespace
