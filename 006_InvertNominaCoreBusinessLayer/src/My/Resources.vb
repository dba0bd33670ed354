' Supplies the menu images the installer stores, each as a new Bitmap decoded from the one
' embedded Blank.png. Every property getter passes straight to the private Image function, which
' opens the manifest resource stream, decodes it and returns a copy that no longer depends on that
' stream. Nothing is cached, so each property read repeats the lookup and decode and hands the
' caller a separate object. The properties differ only in name, and all yield the same picture.
Imports System.IO

Namespace My.Resources
    ''' <summary>
    ''' The menu icons the installer stores: each a blank placeholder image (My/Resources/Blank.png),
    ''' since the pictures themselves are not part of the sources.
    ''' </summary>
    <HideModuleName>
    Friend Module Resources
        ''' <summary>
        ''' Builds one fresh Bitmap per call from the embedded resource. No state is shared between
        ''' calls, so each caller owns the object it gets and may dispose it without affecting later
        ''' reads.
        ''' </summary>
        Private Function Image() As Bitmap
            ' The name is the project's root namespace followed by the file name, as the manifest
            ' lists embedded files. If it does not match, GetManifestResourceStream returns
            ' Nothing and building the Bitmap throws, so every property read fails at once.
            Using stream As Stream = GetType(Resources).Assembly.GetManifestResourceStream("InvertNominaCore.BusinessLayer.Blank.png")
                ' GDI+ keeps reading from the stream a Bitmap was loaded from, so the inner Bitmap
                ' is copied into an outer one that holds its own pixels; only then can the Using
                ' block close the stream while the returned image stays usable.
                Return New Bitmap(New Bitmap(stream))
            End Using
        End Function
        ''' <summary>
        ''' Each getter is a one-line pass-through to Image; a new menu image is added the same way,
        ''' and its picture still comes from Blank.png.
        ''' </summary>
        Friend ReadOnly Property ABC_Trabajadores As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Acumulado_Concepto As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Acumulado_Fiscal As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Acumulado_General As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Acumulado_Trabajador As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Amarre_Nomina As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Bancos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Calculo As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Calculo_Finiquito As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Cambio_Puesto As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property CargaInicial As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Catalogo_Conceptos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Two reads of this or any property return different objects, so comparing images by
        ''' reference gives False even though the pixels match.
        ''' </summary>
        Friend ReadOnly Property Catalogo_Generales As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Causas_Finiquitos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Centro_Costo As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Cierre_Finiquito As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Clasificacion_Baja As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Conf_Declaracion As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Confiracion As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Consulta_Finiquito As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Datos_Extras As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Datos_Infonavit As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Departamentos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Divisiones As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Documentos_Varios As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Entidad_Federativa As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' The 64 in the name has no effect on size: the image has whatever dimensions Blank.png
        ''' has, and no getter scales it.
        ''' </summary>
        Friend ReadOnly Property ExcelIcon64 As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property FileSAT As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Frecuencia_Pago As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Grupos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Historial_Promociones As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property INPC_Recargos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' The installer's GetAssemblyIcon returns this property, so each request for the icon
        ''' decodes a new bitmap. Members of a VB module are reachable through the namespace alone,
        ''' which is why callers write My.Resources.Importacion.
        ''' </summary>
        Friend ReadOnly Property Importacion As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property LimpiarProyecto As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Material_Resguardo As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Monitor As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Movimientos_Grales As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Nomina_Conceptos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Nomina_Finiquitos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Parametros As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Perfil_Asigna As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Perfil_Configura As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Porcentaje_Pagos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Menu entries that use different properties, such as Puestos and Recibos, look alike,
        ''' because nothing sets the images apart beyond the property name.
        ''' </summary>
        Friend ReadOnly Property Puestos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Recibos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Registro_Patronal As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Relacion_Empleados As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Salarios_Minimos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Secciones_DEM As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Like every getter, this one has no error handling of its own; an exception raised in
        ''' Image reaches whoever reads the property.
        ''' </summary>
        Friend ReadOnly Property Sucursal As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Ausentismos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Baja As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Documentos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Finiquitos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Incapacidad As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Integracion As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property Tipos_Movimientos As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Adding an image needs only a getter like this one; no new embedded file is needed, since
        ''' every getter shares Blank.png.
        ''' </summary>
        Friend ReadOnly Property Tools_3 As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property UMA As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Names run in ordinal order, so those with a lower-case initial, from acumuladosTrab on,
        ''' come after the upper-case ones such as UMA.
        ''' </summary>
        Friend ReadOnly Property acumuladosTrab As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property anual As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property confronta As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property duplicate As Bitmap
            Get
                Return Image()
            End Get
        End Property
        Friend ReadOnly Property mensual As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' Returns an image like the others; the name only keys the picture and has no tie to a
        ''' report object.
        ''' </summary>
        Friend ReadOnly Property report As Bitmap
            Get
                Return Image()
            End Get
        End Property
        ''' <summary>
        ''' The last member. A read inside a loop repeats the stream lookup and decode on every
        ''' pass, since no result is kept between reads.
        ''' </summary>
        Friend ReadOnly Property warning As Bitmap
            Get
                Return Image()
            End Get
        End Property
    End Module
End Namespace
