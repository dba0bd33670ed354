' Loads payroll data from stamped payroll receipts (comprobantes with a UUID and a stamp date)
' into a SQL Server payroll database. It writes catalog rows (group, company, employer
' registration, branch, department, position, pay period, concepts, employees), then per-line
' kardex entries, and runs closing procedures. Most catalog importers come in two forms: one fed
' by a parsed receipt (CLS_gComprobanteInfo plus CLS_ReciboInfo) and one fed by a DataRow with a
' default CLS_CompaniaInfo. Most first run an inline SELECT and return early when the row exists;
' otherwise they resolve keys through the Get* helpers and call a stored procedure with a
' Hashtable of parameters. Parents must be imported before children, because later steps find
' earlier rows again by RFC, registration, description or worker number.
Option Strict Off
Option Explicit On


Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LORVAVEX.PROCNASA.DataAccess
Imports DevExpress.XtraEditors

Namespace DataLayer
''' <summary>
''' Option Strict Off is what lets the many IIf results (typed Object) land in String, Integer,
''' Double and Date variables, and lets strings be compared with numbers such as 99; nearly every
''' method depends on these implicit conversions. The class keeps no per-call state in fields, so
''' all continuity between calls lives in the database.
''' </summary>
Public Class CLS_ImportarXMLEspiritDAL
    Public Const BookName As String = "Clase"


    ''' <summary>
    ''' Seeds the business group row keyed XML001 the first time it runs against a database, and is
    ''' idempotent afterwards. Only the first run, when that row is missing, also empties dbENC49.
    ''' dbENC49 is the concept table that ImportarCatConceptosXML, ImportarCatConceptosExentosXML
    ''' and GetExisteConcepto read, so after a fresh group every concept is rebuilt from the
    ''' receipts. GetClaveGrupo falls back to the same XML001 key, so both agree even before the
    ''' insert.
    ''' </summary>
    Public Function ImportarCatGrupoEmpresarialXML(ByVal ConnexionEspirit As String) As Integer
        Try
            Dim data As DataTable
            ' Only the XML001 key is checked; other group rows in dbCAT_GRUPOS do not prevent the
            ' insert.
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbCAT_GRUPOS WHERE (CLAVE = 'XML001')"), ConnexionEspirit)

            ' Both a Nothing table and zero rows count as "not found"; most lookups in this class
            ' use this same test.
            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            Else
                ' The INSERT names no columns, so it relies on dbCAT_GRUPOS having exactly these
                ' four values in this order; the last is today's date rendered as a six-character
                ' yyMMdd string.
                SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO dbCAT_GRUPOS VALUES('XML001','GRUPO UNICO','LORVAVEX','" + Format(Now.Date, "yyMMdd") + "')"), ConnexionEspirit)
                ' Runs only in the branch where the group was just created, never when XML001
                ' already existed.
                SqlHelper.ExecuteNonQuery(String.Format("TRUNCATE TABLE dbENC49"), ConnexionEspirit)
                Return 0
            End If

        Catch ex As Exception
            ' After the message box the function falls off its end and returns the Integer default
            ' 0, the same value as on success.
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatGrupoEmpresarialXML : " + ex.Message)
        End Try
    End Function


    Public Function ImportarCatEmpresaXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim data As DataTable

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", EscapaSql(comprobanteInfo.EmisorRFC.ToUpper.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClaveGrupo, ClaveEmpresa, ClavePerfilC, ClavePerfilD As String

            ClaveGrupo = GetClaveGrupo(ConnexionEspirit)
            ClaveEmpresa = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            ' Both perfil values come from the same first dbPERFILES row: "C" selects its CLAVE
            ' and "D" its DESCRIPCION, filling @CVEPERFIL and @DESPERFIL.
            ClavePerfilC = GetClavePerfil(ConnexionEspirit, "C")
            ClavePerfilD = GetClavePerfil(ConnexionEspirit, "D")

            '@TELEFONO1, @TELEFONO2 , @TELEFONO3 , @REPRESENTANTE ,
            '@OCUPACION , @REGFONACOT , @REGINFONAVIT , @REGSIEM , @REGESTATAL,
            '@CVEPERFIL , @DESPERFIL,

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            Parametros.Add("@RFC", comprobanteInfo.EmisorRFC.Trim)
            ' Street and exterior number are joined with one space into @CALLE; the branch
            ' importer sends them as separate @CALLE and @NUMERO instead.
            Parametros.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim + " " + comprobanteInfo.EmisorNoExterior.Trim)
            Parametros.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            ' Municipio fills both @POBLACION and @MUNICIPIO.
            Parametros.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            Parametros.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            ' Fields the receipt does not provide are added as empty strings, so every parameter
            ' listed in the comment above is present in the Hashtable.
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@REGFONACOT", "")
            Parametros.Add("@REGINFONAVIT", "")
            Parametros.Add("@REGSIEM", "")
            Parametros.Add("@REGESTATAL", "")
            Parametros.Add("@CVEPERFIL", ClavePerfilC.Trim)
            Parametros.Add("@DESPERFIL", ClavePerfilD.Trim)
            ' @USUARIO is a fixed literal here and in the other catalog importers, not the
            ' signed-in user.
            Parametros.Add("@USUARIO", "LORVAVEX")
            Parametros.Add("@CVEBANCO", "00")
            Parametros.Add("@CVEGRUPO", ClaveGrupo.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoEmpresas_", Parametros, ConnexionEspirit, 999999)

            ' 0 is returned both when the company already existed and after inserting it.
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatEmpresaXML : " + ex.Message)
        End Try
    End Function

    Public Function ImportarCatEmpresaByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim RazonSocial, RFCEmpresa As String

            ' IIf evaluates both arms before choosing, so CompanyInfo.Rfc.ToUpper runs even when
            ' the row has an RFC; CompanyInfo and its Rfc must therefore be set. The row value is
            ' kept as stored, and upper-casing is applied at each use below.
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", EscapaSql(RFCEmpresa.ToUpper.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClaveGrupo, ClaveEmpresa, ClavePerfilC, ClavePerfilD As String

            ClaveGrupo = GetClaveGrupo(ConnexionEspirit)
            ' DBNull first becomes an empty string; the next statement swaps an empty or all-blank
            ' name for the default company name upper-cased, e.g. a row holding "   " ends up as
            ' CompanyInfo.RazonSocial in capitals.
            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            ClaveEmpresa = GetClaveEmpresa(RazonSocial, RFCEmpresa.ToUpper.Trim, ConnexionEspirit)
            ClavePerfilC = GetClavePerfil(ConnexionEspirit, "C")
            ClavePerfilD = GetClavePerfil(ConnexionEspirit, "D")

            '@TELEFONO1, @TELEFONO2 , @TELEFONO3 , @REPRESENTANTE ,
            '@OCUPACION , @REGFONACOT , @REGINFONAVIT , @REGSIEM , @REGESTATAL,
            '@CVEPERFIL , @DESPERFIL,

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@DESCRIPCION", RazonSocial.Trim)
            Parametros.Add("@RFC", RFCEmpresa.ToUpper.Trim)
            Parametros.Add("@CALLE", "")
            Parametros.Add("@COLONIA", "")
            Parametros.Add("@POBLACION", "")
            Parametros.Add("@MUNICIPIO", "")
            Parametros.Add("@ESTADO", "")
            ' @CP receives "0" rather than an empty string when no postal code is known.
            Parametros.Add("@CP", "0")
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@REGFONACOT", "")
            Parametros.Add("@REGINFONAVIT", "")
            Parametros.Add("@REGSIEM", "")
            Parametros.Add("@REGESTATAL", "")
            Parametros.Add("@CVEPERFIL", ClavePerfilC.Trim)
            Parametros.Add("@DESPERFIL", ClavePerfilD.Trim)
            Parametros.Add("@USUARIO", "LORVAVEX")
            Parametros.Add("@CVEBANCO", "00")
            Parametros.Add("@CVEGRUPO", ClaveGrupo.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoEmpresas_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatEmpresaByTrabajadorXML : " + ex.Message)
        End Try
    End Function

    Public Function ImportarCatRegistroPatronalXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim data As DataTable

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC128 WHERE (cve13 = '{0}')", EscapaSql(Recibo.RegistroPatronal.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_REGPAT", Recibo.RegistroPatronal.Trim)
            Parametros.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            Parametros.Add("@ACTIVIDAD", "")
            Parametros.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim + " " + comprobanteInfo.EmisorNoExterior.Trim)
            Parametros.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            Parametros.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            Parametros.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@GUIA", "99999")
            Parametros.Add("@ZONA", "A")
            Parametros.Add("@CLASE", "I")
            Parametros.Add("@RIESGO", "0.12345")
            Parametros.Add("@USUARIO", "LORVAVEX")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoRegPatronales_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatRegistroPatronalXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based version keyed by the row's RegistroPatronal, upper-cased and trimmed. Every row
    ''' without a registration therefore maps to one shared catalog entry keyed RP. The description
    ''' is the row's RazonSocial with the CompanyInfo fallback, and the address fields go out blank.
    ''' </summary>
    Public Function ImportarCatRegistroPatronaByTrabajadorlXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim RazonSocial, RegistroPatronal As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            ' A null or blank RegistroPatronal becomes "RP".
            RegistroPatronal = IIf(Not IsDBNull(Row("RegistroPatronal")), Row("RegistroPatronal"), "RP")
            RegistroPatronal = IIf(RegistroPatronal.Trim = String.Empty, "RP", RegistroPatronal.Trim)

            Dim data As DataTable

            ' Lookup and @CLAVE_REGPAT both use the upper-cased value, so a lower-case
            ' registration in the row is stored and matched in capitals.
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC128 WHERE (cve13 = '{0}')", EscapaSql(RegistroPatronal.ToUpper.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_REGPAT", RegistroPatronal.ToUpper.Trim)
            Parametros.Add("@DESCRIPCION", RazonSocial.Trim)
            Parametros.Add("@ACTIVIDAD", "")
            Parametros.Add("@CALLE", "")
            Parametros.Add("@COLONIA", "")
            Parametros.Add("@POBLACION", "")
            Parametros.Add("@MUNICIPIO", "")
            Parametros.Add("@ESTADO", "")
            Parametros.Add("@CP", "0")
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@GUIA", "99999")
            Parametros.Add("@ZONA", "A")
            Parametros.Add("@CLASE", "I")
            Parametros.Add("@RIESGO", "0.12345")
            Parametros.Add("@USUARIO", "LORVAVEX")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoRegPatronales_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatRegistroPatronaByTrabajadorlXML : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds a branch (dbENC7) linking the receipt's employer registration to the company. The
    ''' company key must be resolved first, because GetClaveSucursal searches by registration within
    ''' that company. If a branch already exists for the registration, GetClaveSucursal returns its
    ''' cve16, the SELECT below finds it and the method exits. Otherwise the key is a new
    ''' MAX(cve16)+1 that matches nothing, and the procedure runs.
    ''' </summary>
    Public Function ImportarCatSucursalesXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim data As DataTable

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            ' Branch numbering is global over dbENC7, not per company: if one company already has
            ' branches 001 and 002, the first branch of a second company gets 003.
            Dim ClaveSucursal As String = GetClaveSucursal(Recibo.RegistroPatronal.Trim, comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, ClaveEmpresa.Trim, ConnexionEspirit)

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC7 WHERE (cve16 = '{0}') AND (cve349 = '{1}')", EscapaSql(ClaveSucursal.Trim), EscapaSql(ClaveEmpresa.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            '@TELEFONO1, @TELEFONO2, @TELEFONO3, @NOMCOMERCIAL, @GERENTE, @REPRESENTANTE ,
            '@OCUPACION , @REPRESENTANTE2 , @OCUPACION2 , @CUENTA , @SUBCLAVE, @FORMULARIO

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@REGPAT", Recibo.RegistroPatronal.Trim)
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            Parametros.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            ' Street and number go in separate parameters here, whereas the company and
            ' registration catalogs join them into one.
            Parametros.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim)
            Parametros.Add("@NUMERO", comprobanteInfo.EmisorNoExterior.Trim)
            Parametros.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            Parametros.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            Parametros.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            Parametros.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@NOMCOMERCIAL", "")
            Parametros.Add("@GERENTE", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@REPRESENTANTE2", "")
            Parametros.Add("@OCUPACION2", "")
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@SUBCLAVE", "")
            Parametros.Add("@FORMULARIO", "")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoSucursales_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatSucursalesXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based version of the branch importer. The company comes from RazonSocial and RFCEmpresa
    ''' with the CompanyInfo fallbacks. The registration defaults to "RP" as in
    ''' ImportarCatRegistroPatronaByTrabajadorlXML, so a row without one gets the branch tied to RP.
    ''' The row must have the RazonSocial, RFCEmpresa and RegistroPatronal columns.
    ''' </summary>
    Public Function ImportarCatSucursalesByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim RazonSocial, RFCEmpresa, RegistroPatronal As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)
            RegistroPatronal = IIf(Not IsDBNull(Row("RegistroPatronal")), Row("RegistroPatronal"), "RP")
            RegistroPatronal = IIf(RegistroPatronal.Trim = String.Empty, "RP", RegistroPatronal.Trim)

            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, RFCEmpresa.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveSucursal As String = GetClaveSucursal(RegistroPatronal, RazonSocial, ClaveEmpresa.Trim, ConnexionEspirit)

            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC7 WHERE (cve16 = '{0}') AND (cve349 = '{1}')", EscapaSql(ClaveSucursal.Trim), EscapaSql(ClaveEmpresa.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            '@TELEFONO1, @TELEFONO2, @TELEFONO3, @NOMCOMERCIAL, @GERENTE, @REPRESENTANTE ,
            '@OCUPACION , @REPRESENTANTE2 , @OCUPACION2 , @CUENTA , @SUBCLAVE, @FORMULARIO

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@REGPAT", RegistroPatronal.ToUpper.Trim)
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            Parametros.Add("@DESCRIPCION", RazonSocial)
            Parametros.Add("@CALLE", "")
            ' @NUMERO and @CP are "0" here, not empty, when no address is known.
            Parametros.Add("@NUMERO", "0")
            Parametros.Add("@COLONIA", "")
            Parametros.Add("@POBLACION", "")
            Parametros.Add("@MUNICIPIO", "")
            Parametros.Add("@ESTADO", "")
            Parametros.Add("@CP", "0")
            Parametros.Add("@TELEFONO1", "")
            Parametros.Add("@TELEFONO2", "")
            Parametros.Add("@TELEFONO3", "")
            Parametros.Add("@NOMCOMERCIAL", "")
            Parametros.Add("@GERENTE", "")
            Parametros.Add("@REPRESENTANTE", "")
            Parametros.Add("@OCUPACION", "")
            Parametros.Add("@REPRESENTANTE2", "")
            Parametros.Add("@OCUPACION2", "")
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@SUBCLAVE", "")
            Parametros.Add("@FORMULARIO", "")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoSucursales_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatSucursalesByTrabajadorXML : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the receipt's department to dbENC2, matched by its description text (txt2) within the
    ''' company rather than by key. An empty department becomes "DEPARTAMENTO UNICO", the same
    ''' default used by ImportarCatPuestosXML and ImportarABCTrabajadoresXML, so all three resolve
    ''' to one department row. Cost centre and division are simply the company's first rows of those
    ''' tables, or "001".
    ''' </summary>
    Public Function ImportarCatDepartamentosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim data As DataTable

            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", EscapaSql(Departamento.Trim), EscapaSql(ClaveEmpresa.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            ' The key is requested only after the same description-and-company search has failed,
            ' so GetClaveDepartamento goes to its numbering branch: a company whose highest cve3
            ' is "007" gets "008".
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClaveCentroC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDivisionEmp As String = GetClaveDivision(ConnexionEspirit, ClaveEmpresa.Trim)

            ' @CLAVE_COMPANIA, @CLAVE_DEPTO, @DESCRIPCION, @CUENTA, @CLAVE_CCOSTO, @CLAVE_DIVISION

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            Parametros.Add("@DESCRIPCION", Departamento.Trim)
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@CLAVE_CCOSTO", ClaveCentroC.Trim)
            Parametros.Add("@CLAVE_DIVISION", ClaveDivisionEmp.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoDepartamentos_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatDepartamentosXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based version. Only DBNull and an exact empty string get the "DEPARTAMENTO UNICO"
    ''' default; a value of spaces only is kept and becomes an empty description once trimmed in the
    ''' lookups below.
    ''' </summary>
    Public Function ImportarCatDepartamentosByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim Departamento As String = IIf(Not IsDBNull(Row("Departamento")), Row("Departamento"), "DEPARTAMENTO UNICO")

            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If

            Dim RazonSocial, RFCEmpresa As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            ' RFCEmpresa falls back to the default company's RFC only on DBNull; an empty RFC in
            ' the row is used as is.
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, RFCEmpresa.ToUpper.Trim, ConnexionEspirit)
            Dim data As DataTable

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", EscapaSql(Departamento.Trim), EscapaSql(ClaveEmpresa.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClaveCentroC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDivisionEmp As String = GetClaveDivision(ConnexionEspirit, ClaveEmpresa.Trim)

            ' @CLAVE_COMPANIA, @CLAVE_DEPTO, @DESCRIPCION, @CUENTA, @CLAVE_CCOSTO, @CLAVE_DIVISION

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            Parametros.Add("@DESCRIPCION", Departamento.Trim)
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@CLAVE_CCOSTO", ClaveCentroC.Trim)
            Parametros.Add("@CLAVE_DIVISION", ClaveDivisionEmp.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoDepartamentos_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatDepartamentosByTrabajadorXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a position to dbENC5 under the company and department resolved from the receipt, with
    ''' the same "DEPARTAMENTO UNICO" and "PUESTO UNICO" defaults used elsewhere.
    ''' GetClaveDepartamento hands out a fresh number for a missing department, so
    ''' ImportarCatDepartamentosXML must run first for the position to attach to a stored
    ''' department. Position keys are numbered separately per company and department.
    ''' </summary>
    Public Function ImportarCatPuestosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If

            Dim Puesto As String = Recibo.Puesto.Trim
            If Puesto = String.Empty Then
                Puesto = "PUESTO UNICO"
            End If

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveDepto As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)

            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", EscapaSql(Puesto.Trim), EscapaSql(ClaveEmpresa.Trim), EscapaSql(ClaveDepto.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepto.Trim, ConnexionEspirit)
            ' Sindicalizado "SI" in any case, after trimming, gives factor key "SA"; any other
            ' value, blank included, gives "CA".
            Dim ClaveFactor As String = IIf(Recibo.Sindicalizado.ToUpper.Trim = "SI", "SA", "CA")

            '@CLAVE_COMPANIA, @CLAVE_DEPTO, @CLAVE_PUESTO ,@DESCRIPCION, @CLAVE_FACTOR, @SUELDO , @PLAZAS, @CUENTA , @ACTIVIDAD1 , @ACTIVIDAD2, @CUOTA;

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            Parametros.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            Parametros.Add("@DESCRIPCION", Puesto.Trim)
            Parametros.Add("@CLAVE_FACTOR", ClaveFactor.Trim)
            ' Salary, seat count and quota are fixed literals; nothing from the receipt reaches
            ' them.
            Parametros.Add("@SUELDO", "200")
            Parametros.Add("@PLAZAS", "10")
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@ACTIVIDAD1", "")
            Parametros.Add("@ACTIVIDAD2", "")
            Parametros.Add("@CUOTA", "0")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoPuestos_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatPuestosXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based position importer; a DBNull Sindicalizado becomes an empty string, which the
    ''' factor rule below turns into "CA".
    ''' </summary>
    Public Function ImportarCatPuestosByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim Departamento As String = IIf(Not IsDBNull(Row("Departamento")), Row("Departamento"), "DEPARTAMENTO UNICO")
            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If
            Dim Puesto As String = IIf(Not IsDBNull(Row("Puesto")), Row("Puesto"), "PUESTO UNICO")

            If Puesto = String.Empty Then
                Puesto = "PUESTO UNICO"
            End If
            Dim Sindicalizado As String = IIf(Not IsDBNull(Row("Sindicalizado")), Row("Sindicalizado"), "")

            Dim RazonSocial, RFCEmpresa As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, RFCEmpresa.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)

            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", EscapaSql(Puesto.Trim), EscapaSql(ClaveEmpresa.Trim), EscapaSql(ClaveDepartamento.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepartamento.Trim, ConnexionEspirit)
            Dim ClaveFactor As String = IIf(Sindicalizado.ToUpper.Trim = "SI", "SA", "CA")

            '@CLAVE_COMPANIA, @CLAVE_DEPTO, @CLAVE_PUESTO ,@DESCRIPCION, @CLAVE_FACTOR, @SUELDO , @PLAZAS, @CUENTA , @ACTIVIDAD1 , @ACTIVIDAD2, @CUOTA;

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            Parametros.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            Parametros.Add("@DESCRIPCION", Puesto.Trim)
            Parametros.Add("@CLAVE_FACTOR", ClaveFactor.Trim)
            Parametros.Add("@SUELDO", "200")
            Parametros.Add("@PLAZAS", "10")
            Parametros.Add("@CUENTA", "")
            Parametros.Add("@ACTIVIDAD1", "")
            Parametros.Add("@ACTIVIDAD2", "")
            Parametros.Add("@CUOTA", "0")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoPuestos_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatPuestosByTrabajadorXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Registers the pay period the receipt belongs to, stored as a dbENC46 header and dbDET46
    ''' detail. The key is company, pay-type key (cve63) and a period code (cve64).
    ''' ImportarKardexNominaXML and TraspasaNominaPasoTmpXML build the same period code from the
    ''' same receipt in the same way. Changing the recipe here breaks the link between kardex rows
    ''' and their period unless it is changed there too.
    ''' </summary>
    Public Function ImportarCatFrecuenciasPagoXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim IDEmpleado As String = Recibo.NumEmpleado.Trim
            Dim ClavePago As Integer

            ' Version "1.2" receipts carry the pay-type key as a number; any other version carries
            ' a description, which GetClavePeriodicidadPago maps through its first three letters,
            ' defaulting to "05". CInt drops leading zeros, so "05" becomes 5.
            If Recibo.Version.Trim = "1.2" Then
                ClavePago = CInt(Recibo.PeriodicidadPago)
            Else
                ClavePago = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            ' Implicit conversion gives the key's plain decimal text, e.g. 5 becomes "5".
            Dim StClavePago As String = ClavePago

            ' Key 99 is replaced by the employee's stored pay type from GetTipoNomina (its "04"
            ' default converts to 4), while the text used in the period code becomes "0".
            If ClavePago = 99 Then
                ClavePago = GetTipoNomina(IDEmpleado, ClaveEmpresa, ConnexionEspirit)
                StClavePago = "0"
            End If

            Dim Periodo As String
            ' Period code = key text + FechaPago as ddMMyy + stamp month as MM. Key 5 yields "5",
            ' six date digits and two month digits, nine characters in all; key 10 yields ten.
            Periodo = StClavePago + Format(Recibo.FechaPago, "ddMMyy") + Format(comprobanteInfo.FechaTimbrado, "MM")
            Dim data As DataTable

            ' ClavePago is an Integer formatted into the quoted cve63 value, so the match is
            ' against its text, e.g. '5'.
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT D.cve64 FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.clave_empresa = '{0}') AND (E.cve63 = '{1}') AND (D.cve64 = '{2}')", EscapaSql(ClaveEmpresa.Trim), ClavePago, EscapaSql(Periodo.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            '@CLAVE_COMPANIA , @TIPONOMINA , @PERIODO , @FECHA_INICIO , @FECHA_FINAL , @FECHA_PAGO , @TIPO_PERIODO;

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@TIPONOMINA", ClavePago)
            Parametros.Add("@PERIODO", Periodo.Trim)
            Parametros.Add("@FECHA_INICIO", Recibo.FechaInicialPago)
            Parametros.Add("@FECHA_FINAL", Recibo.FechaFinalPago)
            Parametros.Add("@FECHA_PAGO", Recibo.FechaPago)
            Parametros.Add("@TIPO_PERIODO", Recibo.ConceptoPago.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoFrecuenciasPago_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatFrecuenciasPagoXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based pay-period importer. The period code is the key text plus the current year, e.g.
    ''' key 4 gives "4" followed by four year digits, so rows with the same key in the same year
    ''' share one period. The period dates and type are fixed literals.
    ''' </summary>
    Public Function ImportarCatFrecuenciasPagoByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim RazonSocial, RFCEmpresa As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, RFCEmpresa.ToUpper.Trim, ConnexionEspirit)
            ' NumEmpleado must not be DBNull; converting DBNull to String throws and ends in the
            ' outer Catch.
            Dim IDEmpleado As String = Row("NumEmpleado")
            Dim ClavePago As Integer

            ' Numeric text is taken as the key directly; text CInt cannot convert throws, and the
            ' inner Catch looks it up by description instead.
            Try
                ClavePago = CInt(Row("PeriodicidadPago"))
            Catch ex As Exception
                ClavePago = CInt(GetClavePeriodicidadPago(Row("PeriodicidadPago"), ConnexionEspirit))
            End Try

            Dim StClavePago As String = ClavePago

            If ClavePago = 99 Then
                ClavePago = GetTipoNomina(IDEmpleado, ClaveEmpresa, ConnexionEspirit)
                StClavePago = "0"
            End If

            Dim Periodo As String
            Periodo = StClavePago + Now.Year.ToString
            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT D.cve64 FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.clave_empresa = '{0}') AND (E.cve63 = '{1}') AND (D.cve64 = '{2}')", EscapaSql(ClaveEmpresa.Trim), ClavePago, EscapaSql(Periodo.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            '@CLAVE_COMPANIA , @TIPONOMINA , @PERIODO , @FECHA_INICIO , @FECHA_FINAL , @FECHA_PAGO , @TIPO_PERIODO;

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@TIPONOMINA", ClavePago)
            Parametros.Add("@PERIODO", Periodo.Trim)
            Parametros.Add("@FECHA_INICIO", "01/01/2018")
            Parametros.Add("@FECHA_FINAL", "01/01/2018")
            Parametros.Add("@FECHA_PAGO", "01/01/2018")
            Parametros.Add("@TIPO_PERIODO", "NOMINA")

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoFrecuenciasPago_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatFrecuenciasPagoByTrabajadorXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the receipt's employee to dbENC77 unless a row with this worker number (cve107) already
    ''' exists under the company (cve340). The employee is linked by key to company, branch, cost
    ''' centre, department, position and shift. Those keys are resolved again here with the same
    ''' inputs and defaults as the catalog importers, so those importers must have run first or
    ''' fresh, unmatched numbers result.
    ''' </summary>
    Public Function ImportarABCTrabajadoresXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim IDEmpleado As String = Recibo.NumEmpleado.Trim

            Dim data As DataTable
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", EscapaSql(IDEmpleado.Trim), EscapaSql(ClaveEmpresa.Trim)), ConnexionEspirit)

            Dim ClavePago As Integer

            ' The pay key is derived before the early return, so an unconvertible PeriodicidadPago
            ' ends in the Catch even for an employee already present.
            If Recibo.Version.Trim = "1.2" Then
                ClavePago = CInt(Recibo.PeriodicidadPago)
            Else
                ClavePago = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Return 0
            End If

            ' Key 99 swaps in the employee's stored pay type for @CLAVE_NOMINA; no period text is
            ' built in this method.
            If ClavePago = 99 Then
                ClavePago = GetTipoNomina(IDEmpleado, ClaveEmpresa, ConnexionEspirit)
            End If

            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If

            Dim Puesto As String = Recibo.Puesto.Trim
            If Puesto = String.Empty Then
                Puesto = "PUESTO UNICO"
            End If

            Dim ClaveCentroC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDepto As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepto.Trim, ConnexionEspirit)
            Dim ClaveTurno As String = GetClaveTurno(ClaveEmpresa.Trim, ConnexionEspirit)

            Dim ClaveSucursal As String = GetClaveSucursal(Recibo.RegistroPatronal.Trim, comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            ' Contract code "01" maps to PERMANENTE; every other code, blank included, maps to
            ' EVENTUAL.
            Dim TipoContrato As String = IIf(Recibo.TipoContrato.Trim = "01", "PERMANENTE", "EVENTUAL")
            Dim NomTrabajador, PatTrabajador, MatTrabajador As String
            ' CortaNombre2 reads the full name as paternal surname, maternal surname, then given
            ' names; see its trace at the end of the class.
            NomTrabajador = CortaNombre2(Recibo.RazonSocial.Trim, "N")
            PatTrabajador = CortaNombre2(Recibo.RazonSocial.Trim, "P")
            MatTrabajador = CortaNombre2(Recibo.RazonSocial.Trim, "M")

            Dim SueldoDiario As Double

            ' Version 1.2 receipts use SalarioBaseCotApor as @sueldo_diario; others use
            ' SalarioDiarioIntegrado, the same value sent as @sueldo_integrado and
            ' @sueldo_infonavit.
            SueldoDiario = IIf(Recibo.Version.Trim = "1.2", Recibo.SalarioBaseCotApor, Recibo.SalarioDiarioIntegrado)


            Dim NumeroExterior As Integer
            Try
                ' IIf evaluates both arms, so CInt(Recibo.NoExterior) runs even for a blank value
                ' and throws; the Catch is what yields 0 then. A non-numeric value such as "12B"
                ' also ends as 0.
                NumeroExterior = CInt(IIf(Recibo.NoExterior = "", 0, CInt(Recibo.NoExterior)))
            Catch ex As Exception
                NumeroExterior = 0
            End Try

            Dim CodigoPostal As Integer

            Try
                ' Same pattern as the exterior number: blank or non-numeric postal codes become 0.
                CodigoPostal = CInt(IIf(Recibo.CodigoPostal.Trim = "", 0, CInt(Recibo.CodigoPostal.Trim)))
            Catch ex As Exception
                CodigoPostal = 0
            End Try

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_TRABAJADOR", IDEmpleado.Trim)
            Parametros.Add("@nombre", NomTrabajador.Trim)
            Parametros.Add("@paterno", PatTrabajador.Trim)
            Parametros.Add("@materno", MatTrabajador.Trim)
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            Parametros.Add("@CLAVE_CENTRO", ClaveCentroC.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            Parametros.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            Parametros.Add("@sueldo_diario", SueldoDiario)
            Parametros.Add("@sueldo_integrado", Recibo.SalarioDiarioIntegrado)
            Parametros.Add("@sueldo_infonavit", Recibo.SalarioDiarioIntegrado)
            Parametros.Add("@fecha_ingreso", Recibo.FechaInicioRelLaboral)
            Parametros.Add("@calle", Recibo.Calle.Trim)
            Parametros.Add("@numero", NumeroExterior)
            Parametros.Add("@colonia", Recibo.Colonia.Trim)
            Parametros.Add("@cp", CodigoPostal)
            Parametros.Add("@poblacion", Recibo.Municipio.Trim)
            ' @fecha_nacimiento receives the same FechaInicioRelLaboral as @fecha_ingreso, and
            ' @lugar_nacimiento the same state text as @estado.
            Parametros.Add("@fecha_nacimiento", Recibo.FechaInicioRelLaboral)
            Parametros.Add("@estado", Recibo.Estado.Trim)
            Parametros.Add("@lugar_nacimiento", Recibo.Estado.Trim)
            Parametros.Add("@localidad", Recibo.Localidad.Trim)
            Parametros.Add("@rfc", Recibo.RFC.Trim)
            Parametros.Add("@cuenta_banco", Recibo.CuentaBancaria.Trim)
            Parametros.Add("@CLAVE_TURNO", ClaveTurno.Trim)
            Parametros.Add("@CLAVE_NOMINA", ClavePago)
            Parametros.Add("@tipo_pago", Recibo.MetodoPago.Trim)
            Parametros.Add("@BANCO", Recibo.Banco.Trim)
            Parametros.Add("@CLABE", Recibo.CLABE.Trim)
            Parametros.Add("@afiliacion", Recibo.NumSeguridadSocial.Trim)
            Parametros.Add("@curp", Recibo.CURP.Trim)
            Parametros.Add("@tipo_contrato", TipoContrato.Trim)
            Parametros.Add("@correo", Recibo.Email.Trim)

            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoTrabajadores_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarABCTrabajadoresXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row-based employee importer that takes most keys straight from the row instead of resolving
    ''' them. CLAVE_EMPRESA, CLAVE_CENTROC, CLAVE_DEPARTAMENTO and CLAVE_PUESTO default to "001" on
    ''' DBNull, while shift and branch are still looked up. The row must contain every column
    ''' indexed below, including Nombre, RFC, CuentaBancaria, NumSeguridadSocial and Curp, which are
    ''' passed on unchanged.
    ''' </summary>
    Public Function ImportarABCTrabajadoresByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer
        Try
            Dim RazonSocial, RFCEmpresa As String

            RazonSocial = IIf(Not IsDBNull(Row("RazonSocial")), Row("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            RFCEmpresa = IIf(Not IsDBNull(Row("RFCEmpresa")), Row("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            ' The company key is read from the row and not derived from the RFC, so RazonSocial
            ' and RFCEmpresa only feed the branch lookup.
            Dim ClaveEmpresa As String = IIf(Not IsDBNull(Row("CLAVE_EMPRESA")), Row("CLAVE_EMPRESA"), "001")
            Dim IDEmpleado As String = Row("NumEmpleado")

            Dim Consulta As String = String.Format("SELECT * FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", IDEmpleado.Trim, ClaveEmpresa.Trim)

            Dim Departamento, TipoContrato As String
            Dim ClavePago As Integer

            Departamento = IIf(Not IsDBNull(Row("Departamento")), Row("Departamento"), "DEPARTAMENTO UNICO")
            TipoContrato = IIf(Not IsDBNull(Row("TipoContrato")), Row("TipoContrato"), "01")
            ' Address defaults: exterior number 0 and a fixed postal-code literal, with street,
            ' colony and town left empty below.
            Dim NoExt As Integer = 0
            Dim CodigoPostal As Integer = 64800
            ' A DBNull start date and a Date.MinValue start date both become today's date; that
            ' value is then sent as both hire and birth date.
            Dim FechaInicioRelLaboral As Date = IIf(Not IsDBNull(Row("FechaInicioRelLaboral")), Row("FechaInicioRelLaboral"), Now.Date)
            If FechaInicioRelLaboral.Equals(Date.MinValue) Then
                FechaInicioRelLaboral = Now.Date
            End If

            ' As in the row-based pay-period importer: numeric text is the key, and anything else
            ' is looked up by description.
            Try
                ClavePago = CInt(Row("PeriodicidadPago"))
            Catch ex As Exception
                ClavePago = CInt(GetClavePeriodicidadPago(Row("PeriodicidadPago"), ConnexionEspirit))
            End Try

            If ClavePago = 99 Then
                ClavePago = GetTipoNomina(IDEmpleado, ClaveEmpresa, ConnexionEspirit)
            End If

            If Departamento = String.Empty Then
                Departamento = "DEPARTAMENTO UNICO"
            End If

            If IIf(Not IsDBNull(Row("Puesto")), Row("Puesto"), "PUESTO UNICO") = String.Empty Then
            End If

            Dim ClaveCentroC As String = IIf(Not IsDBNull(Row("CLAVE_CENTROC")), Row("CLAVE_CENTROC"), "001")
            Dim ClaveDepto As String = IIf(Not IsDBNull(Row("CLAVE_DEPARTAMENTO")), Row("CLAVE_DEPARTAMENTO"), "001")
            Dim ClavePuesto As String = IIf(Not IsDBNull(Row("CLAVE_PUESTO")), Row("CLAVE_PUESTO"), "001")
            Dim ClaveTurno As String = GetClaveTurno(ClaveEmpresa.Trim, ConnexionEspirit)
            ' Registration defaults to "RP" as in the other row-based importers, so the branch
            ' resolves to the one tied to RP for this company.
            Dim ClaveRegPat As String = IIf(Not IsDBNull(Row("RegistroPatronal")), Row("RegistroPatronal"), "RP")

            ClaveRegPat = IIf(ClaveRegPat.Trim = String.Empty, "RP", ClaveRegPat.Trim)

            Dim ClaveSucursal As String = GetClaveSucursal(ClaveRegPat.Trim, RazonSocial, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim TipoContrat As String = IIf(TipoContrato = "01", "PERMANENTE", "EVENTUAL")
            Dim NomTrabajador, PatTrabajador, MatTrabajador As String
            ' The row's Nombre is split by CortaNombre2; a DBNull name cannot convert to String
            ' and ends in the Catch.
            NomTrabajador = CortaNombre2(Row("Nombre"), "N")
            PatTrabajador = CortaNombre2(Row("Nombre"), "P")
            MatTrabajador = CortaNombre2(Row("Nombre"), "M")

            Dim Banco As String = IIf(Not IsDBNull(Row("Banco")), Row("Banco"), "")

            ' A DBNull or zero integrated wage falls back to a fixed constant; the base
            ' contribution wage below follows the same rule with its own constant.
            Dim SueldoDiario As Double = IIf(Not IsDBNull(Row("SalarioDiarioIntegrado")), Row("SalarioDiarioIntegrado"), 0)
            SueldoDiario = IIf(SueldoDiario = 0, 102.68, SueldoDiario)
            Dim SueldoDiarioInfonavit As Double = IIf(Not IsDBNull(Row("SalarioBaseCotApor")), Row("SalarioBaseCotApor"), 0)
            SueldoDiarioInfonavit = IIf(SueldoDiarioInfonavit = 0, 107.32, SueldoDiarioInfonavit)

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@CLAVE_TRABAJADOR", IDEmpleado.Trim)
            Parametros.Add("@nombre", NomTrabajador.Trim)
            Parametros.Add("@paterno", PatTrabajador.Trim)
            Parametros.Add("@materno", MatTrabajador.Trim)
            Parametros.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            Parametros.Add("@CLAVE_CENTRO", ClaveCentroC.Trim)
            Parametros.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            Parametros.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            ' Same mapping as version 1.2 receipts: @sueldo_diario gets the base contribution
            ' wage, and @sueldo_integrado and @sueldo_infonavit both get the integrated wage.
            Parametros.Add("@sueldo_diario", SueldoDiarioInfonavit)
            Parametros.Add("@sueldo_integrado", SueldoDiario)
            Parametros.Add("@sueldo_infonavit", SueldoDiario)
            Parametros.Add("@fecha_ingreso", FechaInicioRelLaboral)
            Parametros.Add("@calle", "")
            Parametros.Add("@numero", NoExt)
            Parametros.Add("@colonia", "")
            Parametros.Add("@cp", CodigoPostal)
            Parametros.Add("@poblacion", "")
            Parametros.Add("@fecha_nacimiento", FechaInicioRelLaboral)
            Parametros.Add("@estado", "")
            Parametros.Add("@lugar_nacimiento", "")
            Parametros.Add("@localidad", "")
            Parametros.Add("@rfc", Row("RFC"))
            Parametros.Add("@cuenta_banco", Row("CuentaBancaria"))
            Parametros.Add("@CLAVE_TURNO", ClaveTurno.Trim)
            Parametros.Add("@CLAVE_NOMINA", ClavePago)
            Parametros.Add("@tipo_pago", "")
            Parametros.Add("@BANCO", Banco.Trim)
            Parametros.Add("@CLABE", "")
            Parametros.Add("@afiliacion", Row("NumSeguridadSocial"))
            Parametros.Add("@curp", Row("Curp"))
            Parametros.Add("@tipo_contrato", TipoContrat.Trim)
            Parametros.Add("@correo", "")

            SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoTrabajadores_", Parametros, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarABCTrabajadoresByTrabajadorXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the concept of one receipt line (perception, deduction or other payment) to dbENC49,
    ''' keyed by cve93 with its type in cve94. TipoMigracion 0 keeps the receipt's own key and text.
    ''' Any other value uses TipoPercepcion_Deduccion (or TipoOtroPago) as key and takes the text
    ''' from dbPERCDEDUSAT. GetExisteConcepto then picks the stored key, appending "0" when the same
    ''' key exists with the other type. Only P and D lines are written, and the result is 0 on every
    ''' path.
    ''' </summary>
    Public Function ImportarCatConceptosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer
        Dim _clave, _TipoPercepcion_Deduccion, _concepto, _TipoMovimiento As String
        _clave = ""
        _TipoPercepcion_Deduccion = ""
        _concepto = ""
        _TipoMovimiento = ""

        Try
            If TipoMigracion = 0 Then
                _clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            Else
                _clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
            End If

            ' Other payments ("O") are filed as perceptions; every other movement type is kept as
            ' read.
            _TipoMovimiento = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")

            If TipoMigracion = 0 Then
                _concepto = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
            Else
                _concepto = GetBuscaDescripcionSAT(_clave.Trim, _TipoMovimiento.Trim, ConnexionEspirit.Trim)
            End If

            ' The description is cut to 45 characters; Mid from position 1 returns the whole text
            ' when it is shorter.
            _concepto = Mid(_concepto, 1, 45)

            ' Key "51A" is always filed as a deduction, whatever movement type the line carries.
            If _clave.Trim = "51A" Then
                _TipoMovimiento = "D"
            End If

            If _TipoMovimiento.Trim = "O" Or _TipoMovimiento.Trim = "H" Or _TipoMovimiento.Trim = "I" Then
                _TipoMovimiento = "P"
            End If

            ' Example: key "001" stored once as P while this line is a D makes GetExisteConcepto
            ' return "0010", and the SELECT below then checks "0010" with type D.
            _clave = GetExisteConcepto(_clave.Trim, _concepto.Trim, _TipoMovimiento.Trim, ConnexionEspirit)

            If _TipoMovimiento.Trim = "P" Or _TipoMovimiento.Trim = "D" Then

                Dim data As DataTable
                ' An existing key-and-type pair ends the method, so the procedure only sees
                ' combinations not yet present.
                data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", EscapaSql(_clave.Trim), EscapaSql(_TipoMovimiento.Trim)), ConnexionEspirit)

                If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                    Return 0
                End If

                Dim Parametros As Hashtable

                Parametros = New Hashtable

                ' The SAT code is read again from the receipt, because _clave may now hold the
                ' receipt key or a "0"-suffixed variant.
                _TipoPercepcion_Deduccion = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)

                ' Only other payments with TipoOtroPago "002" are sent with type X; the existence
                ' check above still used P for them.
                If Recibo.TipoMovimiento.Trim = "O" And Recibo.TipoOtroPago.Trim = "002" Then
                    _TipoMovimiento = "X"
                End If

                ' Keys are cut to 50 characters; the description, already at most 45, is
                ' unaffected by its cut to 50.
                _clave = Mid(_clave, 1, 50)

                _concepto = Mid(_concepto, 1, 50)

                Parametros.Add("@CLAVE_NOMINA", _clave)
                Parametros.Add("@DESCRIPCION", _concepto)
                Parametros.Add("@TIPO", _TipoMovimiento)
                Parametros.Add("@TIPOSAT", _TipoPercepcion_Deduccion)
                Parametros.Add("@TIPOMIGRACION", TipoMigracion)
                Parametros.Add("@UUID", comprobanteInfo.UUID.Trim)

                data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoConceptos_", Parametros, ConnexionEspirit, 999999)
                Return 0
            End If

        Catch ex As Exception
            ' On failure each intermediate value appears in its own message box before the error
            ' text, showing which line item broke.
            MessageBox.Show("_clave : " + _clave)
            MessageBox.Show("_concepto : " + _concepto)
            MessageBox.Show("_TipoMovimiento : " + _TipoMovimiento)
            MessageBox.Show("_TipoPercepcion_Deduccion : " + _TipoPercepcion_Deduccion)
            MessageBox.Show("TipoMigracion : " + CStr(TipoMigracion))
            MessageBox.Show("comprobanteInfo.UUID.Trim : " + comprobanteInfo.UUID.Trim)
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatConceptosXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a companion concept for the exempt part of a line, only when ImporteExento is positive
    ''' and the line is a perception or other payment. Existence is checked under "EX" plus the key
    ''' with no type filter. The key passed to the procedure carries no EX prefix, and the
    ''' description is "EXENTO " plus the concept text, cut to 45 characters. Neither the 51A rule
    ''' nor GetExisteConcepto applies here, unlike ImportarCatConceptosXML.
    ''' </summary>
    Public Function ImportarCatConceptosExentosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer
        Try
            If Recibo.ImporteExento > 0 Then
                Dim _clave, _tipo, _TipoPercepcion_Deduccion As String

                If TipoMigracion = 0 Then
                    _clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                Else
                    _clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                End If

                _tipo = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")

                If _tipo = "P" And Recibo.ImporteExento > 0 Then

                    Dim data As DataTable
                    data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}')", EscapaSql("EX" + _clave.Trim)), ConnexionEspirit)

                    If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                        Return 0
                    End If

                    Dim Parametros As Hashtable

                    Parametros = New Hashtable
                    Dim _concepto As String
                    If TipoMigracion = 0 Then
                        _concepto = "EXENTO " & IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
                    Else
                        ' GetBuscaDescripcionSAT yields Nothing for an unknown code, and string
                        ' concatenation treats Nothing as empty, so the text is then just "EXENTO
                        ' ".
                        _concepto = "EXENTO " + GetBuscaDescripcionSAT(_clave.Trim, _tipo.Trim, ConnexionEspirit.Trim)
                    End If

                    _concepto = Mid(_concepto, 1, 45)
                    _TipoPercepcion_Deduccion = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)

                    _clave = Mid(_clave, 1, 50)

                    _concepto = Mid(_concepto, 1, 50)

                    Parametros.Add("@CLAVE_NOMINA", _clave)
                    Parametros.Add("@DESCRIPCION", _concepto)
                    Parametros.Add("@TIPOMIGRACION", TipoMigracion)

                    data = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoConceptosExentos_", Parametros, ConnexionEspirit, 999999)
                    Return 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatConceptosExentosXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes one receipt line's amount into the payroll kardex through
    ''' sp_XML_ImportarKardexNomina_. The company comes from the RFC, the worker from
    ''' GetClaveTrabajador, the period code as in ImportarCatFrecuenciasPagoXML, and the concept key
    ''' from GetExisteConcepto. The frequency, employee and concept catalogs should therefore
    ''' already hold this receipt's data. Localizador records the last step reached, and the error
    ''' message shows it to pinpoint a failure.
    ''' </summary>
    Public Function ImportarKardexNominaXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer
        Dim Localizador As String
        Try
            Localizador = "Paso 1"

            Dim ClaveEmpresa As String
            ClaveEmpresa = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)

            Localizador = "Paso 2"

            Dim ClaveTrabajador As String
            ClaveTrabajador = GetClaveTrabajador(ConnexionEspirit, Recibo.NumEmpleado.Trim, Recibo.CURP.Trim, comprobanteInfo.ReceptorRFC.Trim)
            ' GetClaveTrabajador returns "0000" when neither worker number, CURP nor receiver RFC
            ' matches; the receipt's own number is then used as given.
            ClaveTrabajador = IIf(ClaveTrabajador.Trim = "0000", Recibo.NumEmpleado.Trim, ClaveTrabajador.Trim)

            Localizador = "Paso 3"

            Dim ClavePago, PeriodoPago As String

            If Recibo.Version.Trim = "1.2" Then
                ' PeriodoPago is a String, so CInt's result is kept as text, e.g. "05" from the
                ' lookup becomes "5"; the comparison with 99 below converts it back implicitly.
                PeriodoPago = CInt(Recibo.PeriodicidadPago)
            Else
                PeriodoPago = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            Localizador = "Paso 4"
            ClavePago = PeriodoPago

            ' With key 99 the period code starts with "0", the same substitution
            ' ImportarCatFrecuenciasPagoXML makes, so both point at the same period.
            If PeriodoPago = 99 Then
                PeriodoPago = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                ClavePago = "0"
            End If

            Localizador = "Paso 5"

            ' Same layout as the pay-period catalog: key text, FechaPago as ddMMyy, stamp month as
            ' MM.
            Dim Periodo As String = ClavePago + Format(Recibo.FechaPago, "ddMMyy") + Format(comprobanteInfo.FechaTimbrado, "MM")

            Localizador = "Paso 6"

            ' Non-O lines add gravado, exento and deduction amounts into one figure, kept as text
            ' by implicit conversion; other payments use OtroPagoImporte.
            Dim TotalconPercDeducciones As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte, Recibo.OtroPagoImporte)
            Dim Total As Double = CDbl(Recibo.Total)
            Dim TipoConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Localizador = "Paso 7"
            Dim ClaveConcepto As String
            Dim _ClaveConceptoOriginal As String

            If TipoMigracion = 0 Then
                Localizador = "Paso 8"
                ClaveConcepto = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                _ClaveConceptoOriginal = ClaveConcepto
            Else
                Localizador = "Paso 9"
                ' With TipoMigracion other than 0 the kardex is keyed by the SAT code, and the
                ' receipt's own key travels as @CONCEPTO_ORIGINAL.
                ClaveConcepto = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                _ClaveConceptoOriginal = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            End If

            Localizador = "Paso 10"

            ' Key 51A is booked as a deduction with its amount negated, e.g. 150.5 becomes -150.5.
            If ClaveConcepto.Trim = "51A" Then
                TotalconPercDeducciones = CDbl(TotalconPercDeducciones) * -1
                TipoConcepto = "D"
            End If

            Localizador = "Paso 11"

            If TipoConcepto.Trim = "P" Or TipoConcepto.Trim = "D" Or TipoConcepto.Trim = "O" Then

                Dim DescConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
                ' Same key choice as ImportarCatConceptosXML makes, so the kardex row points at
                ' the concept that method stored for this key and type.
                ClaveConcepto = GetExisteConcepto(ClaveConcepto.Trim, DescConcepto.Trim, TipoConcepto.Trim, ConnexionEspirit)
                Localizador = "Paso 12"
                Dim Parametros As Hashtable

                Parametros = New Hashtable

                Localizador = "Paso 13"
                Parametros.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)

                Localizador = "Paso 14"
                Parametros.Add("@CLAVE_PERIODO", Periodo.Trim)

                Localizador = "Paso 15"
                Parametros.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)

                Localizador = "Paso 16"
                Parametros.Add("@CLAVE_CONCEPTO", ClaveConcepto)

                Localizador = "Paso 17"
                Parametros.Add("@TOTAL_CONCEPTO", TotalconPercDeducciones)

                Localizador = "Paso 18"
                Parametros.Add("@TOTAL_PAGADO", Total)

                Localizador = "Paso 19"
                Parametros.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)

                Localizador = "Paso20"
                Parametros.Add("@IMPORTEEXENTO", Recibo.ImporteExento)

                Localizador = "Paso 21"
                Parametros.Add("@FECHA_PAGO", Recibo.FechaPago.Date)

                Localizador = "Paso 22"
                Parametros.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)

                Localizador = "Paso 23"
                Parametros.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)

                Localizador = "Paso 24"
                Parametros.Add("@CONCEPTO_ORIGINAL", _ClaveConceptoOriginal.Trim)

                Localizador = "Paso 25"
                SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportarKardexNomina_", Parametros, ConnexionEspirit, 999999)
            End If

            ' Reached also when the type filter skipped the write; the result is 0 either way.
            Return 0

        Catch ex As Exception
            ' The step marker shows how far the method got; for example "Paso 11" points at the
            ' description or GetExisteConcepto step.
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarKardexNominaXML : " + Localizador + " : " + ex.Message)
        End Try
    End Function

    Public Function ImportarKardexFiniquitoXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer
        Try
            Dim ClaveTrabajador As String

            ClaveTrabajador = GetClaveTrabajador(ConnexionEspirit, Recibo.NumEmpleado.Trim, Recibo.CURP.Trim, comprobanteInfo.ReceptorRFC.Trim)
            ClaveTrabajador = IIf(ClaveTrabajador.Trim = "0000", Recibo.NumEmpleado.Trim, ClaveTrabajador.Trim)

            Dim ClaveEmpresa As String
            ClaveEmpresa = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)

            Dim TotalconPercDeducciones As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte, Recibo.OtroPagoImporte)
            Dim Total As Double = CDbl(Recibo.Total)
            Dim TipoConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Dim ClaveConcepto As String
            Dim _ClaveConceptoOriginal As String

            If TipoMigracion = 0 Then
                ClaveConcepto = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                _ClaveConceptoOriginal = ClaveConcepto
            Else
                ClaveConcepto = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                _ClaveConceptoOriginal = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            End If

            If ClaveConcepto.Trim = "51A" Then
                ' Negating goes through Double and back to String, e.g. "200" becomes "-200".
                TotalconPercDeducciones = CDbl(TotalconPercDeducciones) * -1
                TipoConcepto = "D"
            End If

            If TipoConcepto.Trim = "P" Or TipoConcepto.Trim = "D" Or TipoConcepto.Trim = "O" Then

                Dim DescConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)

                ClaveConcepto = GetExisteConcepto(ClaveConcepto.Trim, DescConcepto.Trim, TipoConcepto.Trim, ConnexionEspirit)

                Dim Parametros As Hashtable

                Parametros = New Hashtable
                Parametros.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                Parametros.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                Parametros.Add("@FECHA_INGRESO", Recibo.FechaInicioRelLaboral)
                Parametros.Add("@FECHA_BAJA", Recibo.FechaFinalPago)
                Parametros.Add("@FECHA_PAGO", Recibo.FechaPago)
                Parametros.Add("@CLAVE_CONCEPTO", ClaveConcepto.Trim)
                Parametros.Add("@TOTAL_CONCEPTO", TotalconPercDeducciones)
                Parametros.Add("@TOTAL_PAGADO", Total)
                Parametros.Add("@IMPORTEEXENTO", Recibo.ImporteExento)
                Parametros.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)
                Parametros.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)
                Parametros.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)
                Parametros.Add("@CONCEPTO_ORIGINAL", _ClaveConceptoOriginal.Trim)

                SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportarKardexFiniquito_", Parametros, ConnexionEspirit, 999999)

            End If

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarKardexFiniquitoXML : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the closing procedure with an empty Hashtable; there is no Try here, so database errors
    ''' reach the caller, and the result is the Integer default 0.
    ''' </summary>
    Public Function ImportarProcesoCierreXML(ByVal ConnexionEspirit As String) As Integer
        Dim Parametros As Hashtable
        Parametros = New Hashtable
        SqlHelper.GetTableFromStoredProcedure("sp_XML_CierreNomina_", Parametros, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Runs the accumulation procedure with no parameters; like the closing call, it returns 0 and
    ''' lets exceptions reach the caller.
    ''' </summary>
    Public Function ImportarProcesoAcumuladosXML(ByVal ConnexionEspirit As String) As Integer
        Dim Parametros As Hashtable
        Parametros = New Hashtable
        SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraAcumulados_", Parametros, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Runs the procedure that builds employee kardex rows, with no parameters and no local error
    ''' handling.
    ''' </summary>
    Public Function CreaKardexNominaTrabajador(ByVal ConnexionEspirit As String) As Integer
        Dim Parametros As Hashtable
        Parametros = New Hashtable
        SqlHelper.GetTableFromStoredProcedure("sp_XML_CreaKardexNominaTrabajador_", Parametros, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Runs the procedure that applies the payroll kardex to employees, with no parameters and no
    ''' local error handling.
    ''' </summary>
    Public Function AfectaKardexNominaTrabajador(ByVal ConnexionEspirit As String) As Integer
        Dim Parametros As Hashtable
        Parametros = New Hashtable
        SqlHelper.GetTableFromStoredProcedure("sp_XML_AfectaKardexNominaTrabajador_", Parametros, ConnexionEspirit, 999999)
    End Function
    ''' <summary>
    ''' Settlement counterpart of the call above, likewise parameterless.
    ''' </summary>
    Public Function AfectaKardexFiniquitoTrabajador(ByVal ConnexionEspirit As String) As Integer
        Dim Parametros As Hashtable
        Parametros = New Hashtable
        SqlHelper.GetTableFromStoredProcedure("sp_XML_AfectaKardexFiniquitoTrabajador_", Parametros, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Passes the trimmed Operacion to the index procedure; a null Operacion throws on Trim before
    ''' any call is made.
    ''' </summary>
    Public Function GeneraIndices(ByVal ConnexionEspirit As String, ByVal Operacion As String) As Integer

        Dim Parametros As Hashtable

        Parametros = New Hashtable
        Parametros.Add("@OPERACION", Operacion.Trim)
        SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraIndices_", Parametros, ConnexionEspirit, 999999)

    End Function

    ''' <summary>
    ''' Records the receipt header (series, folio, stamp date, both parties, UUID, total) tagged
    ''' with Origen. The UUID is upper-cased here, while the kardex methods send it only trimmed.
    ''' Errors outside the two guarded fields reach the caller.
    ''' </summary>
    Public Function ImportaComprobantesSAT(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Origen As String, ByVal ConnexionEspirit As String) As Integer

        Dim Parametros As Hashtable

        Parametros = New Hashtable
        Parametros.Add("@ORIGEN", Origen.Trim)

        Try
            ' When Serie is Nothing, Trim throws before Add runs, so the fallback Add of "0" does
            ' not collide with an existing key; Folio below works the same way.
            Parametros.Add("@SERIE", comprobanteInfo.Serie.Trim)
        Catch ex As Exception
            Parametros.Add("@SERIE", "0")
        End Try

        Try
            Parametros.Add("@FOLIO", comprobanteInfo.Folio.Trim)
        Catch ex As Exception
            Parametros.Add("@FOLIO", "0")
        End Try


        Parametros.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado)
        Parametros.Add("@RFC_EMISOR", comprobanteInfo.EmisorRFC.Trim)
        Parametros.Add("@RAZON_SOCIAL", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
        Parametros.Add("@RFC_RECEPTOR", comprobanteInfo.ReceptorRFC.Trim)
        Parametros.Add("@RAZON_SOCIAL_RECEPTOR", comprobanteInfo.ReceptorRazonSocial.ToUpper.Trim)
        Parametros.Add("@UUID", comprobanteInfo.UUID.ToUpper.Trim)
        Parametros.Add("@TOTAL", comprobanteInfo.Total)
        SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportaComprobantesSAT_", Parametros, ConnexionEspirit, 999999)

    End Function

    ''' <summary>
    ''' Sends the receipt's company, period code, worker number, total and stamp data to
    ''' sp_XML_TraspasaNominaPasoTmp_. The period code follows the same key-text, ddMMyy, MM recipe
    ''' as the pay-period and kardex methods. The worker key is the receipt's NumEmpleado as given,
    ''' without the GetClaveTrabajador lookup the kardex methods use; it also feeds GetTipoNomina
    ''' for key 99.
    ''' </summary>
    Public Function TraspasaNominaPasoTmpXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer
        Try

            Dim ClaveEmpresa As String
            ClaveEmpresa = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveTrabajador As String = Recibo.NumEmpleado.Trim
            Dim PeriodoPago, ClavePago As String

            If Recibo.Version.Trim = "1.2" Then
                ClavePago = CInt(Recibo.PeriodicidadPago)
            Else
                ClavePago = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            ' ClavePago holds CInt's text, e.g. "5"; PeriodoPago copies it before the 99 case
            ' replaces the key and sets the period prefix to "0".
            PeriodoPago = ClavePago

            If ClavePago = 99 Then
                ClavePago = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                PeriodoPago = "0"
            End If

            Dim Periodo As String = PeriodoPago + Format(Recibo.FechaPago, "ddMMyy") + Format(comprobanteInfo.FechaTimbrado, "MM")
            Dim TotalconPercDeducciones As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte, Recibo.OtroPagoImporte)
            Dim Total As Double = CDbl(Recibo.Total)
            Dim ClaveConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            Dim TipoConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Dim DescConcepto As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)

            ClaveConcepto = GetExisteConcepto(ClaveConcepto.Trim, DescConcepto.Trim, TipoConcepto.Trim, ConnexionEspirit)

            Dim Parametros As Hashtable

            Parametros = New Hashtable
            Parametros.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            Parametros.Add("@CLAVE_PERIODO", Periodo.Trim)
            Parametros.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            Parametros.Add("@TOTAL_PAGADO", Total)
            Parametros.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)
            Parametros.Add("@FECHA_PAGO", Recibo.FechaPago.Date)
            Parametros.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)
            Parametros.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)

            SqlHelper.GetTableFromStoredProcedure("sp_XML_TraspasaNominaPasoTmp_", Parametros, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.TraspasaNominaPasoTmpXML : " + ex.Message)
        End Try
    End Function
    'PROCESOS FUNDAMENTALES
    Public Function RegistraBitacora(ByVal id As Integer, ByVal Sistema As String, ByVal Operacion As String, ByVal movimientos As Integer, ByVal ConnexionEspirit As String) As Integer
        ' Calls the log procedure with id, system, operation and movement count, and returns the
        ' DATO value from the first row it gives back. DBNull or an empty result gives 1. After a
        ' reported exception the Integer default 0 is returned.
        Try
            Dim Dr As DataRow
            Dim _Indice As Integer

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@ID", id)
            Parametros.Add("@SISTEMA", Sistema.Trim)
            Parametros.Add("@OPERACION", Operacion.Trim)
            Parametros.Add("@MOVIMIENTOS", movimientos)

            Dim data As DataTable
            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraBitacora_", Parametros, ConnexionEspirit, 999999)
            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Dr = data.Rows(0)
                ' DATO is converted to Integer implicitly, so it must hold numeric content.
                _Indice = IIf(Not IsDBNull(Dr("DATO")), Dr("DATO"), 1)
            Else
                _Indice = 1
            End If

            Return _Indice

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.RegistraBitacora : " + ex.Message)
        End Try
    End Function

    Public Function DepuraLOGOperacion(ByVal BaseDatosEspirit As String, ByVal ConnexionEspirit As String) As Integer
        ' Passes the database name to the log-cleanup procedure; 0 comes back on success and,
        ' through the Integer default, after a reported error too.
        Try

            Dim Parametros As Hashtable
            Parametros = New Hashtable
            Parametros.Add("@BaseDatos", BaseDatosEspirit.Trim)
            SqlHelper.GetTableFromStoredProcedure("sp_XML_DepuraArchivoLog_", Parametros, ConnexionEspirit, 999999)
            Return 0
        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.DepuraLOGOperacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the CLAVE of the first row the server returns from dbCAT_GRUPOS, or "XML001" when
    ''' the table is empty or the value is DBNull. After ImportarCatGrupoEmpresarialXML has seeded
    ''' an empty table, that row is XML001.
    ''' </summary>
    Public Function GetClaveGrupo(ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 CLAVE FROM dbCAT_GRUPOS"), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("CLAVE")), Dr("CLAVE"), "XML001")
        Else
            Return "XML001"
        End If
    End Function

    ''' <summary>
    ''' Reads one dbPERFILES row: Tipo "C" returns its CLAVE and any other Tipo its DESCRIPCION. An
    ''' empty table falls back to "999" or "ADMINISTRADOR" by the same rule.
    ''' </summary>
    Public Function GetClavePerfil(ByVal ConnexionEspirit As String, ByVal Tipo As String) As String
        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 CLAVE, DESCRIPCION FROM dbPERFILES"), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Tipo = "C", Dr("CLAVE"), Dr("DESCRIPCION"))
        Else
            Return IIf(Tipo = "C", "999", "ADMINISTRADOR")
        End If
    End Function

    ''' <summary>
    ''' Finds a company key by RFC, or computes the next free one without writing anything. A match
    ''' returns cve153 ("001" if DBNull). Otherwise MAX(cve153) is read, incremented and padded to
    ''' three digits: a maximum of "004" gives "005", and an empty table, whose MAX is one NULL row,
    ''' gives "001". Nothing is stored, so repeated calls for an unknown RFC return the same number
    ''' until the company is inserted.
    ''' </summary>
    Public Function GetClaveEmpresa(ByVal DescripcionEmpresa As String, ByVal RfcEmpresa As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow
        Dim strUltimoIndice As String
        Dim NumUltimoIndice As Integer

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", EscapaSql(RfcEmpresa.ToUpper.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("cve153")), Dr("cve153"), "001")
        Else

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT MAX(cve153) AS cve153 FROM dbENC102"), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Dr = data.Rows(0)
                strUltimoIndice = IIf(Not IsDBNull(Dr("cve153")), Dr("cve153"), "0")
                ' CInt needs the stored maximum to be numeric text; a non-numeric cve153 throws
                ' here.
                NumUltimoIndice = CInt(strUltimoIndice) + 1
                strUltimoIndice = FormatoClave(NumUltimoIndice.ToString, 3)
                Return strUltimoIndice
            Else
                Return "001"
            End If

        End If
    End Function

    ''' <summary>
    ''' Finds a branch by employer registration (txt163) within a company and returns its cve16.
    ''' Otherwise it numbers MAX(cve16)+1 over all of dbENC7, padded to three digits: with branches
    ''' 001 to 004 anywhere, the next is 005 whatever the company. Like the other numbering helpers
    ''' it only computes the key.
    ''' </summary>
    Public Function GetClaveSucursal(ByVal RegPat As String, ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow
        Dim strUltimoIndice As String
        Dim NumUltimoIndice As Integer

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC7 WHERE (txt163 = '{0}') AND (cve349 = '{1}')", EscapaSql(RegPat.Trim), EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("cve16")), Dr("cve16"), "001")
        Else

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT MAX(cve16) AS cve16 FROM dbENC7"), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Dr = data.Rows(0)
                strUltimoIndice = IIf(Not IsDBNull(Dr("cve16")), Dr("cve16"), "0")
                NumUltimoIndice = CInt(strUltimoIndice) + 1
                strUltimoIndice = FormatoClave(NumUltimoIndice.ToString, 3)
                Return strUltimoIndice
            Else
                Return "001"
            End If

        End If
    End Function

    ''' <summary>
    ''' Finds a department by description within a company; otherwise numbers it MAX(cve3)+1 within
    ''' that company only, so two companies can each have department 001. A company with no
    ''' departments gets "001" through the NULL maximum.
    ''' </summary>
    Public Function GetClaveDepartamento(ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow
        Dim strUltimoIndice As String
        Dim NumUltimoIndice As Integer

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", EscapaSql(Descripcion.Trim), EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("cve3")), Dr("cve3"), "001")
        Else

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT MAX(cve3) AS cve3 FROM dbENC2 WHERE (clave_empresa = '{0}')", EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Dr = data.Rows(0)
                strUltimoIndice = IIf(Not IsDBNull(Dr("cve3")), Dr("cve3"), "0")
                NumUltimoIndice = CInt(strUltimoIndice) + 1
                strUltimoIndice = FormatoClave(NumUltimoIndice.ToString, 3)
                Return strUltimoIndice
            Else
                Return "001"
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns the cve1 of the first cost centre the server returns for the company, or "001".
    ''' There is no match on description, so departments and employees of one company all receive
    ''' that same centre.
    ''' </summary>
    Public Function GetClaveCentroCosto(ByVal ConnexionEspirit As String, ByVal CveEmpresa As String) As String
        Dim data As DataTable
        Dim Dr As DataRow
        data = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 cve1 FROM dbENC1 WHERE (clave_empresa = '{0}')", EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("cve1")), Dr("cve1"), "001")
        Else
            Return "001"
        End If
    End Function

    ''' <summary>
    ''' Same first-row rule for dbDIVISIONES, defaulting to "001".
    ''' </summary>
    Public Function GetClaveDivision(ByVal ConnexionEspirit As String, ByVal CveEmpresa As String) As String
        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 CLAVE FROM dbDIVISIONES WHERE (CLAVE_EMPRESA = '{0}')", EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("CLAVE")), Dr("CLAVE"), "001")
        Else
            Return "001"
        End If
    End Function

    ''' <summary>
    ''' Finds a position by description under a company and department; otherwise numbers it
    ''' MAX(cve10)+1 within that pair, so the first position of a new department gets "001" and the
    ''' next "002".
    ''' </summary>
    Public Function GetClavePuesto(ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal CveDepto As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow
        Dim strUltimoIndice As String
        Dim NumUltimoIndice As Integer

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", EscapaSql(Descripcion.Trim), EscapaSql(CveEmpresa.Trim), EscapaSql(CveDepto.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("cve10")), Dr("cve10"), "001")
        Else

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT MAX(cve10) AS cve10 FROM dbENC5 WHERE (clave_empresa = '{0}') AND (clave_depto = '{1}')", EscapaSql(CveEmpresa.Trim), EscapaSql(CveDepto.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Dr = data.Rows(0)
                strUltimoIndice = IIf(Not IsDBNull(Dr("cve10")), Dr("cve10"), "0")
                NumUltimoIndice = CInt(strUltimoIndice) + 1
                strUltimoIndice = FormatoClave(NumUltimoIndice.ToString, 3)
                Return strUltimoIndice
            Else
                Return "001"
            End If

        End If
    End Function

    ''' <summary>
    ''' First schedule key of the company from dbHORARIO, or "001"; every employee of a company is
    ''' assigned this one shift.
    ''' </summary>
    Public Function GetClaveTurno(ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 CLAVE_HORARIO FROM dbHORARIO WHERE (CLAVE_EMPRESA = '{0}')", EscapaSql(CveEmpresa.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("CLAVE_HORARIO")), Dr("CLAVE_HORARIO"), "001")
        Else
            Return "001"
        End If
    End Function

    ''' <summary>
    ''' Maps a pay-frequency description to a category key by prefix. The first three characters,
    ''' upper-cased in SQL, are matched with LIKE against DESCRIPCION, and the first row returned
    ''' wins; "Semanal" becomes LIKE 'SEM%'. No match or a DBNull key yields "05". Callers pass the
    ''' result to CInt, so category keys must be numeric text.
    ''' </summary>
    Public Function GetClavePeriodicidadPago(ByVal Descripcion As String, ByVal ConnexionEspirit As String) As String

        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT CLAVE FROM dbCATEGORIASNOMINA WHERE (DESCRIPCION LIKE UPPER('{0}%'))", EscapaSql(Mid(Descripcion.Trim, 1, 3))), ConnexionEspirit)

        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("CLAVE")), Dr("CLAVE"), "05")
        Else
            Return "05"
        End If
    End Function

    ''' <summary>
    ''' Reads the payroll type (cve116) of the dbENC73 row joined to the employee through num75, for
    ''' the given worker and company. An unknown employee or a DBNull value gives "04". Callers use
    ''' it when the receipt's pay key is 99.
    ''' </summary>
    Public Function GetTipoNomina(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim Dr As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT N.cve116 AS TIPONOM FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve107 = '{0}') AND (T.cve340 = '{1}')", EscapaSql(CveTrab.Trim), EscapaSql(CveEmp.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Dr = data.Rows(0)
            Return IIf(Not IsDBNull(Dr("TIPONOM")), Dr("TIPONOM"), "04")
        Else
            Return "04"
        End If
    End Function

    ''' <summary>
    ''' Answers "SI" when the worker number exists under the company in dbENC77 and "NO" otherwise;
    ''' callers compare against these strings, not a Boolean.
    ''' </summary>
    Public Function GetExisteTrabajador(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String) As String

        Dim data As DataTable
        data = SqlHelper.ExecuteDatatable(String.Format("SELECT cve107 FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", EscapaSql(CveTrab.Trim), EscapaSql(CveEmp.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Return "SI"
        Else
            Return "NO"
        End If
    End Function

    ''' <summary>
    ''' Detects a worker number already used by a different person. If a dbENC77 row with this key
    ''' and company joins to a dbENC70 row whose txt107 differs from the given CURP, it returns the
    ''' key with "0" appended, e.g. "123" becomes "1230". Otherwise the trimmed key comes back
    ''' unchanged.
    ''' </summary>
    Public Function BuscaTrabajador(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String, ByVal Curp As String) As String
        Dim data As DataTable
        data = SqlHelper.ExecuteDatatable(String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC70 SS ON T.num74 = SS.NUM_DOC WHERE (T.cve107 = '{0}') AND (T.cve340 = '{1}') AND (SS.txt107 <> '{2}')", EscapaSql(CveTrab.Trim), EscapaSql(CveEmp.Trim), EscapaSql(Curp.Trim)), ConnexionEspirit)
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Return CveTrab.Trim + "0"
        Else
            Return CveTrab.Trim
        End If
    End Function

    ''' <summary>
    ''' Chooses the dbENC49 key for a concept of type Tipo, depending on how many rows share the
    ''' cve93. With none it returns the key. With one it returns the key if its cve94 equals Tipo,
    ''' else the key plus "0". With two it returns the exact key-and-type row, else the key plus "0"
    ''' under the opposite type, else the key. With three or more, the first assignment below
    ''' returns the key.
    ''' </summary>
    Public Function GetExisteConcepto(ByVal CveCon As String, ByVal DesCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim DtConcepto As DataRow
        Dim STipo As String

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}')", EscapaSql(CveCon.Trim)), ConnexionEspirit)
        GetExisteConcepto = CveCon.Trim

        If data Is Nothing OrElse data.Rows.Count = 0 Then
            GetExisteConcepto = CveCon.Trim
        ElseIf Not data Is Nothing AndAlso data.Rows.Count = 1 Then
            DtConcepto = data.Rows(0)
            ' A DBNull type is read as "P", so such a row only matches requests for P.
            STipo = IIf(Not IsDBNull(DtConcepto("cve94")), DtConcepto("cve94"), "P")
            If STipo.Trim <> Tipo.Trim Then
                GetExisteConcepto = CveCon.Trim + "0"
            End If
        ElseIf Not data Is Nothing AndAlso data.Rows.Count = 2 Then

            ' Example: "010" stored once as P and once as D; a request for D finds the D row and
            ' returns "010".
            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", EscapaSql(CveCon.Trim), EscapaSql(Tipo.Trim)), ConnexionEspirit)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                DtConcepto = data.Rows(0)
                ' A DBNull key column gives "" as the result.
                GetExisteConcepto = IIf(Not IsDBNull(DtConcepto("cve93")), DtConcepto("cve93"), "")
            Else

                ' Opposite type: Tipo P looks for D, and any other Tipo looks for P.
                STipo = IIf(Tipo.Trim = "P", "D", "P")

                data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", EscapaSql(CveCon.Trim + "0"), EscapaSql(STipo.Trim)), ConnexionEspirit)
                If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                    DtConcepto = data.Rows(0)
                    GetExisteConcepto = IIf(Not IsDBNull(DtConcepto("cve93")), DtConcepto("cve93"), "")
                Else
                    GetExisteConcepto = CveCon.Trim
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Looks up the exact key-and-type row first, then the key plus "0" with the same type, else
    ''' returns the key itself; the row count is never consulted. For example "020" with D, when
    ''' only "0200" with D exists, returns "0200".
    ''' </summary>
    Public Function GetBuscaConcepto(ByVal CveCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim DtConcepto As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", EscapaSql(CveCon.Trim), EscapaSql(Tipo.Trim)), ConnexionEspirit)
        GetBuscaConcepto = CveCon.Trim
        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            DtConcepto = data.Rows(0)
            GetBuscaConcepto = IIf(Not IsDBNull(DtConcepto("cve93")), DtConcepto("cve93"), "")
        Else

            data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", EscapaSql(CveCon.Trim + "0"), EscapaSql(Tipo.Trim)), ConnexionEspirit)
            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                DtConcepto = data.Rows(0)
                GetBuscaConcepto = IIf(Not IsDBNull(DtConcepto("cve93")), DtConcepto("cve93"), "")
            Else
                GetBuscaConcepto = CveCon.Trim
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the DESCRIPCION stored in dbPERCDEDUSAT for a code and type, or "" when it is
    ''' DBNull. With no row the function ends without Return and yields Nothing, which callers
    ''' concatenate or cut as text.
    ''' </summary>
    Public Function GetBuscaDescripcionSAT(ByVal CveCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String
        Dim data As DataTable
        Dim DtConcepto As DataRow

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM dbPERCDEDUSAT WHERE (CLAVE = '{0}') AND (TIPO = '{1}')", EscapaSql(CveCon.Trim), EscapaSql(Tipo.Trim)), ConnexionEspirit)

        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            DtConcepto = data.Rows(0)
            Return IIf(Not IsDBNull(DtConcepto("DESCRIPCION")), DtConcepto("DESCRIPCION"), "")
        End If

    End Function

    ''' <summary>
    ''' Lists every company key with its name (txt204) and RFC, ordered by key.
    ''' </summary>
    Public Function GetEspiritClaveEmpresa(ByVal ConnexionEspirit As String) As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("select cve153 as clave_empresa, txt204 as nombre, txt205 as rfc from dbENC102 order by cve153"), ConnexionEspirit)
    End Function

    ''' <summary>
    ''' Lists branches with their company key and RFC; the inner join leaves out branches whose
    ''' cve349 has no company row.
    ''' </summary>
    Public Function GetEspiritClaveSucursal(ByVal ConnexionEspirit As String) As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("select s.cve349 as clave_empresa, e.txt205 as rfc, s.cve16 as clave_sucursal, s.txt12 as nombre from dbENC7 s inner join dbENC102 e on s.cve349 = e.cve153 order by s.cve349, s.cve16"), ConnexionEspirit)
    End Function

    ''' <summary>
    ''' Lists positions with their department and company: dbENC5 joins dbENC2 on department key and
    ''' company, then dbENC102; d.cve4 is returned under the name clave_centroc.
    ''' </summary>
    Public Function GetEspiritClaveDeptoPuesto(ByVal ConnexionEspirit As String) As DataTable
        Return SqlHelper.ExecuteDatatable(String.Format("select d.clave_empresa, e.txt205 as rfc, p.clave_depto, d.txt2 as nom_depto, p.cve10 as cve_pue, p.txt6 as nom_pue, d.cve4 as clave_centroc from dbENC5 p inner join dbENC2 d on p.clave_depto = d.cve3 and p.clave_empresa = d.clave_empresa inner join dbENC102 e on e.cve153 = d.clave_empresa order by d.clave_empresa, p.clave_depto, p.cve10"), ConnexionEspirit)
    End Function

    ''' <summary>
    ''' Finds an existing worker key in three tries: the same number (cve107) in any company, then
    ''' the CURP in dbENC70.txt107, then the RFC in dbENC73.txt123. The first hit's cve107 is
    ''' returned. With no hit the preset "0000" comes back, which the kardex methods replace with
    ''' the receipt number. The company is not part of any search.
    ''' </summary>
    Public Function GetClaveTrabajador(ByVal ConnexionEspirit As String, ByVal CveTrab As String, ByVal Curp As String, ByVal Rfc As String) As String
        Dim data As DataTable
        GetClaveTrabajador = "0000"

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT cve107 FROM dbENC77 WHERE (cve107 = '{0}')", EscapaSql(CveTrab.Trim)), ConnexionEspirit)

        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Return data.Rows(0)("cve107")
        End If

        ' Reached only when the number itself is unknown, e.g. an employee renumbered between
        ' systems is still found by CURP.
        data = SqlHelper.ExecuteDatatable(String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC70 S ON T.num74 = S.NUM_DOC WHERE (S.txt107 = '{0}')", EscapaSql(Curp.Trim)), ConnexionEspirit)

        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Return data.Rows(0)("cve107")
        End If

        data = SqlHelper.ExecuteDatatable(String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (n.txt123 = '{0}')", EscapaSql(Rfc.Trim)), ConnexionEspirit)

        If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
            Return data.Rows(0)("cve107")
        End If

    End Function
    ''' <summary>
    ''' Asks sp_XML_ValidaTipoComprobanteXML_ to classify a receipt from company, pay-type key and
    ''' its pay, start and end dates, returning the TIPO column of the first row. With no rows the
    ''' answer stays "N". After a reported exception the function returns Nothing instead.
    ''' </summary>
    Public Function ValidaTipoComprobanteXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As String
        Try
            Dim ClaveEmpresa As String
            ClaveEmpresa = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim Tipo As String = "N"
            Dim TipoNomina As String

            If Recibo.Version.Trim = "1.2" Then
                ' TipoNomina is a String, so @TIPO_NOMINA receives the key without leading zeros,
                ' e.g. "5" rather than "05".
                TipoNomina = CInt(Recibo.PeriodicidadPago)
            Else
                TipoNomina = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            Dim Parametros As Hashtable

            Parametros = New Hashtable
            Parametros.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            Parametros.Add("@TIPO_NOMINA", TipoNomina.Trim)
            Parametros.Add("@FECHA_PAGO", Recibo.FechaPago.Date)
            Parametros.Add("@FECHA_INIPAGO", Recibo.FechaInicialPago.Date)
            Parametros.Add("@FECHA_FINPAGO", Recibo.FechaFinalPago.Date)

            Dim data As DataTable
            data = SqlHelper.GetTableFromStoredProcedure("sp_XML_ValidaTipoComprobanteXML_", Parametros, ConnexionEspirit, 999999)

            If Not data Is Nothing AndAlso data.Rows.Count > 0 Then
                Tipo = data.Rows(0)("TIPO")
            End If

            Return Tipo

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ValidaTipoComprobanteXML : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Left-pads a number with zeros to Digitos characters by prefixing ten zeros and keeping the
    ''' rightmost Digitos characters: "7" with 3 gives "007", "12" gives "012". Longer input keeps
    ''' only its last digits, so "1234" with 3 gives "234". Digitos must not exceed ten plus the
    ''' input length.
    ''' </summary>
    Public Function FormatoClave(ByVal Cadena As String, ByVal Digitos As Integer) As String
        Dim Clave As String = "0000000000" + Cadena.Trim
        Return Mid(Clave, Len(Clave) - (Digitos - 1), Digitos)
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. A'B becomes A''B;
    ''' Nothing is returned as is.
    ''' </summary>
    Private Function EscapaSql(ByVal Valor As String) As String
        If Valor Is Nothing Then
            Return Valor
        End If
        Return Valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Splits a name written given-names first, scanning from the end: the last space becomes "%"
    ''' and the one before it "$". "AAA BBB CCC" becomes "AAA$BBB%CCC", so N gives "AAA", P "BBB"
    ''' and M "CCC". Earlier spaces stay inside N, e.g. "AAA BBB CCC DDD" gives N "AAA BBB". With
    ''' one space only "%" is placed, so N fails into the Catch as "", while P returns the first
    ''' word and M the second. Any other Parte returns Nothing.
    ''' </summary>
    Public Function CortaNombre(ByVal Cadena As String, ByVal Parte As String) As String
        Dim Longitud As Integer
        Dim cad As String
        Dim i As Integer

        Longitud = Len(Cadena.Trim)
        Dim PrimerB As Boolean
        Dim SegundoB As Boolean

        PrimerB = False
        SegundoB = False

        i = Longitud
        Do While i <= Longitud And i > 0

            ' Scanning leftward means an insert at i-1 only shifts characters already passed, so
            ' positions still to be visited keep their index.
            If Cadena.Chars(i - 1) = " " And PrimerB = False And SegundoB = False Then
                Cadena = Cadena.Insert(i - 1, "%")
                Cadena = Cadena.Replace("% ", "%")
                SegundoB = True
            ElseIf Cadena.Chars(i - 1) = " " And PrimerB = False And SegundoB = True Then
                Cadena = Cadena.Insert(i - 1, "$")
                Cadena = Cadena.Replace("$ ", "$")
                PrimerB = True
            End If

            i = i - 1
        Loop

        Try

            Select Case Parte
                Case Is = "N"

                    cad = Mid(Cadena, 1, InStr(Cadena, "$") - 1)

                Case Is = "P"

                    cad = Mid(Cadena, InStr(Cadena, "$") + 1, InStr(Cadena, "%") - InStr(Cadena, "$") - 1)

                Case Is = "M"

                    cad = Mid(Cadena, InStr(Cadena, "%") + 1, Len(Cadena) - InStr(Cadena, "%") + 1)

            End Select

        Catch ex As Exception
            cad = ""
        End Try

        Return cad

    End Function

    ''' <summary>
    ''' Splits a name written surnames first, as the employee importers pass it: the first space
    ''' becomes "%" and the second "$". "AAA BBB CCC" becomes "AAA%BBB$CCC", so P is "AAA", M "BBB"
    ''' and N "CCC"; further words stay in N. With two words "$X" is appended, so N is "X". With one
    ''' word N is "X", M is the word and P fails into the Catch as "".
    ''' </summary>
    Public Function CortaNombre2(ByVal Cadena As String, ByVal Parte As String) As String
        Dim Longitud As Integer
        Dim cad As String
        Dim i As Integer
        Dim primer_blanco, segundo_blanco, hay_blanco As Boolean

        Longitud = Len(Cadena.Trim)
        primer_blanco = False
        segundo_blanco = False
        hay_blanco = False

        ' Insert-then-Replace swaps a space for its marker, so the length stays the same and
        ' indices still line up with Longitud. Index 0 is never tested, so a leading space is
        ' never marked.
        For i = 1 To Longitud - 1

            If Cadena.Chars(i) = " " And primer_blanco = False And segundo_blanco = False Then
                Cadena = Cadena.Insert(i, "%")
                Cadena = Cadena.Replace("% ", "%")
                primer_blanco = True
            ElseIf Cadena.Chars(i) = " " And primer_blanco = True And segundo_blanco = False Then
                Cadena = Cadena.Insert(i, "$")
                Cadena = Cadena.Replace("$ ", "$")
                segundo_blanco = True
            End If
            If primer_blanco = True And segundo_blanco = True Then
                ' Setting i to Longitud ends the loop after the second marker, since Next then
                ' steps past the bound fixed when the loop began.
                i = Longitud
            End If

        Next

        ' This second pass only detects whether "$" was placed, which happens when the name had at
        ' least two spaces.
        For i = 1 To Longitud - 1

            If Cadena.Chars(i) = "$" Then
                hay_blanco = True
            End If

        Next

        If hay_blanco = False Then
            ' Appending "$X" gives N the placeholder "X" when the name has fewer than three words,
            ' and gives M an end marker to cut at.
            Cadena = Cadena.Trim + "$X"
            Longitud = Len(Cadena.Trim)
        End If

        Try

            Select Case Parte
                Case Is = "N"
                    ' Longitud is only an upper bound on the length; Mid returns whatever remains
                    ' after "$".
                    cad = Mid(Cadena, InStr(Cadena, "$") + 1, Longitud)
                Case Is = "P"
                    cad = Mid(Cadena, 1, InStr(Cadena, "%") - 1)
                Case Is = "M"
                    cad = Mid(Cadena, InStr(Cadena, "%") + 1, InStr(Cadena, "$") - InStr(Cadena, "%") - 1)
            End Select

        Catch ex As Exception
            cad = ""
        End Try

        Return cad

    End Function
End Class

End Namespace
