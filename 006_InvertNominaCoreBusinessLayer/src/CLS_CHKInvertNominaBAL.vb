' Builds the InvertNomina menu tree in the menu store through CLS_MENU. MenuInvert first runs a
' lookup for the program's root entries, prepares a configuration entity and renames one older
' option label. It then creates groups and options in a fixed order. Each CreateMenuItem returns
' an integer id that the calls after it take as their parent, so every child depends on its
' parent's call having run first. Leaf options either start the m_InvertEXE executable with an
' argument string or open a book found by name through CLS_Book.GetId, and every create call
' passes "InvertNomina" as its last argument.
Imports System.Xml
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports LORVAVEX.MINETRA.CoreFoundation.infoxml
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.EVRERA.BusinessLayer
Imports EFAC_CORE
Imports System.Dynamic
Imports CFDLibSerializer
Imports System.ServiceModel

Partial Public Class CLS_CHKInvertNominaBAL
    Inherits CLS_AssemblyStructure
    ''' <summary>
    ''' Runs straight through with no branching or error handling. Parent ids are held only in local
    ''' variables set from CreateMenuItem return values, so the order of the blocks below sets the
    ''' tree shape. A group's Dim must come before any option or subgroup that uses its id.
    ''' </summary>
    Public Sub MenuInvert()
        ' The lookup asks for ProgramCode "InvertNomina" with ParentId 0. These are the program
        ' code every create call below passes and the parent value (0) that the top-level
        ' CreateMenuItem calls use.
        Dim lo_Find As New CLS_MenuInfo
        lo_Find.ProgramCode = "InvertNomina"
        lo_Find.ParentId = 0
        Dim lo_Menu As New CLS_MENU
        ' The lookup's return value, if any, is not kept. The call runs on the same lo_Menu
        ' instance that makes every CreateMenuItem and CreateMenuOption call below.
        lo_Menu.FindBy(lo_Find)

        Dim lo_reportBAL As New CLS_ReportBAL
        ' lo_book turns book names into ids for the BOOK options. Each lookup happens inline while
        ' its option is created, for example "Tipo de Incapacidad" or "cuotas imss".
        Dim lo_book As New CLS_Book
        Dim lo_subset As New CLS_SubSet

        'Creación de Tablas Configuración
        Dim Config As CLS_IntegradorConfigBAL = New CLS_IntegradorConfigBAL
        ' The returned object is discarded, so only the call's effect matters here. It runs with
        ' "eIntegradorEmployee" before any menu entry is created.
        Config.GetEntityObject("eIntegradorEmployee")


        ' Created just for the single rename that follows, before the menu is built.
        Dim lo_Fixes As New DataLayer.CLS_FixesDAL()
        ' Renames entries labelled "Reporte Concetos XML" to "Reporte Conceptos XML" with
        ' description "Reporte Conceptos Nomina / SAT". Those are exactly the name and description
        ' that the Reportes XML group later passes for code 2802030013. Running the rename first
        ' means an entry stored under the older label ends up with the same text as the one the
        ' create call supplies. If either string changes in one place, it has to change in the
        ' other.
        lo_Fixes.UpdateMenuOptionName(String.Empty, "Reporte Concetos XML", "Reporte Conceptos XML", "Reporte Conceptos Nomina / SAT")

        'Creación de Menú
        '-------------------------------------------------------------------------------------------------

        ''MODULO 1 PARAMETROS
        Dim IdInvertNominaModuloParametros As Integer = lo_Menu.CreateMenuItem("2801010001", 0, "Modulo Parametros Invert XML", "Modulo Parametros Invert XML", "InvertNomina")
        ' Each EXE option passes the executable and its argument string as separate arguments.
        ' String.Format with the single placeholder "{0}" renders m_InvertEXE as text. For a
        ' String that is set, this is the same text as passing the field directly. Here the
        ' argument string carries the code CHK_INVERT after the "&USR &PASS" prefix that every EXE
        ' option shares.
        lo_Menu.CreateMenuOption("2802010002", IdInvertNominaModuloParametros, "Verificación Tablas", "Verificación de tablas proyecto", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS CHK_INVERT", CLS_Image.ConvertImageToByteArray(My.Resources.Tools_3, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Same executable as the option above; only the trailing code (AAA instead of CHK_INVERT)
        ' tells the two apart in what is handed over.
        lo_Menu.CreateMenuOption("2802010003", IdInvertNominaModuloParametros, "Configuración General XML", "Configuración General XML", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAA", CLS_Image.ConvertImageToByteArray(My.Resources.Confiracion, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Passes m_InvertEXE without String.Format. The two styles differ only when the field is
        ' Nothing: String.Format("{0}", Nothing) gives an empty string, while the direct form
        ' hands Nothing through.
        lo_Menu.CreateMenuOption("2802010004", IdInvertNominaModuloParametros, "Activar Carga Inicial", "Carga Inicial de XML", "EXE", m_InvertEXE, "&USR &PASS AAD", CLS_Image.ConvertImageToByteArray(My.Resources.CargaInicial, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAC. Its description says it deletes the InvertNomina table records, so this is the
        ' destructive entry of the parameters group.
        lo_Menu.CreateMenuOption("2802010005", IdInvertNominaModuloParametros, "Limpiar Proyecto", "Elimina Registros de las tablas InvertNomina", "EXE", m_InvertEXE, "&USR &PASS AAC", CLS_Image.ConvertImageToByteArray(My.Resources.LimpiarProyecto, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''MODULO 2 IMPORTACION
        Dim IdInvertNominaModuloutilerias As Integer = lo_Menu.CreateMenuItem("2801010006", 0, "Modulo Importación Invert XML", "Modulo Importación Invert XML", "InvertNomina")
        ' These options hang under IdInvertNominaModuloutilerias. That is the id of the "Modulo
        ' Importación Invert XML" root item, created with parent 0.
        lo_Menu.CreateMenuOption("2802040007", IdInvertNominaModuloutilerias, "Importación XML", "Importación XML", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAB", CLS_Image.ConvertImageToByteArray(My.Resources.Importacion, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Shares code AAB with the import option above and adds two more tokens. The strings are
        ' "&USR &PASS AAB" and "&USR &PASS AAB 1 2000", so splitting on spaces gives three tokens
        ' for one and five for the other. Those extra tokens are the only difference between the
        ' two launches.
        lo_Menu.CreateMenuOption("2802040008", IdInvertNominaModuloutilerias, "Monitor de Importación XML", "Monitor de Importación XML", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAB 1 2000", CLS_Image.ConvertImageToByteArray(My.Resources.Monitor, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAE, with the ExcelIcon64 resource converted to PNG bytes as its icon.
        lo_Menu.CreateMenuOption("2802040009", IdInvertNominaModuloutilerias, "Importación Acumulados", "Importación Acumulados", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAE", CLS_Image.ConvertImageToByteArray(My.Resources.ExcelIcon64, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''MODULO 3 CONFRONTA XML VS ACUM
        Dim IdInvertNominaModuloutilerias3 As Integer = lo_Menu.CreateMenuItem("2801010010", IdInvertNominaModuloutilerias, "Confronta Invert XML", "Confronta Invert XML", "InvertNomina")
        ' This group's item is created with the import module's id as parent instead of 0, so it
        ' is nested inside the import module rather than being a root entry. The Reportes XML and
        ' Migración groups below are attached the same way.
        lo_Menu.CreateMenuOption("2802030011", IdInvertNominaModuloutilerias3, "Confronta XML vs Acumulados", "Confronta XML vs Acumulados", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAG", CLS_Image.ConvertImageToByteArray(My.Resources.confronta, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''MODULO 4 REPORTES
        Dim IdInvertNominaModuloutilerias4 As Integer = lo_Menu.CreateMenuItem("2801010012", IdInvertNominaModuloutilerias, "Reportes XML", "Reportes XML", "InvertNomina")
        ' The name "Reporte Conceptos XML" and description "Reporte Conceptos Nomina / SAT" match
        ' the target of the rename at the top of the method, so the renamed entry and this one
        ' carry identical text.
        lo_Menu.CreateMenuOption("2802030013", IdInvertNominaModuloutilerias4, "Reporte Conceptos XML", "Reporte Conceptos Nomina / SAT", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAU", CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' The report options in this group all sit under the Reportes XML item and are created in
        ' source order. Three of them use My.Resources.report as their icon.
        lo_Menu.CreateMenuOption("2802030014", IdInvertNominaModuloutilerias4, "Reporte Agrupación SAT", "Reporte Agrupación SAT", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAP", CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AEB; the only option here with the duplicate icon resource.
        lo_Menu.CreateMenuOption("2802030015", IdInvertNominaModuloutilerias4, "Recibos Duplicados", "Recibos Duplicados", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AEB", CLS_Image.ConvertImageToByteArray(My.Resources.duplicate, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAI, under the same Reportes XML parent as the three options above.
        lo_Menu.CreateMenuOption("2802030016", IdInvertNominaModuloutilerias4, "Recibos Nomina", "Recibos Nomina", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAI", CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''MODULO 5  Migración Espirit - InvertNomina
        Dim IdInvertNominaModulomigracion As Integer = lo_Menu.CreateMenuItem("2801010017", IdInvertNominaModuloutilerias, "Migración Espirit - InvertNomina", "Migración Espirit - InvertNomina", "InvertNomina")
        ' The migration group holds a single option whose name and description equal the group's
        ' own label. It reuses the Importacion icon, with code AAR.
        lo_Menu.CreateMenuOption("2802030018", IdInvertNominaModulomigracion, "Migración Espirit - InvertNomina", "Migración Espirit - InvertNomina", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAR", CLS_Image.ConvertImageToByteArray(My.Resources.Importacion, Imaging.ImageFormat.Png), "", "InvertNomina")
        ''####CONFIGURACION INVERT NOMINA####
        Dim Id_config As Integer = lo_Menu.CreateMenuItem("2801010019", 0, "Configuración Invert Nomina", "Modulo de configuración Invert Nomina", "InvertNomina")

        ''Empresa
        Dim Id_empresa As Integer = lo_Menu.CreateMenuItem("2802020020", Id_config, "Empresa", "Empresa", "InvertNomina")
        ' The Empresa group item is created under Id_config with code "2802020020". Its id parents
        ' these options, the Departamentos and Puestos subgroups, and three more options added
        ' after those subgroups. From here on the option codes after "&USR &PASS" are mostly
        ' numeric, such as 76.
        lo_Menu.CreateMenuOption("2802020021", Id_empresa, "Grupo Empresarial", "Grupo Empresarial", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 76", CLS_Image.ConvertImageToByteArray(My.Resources.Grupos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Passes Nothing in place of icon bytes, so this option gets no image. The same happens
        ' for several options further down.
        lo_Menu.CreateMenuOption("2802020022", Id_empresa, "Empresa", "Empresa", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 56", Nothing, "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020023", Id_empresa, "Registro Patronal", "Registro Patronal", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 57", CLS_Image.ConvertImageToByteArray(My.Resources.Registro_Patronal, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020024", Id_empresa, "Sucursales", "Sucursales", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 58", CLS_Image.ConvertImageToByteArray(My.Resources.Sucursal, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 60 here is distinct from "60HI" used for the promotions history report, because the
        ' argument string holds the whole token.
        lo_Menu.CreateMenuOption("2802020025", Id_empresa, "Centros de Costo", "Centros de Costo", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 60", CLS_Image.ConvertImageToByteArray(My.Resources.Centro_Costo, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020026", Id_empresa, "Divisiones", "Divisiones", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 78", CLS_Image.ConvertImageToByteArray(My.Resources.Divisiones, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Last option of the first Empresa block; code 53.
        lo_Menu.CreateMenuOption("2802020027", Id_empresa, "Tipos de Integracion", "Tipos de Integracion", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 53", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Integracion, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Departamento
        Dim Id_departamento As Integer = lo_Menu.CreateMenuItem("2801010028", Id_empresa, "Departamentos", "Departamentos", "InvertNomina")
        ' Departamentos is a subgroup of Id_empresa, not of Id_config, which makes it a
        ' third-level entry: Configuración, then Empresa, then Departamentos.
        lo_Menu.CreateMenuOption("2802020029", Id_departamento, "Categorias", "Categorias", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 88", Nothing, "", "InvertNomina")
        ' Code 61, under the same Departamentos parent as Categorias (88).
        lo_Menu.CreateMenuOption("2802020030", Id_departamento, "Departamentos", "Departamentos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 61", CLS_Image.ConvertImageToByteArray(My.Resources.Departamentos, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Puesto
        Dim Id_puestos As Integer = lo_Menu.CreateMenuItem("2801010031", Id_empresa, "Puestos", "Puestos", "InvertNomina")
        ' Puestos is also nested under Id_empresa. Its options carry codes 89, 62 and 87.
        lo_Menu.CreateMenuOption("2802010032", Id_puestos, "Puestos Unicos", "Puestos Unicos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 89", CLS_Image.ConvertImageToByteArray(My.Resources.Puestos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' No icon; the option still gets a code and argument string like the rest.
        lo_Menu.CreateMenuOption("2802010033", Id_puestos, "Catalogo Puestos", "Catalogo Puestos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 62", Nothing, "", "InvertNomina")
        ' Third Puestos option, again without an icon.
        lo_Menu.CreateMenuOption("2802010034", Id_puestos, "Grupo Puestos", "Grupo Puestos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 87", Nothing, "", "InvertNomina")

        ''Opciones Iniciales
        lo_Menu.CreateMenuOption("2802020035", Id_empresa, "Frecuencias de Pago", "Frecuencias de Pago", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 52", CLS_Image.ConvertImageToByteArray(My.Resources.Frecuencia_Pago, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' These options attach straight to Id_empresa after its two subgroups were created. Their
        ' codes continue the running four-digit suffix (0035 to 0037). The last four digits of
        ' every code in the method, for items and options alike, count up from 0001 to 0135 in
        ' source order.
        lo_Menu.CreateMenuOption("2802030036", Id_empresa, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 13", CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Extras, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 59; closes the Empresa group.
        lo_Menu.CreateMenuOption("2802040037", Id_empresa, "Parametros", "Parametros", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 59", CLS_Image.ConvertImageToByteArray(My.Resources.Parametros, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Generales
        Dim Id_generales As Integer = lo_Menu.CreateMenuItem("2801010038", Id_config, "Generales", "Generales", "InvertNomina")
        ' Generales is a second child group of Id_config, created after the Empresa branch is
        ' complete.
        lo_Menu.CreateMenuOption("2802020039", Id_generales, "Entidad Federativa", "Entidad Federativa", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 72", CLS_Image.ConvertImageToByteArray(My.Resources.Entidad_Federativa, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' BOOK options use a shorter call. The id from lo_book.GetId takes the place of the
        ' executable path and argument string, followed by the icon bytes, an empty string and
        ' "InvertNomina". The lookup is by the book's name, "Tipo de Incapacidad", not by the
        ' option label "Tipos de Incapacidad".
        lo_Menu.CreateMenuOption("2802020040", Id_generales, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK", lo_book.GetId("Tipo de Incapacidad"), CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Another BOOK option. It resolves "Tipo de Movimiento" at creation time.
        lo_Menu.CreateMenuOption("2802020041", Id_generales, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK", lo_book.GetId("Tipo de Movimiento"), CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Movimientos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Back to EXE options within the same Generales group, codes 66 through 70.
        lo_Menu.CreateMenuOption("2802020042", Id_generales, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 66", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020043", Id_generales, "Tipo de Bajas", "Tipo de Bajas", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 68", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Baja, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020044", Id_generales, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 67", CLS_Image.ConvertImageToByteArray(My.Resources.Cambio_Puesto, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020045", Id_generales, "Clasificacion Baja", "Clasificacion Baja", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 69", CLS_Image.ConvertImageToByteArray(My.Resources.Clasificacion_Baja, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Bancos, code 70, ends the Generales group.
        lo_Menu.CreateMenuOption("2802020046", Id_generales, "Bancos", "Bancos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 70", CLS_Image.ConvertImageToByteArray(My.Resources.Bancos, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''nomina
        Dim Id_nomina As Integer = lo_Menu.CreateMenuItem("2801010047", Id_config, "Nomina", "Nomina", "InvertNomina")
        ' The book name "Tablas Art. 113 y 115" includes periods that the option label leaves out.
        ' The GetId argument has to match the book's name, not the label. No icon is passed.
        lo_Menu.CreateMenuOption("2802020048", Id_nomina, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK", lo_book.GetId("Tablas Art. 113 y 115"), Nothing, "", "InvertNomina")
        ' Resolves the book "Tabla Art. 114", singular, while the label says "Tablas"; also
        ' created without an icon.
        lo_Menu.CreateMenuOption("2802020049", Id_nomina, "Tablas Art 114", "Tablas Art 114", "BOOK", lo_book.GetId("Tabla Art. 114"), Nothing, "", "InvertNomina")
        ' Code 51, directly under the Nomina configuration group.
        lo_Menu.CreateMenuOption("2802020050", Id_nomina, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 51", CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''INFORMATIVAS DEM
        Dim Id_informatica_DEM As Integer = lo_Menu.CreateMenuItem("2801010051", Id_nomina, "Informativas DEM", "Informativas DEM", "InvertNomina")
        ' Informativas DEM is nested under Id_nomina, so these options sit four levels deep:
        ' Configuración, Nomina, Informativas DEM, option.
        lo_Menu.CreateMenuOption("2802020052", Id_informatica_DEM, "Secciones", "Secciones", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 92", CLS_Image.ConvertImageToByteArray(My.Resources.Secciones_DEM, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 93, the second and last DEM option.
        lo_Menu.CreateMenuOption("2802020053", Id_informatica_DEM, "Conf. Declaracion", "Conf. Declaracion", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 93", CLS_Image.ConvertImageToByteArray(My.Resources.Conf_Declaracion, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Reportes
        Dim Id_rep_confi As Integer = lo_Menu.CreateMenuItem("2801010054", Id_config, "Reportes", "Reportes", "InvertNomina")
        ' The name "Catálogos Generales" and description "Catálogo Generales" are separate strings
        ' passed as written. The code 9F mixes a digit and a letter.
        lo_Menu.CreateMenuOption("2802020055", Id_rep_confi, "Catálogos Generales", "Catálogo Generales", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 9F", CLS_Image.ConvertImageToByteArray(My.Resources.Catalogo_Generales, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''seguro social
        Dim Id_seguro_social As Integer = lo_Menu.CreateMenuItem("2801010056", Id_config, "Seguro Social", "Seguro Social", "InvertNomina")

        ''minimos
        lo_Menu.CreateMenuOption("2802020057", Id_seguro_social, "Salarios Minimos", "Salarios Minimos", "BOOK", lo_book.GetId("historial de minimos"), CLS_Image.ConvertImageToByteArray(My.Resources.Salarios_Minimos, Imaging.ImageFormat.Png), "", "InvertNomina")

        ' FACTORES DE CUOTAS
        Dim Id_fact_cuot As Integer = lo_Menu.CreateMenuItem("2801010058", Id_seguro_social, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "InvertNomina")
        ' The Factores Cuotas IMSS subgroup hangs under Id_seguro_social. That group also gets the
        ' Salarios Minimos option directly, before this subgroup. The book name here is the
        ' lowercase "cuotas imss".
        lo_Menu.CreateMenuOption("2802020059", Id_fact_cuot, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK", lo_book.GetId("cuotas imss"), CLS_Image.ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Resolves the book "INPC y Recargos", whose name is identical to the option label.
        lo_Menu.CreateMenuOption("2802020060", Id_fact_cuot, "INPC y Recargos", "INPC y Recargos", "BOOK", lo_book.GetId("INPC y Recargos"), CLS_Image.ConvertImageToByteArray(My.Resources.INPC_Recargos, Imaging.ImageFormat.Png), "", "InvertNomina")

        'UMA
        Dim Id_UMA As Integer = lo_Menu.CreateMenuItem("2801010061", Id_seguro_social, "UMA", "UMA", "InvertNomina")
        ' UMA is a second subgroup of Id_seguro_social, with a single EXE option, code 84.
        lo_Menu.CreateMenuOption("2802020062", Id_UMA, "Registro del UMA", "Registro del UMA", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 84", CLS_Image.ConvertImageToByteArray(My.Resources.UMA, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Perfiles
        Dim Id_perfiles As Integer = lo_Menu.CreateMenuItem("2801010063", Id_config, "Perfiles", "Perfiles", "InvertNomina")
        ' Perfiles closes the configuration root. Its two options use codes 63 and 64.
        lo_Menu.CreateMenuOption("2802020064", Id_perfiles, "Configurar", "Configurar", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 63", CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Configura, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 64, paired with the Configurar option above under the same parent.
        lo_Menu.CreateMenuOption("2802020065", Id_perfiles, "Asignar", "Asignar", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 64", CLS_Image.ConvertImageToByteArray(My.Resources.Perfil_Asigna, Imaging.ImageFormat.Png), "", "InvertNomina")


        '########MODULO ADMON DE PERSONAL INVERT
        Dim Id_aper As Integer = lo_Menu.CreateMenuItem("2801010066", 0, "Modulo Admon. de Personal Invert", "Modulo Admon. de Personal Invert", "InvertNomina")

        ''Opciones Iniciales
        lo_Menu.CreateMenuOption("2802020067", Id_aper, "ABC Trabajadores", "ABC Trabajadores", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS ABC ", CLS_Image.ConvertImageToByteArray(My.Resources.ABC_Trabajadores, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Reportes
        Dim Id_repaper As Integer = lo_Menu.CreateMenuItem("2801010068", Id_aper, "Reportes", "Reportes", "InvertNomina")
        ' The personnel module's Reportes subgroup; codes 10 and 20.
        lo_Menu.CreateMenuOption("2802020069", Id_repaper, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 10", CLS_Image.ConvertImageToByteArray(My.Resources.Datos_Infonavit, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Second and last report of the personnel module.
        lo_Menu.CreateMenuOption("2802020070", Id_repaper, "Movimientos Grales.", "Movimientos Grales.", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 20", CLS_Image.ConvertImageToByteArray(My.Resources.Movimientos_Grales, Imaging.ImageFormat.Png), "", "InvertNomina")


        '########MODULO RECURSOS HUMANOS INVERT
        Dim Id_RHumanos As Integer = lo_Menu.CreateMenuItem("2801010071", 0, "Modulo Recursos Humanos Invert", "Modulo Recursos Humanos Invert", "InvertNomina")

        ''Reportes
        Dim Id_rep_RHumanos As Integer = lo_Menu.CreateMenuItem("2801010072", Id_RHumanos, "Reportes", "Reportes", "InvertNomina")
        ' The human resources reports use codes 40, 50, NR16, 17A and 60HI, mixing digits and
        ' letters.
        lo_Menu.CreateMenuOption("2802020073", Id_rep_RHumanos, "Relación Empleados", "Relación Empleado", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 40", CLS_Image.ConvertImageToByteArray(My.Resources.Relacion_Empleados, Imaging.ImageFormat.Png), "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020074", Id_rep_RHumanos, "Aniversarios", "Aniversarios", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 50", Nothing, "", "InvertNomina")
        ' Code NR16, with no icon.
        lo_Menu.CreateMenuOption("2802020075", Id_rep_RHumanos, "Datos Generales", "Datos Generales", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS NR16", Nothing, "", "InvertNomina")
        lo_Menu.CreateMenuOption("2802020076", Id_rep_RHumanos, "Material Resguardado", "Material Resguardado", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 17A", CLS_Image.ConvertImageToByteArray(My.Resources.Material_Resguardo, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' This argument string ends with a space after 60HI, as several below do, while others
        ' such as "&USR &PASS 40" do not. The literal reaches CreateMenuOption exactly as written.
        ' The description "Hist. de Promocioneso" also differs from the name.
        lo_Menu.CreateMenuOption("2802020077", Id_rep_RHumanos, "Hist. de Promociones", "Hist. de Promocioneso", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 60HI ", CLS_Image.ConvertImageToByteArray(My.Resources.Historial_Promociones, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Contratos
        Dim Id_contratos As Integer = lo_Menu.CreateMenuItem("2801010078", Id_RHumanos, "Contratos", "Contratos", "InvertNomina")
        ' Contratos is a second subgroup under Id_RHumanos. Both its argument strings end with a
        ' trailing space.
        lo_Menu.CreateMenuOption("2802020079", Id_contratos, "Tipos de Documentos", "Tipos de Documentos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 54 ", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Documentos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 55, next to 54 from the option above.
        lo_Menu.CreateMenuOption("2802020080", Id_contratos, "Documentos Varios", "Documentos Varios", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 55 ", CLS_Image.ConvertImageToByteArray(My.Resources.Documentos_Varios, Imaging.ImageFormat.Png), "", "InvertNomina")


        '#########MODULO NÓMINA INVERT
        Dim Id_nomiI As Integer = lo_Menu.CreateMenuItem("2801010081", 0, "Nómina Invert", "Nómina Invert", "InvertNomina")

        ''Nomina
        Dim Id_nom_calcn As Integer = lo_Menu.CreateMenuItem("2801010082", Id_nomiI, "Cálculo de Nómina", "Cálculo de Nómina", "InvertNomina")

        ''Reportes
        Dim Id_rep_nom As Integer = lo_Menu.CreateMenuItem("2801010083", Id_nom_calcn, "Reportes", "Reportes", "InvertNomina")
        ' Three levels under the payroll root: Nómina Invert, Cálculo de Nómina, Reportes, then
        ' these options. This one has no icon.
        lo_Menu.CreateMenuOption("2802030084", Id_rep_nom, "Detalle de Nómina", "Detalle de Nómina", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 873 ", Nothing, "", "InvertNomina")
        ' Code 86B, with the Recibos resource as icon.
        lo_Menu.CreateMenuOption("2802030085", Id_rep_nom, "Recibos", "Recibos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 86B ", CLS_Image.ConvertImageToByteArray(My.Resources.Recibos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 16; it differs from NR16 in the human resources reports only by prefix.
        lo_Menu.CreateMenuOption("2802030086", Id_rep_nom, "Amarre de Nómina", "Amarre de Nómina", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 16 ", CLS_Image.ConvertImageToByteArray(My.Resources.Amarre_Nomina, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 05, distinct from 05A used for the settlement net report.
        lo_Menu.CreateMenuOption("2802030087", Id_rep_nom, "Netos a Pagar", "Netos a Pagar", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 05 ", Nothing, "", "InvertNomina")
        ' Same Nomina_Conceptos icon as the settlement concepts report further down, but a
        ' different code (09 versus 9Z).
        lo_Menu.CreateMenuOption("2802030088", Id_rep_nom, "Nómina por Concepto", "Nómina por Concepto", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 09 ", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''acumulados
        Dim Id_Acumu As Integer = lo_Menu.CreateMenuItem("2801010089", Id_nomiI, "Acumulados nómina", "Acumulados nómina", "InvertNomina")
        ' The accumulated-payroll group sits directly under Id_nomiI, beside Cálculo de Nómina.
        lo_Menu.CreateMenuOption("2802030090", Id_Acumu, "Consulta Acumulados", "Consulta Acumulados", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAH ", CLS_Image.ConvertImageToByteArray(My.Resources.acumuladosTrab, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAX, reusing the anual icon that the annual SAT report also uses.
        lo_Menu.CreateMenuOption("2802030091", Id_Acumu, "Comprobación de impuestos", "Comprobación de impuestos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS AAX", CLS_Image.ConvertImageToByteArray(My.Resources.anual, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''Reportes
        Dim Id_rep_acu As Integer = lo_Menu.CreateMenuItem("2801010092", Id_nomiI, "Reportes", "Reportes", "InvertNomina")
        ' A second Reportes group, directly under Id_nomiI. It is a different parent from the
        ' Reportes nested under Cálculo de Nómina.
        lo_Menu.CreateMenuOption("2802030093", Id_rep_acu, "Acum. por Concepto", "Acum. por Concepto", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 89AC ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Concepto, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 90, accumulated fiscal report.
        lo_Menu.CreateMenuOption("2802030094", Id_rep_acu, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 90 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 97; the label uses "x" as written.
        lo_Menu.CreateMenuOption("2802030095", Id_rep_acu, "Acum. x Trabajador", "Acum. x Trabajador", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 97 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 98, last of the accumulated reports.
        lo_Menu.CreateMenuOption("2802030096", Id_rep_acu, "Acum. General", "Acum. General", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 98 ", CLS_Image.ConvertImageToByteArray(My.Resources.Acumulado_General, Imaging.ImageFormat.Png), "", "InvertNomina")

        ''finiquitos
        Dim Id_finiquito As Integer = lo_Menu.CreateMenuItem("2801010097", Id_nomiI, "Finiquitos", "Finiquitos", "InvertNomina")

        'Catalogo de finiquitos
        Dim Id_cat_finiq As Integer = lo_Menu.CreateMenuItem("2801010098", Id_finiquito, "Catalogo Finiquitos", "Catalogo Finiquitos", "InvertNomina")
        ' Codes 00 and 01 keep their leading zero because they are part of the string, not
        ' numbers.
        lo_Menu.CreateMenuOption("2802010099", Id_cat_finiq, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 00 ", CLS_Image.ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 01, second settlement catalog option.
        lo_Menu.CreateMenuOption("2802010100", Id_cat_finiq, "Causas Separacion", "Causas Separacion", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 01 ", CLS_Image.ConvertImageToByteArray(My.Resources.Causas_Finiquitos, Imaging.ImageFormat.Png), "", "InvertNomina")

        'procesos finiquitos
        Dim Id_proces_finiq As Integer = lo_Menu.CreateMenuItem("2801010101", Id_finiquito, "Procesos Finiquitos", "Procesos Finiquitos", "InvertNomina")
        ' Settlement processing. Code 02 has no trailing space, unlike 04 and 65 below.
        lo_Menu.CreateMenuOption("2802020102", Id_proces_finiq, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 02", CLS_Image.ConvertImageToByteArray(My.Resources.Calculo_Finiquito, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 04.
        lo_Menu.CreateMenuOption("2802020103", Id_proces_finiq, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 04 ", CLS_Image.ConvertImageToByteArray(My.Resources.Cierre_Finiquito, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 65, created without an icon.
        lo_Menu.CreateMenuOption("2802020104", Id_proces_finiq, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 65 ", Nothing, "", "InvertNomina")

        'consultas finiquitos
        Dim Id_consult_finiq As Integer = lo_Menu.CreateMenuItem("2801010105", Id_finiquito, "Consulta Histórico", "Consulta Histórico", "InvertNomina")
        ' The historical lookup subgroup holds a single option, code 03.
        lo_Menu.CreateMenuOption("2802020106", Id_consult_finiq, "Consulta Finiquito", "Consulta Finiquito", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 03 ", CLS_Image.ConvertImageToByteArray(My.Resources.Consulta_Finiquito, Imaging.ImageFormat.Png), "", "InvertNomina")

        'reportes finiquitos
        Dim Id_report_finiq As Integer = lo_Menu.CreateMenuItem("2801010107", Id_finiquito, "Reportes", "Reportes", "InvertNomina")
        ' Code 05A; only the final letter separates it from the net payroll report's 05.
        lo_Menu.CreateMenuOption("2802030108", Id_report_finiq, "Netos Finiquitos", "Netos Finiquitos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 05A ", Nothing, "", "InvertNomina")
        ' Code 874, next to 873 used by the payroll detail report.
        lo_Menu.CreateMenuOption("2802030109", Id_report_finiq, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 874", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code 9Z, using the same icon resource as the payroll concepts report.
        lo_Menu.CreateMenuOption("2802030110", Id_report_finiq, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 9Z", CLS_Image.ConvertImageToByteArray(My.Resources.Nomina_Conceptos, Imaging.ImageFormat.Png), "", "InvertNomina")

        'Nomiexcel
        lo_Menu.CreateMenuOption("2802030111", Id_nomiI, "NomiExcel", "NomiExcel", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 9W ", Nothing, "", "InvertNomina")

        'fiscales
        Dim Id_fiscales As Integer = lo_Menu.CreateMenuItem("2801010112", Id_nomiI, "Fiscales", "Fiscales", "InvertNomina")
        ' Fiscales sits under Id_nomiI. Both its options use three-digit codes, 995 and 997, and
        ' have no icon.
        lo_Menu.CreateMenuOption("2802020113", Id_fiscales, "Sincronizar UUID", "Sincronizar UUID", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 995 ", Nothing, "", "InvertNomina")
        ' Code 997, the last payroll option.
        lo_Menu.CreateMenuOption("2802020114", Id_fiscales, "Resumen Anual", "Resumen Anual", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 997 ", Nothing, "", "InvertNomina")


        '#########MODULO VISOR SAT
        Dim Id_visor As Integer = lo_Menu.CreateMenuItem("2801010115", 0, "Modulo Visor SAT", "Modulo Visor SAT", "InvertNomina")

        'menu cargas
        Dim Id_VisorApp As Integer = lo_Menu.CreateMenuItem("2801010116", Id_visor, "Aplicaciones Visor SAT", "Aplicaciones Visor SAT", "InvertNomina")
        ' The Visor SAT options pass m_InvertEXE directly rather than through String.Format, and
        ' use codes AAJ and AAK.
        lo_Menu.CreateMenuOption("2802040117", Id_VisorApp, "Carga Excel Visor SAT", "Carga Excel Visor SAT", "EXE", m_InvertEXE, "&USR &PASS AAJ", CLS_Image.ConvertImageToByteArray(My.Resources.FileSAT, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' The name "Calcular Visor SAT" and description "Calcular Total Nomina" differ, so the two
        ' stored texts do not match.
        lo_Menu.CreateMenuOption("2802040118", Id_VisorApp, "Calcular Visor SAT", "Calcular Total Nomina", "EXE", m_InvertEXE, "&USR &PASS AAK", CLS_Image.ConvertImageToByteArray(My.Resources.Calculo, Imaging.ImageFormat.Png), "", "InvertNomina")

        'REPORTES VISOR SAT
        Dim Id_ReporteVisorSAT As Integer = lo_Menu.CreateMenuItem("2801010119", Id_visor, "Reportes Visor SAT", "Reportes Visor SAT", "InvertNomina")
        ' Descriptions here are longer than the names, for example "Reporte de conciliacion de
        ' total". Each text goes to CreateMenuOption as written.
        lo_Menu.CreateMenuOption("2802030120", Id_ReporteVisorSAT, "Reporte General Visor SAT", "Reporte de conciliacion de total", "EXE", m_InvertEXE, "&USR &PASS AAL", CLS_Image.ConvertImageToByteArray(My.Resources.report, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAM with the anual icon.
        lo_Menu.CreateMenuOption("2802030121", Id_ReporteVisorSAT, "Reporte Anual SAT", "Calculo Total anual", "EXE", m_InvertEXE, "&USR &PASS AAM", CLS_Image.ConvertImageToByteArray(My.Resources.anual, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAN with the mensual icon.
        lo_Menu.CreateMenuOption("2802030122", Id_ReporteVisorSAT, "Reporte Mensual SAT", "Calcular Total mensual", "EXE", m_InvertEXE, "&USR &PASS AAN", CLS_Image.ConvertImageToByteArray(My.Resources.mensual, Imaging.ImageFormat.Png), "", "InvertNomina")


        'MODULOS EXTRAS
        Dim Id_rep_reportes As Integer = lo_Menu.CreateMenuItem("2801010123", Id_visor, "Texto Visor SAT", "Texto Visor SAT", "InvertNomina")
        ' A third Visor SAT subgroup; code AAO uses the warning icon.
        lo_Menu.CreateMenuOption("2802030124", Id_rep_reportes, "Rrp. Inconsistencias Cat. SAT", "XML TIMBRADOS INCORRECTOS VS SAT", "EXE", m_InvertEXE, "&USR &PASS AAO", CLS_Image.ConvertImageToByteArray(My.Resources.warning, Imaging.ImageFormat.Png), "", "InvertNomina")
        ' Code AAQ, without an icon.
        lo_Menu.CreateMenuOption("2802030125", Id_rep_reportes, "Rep. Subsidio al Empleo", "Rep. Subsidio al Empleo", "EXE", m_InvertEXE, "&USR &PASS AAQ", Nothing, "", "InvertNomina")


        '#########MODULO UTILERIAS INVERT
        Dim Id_InvertUtiler As Integer = lo_Menu.CreateMenuItem("2801010126", 0, "Modulo Utilerias Invert", "Modulo Utilerias Invert", "InvertNomina")

        'Empleados
        Dim Id_Nomiutile_tray As Integer = lo_Menu.CreateMenuItem("2801010127", Id_InvertUtiler, "Empleados", "Empleados", "InvertNomina")
        ' Utilities root, then the Empleados subgroup, then a single option with code P20.
        lo_Menu.CreateMenuOption("2802040128", Id_Nomiutile_tray, "Borrado Fisico", "Borrado Fisico", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS P20 ", Nothing, "", "InvertNomina")

        'Respaldos
        Dim Id_respaldo As Integer = lo_Menu.CreateMenuItem("2801010129", Id_InvertUtiler, "Respaldos", "Respaldos", "InvertNomina")
        ' The backup options use codes 30R and 20B, both ending in a space.
        lo_Menu.CreateMenuOption("2802010130", Id_respaldo, "Respaldo", "Respaldo", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 30R ", Nothing, "", "InvertNomina")
        ' Code 20B, under the same Respaldos parent.
        lo_Menu.CreateMenuOption("2802020131", Id_respaldo, "Bitacora", "Bitacora", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 20B ", Nothing, "", "InvertNomina")

        'Generales
        Dim Id_generalu As Integer = lo_Menu.CreateMenuItem("2801010132", Id_InvertUtiler, "Generales", "Generales", "InvertNomina")
        ' Codes PRO01, P21 and 83 under the last group. The options are created in source order.
        lo_Menu.CreateMenuOption("2802020133", Id_generalu, "Menú Opciones", "Menú Opciones", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS PRO01 ", Nothing, "", "InvertNomina")
        ' Code P21, close to P20 in the Empleados subgroup.
        lo_Menu.CreateMenuOption("2802020134", Id_generalu, "Desbloquear Usuario", "Desbloquear Usuario", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS P21 ", Nothing, "", "InvertNomina")
        ' Code 83. This is the last entry created in the method, which ends with the sequence
        ' suffix at 0135.
        lo_Menu.CreateMenuOption("2802020135", Id_generalu, "Bitacora Operacion", "Operacion Bitacora", "EXE", String.Format("{0}", m_InvertEXE), "&USR &PASS 83 ", Nothing, "", "InvertNomina")


        '##########################################################FIN CONFIGURACION NOMINA##########################################################

    End Sub
End Class
