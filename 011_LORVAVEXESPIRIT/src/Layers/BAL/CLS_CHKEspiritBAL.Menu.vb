' Seeds the menu tree for the program code "Espirit" the first time it is checked.
' VerifyEspiritMenu asks the menu business object for root entries of that program and builds the
' whole hierarchy in one pass only when none come back. Folders are made with CreateMenuItem,
' whose returned id becomes the parent argument of later calls, so four integer cursors (ParentId,
' MenuId, SubMenu, LastMenuId) carry the current position down the tree and must be reassigned in
' creation order. Leaf options are added with CreateMenuOption, either as an "EXE" launch of an
' executable with an argument string, or as a "BOOK" entry whose target comes from an id lookup by
' title. Each option's icon is an embedded resource passed through the imported
' ConvertImageToByteArray with ImageFormat.Jpeg.
Imports System.Drawing.Imaging
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_Image

Namespace Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region " Private Functions "

    ''' <summary>
    ''' Does the existence check and, when it finds nothing, the full build. It takes no input and
    ''' returns nothing, so its only effects are the entries created through MenuBL and any
    ''' exception it throws. When root entries already exist the method creates nothing. Edits to
    ''' the tree in this method therefore reach only a store where FindBy finds no root entry for
    ''' the program; a store seeded by an earlier run keeps its existing tree.
    ''' </summary>
    Private Sub VerifyEspiritMenu()

        ' Any failure in the lookup, in a book.GetId call, in an image conversion or in a create
        ' call stops the build at that point and goes to the Catch below. Calls that already ran
        ' are not undone here. If the first root folder was stored before the failure, the next
        ' check finds it and skips the whole build.
        Try
            ' Used only as a query filter. The two properties set below make FindBy look for
            ' top-level entries of this program; no other field of this object is set.
            Dim MenuEntity As New MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo
            ' Supplies book.GetId for the "BOOK" options. Each such call passes a title string,
            ' and the returned value takes the place of the executable name and argument string
            ' that "EXE" options pass. Because the lookups run during seeding, each title must
            ' resolve when this method runs. Changing a title string changes what that option
            ' points to.
            Dim book = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Book
            Dim bookSubSet = New MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet

            ' The literal "Espirit" is also passed as the program argument of every CreateMenuItem
            ' and CreateMenuOption call below. The filter and the created rows must keep the same
            ' code; if they differed, the next check would find no roots and run the build again.
            MenuEntity.ProgramCode = "Espirit"
            ' ParentId 0 marks a root entry, the same literal 0 used later when top-level folders
            ' are created. The check therefore looks only at the first level of the tree, not at
            ' any folder or option below it.
            MenuEntity.ParentId = 0

            ' Every folder and option below is created through this one instance, and the ids it
            ' returns are what link children to parents.
            Dim MenuBL As New MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU
            ' The returned list may be Nothing or empty; the condition below treats both the same
            ' way and starts the build. Only whether the list has entries is used, never their
            ' contents.
            Dim Lista As List(Of MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo) = MenuBL.FindBy(MenuEntity)

            ' Holds the id of the folder that a run of second-level folders hangs from. It is set
            ' once, to the Configuración id, and stays fixed while Generales, Nomina, Reportes,
            ' Seguro Social and Perfiles are created under it.
            Dim ParentId As Integer
            ' Holds the id of the folder currently being filled one level below ParentId or below
            ' the root. It is overwritten each time a new folder at that level is made, so after
            ' reassignment nothing more can be added to the previous one.
            Dim MenuId As Integer
            ' Holds the id of the latest third-level folder. In two places it is reassigned to a
            ' folder created under its own old value, which moves one level deeper and loses the
            ' outer folder's id.
            Dim SubMenu As Integer
            ' Spare cursor for a folder one step deeper than MenuId or SubMenu. It is used where a
            ' branch needs its own children while the outer cursor must keep its value, for
            ' example Empresa under Configuración, IMSS under Trans. de Archivos, or SUA under
            ' Transf. de Archivos.
            Dim LastMenuId As Integer

            ' The build runs only when no root entry is found. Example: a first run against an
            ' empty table gets an empty list and creates twelve top-level folders (Configuración
            ' and the eleven later created with parent 0); a second run finds those roots and
            ' skips all of it. Nothing deeper is tested, so a tree whose roots exist but whose
            ' lower levels are partial is left as it is.
            If Lista Is Nothing OrElse Lista.Count = 0 Then

                ' Zero makes Configuración a root folder, matching the filter used in the check
                ' above.
                ParentId = 0
                ' The returned id is kept in MenuId and later copied to ParentId. It becomes the
                ' parent of Empresa here and of Generales, Nomina, Reportes, Seguro Social and
                ' Perfiles further down.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Configuración", "Configuración", "Espirit")  'CONFIGURACION
                ' Empresa sits under Configuración. LastMenuId keeps its id through the options
                ' that follow and through the Departamentos and Puestos folders, all of which take
                ' it as parent; the later options Frecuencias de Pago through Parametros also
                ' attach here after those folders.
                LastMenuId = MenuBL.CreateMenuItem(MenuId, "Empresa", "Empresa", "Espirit") 'EMPRESA

                'TBGRUNOM
                MenuBL.CreateMenuOption(LastMenuId, "Grupo Empresarial", "Grupo Empresarial", "EXE", "CAPTURAS.exe", "&USR &PASS 76", ConvertImageToByteArray(My.Resources.Grupos, ImageFormat.Jpeg), "http://www.docs.example/ESPIRIT/Grupo_Empresarial/Grupo_Empresarial.html", "Espirit", "")

                'TBEMPRESA
                MenuBL.CreateMenuOption(LastMenuId, "Empresa", "Empresa", "EXE", "CAPTURAS.exe", "&USR &PASS 56", ConvertImageToByteArray(My.Resources.Empresa, ImageFormat.Jpeg), "http://www.docs.example/ESPIRIT/Empresa/Empresa.html", "Espirit", "")

                'TBREGPATRON
                MenuBL.CreateMenuOption(LastMenuId, "Registro Patronal", "Registro Patronal", "EXE", "CAPTURAS.exe", "&USR &PASS 57", ConvertImageToByteArray(My.Resources.Registro_Patronal, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Registro_Patronal/Registro-Patronal.html", "Espirit", "")

                'TBSUCURSAL
                MenuBL.CreateMenuOption(LastMenuId, "Sucursales", "Sucursales", "EXE", "CAPTURAS.exe", "&USR &PASS 58", ConvertImageToByteArray(My.Resources.Sucursal, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Sucursal/Sucursal.html", "Espirit", "")

                'TBCCOSTO
                MenuBL.CreateMenuOption(LastMenuId, "Centros de Costo", "Centros de Costo", "EXE", "CAPTURAS.exe", "&USR &PASS 60", ConvertImageToByteArray(My.Resources.Centro_Costo, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Centros_de_Costos/Centros_de_Costos.html", "Espirit", "")

                'TBDIVISIONES
                MenuBL.CreateMenuOption(LastMenuId, "Divisiones", "Diviciones", "EXE", "CAPTURAS.exe", "&USR &PASS 78", ConvertImageToByteArray(My.Resources.Divisiones, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Divisiones/Divisiones.html", "Espirit", "")

                'TBTIPOINTE
                MenuBL.CreateMenuOption(LastMenuId, "Tipos de Integracion", "Tipos de Integracion", "EXE", "CAPTURAS.exe", "&USR &PASS 53", ConvertImageToByteArray(My.Resources.Tipos_Integracion, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Tipos_Integracion/Tipos_Integracion.html", "Espirit", "")


                ' Departamentos is a folder inside Empresa. SubMenu receives its id, and the next
                ' two options attach to it; both use the Departamentos icon and the same help page
                ' address.
                SubMenu = MenuBL.CreateMenuItem(LastMenuId, "Departamentos", "Departamentos", "Espirit")
                'TBCATEGORIA
                MenuBL.CreateMenuOption(SubMenu, "Categorias", "Categorias", "EXE", "CAPTURAS.exe", "&USR &PASS 88", ConvertImageToByteArray(My.Resources.Departamentos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Departamentos/Departamentos.html", "Espirit", "")
                'TBDEPTOS
                MenuBL.CreateMenuOption(SubMenu, "Departamentos", "Departamentos", "EXE", "CAPTURAS.exe", "&USR &PASS 61", ConvertImageToByteArray(My.Resources.Departamentos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Departamentos/Departamentos.html", "Espirit", "")

                ' Reassigning SubMenu here closes the Departamentos folder to further children.
                ' The three Puestos options that follow attach to this new folder and share the
                ' Puestos icon and help page.
                SubMenu = MenuBL.CreateMenuItem(LastMenuId, "Puestos", "Puestos", "Espirit")

                'TBPUESTOUNICO Nueva tabla
                MenuBL.CreateMenuOption(SubMenu, "Puestos Unicos", "Puestos Unicos", "EXE", "CAPTURAS.exe", "&USR &PASS 89", ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")

                'TBPUESTO
                MenuBL.CreateMenuOption(SubMenu, "Catalogo Puestos", "Catalogo Puestos", "EXE", "CAPTURAS.exe", "&USR &PASS 62", ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")

                'TBGRUPOPTOS Nueva tabla
                MenuBL.CreateMenuOption(SubMenu, "Grupo Puestos", "Grupo Puestos", "EXE", "CAPTURAS.exe", "&USR &PASS 87", ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Puestos/Puestos.html", "Espirit", "")

                'TBFRTENOM
                MenuBL.CreateMenuOption(LastMenuId, "Frecuencias de Pago", "Frecuencias de Pago", "EXE", "CAPTURAS.exe", "&USR &PASS 52", ConvertImageToByteArray(My.Resources.Frecuencia_Pago, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Frecuencias_de_Pago/Frecuencias_de_Pago.html", "Espirit", "")

                'TBDATOSEXTRA/TBNOMDEFDATEX Header and Detail
                MenuBL.CreateMenuOption(LastMenuId, "Conf. Datos Extras", "Conf. Datos Extras", "EXE", "CAPTURAS.exe", "&USR &PASS 13", ConvertImageToByteArray(My.Resources.Datos_Extras, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Datos_Extras/Datos_Extras.html", "Espirit", "")

                'TBCALCULOPTO
                MenuBL.CreateMenuOption(LastMenuId, "Staffing", "Staffing", "EXE", "CAPTURAS.exe", "&USR &PASS 34", ConvertImageToByteArray(My.Resources.Staffing, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Staffing/Staffing.html", "Espirit", "")

                'TBPARAMETRO
                MenuBL.CreateMenuOption(LastMenuId, "Parametros", "Parametros", "EXE", "CAPTURAS.exe", "&USR &PASS 59", ConvertImageToByteArray(My.Resources.Parametros, ImageFormat.Jpeg), " ", "Espirit", "")

                ' From here on ParentId holds the Configuración id while MenuId is reused for each
                ' second-level folder. Without this copy, each new folder would be created under
                ' the previous one instead of all being siblings inside Configuración.
                ParentId = MenuId
                ' Generales collects the options below and the Escolaridad folder. Its two BOOK
                ' options pass the value from book.GetId in the position where EXE options pass
                ' the executable and its argument string, so those calls take one argument fewer.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Generales", "Generales", "Espirit")

                'TBENTIDAD     
                MenuBL.CreateMenuOption(MenuId, "Entidad Federativa", "Entidad Federativa", "EXE", "CAPTURAS.exe", "&USR &PASS 72", ConvertImageToByteArray(My.Resources.Entidad_Federativa, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Entidades_Federativas/Entidades_Federativas.html", "Espirit", "")

                'TBINCAPACI
                MenuBL.CreateMenuOption(MenuId, "Tipos de Incapacidad", "Tipos de Incapacidad", "BOOK", book.GetId("Tipo de Incapacidad"), ConvertImageToByteArray(My.Resources.Tipos_Incapacidad, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBMOVIMIE
                MenuBL.CreateMenuOption(MenuId, "Tipos de Movimientos", "Tipos de Movimientos", "BOOK", book.GetId("Tipo de Movimiento"), ConvertImageToByteArray(My.Resources.Tipos_Movimientos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBAUSENCIA
                MenuBL.CreateMenuOption(MenuId, "Tipo de Ausentismos", "Tipo de Ausentismos", "EXE", "CAPTURAS.exe", "&USR &PASS 66", ConvertImageToByteArray(My.Resources.Tipos_Ausentismos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Tipos_Ausentismos/Tipos_Ausentismos.html", "Espirit", "")

                'TBBAJAS
                MenuBL.CreateMenuOption(MenuId, "Tipo de Bajas", "Tipo de Bajas", "EXE", "CAPTURAS.exe", "&USR &PASS 68", ConvertImageToByteArray(My.Resources.Tipos_Baja, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Tipos_Baja/Tipos_Baja.html", "Espirit", "")

                'TBCAMBIOPTO
                MenuBL.CreateMenuOption(MenuId, "Causa Cambio Puesto", "Causa Cambio Puesto", "EXE", "CAPTURAS.exe", "&USR &PASS 67", ConvertImageToByteArray(My.Resources.Cambio_Puesto, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Causa_Cambio_Puesto/Causa_Cambio_Puesto.html", "Espirit", "")

                'TBGRUPOBAJ
                MenuBL.CreateMenuOption(MenuId, "Clasificacion Baja", "Clasificacion Baja", "EXE", "CAPTURAS.exe", "&USR &PASS 69", ConvertImageToByteArray(My.Resources.Clasificacion_Baja, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Clasificacion_Bajas/Clasificacion_Bajas.html", "Espirit", "")

                'TBBANCOS
                MenuBL.CreateMenuOption(MenuId, "Bancos", "Bancos", "EXE", "CAPTURAS.exe", "&USR &PASS 70", ConvertImageToByteArray(My.Resources.Bancos, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Bancos/Bancos.html", "Espirit", "")

                'TBRESGUARDO
                MenuBL.CreateMenuOption(MenuId, "Material de Resguardo", "Material de Resguardo", "EXE", "CAPTURAS.exe", "&USR &PASS 71", ConvertImageToByteArray(My.Resources.Material_Resguardo, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Materiales/Materiales.html", "Espirit", "")

                ' Escolaridad is a folder inside Generales. Only SubMenu changes, so MenuId still
                ' points at Generales and ParentId still at Configuración.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Escolaridad", "Escolaridad", "Espirit")
                'TBINSTITUCION
                MenuBL.CreateMenuOption(SubMenu, "Instituciones", "Instituciones", "EXE", "CAPTURAS.exe", "&USR &PASS 75", ConvertImageToByteArray(My.Resources.Instituciones, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Instituciones_Educativas/Instituciones_Educativas.html", "Espirit", "")

                'TBESCOLARIDAD
                MenuBL.CreateMenuOption(SubMenu, "Nivel Academico", "Nivel Academico", "EXE", "CAPTURAS.exe", "&USR &PASS 73", ConvertImageToByteArray(My.Resources.Nivel_Academico, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Nivel_Academico/Nivel_Academico.html", "Espirit", "")

                'TBREFERENCIA
                MenuBL.CreateMenuOption(SubMenu, "Grado Academico", "Grado Academico", "EXE", "CAPTURAS.exe", "&USR &PASS 74", ConvertImageToByteArray(My.Resources.Grado_Academico, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Grados_Academicos/Grados_Academicos.html", "Espirit", "")

                ' MenuId moves to a Nomina folder under Configuración, a sibling of Generales
                ' because both take ParentId as parent. This folder is separate from the
                ' root-level Nómina created later with parent 0; the two get different ids.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Nomina", "Nomina", "Espirit")

                'TBCALCULOISR
                MenuBL.CreateMenuOption(MenuId, "Conf. Tipo Cálculo", "Conf. Tipo Cálculo", "BOOK", book.GetId("Conf. de Cal. ISPT"), ConvertImageToByteArray(My.Resources.Tipo_Calculo, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBTABLASISR
                MenuBL.CreateMenuOption(MenuId, "Tablas Art 113 y 115", "Tablas Art 113 y 115", "BOOK", book.GetId("Tablas Art. 113 y 115"), ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBTABLASISR
                MenuBL.CreateMenuOption(MenuId, "Tablas Art 114", "Tablas Art 1134", "BOOK", book.GetId("Tabla Art. 114"), ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBCONCEPTO
                MenuBL.CreateMenuOption(MenuId, "Catálogo Conceptos", "Catálogo Conceptos", "EXE", "CAPTURAS.exe", "&USR &PASS 51", ConvertImageToByteArray(My.Resources.Catalogo_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBCONCEPEXE
                MenuBL.CreateMenuOption(MenuId, "Conceptos Exentos", "Conceptos Exentos", "BOOK", book.GetId("Conceptos Excentos"), ConvertImageToByteArray(My.Resources.Conceptos_Exentos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Informativas DEM sits inside this Nomina folder. Its two options launch DEM.exe
                ' rather than CAPTURAS.exe, each with its own trailing token.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Informativas DEM", "Informativas DEM", "Espirit")
                'TBSECCIONES
                MenuBL.CreateMenuOption(SubMenu, "Secciones", "Secciones", "EXE", "DEM.exe", "&USR &PASS 92", ConvertImageToByteArray(My.Resources.Secciones_DEM, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Secciones_Declaracion_DEM/Secciones_Declaracion_DEM.html", "Espirit", "")
                'TBDECLARACION
                MenuBL.CreateMenuOption(SubMenu, "Conf. Declaracion", "Conf. Declaracion", "EXE", "DEM.exe", "&USR &PASS 93", ConvertImageToByteArray(My.Resources.Conf_Declaracion, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Configura_Declaracion_DEM/Configura_Declaracion_DEM.html", "Espirit", "")

                ' Reportes under Configuración receives a single option; it is a different folder
                ' from the several other Reportes folders made later, each with its own id.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Reportes", "Reportes", "Espirit")

                ' Target and argument string are stored as given. The token after &USR &PASS
                ' differs per option and reaches the executable unchanged, and the next string is
                ' the help page address for this entry; where no page is given, a single space is
                ' passed in that position.
                MenuBL.CreateMenuOption(MenuId, "Catálogos Generales", "Catálogos Generales", "EXE", "REPRH.exe", "&USR &PASS 9F", ConvertImageToByteArray(My.Resources.Catalogo_Generales, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Catalogos_Reportes_Generales/Catalogos_Reportes_Generales.html", "Espirit", "")

                ' This Seguro Social folder is under Configuración. A second folder with the same
                ' name is created at the root later, and each receives its own id, so they never
                ' share children.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Seguro Social", "Seguro Social", "Espirit")

                'TBSALREAL
                MenuBL.CreateMenuOption(MenuId, "Salarios Minimos", "Salarios Minimos", "BOOK", book.GetId("historial de minimos"), ConvertImageToByteArray(My.Resources.Salarios_Minimos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Factores Cuotas IMSS groups two BOOK options whose targets come from book.GetId
                ' calls made during this build.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Factores Cuotas IMSS", "Factores Cuotas IMSS", "Espirit")
                'TBCUOTASIMSS
                MenuBL.CreateMenuOption(SubMenu, "Porcentajes de Pagos", "Porcentajes de Pagos", "BOOK", book.GetId("cuotas imss"), ConvertImageToByteArray(My.Resources.Porcentaje_Pagos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBINPCRECARGOS
                MenuBL.CreateMenuOption(SubMenu, "INPC y Recargos", "INPC y Recargos", "BOOK", book.GetId("Incapacidades"), ConvertImageToByteArray(My.Resources.INPC_Recargos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' UMA is a second folder in the same Seguro Social folder, because MenuId still
                ' holds that folder's id after Factores Cuotas IMSS was filled through SubMenu.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "UMA", "UMA", "Espirit")
                'TBVALORUMA Nuevo dato a capturar
                MenuBL.CreateMenuOption(SubMenu, "Registro del UMA", "Registro del UMA", "EXE", "CAPTURAS.exe", "&USR &PASS 84", ConvertImageToByteArray(My.Resources.UMA, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Perfiles is the last folder under Configuración. After its two options ParentId
                ' is never read again; the remaining top-level folders are created with a literal
                ' 0.
                MenuId = MenuBL.CreateMenuItem(ParentId, "Perfiles", "Perfiles", "Espirit")

                'TBPRSCONFIGURACION
                MenuBL.CreateMenuOption(MenuId, "Configurar", "Configurar", "EXE", "CAPTURAS.exe", "&USR &PASS 63", ConvertImageToByteArray(My.Resources.Perfil_Configura, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Perfil_Configuracion/Perfil_Configuracion.html", "Espirit", "")

                'TBPRSASIGNACION
                MenuBL.CreateMenuOption(MenuId, "Asignar", "Asignar", "EXE", "CAPTURAS.exe", "&USR &PASS 64", ConvertImageToByteArray(My.Resources.Perfil_Asigna, ImageFormat.Jpeg), " http://www.docs.example/ESPIRIT/Perfil_Asignar/Perfil_Asignar.html", "Espirit", "")

                '**CONTROL PRESENCIA

                MenuId = MenuBL.CreateMenuItem(0, "Control Presencia", "Control Presencia", "Espirit")
                ' Control Presencia was created just above at root level with a literal 0.
                ' Registro Incidencias is its first folder and receives the five capture options
                ' that follow.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Registro Incidencias", "Registro Incidencias ", "Espirit")
                'TBAUSENTISMOS FALTAS
                MenuBL.CreateMenuOption(SubMenu, "Captura Ausentismos", "Captura Ausentismos", "EXE", "CAPTURAS.exe", "&USR &PASS 40", ConvertImageToByteArray(My.Resources.Captura_Ausentismos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBINCAPACI
                MenuBL.CreateMenuOption(SubMenu, "Captura Incapacidade", "Captura Incapacidades", "EXE", "CAPTURAs.exe", "&USR &PASS 29", ConvertImageToByteArray(My.Resources.Captura_Incapacidades, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBVACACION/TBVACACIONDIA
                MenuBL.CreateMenuOption(SubMenu, "Captura Vacaciones", "Captura Vacaciones", "EXE", "CAPTURAS.exe", "&USR &PASS 31", ConvertImageToByteArray(My.Resources.Captura_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBTIEMPOEX/TBTIEMPOEXITEM
                MenuBL.CreateMenuOption(SubMenu, "Captura Hrs. Extra", "Captura Hrs. Extra", "EXE", "CAPTURAS.exe", "&USR &PASS 38", ConvertImageToByteArray(My.Resources.Captura_HrsExtra, ImageFormat.Jpeg), " ", "Espirit", "")

                'CAP FALTAS
                MenuBL.CreateMenuOption(SubMenu, "Ausentismos por Fecha", "Ausentismos por Fecha", "EXE", "CAPTURAS.exe", "&USR &PASS 32", ConvertImageToByteArray(My.Resources.Ausentismos_Fecha, ImageFormat.Jpeg), " ", "Espirit", "")

                'REPORTES
                SubMenu = MenuBL.CreateMenuItem(SubMenu, "Reportes", "Reportes", "Espirit")
                ' SubMenu was just reassigned to a Reportes folder created with SubMenu itself as
                ' parent. This Reportes folder therefore sits inside Registro Incidencias, not
                ' directly under Control Presencia, and these three report options land there.
                MenuBL.CreateMenuOption(SubMenu, "Incapacidad", "Incapacidad", "EXE", "REPRH.exe", "&USR &PASS 8I", ConvertImageToByteArray(My.Resources.Captura_Incapacidades, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Report options in this group launch different executables (REPRH.exe,
                ' REPNOM.exe, RepRh.exe); the target string is stored exactly as written.
                MenuBL.CreateMenuOption(SubMenu, "Tiempo Extra", "Tiempo Extra", "EXE", "REPNOM.exe", "&USR &PASS 9Q", ConvertImageToByteArray(My.Resources.Captura_HrsExtra, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Icons are reused across options: this entry shares the Captura_Ausentismos
                ' resource with the capture option of the same subject above, converted again for
                ' this call.
                MenuBL.CreateMenuOption(SubMenu, "Relacion Ausentismos", "Relacion Ausentismos", "EXE", "RepRh.exe", "&USR &PASS 00", ConvertImageToByteArray(My.Resources.Captura_Ausentismos, ImageFormat.Jpeg), " ", "Espirit", "")

                'RELOJ CHECADOR
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reloj Checador", "Reloj Checador", "Espirit")

                'CONTROL ACCESO
                MenuBL.CreateMenuOption(SubMenu, "Control Acceso", "Control Acceso", "EXE", "RELOJ.exe", "&USR &PASS 24", ConvertImageToByteArray(My.Resources.Control_Acceso, ImageFormat.Jpeg), " ", "Espirit", "")

                'CONFIGURACION_RELOJ
                MenuBL.CreateMenuOption(SubMenu, "Configuracion Reloj", "Configuracion Reloj", "EXE", "RELOJNX.exe", "&USR &PASS 11.11", ConvertImageToByteArray(My.Resources.Configura_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")

                'MENSAJES_RRSS
                MenuBL.CreateMenuOption(SubMenu, "Mensajes Personales", "Mensajes Personales", "EXE", "RELOJ.exe", "&USR &PASS 13", ConvertImageToByteArray(My.Resources.Mensajes_Personales, ImageFormat.Jpeg), " ", "Espirit", "")

                'USUARIOS
                MenuBL.CreateMenuOption(SubMenu, "Usuarios", "Usuarios", "EXE", "RELOJ.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Usuarios, ImageFormat.Jpeg), " ", "Espirit", "")

                'ADMIN RELOJ
                MenuBL.CreateMenuOption(SubMenu, "Admin. Reloj", "Admin. Reloj", "EXE", "RELOJ.exe", "&USR &PASS 31", ConvertImageToByteArray(My.Resources.Admin_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")

                'ACCESO RELOJ
                MenuBL.CreateMenuOption(SubMenu, "Acceso Reloj", "Acceso Reloj", "EXE", "RELOJ.exe", "&USR &PASS M10", ConvertImageToByteArray(My.Resources.Acceso_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")


                'transfers_y_salva
                MenuBL.CreateMenuOption(SubMenu, "Sincroniza Lectores", "Sincroniza Lectores", "EXE", "RelojNX.exe", "&USR &PASS 42", ConvertImageToByteArray(My.Resources.Sincronizar_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")

                '***CHECADAS * MODULO
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Generales", "Generales", "Espirit")

                'HISTORIAL_TURNOS
                MenuBL.CreateMenuOption(SubMenu, "Historial de Turnos", "Historial de Turnos", "EXE", "RELOJ.exe", "&USR &PASS 27", ConvertImageToByteArray(My.Resources.Historial_Turnos, ImageFormat.Jpeg), " ", "Espirit", "")

                'CAPTURA_FESTIVOS
                MenuBL.CreateMenuOption(SubMenu, "Captura de Festivos", "Captura de Festivos", "EXE", "RELOJ.exe", "&USR &PASS 36", ConvertImageToByteArray(My.Resources.Captura_Festivos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TURNOS_HORARIOS
                MenuBL.CreateMenuOption(SubMenu, "Turnos y Horarios", "Turnos y Horarios", "EXE", "RELOJ.exe", "&USR &PASS 22", ConvertImageToByteArray(My.Resources.Turnos_Horarios, ImageFormat.Jpeg), " ", "Espirit", "")

                'CHECADAS_DIARIAS
                MenuBL.CreateMenuOption(SubMenu, "Checadas Diarias", "Checadas Diarias", "EXE", "RELOJ.exe", "&USR &PASS 25", ConvertImageToByteArray(My.Resources.Checadas_Diarias, ImageFormat.Jpeg), " ", "Espirit", "")

                'ESQUEMA_ROTACION
                MenuBL.CreateMenuOption(SubMenu, "Esquemas de Rotacion", "Esquemas de Rotacion", "EXE", "RELOJ.exe", "&USR &PASS 28", ConvertImageToByteArray(My.Resources.Esquema_Rotacion, ImageFormat.Jpeg), " ", "Espirit", "")

                'ASIGNA_SUPERVISORES
                MenuBL.CreateMenuOption(SubMenu, "Asignar Supervisores", "Asignar Supervisores", "EXE", "RELOJ.exe", "&USR &PASS 41", ConvertImageToByteArray(My.Resources.Asignar_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")

                '***REPORTES

                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reportes", "Reportes ", "Espirit")

                ' This Reportes folder is created with MenuId as parent, so it sits directly under
                ' Control Presencia. It is a different folder from the nested Reportes inside
                ' Registro Incidencias.
                MenuBL.CreateMenuOption(SubMenu, "Checadas Diarias", "Checadas Diarias", "EXE", "REPRH.exe", "&USR &PASS 9A", ConvertImageToByteArray(My.Resources.Checadas_Diarias, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Shares the Control_Acceso icon with the Reloj Checador option of the same name
                ' but launches REPRH.exe, with its own token.
                MenuBL.CreateMenuOption(SubMenu, "Control Acceso", "Control Acceso", "EXE", "REPRH.exe", "&USR &PASS 9X", ConvertImageToByteArray(My.Resources.Control_Acceso, ImageFormat.Jpeg), " ", "Espirit", "")

                'LISTA_ASISTENCIA
                MenuBL.CreateMenuOption(SubMenu, "Lista de Asistencia", "Lista de Asistencia", "EXE", "REPRH.exe", "&USR &PASS 9A11", ConvertImageToByteArray(My.Resources.Lista_Asistencia, ImageFormat.Jpeg), " ", "Espirit", "")

                '***SUPERVISORES
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Supervisores", "Supervisores ", "Espirit")

                ' Supervisores options launch REPSUPERVISOR.exe with PRO-prefixed tokens; the last
                ' option in this folder, Asignar Incidencias, launches RELOJ.exe instead.
                MenuBL.CreateMenuOption(SubMenu, "Cambio Supervisores", "Cambio Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO02", ConvertImageToByteArray(My.Resources.Cambio_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The name and the description strings are passed separately; here they differ in
                ' wording, and each is stored as given.
                MenuBL.CreateMenuOption(SubMenu, "Bloqueo Supervisor", "Bloqueo Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO03", ConvertImageToByteArray(My.Resources.Bloqueo_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The last REPSUPERVISOR.exe option in this folder; the Generales folder under
                ' Utilerías also has one, with its own token.
                MenuBL.CreateMenuOption(SubMenu, "Reporte Supervisores", "Reporte Supervisores", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO04", ConvertImageToByteArray(My.Resources.Reporte_Supervisores, ImageFormat.Jpeg), " ", "Espirit", "")

                'ASIGNAR INCIDENCIAS
                MenuBL.CreateMenuOption(SubMenu, "Asignar Incidencias", "Asignar Incidencias", "EXE", "RELOJ.exe", "&USR &PASS 45", ConvertImageToByteArray(My.Resources.Lista_Asistencia, ImageFormat.Jpeg), " ", "Espirit", "")

                ' ***FIN MODULO CONTROL DE PRESENCIA***

                ' **A ADMON DE PERSONAL

                MenuId = MenuBL.CreateMenuItem(0, "Admon. de Personal", "Admon. de Personal", "Espirit")

                'TBEMPLEADOS
                MenuBL.CreateMenuOption(MenuId, "ABC de Trabajadores", "ABC de Trabajadores", "EXE", "CAPTURAS.exe", "&USR &PASS", ConvertImageToByteArray(My.Resources.ABC_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")

                'FOTOS TRABAJADORES
                MenuBL.CreateMenuOption(MenuId, "Fotos de Trabajadores", "Fotos de Trabajadores", "EXE", "CAPTURAS.exe", "&USR &PASS FOTOS", ConvertImageToByteArray(My.Resources.Foto, ImageFormat.Jpeg), " ", "Espirit", "")

                'TRANSFERENCIA ARCHIVOS IMSS
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Trans. de Archivos", "Trans. de Archivos", "Espirit")
                'INTERFASE_IDSE
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "IMSS", "IMSS", "Espirit")
                ' The IMSS folder hangs from Trans. de Archivos through LastMenuId, leaving
                ' SubMenu on the outer folder. Because SubMenu is reassigned right after this
                ' option, Trans. de Archivos receives no further children.
                MenuBL.CreateMenuOption(LastMenuId, "Interfase IDSE", "Interfase IDSE", "EXE", "LAYOUTS.exe", "&USR &PASS 811", ConvertImageToByteArray(My.Resources.Interface_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")

                'TABLAS GENERALES
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Tablas Generales", "Tablas Generales", "Espirit")
                'REQ CONTRATACION
                MenuBL.CreateMenuOption(SubMenu, "Req. Contratación", "Req. Contratación", "BOOK", book.GetId("Req de Contratacion"), ConvertImageToByteArray(My.Resources.Req_Contratacion, ImageFormat.Jpeg), " ", "Espirit", "")
                'REPORTES DE RECURSOS HUMANOS 
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reportes", "Reportes", "Espirit")
                ' First of five report options in the Reportes folder of Admon. de Personal; all
                ' of them attach to SubMenu until it is reassigned for Capacitación.
                MenuBL.CreateMenuOption(SubMenu, "Datos C. Infonavit", "Datos C. Infonavit", "EXE", "RepRh.exe", "&USR &PASS 10", ConvertImageToByteArray(My.Resources.Datos_Infonavit, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Same executable as the previous option, differing only in the trailing token.
                MenuBL.CreateMenuOption(SubMenu, "Movimientos Grales.", "Movimientos Grales.", "EXE", "RepRh.exe", "&USR &PASS 20", ConvertImageToByteArray(My.Resources.Movimientos_Grales, ImageFormat.Jpeg), " ", "Espirit", "")
                ' A Historial Laboral option also exists under Recursos Humanos, launching
                ' CAPACITACION.exe; the two are separate entries with separate parents.
                MenuBL.CreateMenuOption(SubMenu, "Historial Laboral", "Historial Laboral", "EXE", "REPRH.exe", "&USR &PASS 8F", ConvertImageToByteArray(My.Resources.Historial_Laboral, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Another RepRh.exe option, distinguished from its neighbours only by its trailing
                ' token.
                MenuBL.CreateMenuOption(SubMenu, "Vencimientos", "Vencimientos", "EXE", "RepRh.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Vencimientos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Empleados_st_Salud icon is reused later by the Finiquitos Masivos option.
                MenuBL.CreateMenuOption(SubMenu, "Empl. s/ T. Salud", "Empl. s/ T. Salud", "EXE", "REPRH.exe", "&USR &PASS 9I", ConvertImageToByteArray(My.Resources.Empleados_st_Salud, ImageFormat.Jpeg), " ", "Espirit", "")

                'CAPACITACION MODULO
                MenuId = MenuBL.CreateMenuItem(0, "Capacitación", "Capacitación", "Espirit")
                'TBCATCURSOS 
                'TBCATCURSOSNOM
                'TBCURSOS
                'CAPACITACION
                MenuBL.CreateMenuOption(MenuId, "Mod. Capacitacion", "Mod. Capacitacion", "EXE", "CAPACITACION.exe", "&USR &PASS MENU", ConvertImageToByteArray(My.Resources.Mod_Capacitacion, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Capacitación receives one direct option and then two folders; this Reportes
                ' folder takes the next two options.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reportes", "Reportes", "Espirit")
                ' REPRH.exe report, with its trailing token passed as the only distinguishing
                ' argument.
                MenuBL.CreateMenuOption(SubMenu, "Reporte Escolaridad", "Reporte Escolaridad", "EXE", "REPRH.exe", "&USR &PASS 61", ConvertImageToByteArray(My.Resources.Reporte_Escolaridad, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Second and last option in Capacitación's Reportes folder.
                MenuBL.CreateMenuOption(SubMenu, "Asistencia Inducción", "Asistencia Inducción", "EXE", "REPRH.exe", "&USR &PASS 91", ConvertImageToByteArray(My.Resources.Asistencia_Induccion, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Creating Interface reuses SubMenu, so the Reportes folder above takes no further
                ' options; the Cursos option attaches here.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Interface", "Interface", "Espirit")
                'TBCATCURSOS 
                MenuBL.CreateMenuOption(SubMenu, "Cursos", "Cursos", "EXE", "RepRh.exe", "&USR &PASS 8G", ConvertImageToByteArray(My.Resources.Interface_Cursos, ImageFormat.Jpeg), " ", "Espirit", "")


                'SUBMENU RECURSOS HUMANOS 
                MenuId = MenuBL.CreateMenuItem(0, "Recursos Humanos", "Recursos Humanos", "Espirit")
                'TBDATOSEMPLEADOS
                'TBDATOSEMPLEADOSREPORTES
                'TBEMPDATEX
                'TBVARIABLES
                'TBARCHINFO
                'ESTADÍSTICAS
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Estadisticas", "Estadisticas", "Espirit")
                ' Estadisticas under Recursos Humanos mixes launch targets: REPNOM.EXE, REPRH.EXE,
                ' CAPACITACION.exe and RepRh.exe each appear once in this folder.
                MenuBL.CreateMenuOption(SubMenu, "Productivo-Staffin", "Productivo-Staffin", "EXE", "REPNOM.EXE", "&USR &PASS 93", ConvertImageToByteArray(My.Resources.Productivo_Staffin, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Saldos Vacaciones report; only the trailing token identifies which report
                ' REPRH.EXE opens.
                MenuBL.CreateMenuOption(SubMenu, "Saldos Vacaciones", "Saldos Vacaciones", "EXE", "REPRH.EXE", "&USR &PASS 80", ConvertImageToByteArray(My.Resources.Saldos_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Uses the Historial_Laboral1 resource, a different icon from the one used for the
                ' Historial Laboral option under Admon. de Personal.
                MenuBL.CreateMenuOption(SubMenu, "Historial Laboral", "Historial Laboral", "EXE", "CAPACITACION.exe", "&USR &PASS 29", ConvertImageToByteArray(My.Resources.Historial_Laboral1, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Tablero_Control icon is reused later by the Conciliacion F.A. option in Cálculo
                ' de Nómina.
                MenuBL.CreateMenuOption(SubMenu, "Tablero de Control", "Tablero de Control", "EXE", "RepRh.exe", "&USR &PASS 25", ConvertImageToByteArray(My.Resources.Tablero_Control, ImageFormat.Jpeg), " ", "Espirit", "")


                'AUMENTO_SUELDO_MASIVO
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Aumento de Sueldos", "Aumento de Sueldos", "Espirit")
                ' Both Aumento de Sueldos options go through VARIABILIDAD.exe, differing only in
                ' their trailing tokens.
                MenuBL.CreateMenuOption(SubMenu, "Aumento Masivo", "Aumento Masivo", "EXE", "VARIABILIDAD.exe", "&USR &PASS 50", ConvertImageToByteArray(My.Resources.Aumento_Masivo, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option of Aumento de Sueldos before SubMenu moves to Recursos Humanos'
                ' Reportes folder.
                MenuBL.CreateMenuOption(SubMenu, "Borrado de Aumento", "Borrado de Aumento", "EXE", "VARIABILIDAD.exe", "&USR &PASS 52", ConvertImageToByteArray(My.Resources.Borrado_Aumento, ImageFormat.Jpeg), " ", "Espirit", "")
                'REPORTES
                'TBDATOSEMPLEADOS
                'TBEMPDATEX
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reportes", "Reportes", "Espirit")
                'Relacion_Empleados
                MenuBL.CreateMenuOption(SubMenu, "Relación Empleados", "Relación Empleados", "EXE", "RepRh.exe", "&USR &PASS 40", ConvertImageToByteArray(My.Resources.Relacion_Empleados, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBVACACION
                MenuBL.CreateMenuOption(SubMenu, "Aniversarios", "Aniversarios", "EXE", "RepRh.exe", "&USR &PASS 50", ConvertImageToByteArray(My.Resources.Captura_Vacaciones, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBDATOSEMPLEADOS
                'TBEMPPUESTO
                MenuBL.CreateMenuOption(SubMenu, "Datos Generales", "Datos Generales", "EXE", "REPRH.EXE", "&USR &PASS NR16", ConvertImageToByteArray(My.Resources.Catalogo_Generales, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Shares the Material_Resguardo icon with the catalogue option of the same subject
                ' in Configuración's Generales folder.
                MenuBL.CreateMenuOption(SubMenu, "Material Resguardo", "Material Resguardo", "EXE", "REPRH.EXE", "&USR &PASS 17A", ConvertImageToByteArray(My.Resources.Material_Resguardo, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option of Recursos Humanos' Reportes folder; the Contratos folder is
                ' created next with MenuId as parent.
                MenuBL.CreateMenuOption(SubMenu, "Hist. de Promociones", "Hist. de Promociones", "EXE", "RepRh.exe", "&USR &PASS 60", ConvertImageToByteArray(My.Resources.Historial_Promociones, ImageFormat.Jpeg), " ", "Espirit", "")

                '**
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Contratos", "Contratos", "Espirit")
                'TBTIPOCONTRATO
                MenuBL.CreateMenuOption(SubMenu, "Tipos de Documentos", "Tipos de Documentos", "EXE", "CAPTURAS.EXE", "&USR &PASS 54", ConvertImageToByteArray(My.Resources.Tipos_Documentos, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBCARTACONTRATO
                MenuBL.CreateMenuOption(SubMenu, "Documentos Varios", "Documentos Varios", "EXE", "CAPTURAS.exe", "&USR &PASS 55", ConvertImageToByteArray(My.Resources.Documentos_Varios, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBCONTRATO
                'TBCONTRATODET
                'TBCONTRATOTEMP
                'TBCONTRATODEL
                'TBCONTRATOFECHAS
                MenuBL.CreateMenuOption(SubMenu, "Contratos", "Contratos", "EXE", "CAPTURAS.EXE", "&USR &PASS 33A", ConvertImageToByteArray(My.Resources.Contratos, ImageFormat.Jpeg), " ", "Espirit", "")
                'CONSULTAR_CONTRATO
                MenuBL.CreateMenuOption(SubMenu, "Contratos Masivos", "Contratos Masivos", "EXE", "CAPTURAS.EXE", "&USR &PASS 431", ConvertImageToByteArray(My.Resources.Contratos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBCONTRATO
                'TBCONTRATODET
                'TBCONTRATOTEMP
                'TBCONTRATOFECHAS
                'TBCONTRATODEL
                MenuBL.CreateMenuOption(SubMenu, "Contratos Consulta", "Contratos Consulta", "EXE", "CAPTURAS.EXE", "&USR &PASS 43", ConvertImageToByteArray(My.Resources.Contrato_Consulta, ImageFormat.Jpeg), " ", "Espirit", "")

                'MODULO DE NOMINAS
                MenuId = MenuBL.CreateMenuItem(0, "Nómina", "Nómina", "Espirit")
                ' Cálculo de Nómina sits under the root Nómina folder. LastMenuId keeps its id so
                ' that, after the Capturas and Impotar Datos folders are filled through SubMenu,
                ' the calculation options further down can still attach to it.
                LastMenuId = MenuBL.CreateMenuItem(MenuId, "Cálculo de Nómina", "Cálculo de Nómina", "Espirit")
                ' Capturas is the first folder inside Cálculo de Nómina and takes the next three
                ' options.
                SubMenu = MenuBL.CreateMenuItem(LastMenuId, "Capturas", "Capturas", "Espirit")

                'TBCAPNOMENC/TBCAPNOMBLO
                MenuBL.CreateMenuOption(SubMenu, "Capturas x Concepto", "Capturas x Cocepto", "EXE", "CAPTURAS.exe", "&USR &PASS 25", ConvertImageToByteArray(My.Resources.Captura_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TBCAPNOMTRA/TBCAPTURASNOMBLOEMP/TBCAPTURASNOMENC
                MenuBL.CreateMenuOption(SubMenu, "Capturas x Empleado", "Capturas x Empleado", "EXE", "CAPTURAS.exe", "&USR &PASS 26", ConvertImageToByteArray(My.Resources.Captura_Empleado, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Last option in Capturas; SubMenu is reassigned on the next line.
                MenuBL.CreateMenuOption(SubMenu, "Capturas Saldos", "Capturas Saldos", "EXE", "CAPTURAS.exe", "&USR &PASS 39", ConvertImageToByteArray(My.Resources.Capturas_Saldos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Reassigning SubMenu closes Capturas. The folder name string is passed exactly as
                ' written and is what gets stored.
                SubMenu = MenuBL.CreateMenuItem(LastMenuId, "Impotar Datos", "Impotar Datos", "Espirit")
                'Carga Percec/Deduc
                MenuBL.CreateMenuOption(SubMenu, "Carga Percep/Deduc", "Carga Percep/Deduc", "EXE", "MigracionPerDeduc.exe", "&USR &PASS 01", ConvertImageToByteArray(My.Resources.Carga_PercDeduc, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Migration and export tools use their own executables; this entry and the one
                ' above pass the same trailing token, each to a different program.
                MenuBL.CreateMenuOption(SubMenu, "Carga Tiempo Extra", "Carga Tiempo Extra", "EXE", "ExportaHorasExtras.exe", "&USR &PASS 01", ConvertImageToByteArray(My.Resources.Carga_Tiempo_Extra, ImageFormat.Jpeg), " ", "Espirit", "")
                ' RELOJ.exe is also the target of the clock options under Control Presencia; only
                ' the token tells the entries apart.
                MenuBL.CreateMenuOption(SubMenu, "Interface Reloj", "Interface Reloj", "EXE", "RELOJ.exe", "&USR &PASS 33", ConvertImageToByteArray(My.Resources.Interface_Reloj, ImageFormat.Jpeg), " ", "Espirit", "")
                ' CALCULO.exe options here and below are told apart only by their trailing tokens.
                MenuBL.CreateMenuOption(SubMenu, "Sueldos Netos", "Sueldos Netos", "EXE", "CALCULO.exe", "&USR &PASS 59", ConvertImageToByteArray(My.Resources.Sueldos_Netos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option in Impotar Datos; the following options attach to LastMenuId instead
                ' of SubMenu.
                MenuBL.CreateMenuOption(SubMenu, "Conceptos Supervisor", "Conceptos Supervisor", "EXE", "CALCULO.exe", "&USR &PASS 28", ConvertImageToByteArray(My.Resources.Conceptos_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")

                'CALCULO DE NÓMINA
                'TBNOMDEFETAPANOM  
                'TBNOMDEFPERIODO
                MenuBL.CreateMenuOption(LastMenuId, "Cálculo General", "Cálculo General", "EXE", "CALCULO.exe", "&USR &PASS 51", ConvertImageToByteArray(My.Resources.Calculo_General, ImageFormat.Jpeg), " ", "Espirit", "")
                ' These options use LastMenuId, so they sit directly in Cálculo de Nómina, at the
                ' same level as the Capturas and Impotar Datos folders rather than inside either.
                MenuBL.CreateMenuOption(LastMenuId, "Cálculo Individual", "Cálculo Individual", "EXE", "CALCULO.exe", "&USR &PASS 52", ConvertImageToByteArray(My.Resources.Calculo_Individual, ImageFormat.Jpeg), " ", "Espirit", "")
                ' The name and description strings differ here (hyphen versus underscore); both
                ' are stored as passed.
                MenuBL.CreateMenuOption(LastMenuId, "Pre-Nómina", "Pre_Nómina", "EXE", "REPNOM.EXE", "&USR &PASS 84", ConvertImageToByteArray(My.Resources.Prenomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' CAPTURAS.exe option placed between calculation steps; its position comes only
                ' from the order of these calls.
                MenuBL.CreateMenuOption(LastMenuId, "Consulta de Nómina", "Consulta de Nómina", "EXE", "CAPTURAS.exe", "&USR &PASS 42", ConvertImageToByteArray(My.Resources.Consulta_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Closing step of the run, launched through CALCULO.exe.
                MenuBL.CreateMenuOption(LastMenuId, "Cierre de Nómina", "Cierre de Nómina", "EXE", "CALCULO.exe", "&USR &PASS 03", ConvertImageToByteArray(My.Resources.Cierre_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Cancela Nómina goes through CAPTURAS.exe, not CALCULO.exe like the calculation
                ' and closing options.
                MenuBL.CreateMenuOption(LastMenuId, "Cancela Nómina", "Cancela Nómina", "EXE", "CAPTURAS.exe", "&USR &PASS 08", ConvertImageToByteArray(My.Resources.Cancela_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' RepNom.exe option attached directly to Cálculo de Nómina rather than to its
                ' Reportes folder.
                MenuBL.CreateMenuOption(LastMenuId, "Conceptos No Calc.", "Conceptos No Calc.", "EXE", "RepNom.exe", "&USR &PASS 88", ConvertImageToByteArray(My.Resources.Conceptos_NoCalculados, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Reuses the Tablero_Control icon from Recursos Humanos' Estadisticas folder.
                MenuBL.CreateMenuOption(LastMenuId, "Conciliacion F.A.", "Conciliacion F.A.", "EXE", "RepNom.exe", "&USR &PASS 94", ConvertImageToByteArray(My.Resources.Tablero_Control, ImageFormat.Jpeg), " ", "Espirit", "")

                'REPORTES
                SubMenu = MenuBL.CreateMenuItem(LastMenuId, "Reportes", "Reportes", "Espirit")
                ' Reportes is created under LastMenuId, making it a third folder inside Cálculo de
                ' Nómina; the nine options from here to Saldos attach to it.
                MenuBL.CreateMenuOption(SubMenu, "Cifras Control", "Cifras Control", "EXE", "REPNOM.EXE", "&USR &PASS 01", ConvertImageToByteArray(My.Resources.Centro_Costo, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Detalle de Nómina reuses the Tablas_Impuestos icon; the token passed is specific
                ' to this entry.
                MenuBL.CreateMenuOption(SubMenu, "Detalle de Nómina", "Detalle de Nómina", "EXE", "RepNom.exe", "&USR &PASS 873", ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Recibos launches RepNom.exe; the next option, Mensajes en Recibos, launches
                ' CAPTURAS.exe within the same folder.
                MenuBL.CreateMenuOption(SubMenu, "Recibos", "Recibos", "EXE", "RepNom.exe", "&USR &PASS 86B", ConvertImageToByteArray(My.Resources.Recibos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' A capture option placed inside a Reportes folder; it reuses the Puestos icon.
                MenuBL.CreateMenuOption(SubMenu, "Mensajes en Recibos", "Mensajes en Recibos", "EXE", "CAPTURAS.exe", "&USR &PASS 49", ConvertImageToByteArray(My.Resources.Puestos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Amarre de Nómina report; only the token identifies it within RepNom.exe.
                MenuBL.CreateMenuOption(SubMenu, "Amarre de Nómina", "Amarre de Nómina", "EXE", "RepNom.exe", "&USR &PASS 16", ConvertImageToByteArray(My.Resources.Amarre_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Netos a Pagar reuses the Tipos_Movimientos icon.
                MenuBL.CreateMenuOption(SubMenu, "Netos a Pagar", "Netos a Pagar", "EXE", "RepNom.exe", "&USR &PASS 05", ConvertImageToByteArray(My.Resources.Tipos_Movimientos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Nómina por Concepto; a similarly named option under Finiquitos uses the
                ' Nomina_Conceptos1 resource instead.
                MenuBL.CreateMenuOption(SubMenu, "Nómina por Concepto", "Nómina por Concepto", "EXE", "RepNom.exe", "&USR &PASS 09", ConvertImageToByteArray(My.Resources.Nomina_Conceptos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' REPNOM.EXE option; the target string is stored in whatever case is written.
                MenuBL.CreateMenuOption(SubMenu, "Empl. NO Calculados", "Empl. NO Calculados", "EXE", "REPNOM.EXE", "&USR &PASS 10", ConvertImageToByteArray(My.Resources.Empleado_NoCalculado, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option of Cálculo de Nómina's Reportes folder.
                MenuBL.CreateMenuOption(SubMenu, "Saldos", "Saldos", "EXE", "REPNOM.EXE", "&USR &PASS 95", ConvertImageToByteArray(My.Resources.Saldos, ImageFormat.Jpeg), " ", "Espirit", "")

                'TRANSFERENCIA BANCOS
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Transferencia Bancos", "Transferencia Bancos", "Espirit")
                ' Transferencia Bancos takes MenuId as parent, going back up to the root Nómina
                ' folder, and holds this one LAYOUTS.exe option.
                MenuBL.CreateMenuOption(SubMenu, "Bancos Integral", "Bancos Integral", "EXE", "LAYOUTS.exe", "&USR &PASS 9I", ConvertImageToByteArray(My.Resources.Bancos_Integral, ImageFormat.Jpeg), " ", "Espirit", "")

                ' ACUMULADOS 

                SubMenu = MenuBL.CreateMenuItem(MenuId, "Acumulados Nómina", "Acumulados Nómina", "Espirit")

                'DESACUMULA
                MenuBL.CreateMenuOption(SubMenu, "Consulta Acumulados", "Consulta Acumulados", "EXE", "CAPTURAS.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Carga_Tiempo_Extra, ImageFormat.Jpeg), " ", "Espirit", "")

                ' LastMenuId is reused for a Reportes folder inside Acumulados Nómina, ending its
                ' use for Cálculo de Nómina. SubMenu keeps the Acumulados id, which the Concilia
                ' Acumulados option below relies on to sit beside this Reportes folder rather than
                ' inside it.
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "Reportes", "Reportes", "Espirit")
                'TBNOMACU/TBNOMACUEMP
                MenuBL.CreateMenuOption(LastMenuId, "Acum. por Concepto", "Acum. por Concepto", "EXE", "REPNOM.EXE", "&USR &PASS 89", ConvertImageToByteArray(My.Resources.Acumulado_Concepto, ImageFormat.Jpeg), " ", "Espirit", "")
                'CONSULTA_ACUMULADOS_FISCALES
                MenuBL.CreateMenuOption(LastMenuId, "Acumulado Fiscal", "Acumulado Fiscal", "EXE", "REPNOM.EXE", "&USR &PASS 90", ConvertImageToByteArray(My.Resources.Acumulado_Fiscal, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Acum x Trabajador and the option below attach to the Acumulados Reportes folder
                ' through LastMenuId.
                MenuBL.CreateMenuOption(LastMenuId, "Acum x Trabajador", "Acum x Trabajador", "EXE", "RepNom.exe", "&USR &PASS 97", ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Acumulado_General icon is reused later by the Bitacora option under Respaldos.
                MenuBL.CreateMenuOption(LastMenuId, "Acum. General", "Acum. General", "EXE", "RepNom.exe", "&USR &PASS 98", ConvertImageToByteArray(My.Resources.Acumulado_General, ImageFormat.Jpeg), " ", "Espirit", "")
                'CONSULTA_ACUMULADOS_FISCALES
                MenuBL.CreateMenuOption(SubMenu, "Concilia Acumulados", "Concilia Acumulados", "EXE", "RepNom.exe", "&USR &PASS 96", ConvertImageToByteArray(My.Resources.Concilia_Acumulados, ImageFormat.Jpeg), " ", "Espirit", "")

                '**

                SubMenu = MenuBL.CreateMenuItem(MenuId, "Finiquitos", "Finiquitos", "Espirit")

                ' Finiquitos uses three LastMenuId folders in turn (Catalogo Finiquitos, Procesos
                ' Finiquitos, Consulta Histórico), each created with SubMenu as parent, so all
                ' three are siblings inside Finiquitos.
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "Catalogo Finiquitos", "Catalogo Finiquitos", "Espirit")
                'TBTIPOTERMINO
                MenuBL.CreateMenuOption(LastMenuId, "Tipos de Finiquito", "Tipos de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 00", ConvertImageToByteArray(My.Resources.Tipos_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBBAJASTER
                MenuBL.CreateMenuOption(LastMenuId, "Causas Separación", "Causas Separación", "EXE", "FINIQUITOS.exe", "&USR &PASS 01", ConvertImageToByteArray(My.Resources.Causas_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Overwriting LastMenuId closes the catalogue folder; the three options after the
                ' table-name comments attach to Procesos Finiquitos.
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "Procesos Finiquitos", "Procesos Finiquitos", "Espirit")
                'TBFINIQUITO
                'TBFINIQUITODET
                'TBVACACIONFINIQUITO
                'TBBAJASTER
                'TBFINIQUITOBAJA
                'TBVACACION
                'TBCHECA
                'TBTIEMPOEX
                'TBTIEMPOEXITEM
                'TBASISTENCIA
                'TBCONTRATODEL

                MenuBL.CreateMenuOption(LastMenuId, "Cálculo de Finiquito", "Cálculo de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 02", ConvertImageToByteArray(My.Resources.Calculo_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBFINIQUITO
                'TBFINIQUITODET
                'TBVACACIONFINIQUITO
                'TBBAJASTER
                'TBFINIQUITOBAJA
                'TBVACACION
                'TBCHECA
                'TBTIEMPOEX
                'TBTIEMPOEXITEM
                'TBASISTENCIA
                'TBCONTRATODEL

                MenuBL.CreateMenuOption(LastMenuId, "Cierre de Finiquito", "Cierre de Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 04", ConvertImageToByteArray(My.Resources.Cierre_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Finiquitos Masivos reuses the Empleados_st_Salud icon; it is the last option in
                ' Procesos Finiquitos.
                MenuBL.CreateMenuOption(LastMenuId, "Finiquitos Masivos", "Finiquitos Masivos", "EXE", "FINIQUITOS.exe", "&USR &PASS 65", ConvertImageToByteArray(My.Resources.Empleados_st_Salud, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Consulta Histórico is the third sibling folder inside Finiquitos and receives
                ' one option.
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "Consulta Histórico", "Consulta Histórico", "Espirit")
                'TBFINIQUITO
                'TBFINIQUITODET
                'TBVACACIONFINIQUITO
                'TBBAJASTER
                'TBFINIQUITOBAJA
                'TBVACACION
                'TBCHECA
                'TBTIEMPOEX
                'TBTIEMPOEXITEM
                'TBASISTENCIA
                'TBCONTRATODEL
                MenuBL.CreateMenuOption(LastMenuId, "Consulta Finiquito", "Consulta Finiquito", "EXE", "FINIQUITOS.exe", "&USR &PASS 03", ConvertImageToByteArray(My.Resources.Consulta_Finiquito, ImageFormat.Jpeg), " ", "Espirit", "")


                ' SubMenu is replaced by a folder created under its own old value, so this
                ' Reportes folder is inside Finiquitos and the Finiquitos id is lost after this
                ' line; the next folder therefore has to take MenuId as parent.
                SubMenu = MenuBL.CreateMenuItem(SubMenu, "Reportes", "Reportes", "Espirit")
                ' Netos Finiquitos reuses the Prenomina icon.
                MenuBL.CreateMenuOption(SubMenu, "Netos Finiquitos", "Netos Finiquitos", "EXE", "Repnom.exe", "&USR &PASS 05A", ConvertImageToByteArray(My.Resources.Prenomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Nómina Finiquitos report through RepNom.exe.
                MenuBL.CreateMenuOption(SubMenu, "Nómina Finiquitos", "Nómina Finiquitos", "EXE", "RepNom.exe", "&USR &PASS 874", ConvertImageToByteArray(My.Resources.Nomina_Finiquitos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Uses the Nomina_Conceptos1 resource, distinct from the Nomina_Conceptos icon
                ' used in Cálculo de Nómina.
                MenuBL.CreateMenuOption(SubMenu, "Nómina por Conceptos", "Nómina por Conceptos", "EXE", "REPNOM.EXE", "&USR &PASS 9Z", ConvertImageToByteArray(My.Resources.Nomina_Conceptos1, ImageFormat.Jpeg), " ", "Espirit", "")



                ' PTU takes MenuId as parent, placing it under the root Nómina folder beside
                ' Finiquitos.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "PTU", "PTU", "Espirit")
                ' The name and description strings differ in spelling here; both are stored as
                ' passed.
                MenuBL.CreateMenuOption(SubMenu, "Cáculo de PTU", "Cálculo de PTU", "EXE", "PTU.exe", "&USR &PASS 10", ConvertImageToByteArray(My.Resources.Calculo_PTU, ImageFormat.Jpeg), " ", "Espirit", "")
                ' PTU.exe options are told apart only by their trailing tokens.
                MenuBL.CreateMenuOption(SubMenu, "Reporte de PTU", "Reporte de PTU", "EXE", "PTU.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Reporte_PTU, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Aguinaldo is another direct child of the root Nómina folder.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Aguinaldo", "Aguinaldo", "Espirit")
                ' AGUINALDO.exe options mirror the PTU pair, each with its own token.
                MenuBL.CreateMenuOption(SubMenu, "Cálculo de Aguinaldo", "Cálculo de Aguinaldo", "EXE", "AGUINALDO.exe", "&USR &PASS 10", ConvertImageToByteArray(My.Resources.Calculo_Aguinaldo, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Uses the Reporte_Aguinaldo icon.
                MenuBL.CreateMenuOption(SubMenu, "Desglosa Aguinaldo", "Desglosa Aguinaldo", "EXE", "AGUINALDO.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Reporte_Aguinaldo, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Procesos Annuales groups an ISR adjustment through CALCULO.EXE and a declaration
                ' through DEM.exe.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Procesos Anuales", "Procesos Anuales", "Espirit")
                ' Reuses the Tablas_Impuestos icon.
                MenuBL.CreateMenuOption(SubMenu, "Ajuste Anual de ISR", "Ajuste Anual de ISR", "EXE", "CALCULO.EXE", "&USR &PASS 61", ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Declaracion Anual reuses the Asignar_Supervisor icon and launches DEM.exe like
                ' the Informativas DEM options under Configuración.
                MenuBL.CreateMenuOption(SubMenu, "Declaracion Anual", "Declaracion Anual", "EXE", "DEM.exe", "&USR &PASS 95", ConvertImageToByteArray(My.Resources.Asignar_Supervisor, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Attached to MenuId, Nomiexcel is an option directly in the root Nómina folder,
                ' placed between folders by call order.
                MenuBL.CreateMenuOption(MenuId, "Nomiexcel", "Nomiexcel", "EXE", "RepNom.exe", "&USR &PASS 9W", ConvertImageToByteArray(My.Resources.Nomiexel, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Indicadores is another folder directly under the root Nómina folder.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Indicadores", "Indicadores", "Espirit")
                ' Tokens in this folder come in several forms (NR11, 8Z1, NR12, 73); each is
                ' passed unchanged.
                MenuBL.CreateMenuOption(SubMenu, "Concentrado Nómina", "Concentrado Nómina", "EXE", "REPNOM.EXE", "&USR &PASS NR11", ConvertImageToByteArray(My.Resources.Concentrado_Nomina, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Gastos de Personal launches REPORTES.exe, the same executable used by the
                ' Auditoria options.
                MenuBL.CreateMenuOption(SubMenu, "Gastos de Personal", "Gastos de Personal", "EXE", "REPORTES.exe", "&USR &PASS 8Z1", ConvertImageToByteArray(My.Resources.Capturas_Saldos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Ausentismos Columnas reuses the Acumulado_Trabajador icon.
                MenuBL.CreateMenuOption(SubMenu, "Ausentismos Columnas", "Ausentismos Columnas", "EXE", "REPRH.EXE", "&USR &PASS NR12", ConvertImageToByteArray(My.Resources.Acumulado_Trabajador, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Manifiesto reuses the Nomiexel icon from the option above.
                MenuBL.CreateMenuOption(SubMenu, "Manifiesto", "Manifiesto", "EXE", "REPNOM.EXE", "&USR &PASS 73", ConvertImageToByteArray(My.Resources.Nomiexel, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Fiscales is the last folder under the root Nómina folder.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Fiscales", "Fiscales", "Espirit")
                ' Timbrado Recibos reuses the Instituciones icon.
                MenuBL.CreateMenuOption(SubMenu, "Timbrado Recibos", "Timbrado Recibos", "EXE", "RepNom.exe", "&USR &PASS 99", ConvertImageToByteArray(My.Resources.Instituciones, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Sincronizar UUID reuses the Sincronizar_Lectores icon.
                MenuBL.CreateMenuOption(SubMenu, "Sincronizar UUID", "Sincronizar UUID", "EXE", "RepNom.exe", "&USR &PASS 995", ConvertImageToByteArray(My.Resources.Sincronizar_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Poliza Electronica launches Contabilidad.exe; the Contabilidad root below
                ' launches CONTABILIDAD.exe with another token.
                MenuBL.CreateMenuOption(SubMenu, "Poliza Electronica", "Poliza Electronica", "EXE", "Contabilidad.exe", "&USR &PASS 93", ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Last option under Nómina; MenuId moves to a new root folder on the next call.
                MenuBL.CreateMenuOption(SubMenu, "Resumen Anual", "Resumen Anual", "EXE", "RepNom.exe", "&USR &PASS 997", ConvertImageToByteArray(My.Resources.Tablas_Impuestos, ImageFormat.Jpeg), " ", "Espirit", "")


                'Menu_ContabilidadNomina   
                MenuId = MenuBL.CreateMenuItem(0, "Contabilidad", "Contabilidad", "Espirit")

                ' Contabilidad has one folder holding a single option with the same name as the
                ' folder.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Interfase Contable", "Interfase Contable", "Espirit")
                'CONTABILIDAD
                MenuBL.CreateMenuOption(SubMenu, "Interfase Contable", "Interfase Contable", "EXE", "CONTABILIDAD.exe", "&USR &PASS 90", ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")


                'SEGURO SOCIAL
                MenuId = MenuBL.CreateMenuItem(0, "Seguro Social", "Seguro Social", "Espirit")

                'TBVARIABLES
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Variables", "Variables", "Espirit")
                'TBAUSENTISMOS
                'TBAUSENTISMOSVAR
                'TBINCAPACI
                MenuBL.CreateMenuOption(SubMenu, "Cálculo de Variables", "Cálculo de Variables", "EXE", "VARIABILIDAD.exe", "&USR &PASS 41", ConvertImageToByteArray(My.Resources.Calculo_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBVARIABLES
                'NOMINA/^INCAPACIDADES
                'TBINCAPACIVAR
                MenuBL.CreateMenuOption(SubMenu, "Kardex Variabilidad", "Kardex Variabilidad", "EXE", "VARIABILIDAD.exe", "&USR &PASS 40", ConvertImageToByteArray(My.Resources.Kardex_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBVARIABLES
                MenuBL.CreateMenuOption(SubMenu, "Consulta Variabilidad", "Consulta Variabilidad", "EXE", "VARIABILIDAD.exe", "&USR &PASS 44", ConvertImageToByteArray(My.Resources.Consulta_Variables, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBVARIABLES
                'TBAUSENTISMOS
                'TBAUSENTISMOSVAR
                'TBINCAPACI
                'NOMINA/^INCAPACIDADES
                'TBINCAPACIVAR
                MenuBL.CreateMenuOption(SubMenu, "Desafectar", "Desafectar", "EXE", "VARIABILIDAD.exe", "&USR &PASS 52", ConvertImageToByteArray(My.Resources.Desafectar_Variables, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Liquidación IMSS is the second folder under the root Seguro Social; all three of
                ' its options launch VARIABILIDAD.exe.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Liquidación IMSS", "Liquidación IMSS", "Espirit")
                'RECIBOS/CANCELACION_MENSUAL
                MenuBL.CreateMenuOption(SubMenu, "Liq. Mensual", "Liq. Mensual", "EXE", "VARIABILIDAD.exe", "&USR &PASS 45", ConvertImageToByteArray(My.Resources.Liq_Mensual, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Liq. Bimestral uses its own icon and token.
                MenuBL.CreateMenuOption(SubMenu, "Liq. Bimestral", "Liq. Bimestral", "EXE", "VARIABILIDAD.exe", "&USR &PASS 47", ConvertImageToByteArray(My.Resources.Liq_Bimestral, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option of Liquidación IMSS before SubMenu moves to Transf. de Archivos.
                MenuBL.CreateMenuOption(SubMenu, "Reporte Acreditados", "Reporte Acreditados", "EXE", "VARIABILIDAD.exe", "&USR &PASS 53", ConvertImageToByteArray(My.Resources.Reporte_Acreditados, ImageFormat.Jpeg), " ", "Espirit", "")

                'TRANSFERENCIA ARCHIVOS IMSS
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Transf. de Archivos", "Transf. de Archivos", "Espirit")
                ' SUA hangs from Transf. de Archivos through LastMenuId; the five SUA options
                ' below all launch LAYOUTS.exe with their own tokens.
                LastMenuId = MenuBL.CreateMenuItem(SubMenu, "SUA", "SUA", "Espirit")
                'SUA-ALTAS 
                MenuBL.CreateMenuOption(LastMenuId, "Alta de Trabajadores", "Alta de Trabajadores", "EXE", "LAYOUTS.exe", "&USR &PASS 84", ConvertImageToByteArray(My.Resources.Alta_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                'SUA-MOVIMENTOS
                MenuBL.CreateMenuOption(LastMenuId, "Movimientos", "Movimientos", "EXE", "LAYOUTS.exe", "&USR &PASS 85", ConvertImageToByteArray(My.Resources.Movimientos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                'SUA-INCAPACIDADES
                MenuBL.CreateMenuOption(LastMenuId, "Incapacidades", "Incapacidades", "EXE", "LAYOUTS.exe", "&USR &PASS 86", ConvertImageToByteArray(My.Resources.Incapacidades_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                'INCIDENCIAS SUA
                MenuBL.CreateMenuOption(LastMenuId, "Ausentismos", "Ausentismos", "EXE", "LAYOUTS.exe", "&USR &PASS 87", ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")

                'INDICE
                MenuBL.CreateMenuOption(LastMenuId, "Creditos Infonavit", "Creditos Infonavit", "EXE", "LAYOUTS.exe", "&USR &PASS 871", ConvertImageToByteArray(My.Resources.Movimientos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")


                '//EJECUTAR ARCHIVO PARA CONCILIACION
                MenuBL.CreateMenuOption(MenuId, "Concilia IDSE", "Concilia IDSE", "EXE", "LAYOUTS.exe", "&USR &PASS 9J", ConvertImageToByteArray(My.Resources.Conciliacion_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")


                '//ARCHIVO SALARIO INTEGRADO
                MenuBL.CreateMenuOption(MenuId, "Recalcula Salario Integrado", "Recalcula Salario Integrado", "EXE", "VARIABILIDAD.exe", "&USR &PASS 55", ConvertImageToByteArray(My.Resources.Conciliacion_IDSE, ImageFormat.Jpeg), " ", "Espirit", "")


                'UTILERIAS
                MenuId = MenuBL.CreateMenuItem(0, "Utilerías", "Utilerías", "Espirit")
                ' Empleados is the first of four folders under Utilerías, each made by reassigning
                ' SubMenu with MenuId as parent.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Empleados", "Empleados", "Espirit")
                'TBEMPLEADOSBAJAS
                'TBEMPLEADOS
                'Level 2
                'TBCHECA
                'TBAUSENTISMOS                                    
                'TBINCAPACI
                'TBVACACION/TBVACACIONDIA
                'TBTIEMPOEX/TBTIEMPOEXITEM
                'TBPRESTAMO
                'TBEMPLEADOSBANCO
                'TBEMPLEADOSBAJAS
                'TBINCIDEMP
                MenuBL.CreateMenuOption(SubMenu, "Borrado Físico", "Borrado Físico", "EXE", "CAPTURAS.exe", "&USR &PASS P20", ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBEMPLEADOS
                MenuBL.CreateMenuOption(SubMenu, "Desbloqueo Trabajador", "Desbloqueo Trabajador", "EXE", "CAPTURAS.exe", "&USR &PASS 22", ConvertImageToByteArray(My.Resources.Ausentismos_Trabajadores, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBNOMACUEMP
                'TBNOMACU
                MenuBL.CreateMenuOption(SubMenu, "Desacumula", "Desacumula", "EXE", "CALCULO.exe", "&USR &PASS DESACUMULA", ConvertImageToByteArray(My.Resources.Poliza_Contable, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Acumula and Desacumula both go through CALCULO.exe with word tokens rather than
                ' numbers.
                MenuBL.CreateMenuOption(SubMenu, "Acumula", "Acumula", "EXE", "CALCULO.exe", "&USR &PASS REVERSA2", ConvertImageToByteArray(My.Resources.Acumula, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Movimientos Masivos reuses the Movimientos_Masivos icon, as do the next two
                ' options.
                MenuBL.CreateMenuOption(SubMenu, "Movimientos Masivos", "Movimientos Masivos", "EXE", "CAPTURAS.exe", "&USR &PASS 65", ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' This option passes the same executable and argument string as the entry above;
                ' only the name and description differ.
                MenuBL.CreateMenuOption(SubMenu, "Traspaso Entre Empresas", "Traspaso Entre Empresas", "EXE", "CAPTURAS.exe", "&USR &PASS 65", ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option in the Empleados folder of Utilerías.
                MenuBL.CreateMenuOption(SubMenu, "Buscar", "Buscar", "EXE", "CAPTURAS.exe", "&USR &PASS 91", ConvertImageToByteArray(My.Resources.Movimientos_Masivos, ImageFormat.Jpeg), " ", "Espirit", "")


                ' Reloj Checador under Utilerías is a separate folder from the one under Control
                ' Presencia, with its own id.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Reloj Checador", "Reloj Checador", "Espirit")

                ' Limpia TBCHECA launches RELOJ.exe with its own token.
                MenuBL.CreateMenuOption(SubMenu, "Limpia TBCHECA", "Limpia TBCHECA", "EXE", "RELOJ.exe", "&USR &PASS 40", ConvertImageToByteArray(My.Resources.Limpia_Tbcheca, ImageFormat.Jpeg), " ", "Espirit", "")
                'TBCHECARELOJ    

                MenuBL.CreateMenuOption(SubMenu, "Administrador de LECTORES", "Administrador de LECTORES", "EXE", "C:\Program Files\Att2008\att.exe", "", ConvertImageToByteArray(My.Resources.Administrador_Lectores, ImageFormat.Jpeg), " ", "Espirit", "")

                ' RelojNX.exe option; the same executable appears under Control Presencia with
                ' other tokens.
                MenuBL.CreateMenuOption(SubMenu, "Registros Historicos", "Registros Historicos", "EXE", "RelojNX.exe", "&USR &PASS 13", ConvertImageToByteArray(My.Resources.Registros_Historicos, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Respaldos folder holds two RESPALDO.exe options.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Respaldos", "Respaldos", "Espirit")

                ' Respaldo uses the Respaldos icon.
                MenuBL.CreateMenuOption(SubMenu, "Respaldo", "Respaldo", "EXE", "RESPALDO.exe", "&USR &PASS 30", ConvertImageToByteArray(My.Resources.Respaldos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Bitacora reuses the Acumulado_General icon.
                MenuBL.CreateMenuOption(SubMenu, "Bitacora", "Bitacora", "EXE", "RESPALDO.exe", "&USR &PASS 20", ConvertImageToByteArray(My.Resources.Acumulado_General, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Generales under Utilerías is a separate folder from the other Generales folders,
                ' each with its own parent.
                SubMenu = MenuBL.CreateMenuItem(MenuId, "Generales", "Generales", "Espirit")

                ' Habilita Sesiones launches CAPTURAS.exe with a P-prefixed token.
                MenuBL.CreateMenuOption(SubMenu, "Habilita Sesiones", "Habilita Sesiones", "EXE", "CAPTURAS.exe", "&USR &PASS P21", ConvertImageToByteArray(My.Resources.Habilita_Sesiones, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Menú opciones launches REPSUPERVISOR.exe with the PRO01 token.
                MenuBL.CreateMenuOption(SubMenu, "Menú opciones", "Menú Opciones", "EXE", "REPSUPERVISOR.exe", "&USR &PASS PRO01", ConvertImageToByteArray(My.Resources.Menu_Opciones, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Importar Catalogos launches RepRh.exe.
                MenuBL.CreateMenuOption(SubMenu, "Importar Catalogos", "Importar Catalogos", "EXE", "RepRh.exe", "&USR &PASS 70", ConvertImageToByteArray(My.Resources.Importar_Catalogos, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Passes the same executable and argument string as Habilita Sesiones; only the
                ' name, description and icon differ.
                MenuBL.CreateMenuOption(SubMenu, "Desbloquear USUARIO", "Desbloquear Usuario", "EXE", "CAPTURAS.exe", "&USR &PASS P21", ConvertImageToByteArray(My.Resources.Desbloquear_Usuario, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Last option in Utilerías' Generales folder.
                MenuBL.CreateMenuOption(SubMenu, "Bitacora Operacion", "Bitacora Operacion", "EXE", "CAPTURAS.exe", "&USR &PASS 83", ConvertImageToByteArray(My.Resources.Bitacora_Operacion, ImageFormat.Jpeg), " ", "Espirit", "")

                'AUDITORIA

                MenuId = MenuBL.CreateMenuItem(0, "Auditoria", "Auditoria", "Espirit")

                ' Auditoria holds two options directly, with no folders, both launching
                ' REPORTES.exe.
                MenuBL.CreateMenuOption(MenuId, "Reporte Auditoria", "Reporte Auditoria", "EXE", "REPORTES.exe", "&USR &PASS 7Q", ConvertImageToByteArray(My.Resources.Reporte_Auditoria, ImageFormat.Jpeg), " ", "Espirit", "")
                ' Movtos. y Ausen. uses the Movs_Ausen icon and its own token.
                MenuBL.CreateMenuOption(MenuId, "Movtos. y Ausen.", "Movtos. y Ausen.", "EXE", "REPORTES.exe", "&USR &PASS 7R", ConvertImageToByteArray(My.Resources.Movs_Ausen, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Modulo Costeo is a root folder with a single option.
                MenuId = MenuBL.CreateMenuItem(0, "Modulo Costeo", "Modulo Costeo", "Espirit")

                'Costeo de Nomina
                MenuBL.CreateMenuOption(MenuId, "Costeo de Nomina", "Costeo de Nomina", "EXE", "RepNom.exe", "&USR &PASS 92", ConvertImageToByteArray(My.Resources.Modulo_Costeo, ImageFormat.Jpeg), " ", "Espirit", "")

                ' Satelites is the last root folder created; its option is the final call of the
                ' build.
                MenuId = MenuBL.CreateMenuItem(0, "Satelites", "Satelites", "Espirit")
                ' The description here is longer than the name; both are stored as passed.
                MenuBL.CreateMenuOption(MenuId, "Catalogo", "Catalogo de Satelites", "EXE", "CAPTURAS.exe", "&USR &PASS 90", ConvertImageToByteArray(My.Resources.Satelites, ImageFormat.Jpeg), " ", "Espirit", "")

            End If

        Catch ex As Exception
            ' The message begins with the fixed label CLS_ChkEspirit.VerifyInventMenu followed by
            ' the original exception text, so that label is what to look for in output.
            Dim strMsg As String = String.Format("CLS_ChkEspirit.VerifyInventMenu: {0}", ex.Message)
            ' Written to standard output before rethrowing, so the text appears even if a caller
            ' catches and discards the new exception.
            Console.WriteLine(strMsg)
            ' A new Exception carrying the formatted text is thrown, so callers always receive the
            ' base Exception type whatever the original type was.
            Throw New Exception(strMsg)
        End Try

    End Sub

#End Region

End Class
End Namespace
