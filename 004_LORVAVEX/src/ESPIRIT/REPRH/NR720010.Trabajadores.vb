' Builds an empty 55-column DataTable schema with matching grid column styles, and runs an export
' whose returned table replaces the grid data. CatTrabajadores rebuilds the columns of the form's
' dt field and the styles of TableStyle1 together, pairing each DataColumn with a
' DataGridTextBoxColumn by name. Exportar_Trabajadores reads cmbPersonal, chkReclaTrab and the
' members CveEmpresaOri and CveEmpresaDes, and copies them onto a new CLS_CATALOGOS before calling
' its export. It stores the returned table in dt, passes it to llenacolgrid, writes the row count
' to Label3 and shows one message box for success or for the error text. dt, DataGrid1 and
' TableStyle1 are the state the two methods share, and neither method calls the other here.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.PROCNASA
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Namespace ESPIRIT.REPRH
Partial Public Class NR720010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds dt as an empty 55-column table and TableStyle1 as one text-box style per column, in
    ''' the same order. It binds nothing by itself. dt and TableStyle1 must already be created, and
    ''' the table style's own mapping and its link to DataGrid1 are left as they are.
    ''' </summary>
    Private Sub CatTrabajadores()
        ' dt must already exist here. Both its rows and its columns are dropped, so any data it
        ' held is lost and the 55 columns below become its whole schema.
        dt.Clear()
        ' Columns.Clear is needed because every column is added again by name below. On a second
        ' call, adding "id" to a table that still had it would throw DuplicateNameException.
        dt.Columns.Clear()

        ' Only id (Integer), alta_reingreso and f_nacimiento (DateTime) are typed. Every other
        ' column is String, so those values compare and sort as text, e.g. "10" before "9".
        dt.Columns.Add("id", GetType(Integer))
        ' The order of these Add calls sets the column indexes: id is index 0, clave is index 1,
        ' and correo is index 54. Access by index, such as dt.Rows(0)(1) for clave, depends on
        ' this order, so a column inserted mid-list shifts every index after it.
        dt.Columns.Add("clave", GetType(System.String))
        dt.Columns.Add("nombre", GetType(System.String))
        dt.Columns.Add("a_paterno", GetType(System.String))
        dt.Columns.Add("a_materno", GetType(System.String))
        ' A value assigned to this column must convert to DateTime or the assignment throws.
        ' DBNull is accepted because AllowDBNull defaults to True, and the style's empty NullText
        ' then shows it blank.
        dt.Columns.Add("alta_reingreso", GetType(System.DateTime))
        dt.Columns.Add("activo", GetType(System.String))
        dt.Columns.Add("t_factor", GetType(System.String))
        dt.Columns.Add("factor", GetType(System.String))
        ' s_diario through s_infonavit are text, so any arithmetic on them needs an explicit
        ' conversion first. Text ordering also puts "1000.50" before "950".
        dt.Columns.Add("s_diario", GetType(System.String))
        dt.Columns.Add("s_variable", GetType(System.String))
        dt.Columns.Add("s_integrado", GetType(System.String))
        dt.Columns.Add("s_infonavit", GetType(System.String))
        ' The five cve_ columns keep their text exactly as stored, so a value such as "007" stays
        ' "007" rather than becoming 7.
        dt.Columns.Add("cve_empresa", GetType(System.String))
        dt.Columns.Add("cve_sucursal", GetType(System.String))
        dt.Columns.Add("cve_depto", GetType(System.String))
        dt.Columns.Add("cve_ccosto", GetType(System.String))
        dt.Columns.Add("cve_puesto", GetType(System.String))
        dt.Columns.Add("calle", GetType(System.String))
        dt.Columns.Add("numero", GetType(System.String))
        dt.Columns.Add("colonia", GetType(System.String))
        dt.Columns.Add("cp", GetType(System.String))
        dt.Columns.Add("municipio", GetType(System.String))
        dt.Columns.Add("estado", GetType(System.String))
        ' telefono1 to telefono3, like telefono_a further down, hold text, so separators and
        ' leading zeros stay as stored.
        dt.Columns.Add("telefono1", GetType(System.String))
        dt.Columns.Add("telefono2", GetType(System.String))
        dt.Columns.Add("telefono3", GetType(System.String))
        dt.Columns.Add("sexo", GetType(System.String))
        dt.Columns.Add("edo_civil", GetType(System.String))
        dt.Columns.Add("escolaridad", GetType(System.String))
        ' f_nacimiento, at index 30, is the only DateTime column besides alta_reingreso at index
        ' 5, and it rejects values that do not convert in the same way.
        dt.Columns.Add("f_nacimiento", GetType(System.DateTime))
        dt.Columns.Add("l_nacimiento", GetType(System.String))
        dt.Columns.Add("nom_padre", GetType(System.String))
        dt.Columns.Add("nom_madre", GetType(System.String))
        dt.Columns.Add("nacionalidad", GetType(System.String))
        dt.Columns.Add("carrera", GetType(System.String))
        dt.Columns.Add("localidad", GetType(System.String))
        dt.Columns.Add("rfc", GetType(System.String))
        dt.Columns.Add("cta_banco", GetType(System.String))
        dt.Columns.Add("descanso1", GetType(System.String))
        dt.Columns.Add("descanso2", GetType(System.String))
        dt.Columns.Add("tipo_nomina", GetType(System.String))
        dt.Columns.Add("turno", GetType(System.String))
        dt.Columns.Add("forma_pago", GetType(System.String))
        dt.Columns.Add("derecho_ptu", GetType(System.String))
        ' afiliacion, curp and the other text columns up to correo set no MaxLength, so it keeps
        ' its default of -1 and string length is not limited by the table.
        dt.Columns.Add("afiliacion", GetType(System.String))
        dt.Columns.Add("curp", GetType(System.String))
        dt.Columns.Add("tipo_contrato", GetType(System.String))
        dt.Columns.Add("semana_reducida", GetType(System.String))
        dt.Columns.Add("unidad_medica", GetType(System.String))
        dt.Columns.Add("llamar_a", GetType(System.String))
        dt.Columns.Add("telefono_a", GetType(System.String))
        dt.Columns.Add("tipo_sangre", GetType(System.String))
        dt.Columns.Add("numero_tarjeta", GetType(System.String))
        ' correo closes the schema at index 54, which gives dt.Columns.Count = 55, the same count
        ' as the styles built below. A column added here without its own block below has no entry
        ' in TableStyle1.
        dt.Columns.Add("correo", GetType(System.String))

        ' The style list is emptied first, so a second call rebuilds the same 55 styles instead of
        ' appending another set after the first.
        TableStyle1.GridColumnStyles.Clear()

        ' A new DataGridTextBoxColumn is built on every call, because the styles from an earlier
        ' call were removed from TableStyle1 by the Clear above.
        Dim ColumnTextBox1 As New DataGridTextBoxColumn
        ' This is the only header that differs from its mapping name ("Id" against "id").
        ' HeaderText is display text only, and the match to the DataColumn uses MappingName alone.
        ColumnTextBox1.HeaderText = "Id"
        ' An empty NullText makes DBNull cells show blank instead of the DataGridTextBoxColumn
        ' default "(null)". Every column below does the same, which matters for the two DateTime
        ' columns and any unfilled text field.
        ColumnTextBox1.NullText = ""
        ColumnTextBox1.Width = 25
        ' MappingName ties this style to the "id" column added above by exact name. Renaming one
        ' side without the other leaves that column without this style. Every style below follows
        ' the same pairing, and the order of the Add calls is the display order. Id is 25 wide;
        ' all the others are 50.
        ColumnTextBox1.MappingName = "id"
        ' Left alignment is set on every style, including the Integer id and the two DateTime
        ' columns, so numbers and dates line up on the left like text.
        ColumnTextBox1.Alignment = HorizontalAlignment.Left
        ' After this Add, TableStyle1 holds one column style, and each of the 54 blocks that
        ' follow adds one more.
        TableStyle1.GridColumnStyles.Add(ColumnTextBox1)

        ' From here on, each block repeats the same six settings with HeaderText equal to
        ' MappingName, so the grid header shows the raw column name, e.g. "clave". Style k maps
        ' the column at index k - 1.
        Dim ColumnTextBox2 As New DataGridTextBoxColumn
        ColumnTextBox2.HeaderText = "clave"
        ColumnTextBox2.NullText = ""
        ColumnTextBox2.Width = 50
        ColumnTextBox2.MappingName = "clave"
        ColumnTextBox2.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox2)

        ' Styles 3 to 5 map nombre, a_paterno and a_materno, which are the columns at indexes 2 to
        ' 4.
        Dim ColumnTextBox3 As New DataGridTextBoxColumn
        ColumnTextBox3.HeaderText = "nombre"
        ColumnTextBox3.NullText = ""
        ColumnTextBox3.Width = 50
        ColumnTextBox3.MappingName = "nombre"
        ColumnTextBox3.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox3)

        Dim ColumnTextBox4 As New DataGridTextBoxColumn
        ColumnTextBox4.HeaderText = "a_paterno"
        ColumnTextBox4.NullText = ""
        ColumnTextBox4.Width = 50
        ColumnTextBox4.MappingName = "a_paterno"
        ColumnTextBox4.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox4)

        Dim ColumnTextBox5 As New DataGridTextBoxColumn
        ColumnTextBox5.HeaderText = "a_materno"
        ColumnTextBox5.NullText = ""
        ColumnTextBox5.Width = 50
        ColumnTextBox5.MappingName = "a_materno"
        ColumnTextBox5.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox5)

        ' Style 6 pairs with the DateTime column at index 5. No Format is set on it, so the date
        ' appears in its default text form within a 50-wide cell.
        Dim ColumnTextBox6 As New DataGridTextBoxColumn
        ColumnTextBox6.HeaderText = "alta_reingreso"
        ColumnTextBox6.NullText = ""
        ColumnTextBox6.Width = 50
        ColumnTextBox6.MappingName = "alta_reingreso"
        ColumnTextBox6.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox6)

        ' Style 7 maps the activo text column at index 6. In code it has no link to the Activo
        ' local in Exportar_Trabajadores, which only sets a property on CLS_CATALOGOS.
        Dim ColumnTextBox7 As New DataGridTextBoxColumn
        ColumnTextBox7.HeaderText = "activo"
        ColumnTextBox7.NullText = ""
        ColumnTextBox7.Width = 50
        ColumnTextBox7.MappingName = "activo"
        ColumnTextBox7.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox7)

        Dim ColumnTextBox8 As New DataGridTextBoxColumn
        ColumnTextBox8.HeaderText = "t_factor"
        ColumnTextBox8.NullText = ""
        ColumnTextBox8.Width = 50
        ColumnTextBox8.MappingName = "t_factor"
        ColumnTextBox8.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox8)

        Dim ColumnTextBox9 As New DataGridTextBoxColumn
        ColumnTextBox9.HeaderText = "factor"
        ColumnTextBox9.NullText = ""
        ColumnTextBox9.Width = 50
        ColumnTextBox9.MappingName = "factor"
        ColumnTextBox9.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox9)

        ' Styles 10 to 13 map the four s_ text columns at indexes 9 to 12. With no Format, their
        ' values show exactly as stored, e.g. "1000.50" with no thousands separator added.
        Dim ColumnTextBox10 As New DataGridTextBoxColumn
        ColumnTextBox10.HeaderText = "s_diario"
        ColumnTextBox10.NullText = ""
        ColumnTextBox10.Width = 50
        ColumnTextBox10.MappingName = "s_diario"
        ColumnTextBox10.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox10)

        Dim ColumnTextBox11 As New DataGridTextBoxColumn
        ColumnTextBox11.HeaderText = "s_variable"
        ColumnTextBox11.NullText = ""
        ColumnTextBox11.Width = 50
        ColumnTextBox11.MappingName = "s_variable"
        ColumnTextBox11.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox11)

        Dim ColumnTextBox12 As New DataGridTextBoxColumn
        ColumnTextBox12.HeaderText = "s_integrado"
        ColumnTextBox12.NullText = ""
        ColumnTextBox12.Width = 50
        ColumnTextBox12.MappingName = "s_integrado"
        ColumnTextBox12.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox12)

        Dim ColumnTextBox13 As New DataGridTextBoxColumn
        ColumnTextBox13.HeaderText = "s_infonavit"
        ColumnTextBox13.NullText = ""
        ColumnTextBox13.Width = 50
        ColumnTextBox13.MappingName = "s_infonavit"
        ColumnTextBox13.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox13)

        ' Styles 14 to 18 map the five cve_ columns at indexes 13 to 17, in the same order as
        ' their Add calls in the schema.
        Dim ColumnTextBox14 As New DataGridTextBoxColumn
        ColumnTextBox14.HeaderText = "cve_empresa"
        ColumnTextBox14.NullText = ""
        ColumnTextBox14.Width = 50
        ColumnTextBox14.MappingName = "cve_empresa"
        ColumnTextBox14.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox14)

        Dim ColumnTextBox15 As New DataGridTextBoxColumn
        ColumnTextBox15.HeaderText = "cve_sucursal"
        ColumnTextBox15.NullText = ""
        ColumnTextBox15.Width = 50
        ColumnTextBox15.MappingName = "cve_sucursal"
        ColumnTextBox15.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox15)

        Dim ColumnTextBox16 As New DataGridTextBoxColumn
        ColumnTextBox16.HeaderText = "cve_depto"
        ColumnTextBox16.NullText = ""
        ColumnTextBox16.Width = 50
        ColumnTextBox16.MappingName = "cve_depto"
        ColumnTextBox16.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox16)

        Dim ColumnTextBox17 As New DataGridTextBoxColumn
        ColumnTextBox17.HeaderText = "cve_ccosto"
        ColumnTextBox17.NullText = ""
        ColumnTextBox17.Width = 50
        ColumnTextBox17.MappingName = "cve_ccosto"
        ColumnTextBox17.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox17)

        Dim ColumnTextBox18 As New DataGridTextBoxColumn
        ColumnTextBox18.HeaderText = "cve_puesto"
        ColumnTextBox18.NullText = ""
        ColumnTextBox18.Width = 50
        ColumnTextBox18.MappingName = "cve_puesto"
        ColumnTextBox18.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox18)

        ' Styles 19 to 24 map calle through estado, which are the columns at indexes 18 to 23.
        Dim ColumnTextBox19 As New DataGridTextBoxColumn
        ColumnTextBox19.HeaderText = "calle"
        ColumnTextBox19.NullText = ""
        ColumnTextBox19.Width = 50
        ColumnTextBox19.MappingName = "calle"
        ColumnTextBox19.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox19)

        Dim ColumnTextBox20 As New DataGridTextBoxColumn
        ColumnTextBox20.HeaderText = "numero"
        ColumnTextBox20.NullText = ""
        ColumnTextBox20.Width = 50
        ColumnTextBox20.MappingName = "numero"
        ColumnTextBox20.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox20)

        Dim ColumnTextBox21 As New DataGridTextBoxColumn
        ColumnTextBox21.HeaderText = "colonia"
        ColumnTextBox21.NullText = ""
        ColumnTextBox21.Width = 50
        ColumnTextBox21.MappingName = "colonia"
        ColumnTextBox21.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox21)

        Dim ColumnTextBox22 As New DataGridTextBoxColumn
        ColumnTextBox22.HeaderText = "cp"
        ColumnTextBox22.NullText = ""
        ColumnTextBox22.Width = 50
        ColumnTextBox22.MappingName = "cp"
        ColumnTextBox22.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox22)

        Dim ColumnTextBox23 As New DataGridTextBoxColumn
        ColumnTextBox23.HeaderText = "municipio"
        ColumnTextBox23.NullText = ""
        ColumnTextBox23.Width = 50
        ColumnTextBox23.MappingName = "municipio"
        ColumnTextBox23.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox23)

        Dim ColumnTextBox24 As New DataGridTextBoxColumn
        ColumnTextBox24.HeaderText = "estado"
        ColumnTextBox24.NullText = ""
        ColumnTextBox24.Width = 50
        ColumnTextBox24.MappingName = "estado"
        ColumnTextBox24.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox24)

        ' Styles 25 to 27 pair with telefono1 to telefono3 at indexes 24 to 26.
        Dim ColumnTextBox25 As New DataGridTextBoxColumn
        ColumnTextBox25.HeaderText = "telefono1"
        ColumnTextBox25.NullText = ""
        ColumnTextBox25.Width = 50
        ColumnTextBox25.MappingName = "telefono1"
        ColumnTextBox25.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox25)

        Dim ColumnTextBox26 As New DataGridTextBoxColumn
        ColumnTextBox26.HeaderText = "telefono2"
        ColumnTextBox26.NullText = ""
        ColumnTextBox26.Width = 50
        ColumnTextBox26.MappingName = "telefono2"
        ColumnTextBox26.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox26)

        Dim ColumnTextBox27 As New DataGridTextBoxColumn
        ColumnTextBox27.HeaderText = "telefono3"
        ColumnTextBox27.NullText = ""
        ColumnTextBox27.Width = 50
        ColumnTextBox27.MappingName = "telefono3"
        ColumnTextBox27.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox27)

        Dim ColumnTextBox28 As New DataGridTextBoxColumn
        ColumnTextBox28.HeaderText = "sexo"
        ColumnTextBox28.NullText = ""
        ColumnTextBox28.Width = 50
        ColumnTextBox28.MappingName = "sexo"
        ColumnTextBox28.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox28)

        Dim ColumnTextBox29 As New DataGridTextBoxColumn
        ColumnTextBox29.HeaderText = "edo_civil"
        ColumnTextBox29.NullText = ""
        ColumnTextBox29.Width = 50
        ColumnTextBox29.MappingName = "edo_civil"
        ColumnTextBox29.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox29)

        Dim ColumnTextBox30 As New DataGridTextBoxColumn
        ColumnTextBox30.HeaderText = "escolaridad"
        ColumnTextBox30.NullText = ""
        ColumnTextBox30.Width = 50
        ColumnTextBox30.MappingName = "escolaridad"
        ColumnTextBox30.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox30)

        ' Style 31 maps the second DateTime column, at index 30. Like style 6 it sets no Format,
        ' so the date shows in its default text form.
        Dim ColumnTextBox31 As New DataGridTextBoxColumn
        ColumnTextBox31.HeaderText = "f_nacimiento"
        ColumnTextBox31.NullText = ""
        ColumnTextBox31.Width = 50
        ColumnTextBox31.MappingName = "f_nacimiento"
        ColumnTextBox31.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox31)

        Dim ColumnTextBox32 As New DataGridTextBoxColumn
        ColumnTextBox32.HeaderText = "l_nacimiento"
        ColumnTextBox32.NullText = ""
        ColumnTextBox32.Width = 50
        ColumnTextBox32.MappingName = "l_nacimiento"
        ColumnTextBox32.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox32)

        Dim ColumnTextBox33 As New DataGridTextBoxColumn
        ColumnTextBox33.HeaderText = "nom_padre"
        ColumnTextBox33.NullText = ""
        ColumnTextBox33.Width = 50
        ColumnTextBox33.MappingName = "nom_padre"
        ColumnTextBox33.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox33)

        Dim ColumnTextBox34 As New DataGridTextBoxColumn
        ColumnTextBox34.HeaderText = "nom_madre"
        ColumnTextBox34.NullText = ""
        ColumnTextBox34.Width = 50
        ColumnTextBox34.MappingName = "nom_madre"
        ColumnTextBox34.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox34)

        Dim ColumnTextBox35 As New DataGridTextBoxColumn
        ColumnTextBox35.HeaderText = "nacionalidad"
        ColumnTextBox35.NullText = ""
        ColumnTextBox35.Width = 50
        ColumnTextBox35.MappingName = "nacionalidad"
        ColumnTextBox35.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox35)

        Dim ColumnTextBox36 As New DataGridTextBoxColumn
        ColumnTextBox36.HeaderText = "carrera"
        ColumnTextBox36.NullText = ""
        ColumnTextBox36.Width = 50
        ColumnTextBox36.MappingName = "carrera"
        ColumnTextBox36.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox36)

        Dim ColumnTextBox37 As New DataGridTextBoxColumn
        ColumnTextBox37.HeaderText = "localidad"
        ColumnTextBox37.NullText = ""
        ColumnTextBox37.Width = 50
        ColumnTextBox37.MappingName = "localidad"
        ColumnTextBox37.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox37)

        Dim ColumnTextBox38 As New DataGridTextBoxColumn
        ColumnTextBox38.HeaderText = "rfc"
        ColumnTextBox38.NullText = ""
        ColumnTextBox38.Width = 50
        ColumnTextBox38.MappingName = "rfc"
        ColumnTextBox38.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox38)

        Dim ColumnTextBox39 As New DataGridTextBoxColumn
        ColumnTextBox39.HeaderText = "cta_banco"
        ColumnTextBox39.NullText = ""
        ColumnTextBox39.Width = 50
        ColumnTextBox39.MappingName = "cta_banco"
        ColumnTextBox39.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox39)

        ' Styles 40 and 41 map descanso1 and descanso2 at indexes 39 and 40, in the same order as
        ' their schema columns.
        Dim ColumnTextBox40 As New DataGridTextBoxColumn
        ColumnTextBox40.HeaderText = "descanso1"
        ColumnTextBox40.NullText = ""
        ColumnTextBox40.Width = 50
        ColumnTextBox40.MappingName = "descanso1"
        ColumnTextBox40.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox40)

        Dim ColumnTextBox41 As New DataGridTextBoxColumn
        ColumnTextBox41.HeaderText = "descanso2"
        ColumnTextBox41.NullText = ""
        ColumnTextBox41.Width = 50
        ColumnTextBox41.MappingName = "descanso2"
        ColumnTextBox41.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox41)

        ' Styles 42 to 45 map tipo_nomina, turno, forma_pago and derecho_ptu, which are the
        ' columns at indexes 41 to 44.
        Dim ColumnTextBox42 As New DataGridTextBoxColumn
        ColumnTextBox42.HeaderText = "tipo_nomina"
        ColumnTextBox42.NullText = ""
        ColumnTextBox42.Width = 50
        ColumnTextBox42.MappingName = "tipo_nomina"
        ColumnTextBox42.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox42)

        Dim ColumnTextBox43 As New DataGridTextBoxColumn
        ColumnTextBox43.HeaderText = "turno"
        ColumnTextBox43.NullText = ""
        ColumnTextBox43.Width = 50
        ColumnTextBox43.MappingName = "turno"
        ColumnTextBox43.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox43)

        Dim ColumnTextBox44 As New DataGridTextBoxColumn
        ColumnTextBox44.HeaderText = "forma_pago"
        ColumnTextBox44.NullText = ""
        ColumnTextBox44.Width = 50
        ColumnTextBox44.MappingName = "forma_pago"
        ColumnTextBox44.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox44)

        Dim ColumnTextBox45 As New DataGridTextBoxColumn
        ColumnTextBox45.HeaderText = "derecho_ptu"
        ColumnTextBox45.NullText = ""
        ColumnTextBox45.Width = 50
        ColumnTextBox45.MappingName = "derecho_ptu"
        ColumnTextBox45.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox45)

        Dim ColumnTextBox46 As New DataGridTextBoxColumn
        ColumnTextBox46.HeaderText = "afiliacion"
        ColumnTextBox46.NullText = ""
        ColumnTextBox46.Width = 50
        ColumnTextBox46.MappingName = "afiliacion"
        ColumnTextBox46.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox46)

        Dim ColumnTextBox47 As New DataGridTextBoxColumn
        ColumnTextBox47.HeaderText = "curp"
        ColumnTextBox47.NullText = ""
        ColumnTextBox47.Width = 50
        ColumnTextBox47.MappingName = "curp"
        ColumnTextBox47.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox47)

        Dim ColumnTextBox48 As New DataGridTextBoxColumn
        ColumnTextBox48.HeaderText = "tipo_contrato"
        ColumnTextBox48.NullText = ""
        ColumnTextBox48.Width = 50
        ColumnTextBox48.MappingName = "tipo_contrato"
        ColumnTextBox48.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox48)

        Dim ColumnTextBox49 As New DataGridTextBoxColumn
        ColumnTextBox49.HeaderText = "semana_reducida"
        ColumnTextBox49.NullText = ""
        ColumnTextBox49.Width = 50
        ColumnTextBox49.MappingName = "semana_reducida"
        ColumnTextBox49.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox49)

        Dim ColumnTextBox50 As New DataGridTextBoxColumn
        ColumnTextBox50.HeaderText = "unidad_medica"
        ColumnTextBox50.NullText = ""
        ColumnTextBox50.Width = 50
        ColumnTextBox50.MappingName = "unidad_medica"
        ColumnTextBox50.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox50)

        Dim ColumnTextBox51 As New DataGridTextBoxColumn
        ColumnTextBox51.HeaderText = "llamar_a"
        ColumnTextBox51.NullText = ""
        ColumnTextBox51.Width = 50
        ColumnTextBox51.MappingName = "llamar_a"
        ColumnTextBox51.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox51)

        Dim ColumnTextBox52 As New DataGridTextBoxColumn
        ColumnTextBox52.HeaderText = "telefono_a"
        ColumnTextBox52.NullText = ""
        ColumnTextBox52.Width = 50
        ColumnTextBox52.MappingName = "telefono_a"
        ColumnTextBox52.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox52)

        ' Styles 53 and 54 map tipo_sangre and numero_tarjeta at indexes 52 and 53, just before
        ' the final style.
        Dim ColumnTextBox53 As New DataGridTextBoxColumn
        ColumnTextBox53.HeaderText = "tipo_sangre"
        ColumnTextBox53.NullText = ""
        ColumnTextBox53.Width = 50
        ColumnTextBox53.MappingName = "tipo_sangre"
        ColumnTextBox53.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox53)

        Dim ColumnTextBox54 As New DataGridTextBoxColumn
        ColumnTextBox54.HeaderText = "numero_tarjeta"
        ColumnTextBox54.NullText = ""
        ColumnTextBox54.Width = 50
        ColumnTextBox54.MappingName = "numero_tarjeta"
        ColumnTextBox54.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox54)

        ' Style 55 maps correo at index 54 and completes the list.
        ' TableStyle1.GridColumnStyles.Count is now 55, equal to dt.Columns.Count.
        Dim ColumnTextBox55 As New DataGridTextBoxColumn
        ColumnTextBox55.HeaderText = "correo"
        ColumnTextBox55.NullText = ""
        ColumnTextBox55.Width = 50
        ColumnTextBox55.MappingName = "correo"
        ColumnTextBox55.Alignment = HorizontalAlignment.Left
        TableStyle1.GridColumnStyles.Add(ColumnTextBox55)

    End Sub

    ''' <summary>
    ''' Runs the export between the two company keys with the chosen active filter and reclassify
    ''' flag. It shows the returned rows and reports the outcome in a message box. All the work,
    ''' including reading the form controls, happens inside one Try, so any failure lands in the
    ''' single catch below.
    ''' </summary>
    Private Sub Exportar_Trabajadores()

        ' A new CLS_CATALOGOS is created on each call, so property values set during an earlier
        ' export do not carry over into this one.
        Dim cCATALOGOS As New CLS_CATALOGOS
        ' Activo is local to this call and starts as Nothing. Only the three branches below give
        ' it a value.
        Dim Activo As String

        ' The Try opens before the grid is touched, so a failure while resetting the grid is also
        ' reported through the catch.
        Try
            ' The grid is unbound before anything else runs, so if a later step throws it stays
            ' empty instead of showing the previous result.
            DataGrid1.Enabled = False
            ' Enabled is set to False before the grid is unbound, so the grid takes no input while
            ' it shows the empty view.
            DataGrid1.DataSource = Nothing

            ' The combo index picks the filter flag: 0 gives "SI", 1 gives "NO", 2 gives "*". Any
            ' other index, including -1 when nothing is selected, leaves Activo as Nothing.
            ' Activo.Trim below then throws, and the catch shows the abort message without running
            ' the export.
            If cmbPersonal.SelectedIndex = 0 Then
                ' The first entry of cmbPersonal sets Activo to "SI", which passes through the
                ' Trim below unchanged.
                Activo = "SI"
            ElseIf cmbPersonal.SelectedIndex = 1 Then
                ' Index 1 gives "NO", the same two-letter form that ReclasificarTrab receives when
                ' chkReclaTrab is clear.
                Activo = "NO"
            ElseIf cmbPersonal.SelectedIndex = 2 Then
                ' Index 2 sends "*" as the filter value. This method gives it no other handling,
                ' so the way it is interpreted is left to CLS_CATALOGOS.
                Activo = "*"
            End If

            ' Inside this With, a leading dot names a member of cCATALOGOS. An unqualified name on
            ' the right-hand side, such as CveEmpresaOri, refers to the form's own member with
            ' that name.
            With cCATALOGOS
                ' Both keys are trimmed before they are assigned, so leading and trailing spaces
                ' never reach the export. A key left as Nothing throws here and ends in the abort
                ' message.
                .CveEmpresaOri = CveEmpresaOri.Trim
                ' For example, a value of " 01 " is stored on cCATALOGOS as "01". Both key
                ' properties, the reclassify flag and activo are all assigned before
                ' ExportaCatTrabajadores runs, so the export call sees all four already set.
                .CveEmpresaDes = CveEmpresaDes.Trim
                ' IIf evaluates both branches and returns Object. Here both are string literals,
                ' so the property simply receives "SI" when the checkbox is ticked and "NO"
                ' otherwise.
                .ReclasificarTrab = IIf(chkReclaTrab.Checked, "SI", "NO")
                ' Trim changes nothing for the three flag strings, so "SI", "NO" and "*" reach the
                ' activo property as written.
                .activo = Activo.Trim
                ' dt now refers to the returned table, replacing the one the field held. The grid
                ' fill and the count label both read this new reference, and so does any later
                ' call to CatTrabajadores.
                dt = .ExportaCatTrabajadores()
                ' Label3 is updated only after llenacolgrid returns, so if that call throws, the
                ' label keeps the count from the previous run. If the export returned Nothing, the
                ' Count read below throws if this call has not already done so, and the failure
                ' ends in the catch.
                llenacolgrid(dt)
                ' "#,##0" groups thousands and always prints at least one digit. For example, 0
                ' rows gives "Registros : 0", and 1234 rows gives "Registros : 1,234" under a
                ' culture that groups with commas.
                Label3.Text = "Registros : " + Format(dt.Rows.Count, "#,##0")
            End With

            ' Reached only when every step above has completed, including filling the grid and
            ' updating the count label.
            MessageBox.Show("Importacion Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' The exception's message is shown, not rethrown. Every failure in the block, from
            ' an unset filter or key to the export call itself, ends with this same text, and
            ' the success message is skipped.
            MessageBox.Show("ERROR: Proceso Abortado : " & ex.Message, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

End Class
End Namespace
