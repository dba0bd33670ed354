' Reads SQL texts embedded in the assembly, one property per text. Each property passes its own
' name to Text, which builds the manifest resource name "InvertNominaCore." & Name & ".sql" and
' reads the whole stream. Nothing is cached, so every property access opens and reads the resource
' again.
Imports System.IO

Namespace My.Resources
    ''' <summary>The SQL texts of the part: the files My/Resources/NAME.sql, embedded as they are.</summary>
    <HideModuleName>
    Friend Module Resources
        ''' <summary>
        ''' Name must match the embedded file name exactly, case included, because manifest resource
        ''' lookup is case-sensitive.
        ''' </summary>
        Private Function Text(ByVal Name As String) As String
            ' An unknown name makes GetManifestResourceStream return Nothing, and the StreamReader
            ' constructor then throws ArgumentNullException. Using disposes the reader and its
            ' stream.
            Using reader As New StreamReader(GetType(Resources).Assembly.GetManifestResourceStream("InvertNominaCore." & Name & ".sql"))
                Return reader.ReadToEnd()
            End Using
        End Function

        ''' <summary>
        ''' The string passed to Text repeats the property name, so renaming a property or its .sql
        ''' file means changing both.
        ''' </summary>
        Friend ReadOnly Property DETALLENOMINA_VISOR() As String
            Get
                Return Text("DETALLENOMINA_VISOR")
            End Get
        End Property

        Friend ReadOnly Property DETALLE_VISOR() As String
            Get
                Return Text("DETALLE_VISOR")
            End Get
        End Property

        Friend ReadOnly Property Get_Nomina_Alto_Volumen_Conteo_Rapido_AuditaNet() As String
            Get
                Return Text("Get_Nomina_Alto_Volumen_Conteo_Rapido_AuditaNet")
            End Get
        End Property

        Friend ReadOnly Property Get_Nomina_Alto_Volumen_Particion_AuditaNet() As String
            Get
                Return Text("Get_Nomina_Alto_Volumen_Particion_AuditaNet")
            End Get
        End Property

        Friend ReadOnly Property NOMIEXCEL_RECIBOV2() As String
            Get
                Return Text("NOMIEXCEL_RECIBOV2")
            End Get
        End Property

        Friend ReadOnly Property NOMIEXCEL_RECIBOV2_SAT() As String
            Get
                Return Text("NOMIEXCEL_RECIBOV2_SAT")
            End Get
        End Property

        Friend ReadOnly Property NOMINASIMPORTADASPORFECHAPAGO() As String
            Get
                Return Text("NOMINASIMPORTADASPORFECHAPAGO")
            End Get
        End Property
    End Module
End Namespace
