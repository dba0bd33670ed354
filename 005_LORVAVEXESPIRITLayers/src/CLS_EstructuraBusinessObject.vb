' Describes a set of SQL Server tables as CLS_EstructuraInfo objects and brings the database in
' line with them. The two public Check methods build each description with one of the
' Get…Structure builders and pass it to CheckDataEstructure. CheckDataEstructure treats a
' non-Nothing result from CLS_EstructuraDataObject.GetDataStructureInfo as the table being present
' and calls UpdateStructure, or else CreateStructure. Each builder appends an identity ID column,
' then its own columns, then the five audit columns from SetBaseStructure, so the order of Fields
' follows the order of the Add calls. Failures are rethrown as new exceptions whose message starts
' with the failing method's name.
Imports System.Data.SqlClient
Imports Procnasa.DatabaseManager

Public Class CLS_EstructuraBusinessObject
    'private DataObject
    Private m_EstructuraDAO As CLS_EstructuraDataObject
    ''' <summary>
    ''' Checks four tables in a fixed order: dbPERcDECUC, then the accumulated tables for 2009, 2010
    ''' and 2011. A failure on any table stops the sequence, so later tables are left unchecked
    ''' while the changes already made to earlier ones remain. No Return sets the Integer here, so
    ''' problems reach callers only as exceptions.
    ''' </summary>
    Public Function CheckNominaDataStructures() As Integer
        Try
            'Percepciones 
            Dim EstructuraInfo As CLS_EstructuraInfo = GetTablePercDeducStructure()
            CheckDataEstructure(EstructuraInfo)
            'Tablas de Acumulados
            EstructuraInfo = GetTableAcumuladosStructure(2009)
            CheckDataEstructure(EstructuraInfo)
            EstructuraInfo = GetTableAcumuladosStructure(2010)
            CheckDataEstructure(EstructuraInfo)
            EstructuraInfo = GetTableAcumuladosStructure(2011)
            CheckDataEstructure(EstructuraInfo)
        Catch objException As Exception
            ' The name is joined to the inner message with no separator, and nested handlers stack
            ' their prefixes: a failure inside CheckDataEstructure reaches the caller as
            ' "CheckNominaDataStructuresCheckDataEstructure" followed by the original message.
            Throw New Exception("CheckNominaDataStructures" + objException.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles only the dbTBCHECADAS table and passes on whatever CheckDataEstructure returns;
    ''' errors arrive as exceptions prefixed with this method's name.
    ''' </summary>
    Public Function CheckRelojDataStructures() As Integer
        Try
            'TableChecadas
            Dim EstructuraInfo As CLS_EstructuraInfo = GetTableChecadasStructure()
            Return CheckDataEstructure(EstructuraInfo)
        Catch objException As Exception
            Throw New Exception("CheckRelojDataStructures" + objException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between creating and updating the table, and passes the same CLS_EstructuraInfo
    ''' unchanged to either call. Any error is rewrapped with this method's name, including lookup
    ''' errors from ExistDataStructure, which has no handler of its own.
    ''' </summary>
    Private Function CheckDataEstructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Integer
        Try
            m_EstructuraDAO = New CLS_EstructuraDataObject
            ' ExistDataStructure replaces m_EstructuraDAO with its own new instance, so the Create
            ' or Update call below runs on that object, not on the one made on the line above.
            If Not ExistDataStructure(EstructuraInfo) Then
                m_EstructuraDAO.CreateStructure(EstructuraInfo)
            Else
                m_EstructuraDAO.UpdateStructure(EstructuraInfo)
            End If
        Catch objException As Exception
            Throw New Exception("CheckDataEstructure" + objException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Looks a table up by TableName alone. A non-Nothing result counts as present and Nothing as
    ''' absent; the columns are not compared here.
    ''' </summary>
    Private Function ExistDataStructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Boolean
        m_EstructuraDAO = New CLS_EstructuraDataObject
        If Not m_EstructuraDAO.GetDataStructureInfo(EstructuraInfo.TableName) Is Nothing Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the dbTBCHECADAS description: 8 columns of its own plus the 5 from SetBaseStructure,
    ''' 13 in all.
    ''' </summary>
    Private Function GetTableChecadasStructure() As CLS_EstructuraInfo
        Dim EstructuraInfo As New CLS_EstructuraInfo
        EstructuraInfo.TableName = "dbTBCHECADAS"

        ' Each of the three builders starts with this ID column, numeric(18,0) and marked as
        ' identity. It is the only field in any of these tables with IsNull set to False.
        Dim FieldInfo As New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "ID"
        FieldInfo.FieldType = "numeric(18,0)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = False
        FieldInfo.IsIdentity = True
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "CLAVE_TRABAJADOR"
        FieldInfo.FieldType = "nvarchar(10)"
        ' DefaultValue is written as SQL text. Text defaults therefore carry their own single
        ' quotes, as here and in 'system' below, while numeric columns use bare values such as 0.
        FieldInfo.DefaultValue = "''"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "fecha"
        FieldInfo.FieldType = "datetime"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "fecha_entrada"
        FieldInfo.FieldType = "datetime"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "fecha_salida"
        FieldInfo.FieldType = "datetime"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        ' Entry and exit times are stored as nvarchar(10) text, separate from the datetime columns
        ' fecha_entrada and fecha_salida.
        FieldInfo.FieldName = "hora_entrada"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = "''"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "hora_salida"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = "''"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "secuencia"
        FieldInfo.FieldType = "numeric(18,0)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        ' Runs after the table's own columns so that the audit columns come last in Fields.
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function
    ''' <summary>
    ''' Declared without an As clause, so it returns Object; the assignment in
    ''' CheckNominaDataStructures converts the result back to CLS_EstructuraInfo at run time.
    ''' </summary>
    Private Function GetTablePercDeducStructure()
        Dim EstructuraInfo As New CLS_EstructuraInfo
        ' Seven columns of its own: ID, the two nvarchar(10) keys, and four numeric(18,2) amounts
        ' cap1 to cap4 that default to 0. With the base columns the table has 12.
        EstructuraInfo.TableName = "dbPERcDECUC"

        Dim FieldInfo As New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "ID"
        FieldInfo.FieldType = "numeric(18,0)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = False
        FieldInfo.IsIdentity = True
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "CLAVE_TRABAJADOR"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "CLAVE_CONCEPTO"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "cap1"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "cap2"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "cap3"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "cap4"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)
        
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function
    ''' <summary>
    ''' Also returns Object because it has no As clause. Every year gets the same 25 columns of its
    ''' own and only the table name changes, which gives 30 columns after SetBaseStructure.
    ''' </summary>
    Private Function GetTableAcumuladosStructure(ByVal Anio As Integer)
        Dim EstructuraInfo As New CLS_EstructuraInfo
        ' Anio only shapes the table name: 2011 gives dbTRABACUM2011.
        EstructuraInfo.TableName = "dbTRABACUM" + Anio.ToString()

        Dim FieldInfo As New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "ID"
        FieldInfo.FieldType = "numeric(18,0)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = False
        FieldInfo.IsIdentity = True
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        ' The anio column defaults to 0 and is not filled from the Anio parameter; here the year
        ' appears only in the table name.
        FieldInfo.FieldName = "anio"
        FieldInfo.FieldType = "numeric(18,0)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "CLAVE_TRABAJADOR"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "CLAVE_CONCEPTO"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = ""
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        ' Twelve monthly columns, mes_1 to mes_12, follow the two keys. All are numeric(18,2) with
        ' a default of 0.
        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_1"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_2"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_3"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_4"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_5"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_6"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_7"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_8"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_9"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_10"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_11"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "mes_12"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        ' Six columns, bim_1 to bim_6, come after the months. They are followed by anual,
        ' finiquitos and aguinaldo, all with the same numeric(18,2) type and 0 default.
        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_1"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_2"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_3"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_4"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_5"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "bim_6"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "anual"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "finiquitos"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "aguinaldo"
        FieldInfo.FieldType = "numeric(18,2)"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)
        
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function
    ''' <summary>
    ''' Appends five audit columns to EstructuraInfo.Fields, and each builder returns that same
    ''' object afterwards. No value is returned, and the builders ignore the call's result.
    ''' </summary>
    Private Function SetBaseStructure(ByVal EstructuraInfo As CLS_EstructuraInfo)
        Dim FieldInfo As New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "db_DateCreate"
        FieldInfo.FieldType = "datetime"
        ' getdate() is the SQL Server function for the current date and time. It is left unquoted
        ' because it is an expression, not a literal.
        FieldInfo.DefaultValue = "getdate()"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "db_UserCreate"
        FieldInfo.FieldType = "nvarchar(10)"
        ' 'system' is quoted as a string literal; its 6 characters fit within the nvarchar(10)
        ' size of both user columns.
        FieldInfo.DefaultValue = "'system'"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "db_DateModify"
        FieldInfo.FieldType = "datetime"
        FieldInfo.DefaultValue = "getdate()"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        FieldInfo.FieldName = "db_UserModify"
        FieldInfo.FieldType = "nvarchar(10)"
        FieldInfo.DefaultValue = "'system'"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)

        FieldInfo = New CLS_EstructuraInfo.CLS_FieldInfo
        ' A bit flag that defaults to 0, and the only base column that is not a date or a user
        ' name.
        FieldInfo.FieldName = "db_Deleted"
        FieldInfo.FieldType = "bit"
        FieldInfo.DefaultValue = "0"
        FieldInfo.IsNull = True
        FieldInfo.IsIdentity = False
        EstructuraInfo.Fields.Add(FieldInfo)
    End Function

End Class
