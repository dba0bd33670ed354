' Loads a worker catalogue from a spreadsheet into the form's shared table dt, after first shaping
' that table and its grid style. There are two layouts: a basic one of 54 sheet columns and an
' extended one of 67 that adds description and category cells next to the keys. Each layout has a
' Cat… method that builds its columns through Columnas and a Cargar… method that copies sheet
' cells into them by position. The Cat… method must run before its loader, because the loader
' writes to dt by column name and fails on any name dt lacks. Both loaders share _linea and _cmp
' so an error can say where it stopped, and both hand the filled table to verleidos.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.LogicaNegocios.LogicaNegocios
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.IO.File
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.Office.Interop

Namespace ESPIRIT.REPRH
Partial Public Class NR700010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the basic 54-column sheet (cells 0 to 53) into dt and expects dt to have been shaped
    ''' by CatTrabajadores. Cell n of each sheet row goes to the nth name after id in that method's
    ''' list, so the two must stay in the same order.
    ''' </summary>
    Private Sub Cargar_Trabajadores()
        ' With an empty or blank path nothing happens: there is no message, and dt and the
        ' progress bar are left as they were.
        If Not txtarchivo.Text.Trim() = String.Empty Then

            Try
                lblcargando.Visible = True
                ' Lets the label repaint before the spreadsheet read blocks the UI thread.
                Application.DoEvents()

                ' Removes only the rows. The columns built by CatTrabajadores stay, so a reload
                ' reuses the same layout.
                dt.Clear()

                Try
                    If Not txtarchivo.Text.Trim() = String.Empty Then
                        ' Marks the file read itself as the failing step in case GetExcelData
                        ' throws before any cell is touched.
                        _cmp = "Archivo"
                        Dim ds As DataSet = PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(txtarchivo.Text.Trim())
                        ' Only the first table of the returned set is read, so any other sheet is
                        ' ignored.
                        dtExcel = ds.Tables(0)
                        pbar.Value = 0
                        ' The maximum counts every sheet row, including the blank-key rows skipped
                        ' below. With blank rows present, the bar can finish short of full.
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0

                        For Each r As DataRow In dtExcel.Rows
                            ' A row counts as a record only when its first cell, the clave, is
                            ' non-blank. Other blank cells are copied as they are.
                            If Not r(0).ToString.Trim = "" Then
                                ' _linea counts kept records, not sheet rows. If the third sheet
                                ' row has a blank key, the fourth sheet row becomes record 3. The
                                ' error message reports that record number.
                                _linea += 1

                                ' formar fila nueva 
                                Dim fila As DataRow = dt.NewRow

                                fila("id") = _linea
                                ' Each _cmp assignment comes before its cell read, so after an
                                ' exception it still holds the index of the cell that failed. A
                                ' sheet with only 40 columns stops at r(40) and reports Col: 40.
                                _cmp = "0"
                                fila("clave") = r(0)
                                _cmp = "1"
                                fila("nombre") = r(1)
                                _cmp = "2"
                                fila("a_paterno") = r(2)
                                _cmp = "3"
                                fila("a_materno") = r(3)
                                _cmp = "4"
                                ' alta_reingreso is a DateTime column, so a cell that cannot
                                ' convert to a date throws here and is reported as Col: 4.
                                fila("alta_reingreso") = r(4)
                                _cmp = "5"
                                fila("activo") = r(5)
                                _cmp = "6"
                                fila("t_factor") = r(6)
                                _cmp = "7"
                                fila("factor") = r(7)
                                _cmp = "8"
                                fila("s_diario") = r(8)
                                _cmp = "9"
                                fila("s_variable") = r(9)
                                _cmp = "10"
                                fila("s_integrado") = r(10)
                                _cmp = "11"
                                fila("s_infonavit") = r(11)
                                _cmp = "12"
                                fila("cve_empresa") = r(12)
                                _cmp = "13"
                                fila("cve_sucursal") = r(13)
                                _cmp = "14"
                                fila("cve_depto") = r(14)
                                _cmp = "15"
                                fila("cve_ccosto") = r(15)
                                _cmp = "16"
                                fila("cve_puesto") = r(16)
                                _cmp = "17"
                                fila("calle") = r(17)
                                _cmp = "18"
                                fila("numero") = r(18)
                                _cmp = "19"
                                fila("colonia") = r(19)
                                _cmp = "20"
                                fila("cp") = r(20)
                                _cmp = "21"
                                fila("municipio") = r(21)
                                _cmp = "22"
                                fila("estado") = r(22)
                                _cmp = "23"
                                fila("telefono1") = r(23)
                                _cmp = "24"
                                fila("telefono2") = r(24)
                                _cmp = "25"
                                fila("telefono3") = r(25)
                                _cmp = "26"
                                fila("sexo") = r(26)
                                _cmp = "27"
                                fila("edo_civil") = r(27)
                                _cmp = "28"
                                fila("escolaridad") = r(28)
                                _cmp = "29"
                                ' f_nacimiento is also DateTime, so an unconvertible birth date is
                                ' reported as Col: 29.
                                fila("f_nacimiento") = r(29)
                                _cmp = "30"
                                fila("l_nacimiento") = r(30)
                                _cmp = "31"
                                fila("nom_padre") = r(31)
                                _cmp = "32"
                                fila("nom_madre") = r(32)
                                _cmp = "33"
                                fila("nacionalidad") = r(33)
                                _cmp = "34"
                                fila("carrera") = r(34)


                                _cmp = "35"
                                fila("localidad") = r(35)
                                _cmp = "36"
                                fila("rfc") = r(36)
                                _cmp = "37"
                                fila("cta_banco") = r(37)

                                _cmp = "38"
                                fila("descanso1") = r(38)
                                _cmp = "39"
                                fila("descanso2") = r(39)
                                _cmp = "40"
                                fila("tipo_nomina") = r(40)
                                _cmp = "41"
                                fila("turno") = r(41)
                                _cmp = "42"
                                fila("forma_pago") = r(42)
                                _cmp = "43"
                                fila("derecho_ptu") = r(43)
                                _cmp = "44"
                                fila("afiliacion") = r(44)
                                _cmp = "45"
                                fila("curp") = r(45)
                                _cmp = "46"
                                fila("tipo_contrato") = r(46)
                                _cmp = "47"
                                fila("semana_reducida") = r(47)
                                _cmp = "48"
                                fila("unidad_medica") = r(48)
                                _cmp = "49"
                                fila("llamar_a") = r(49)
                                _cmp = "50"
                                fila("telefono_a") = r(50)
                                _cmp = "51"
                                fila("tipo_sangre") = r(51)
                                _cmp = "52"
                                fila("numero_tarjeta") = r(52)
                                _cmp = "53"
                                fila("correo") = r(53)


                                ' Rows are added one at a time. When a later row fails, the rows
                                ' already added stay in dt even though verleidos is not called.
                                dt.Rows.Add(fila)
                                pbar.PerformStep()


                            End If

                        Next
                        ' Reached only when every kept row has loaded, so verleidos never receives
                        ' a partly loaded table from this path.
                        verleidos(dt)

                    End If
                Catch ex As Exception
                    ' Any failure during the read or the copy ends up here. For example, a bad
                    ' birth date in the fifth kept record shows "(Linea: 5,  Col: 29)". Column
                    ' indexes count from 0 and "Archivo" means the read itself failed.
                    MessageBox.Show("Error al Abrir Archivo " + txtarchivo.Text.Trim + " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                ' Catches only what escapes the inner block, that is, the label, DoEvents and
                ' dt.Clear steps before the file is opened.
                MessageBox.Show("Cargar_Trabajadores: " & ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Same flow as Cargar_Trabajadores for the extended 67-column sheet (cells 0 to 66), and it
    ''' needs dt shaped by CatTrabajadores_Integral. A sheet in the basic layout fails at the first
    ''' index past its last column, or earlier on a type mismatch.
    ''' </summary>
    Private Sub Cargar_Trabajadores_Integral()
        If Not txtarchivo.Text.Trim() = String.Empty Then

            Try
                lblcargando.Visible = True
                Application.DoEvents()

                dt.Clear()

                Try
                    If Not txtarchivo.Text.Trim() = String.Empty Then
                        _cmp = "Archivo"
                        Dim ds As DataSet = PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(txtarchivo.Text.Trim())
                        dtExcel = ds.Tables(0)
                        pbar.Value = 0
                        pbar.Maximum = dtExcel.Rows.Count
                        _linea = 0

                        For Each r As DataRow In dtExcel.Rows
                            ' The same blank-key rule applies: rows with an empty first cell are
                            ' skipped and do not advance _linea.
                            If Not r(0).ToString.Trim = "" Then
                                _linea += 1

                                ' formar fila nueva 
                                Dim fila As DataRow = dt.NewRow

                                fila("id") = _linea
                                _cmp = "0"
                                fila("clave") = r(0)
                                _cmp = "1"
                                fila("nombre") = r(1)
                                _cmp = "2"
                                fila("a_paterno") = r(2)
                                _cmp = "3"
                                fila("a_materno") = r(3)
                                _cmp = "4"
                                ' alta_reingreso stays at cell 4 in this layout, so a bad date
                                ' here is also reported as Col: 4.
                                fila("alta_reingreso") = r(4)
                                _cmp = "5"
                                fila("activo") = r(5)
                                _cmp = "6"
                                fila("t_factor") = r(6)
                                _cmp = "7"
                                ' From here on the indexes shift from the basic layout. des_factor
                                ' and categoria_factor take cells 7 and 8, which moves factor from
                                ' 7 to 9 and every later field along with it.
                                fila("des_factor") = r(7)
                                _cmp = "8"
                                fila("categoria_factor") = r(8)
                                _cmp = "9"
                                fila("factor") = r(9)
                                _cmp = "10"
                                fila("s_diario") = r(10)
                                _cmp = "11"
                                fila("s_variable") = r(11)
                                _cmp = "12"
                                fila("s_integrado") = r(12)
                                _cmp = "13"
                                fila("s_infonavit") = r(13)
                                _cmp = "14"
                                ' Each company, register, branch, department, cost-centre and
                                ' position key is followed by its description cell. Adding or
                                ' removing one moves all later indexes and the matching names in
                                ' CatTrabajadores_Integral.
                                fila("cve_empresa") = r(14)
                                _cmp = "15"
                                fila("des_empresa") = r(15)
                                _cmp = "16"
                                fila("rfc_empresa") = r(16)
                                _cmp = "17"
                                fila("cve_regpatronal") = r(17)
                                _cmp = "18"
                                fila("des_regpatronal") = r(18)
                                _cmp = "19"
                                fila("cve_sucursal") = r(19)
                                _cmp = "20"
                                fila("des_sucursal") = r(20)
                                _cmp = "21"
                                fila("cve_depto") = r(21)
                                _cmp = "22"
                                fila("des_depto") = r(22)
                                _cmp = "23"
                                fila("cve_ccosto") = r(23)
                                _cmp = "24"
                                fila("des_ccosto") = r(24)
                                _cmp = "25"
                                fila("cve_puesto") = r(25)
                                _cmp = "26"
                                fila("des_puesto") = r(26)
                                _cmp = "27"
                                fila("calle") = r(27)
                                _cmp = "28"
                                fila("numero") = r(28)
                                _cmp = "29"
                                fila("colonia") = r(29)
                                _cmp = "30"
                                fila("cp") = r(30)
                                _cmp = "31"
                                fila("municipio") = r(31)
                                _cmp = "32"
                                fila("estado") = r(32)
                                _cmp = "33"
                                fila("telefono1") = r(33)
                                _cmp = "34"
                                fila("telefono2") = r(34)
                                _cmp = "35"
                                fila("telefono3") = r(35)
                                _cmp = "36"
                                fila("sexo") = r(36)
                                _cmp = "37"
                                fila("edo_civil") = r(37)
                                _cmp = "38"
                                fila("escolaridad") = r(38)
                                _cmp = "39"
                                ' In the extended layout the birth date sits at cell 39, so a
                                ' conversion failure here is reported as Col: 39.
                                fila("f_nacimiento") = r(39)
                                _cmp = "40"
                                fila("l_nacimiento") = r(40)
                                _cmp = "41"
                                fila("nom_padre") = r(41)
                                _cmp = "42"
                                fila("nom_madre") = r(42)
                                _cmp = "43"
                                fila("nacionalidad") = r(43)
                                _cmp = "44"
                                fila("carrera") = r(44)


                                _cmp = "45"
                                fila("localidad") = r(45)
                                _cmp = "46"
                                fila("rfc") = r(46)
                                _cmp = "47"
                                fila("cta_banco") = r(47)

                                _cmp = "48"
                                fila("descanso1") = r(48)
                                _cmp = "49"
                                fila("descanso2") = r(49)
                                _cmp = "50"
                                ' tipo_nomina and turno each gain description cells (des_nomina
                                ' and categoria_nomina, then des_turno), which puts forma_pago at
                                ' 55 rather than 42.
                                fila("tipo_nomina") = r(50)
                                _cmp = "51"
                                fila("des_nomina") = r(51)
                                _cmp = "52"
                                fila("categoria_nomina") = r(52)
                                _cmp = "53"
                                fila("turno") = r(53)
                                _cmp = "54"
                                fila("des_turno") = r(54)
                                _cmp = "55"
                                fila("forma_pago") = r(55)
                                _cmp = "56"
                                fila("derecho_ptu") = r(56)
                                _cmp = "57"
                                fila("afiliacion") = r(57)
                                _cmp = "58"
                                fila("curp") = r(58)
                                _cmp = "59"
                                fila("tipo_contrato") = r(59)
                                _cmp = "60"
                                fila("semana_reducida") = r(60)
                                _cmp = "61"
                                fila("unidad_medica") = r(61)
                                _cmp = "62"
                                fila("llamar_a") = r(62)
                                _cmp = "63"
                                fila("telefono_a") = r(63)
                                _cmp = "64"
                                fila("tipo_sangre") = r(64)
                                _cmp = "65"
                                fila("numero_tarjeta") = r(65)
                                _cmp = "66"
                                ' Cell 66 is the last one read. Any extra sheet columns to its
                                ' right are ignored.
                                fila("correo") = r(66)

                                dt.Rows.Add(fila)
                                pbar.PerformStep()

                            End If

                        Next
                        ' As in the basic loader, this is reached only after every kept row has
                        ' been copied without error.
                        verleidos(dt)

                    End If
                Catch ex As Exception
                    ' The column index reported here follows the extended numbering, so Col: 9
                    ' means factor, not s_variable as in the basic layout.
                    MessageBox.Show("Error al Abrir Archivo " + txtarchivo.Text.Trim + " (Linea: " & _linea & ",  Col: " & _cmp & ")", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                MessageBox.Show("Cargar_Trabajadores_Integral: " & ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>Shapes dt and TableStyle1 for the workers sheet that Cargar_Trabajadores reads.</summary>
    Private Sub CatTrabajadores()
        ' The order of these names is the contract with Cargar_Trabajadores: the name after id at
        ' position n receives sheet cell n. Reordering it without changing the loader would swap
        ' data between fields.
        Columnas("id clave nombre a_paterno a_materno alta_reingreso activo t_factor factor s_diario s_variable s_integrado s_infonavit cve_empresa cve_sucursal " &
                 "cve_depto cve_ccosto cve_puesto calle numero colonia cp municipio estado telefono1 telefono2 telefono3 sexo edo_civil escolaridad f_nacimiento " &
                 "l_nacimiento nom_padre nom_madre nacionalidad carrera localidad rfc cta_banco descanso1 descanso2 tipo_nomina turno forma_pago derecho_ptu " &
                 "afiliacion curp tipo_contrato semana_reducida unidad_medica llamar_a telefono_a tipo_sangre numero_tarjeta correo")
    End Sub

    ''' <summary>Shapes dt and TableStyle1 for the extended workers sheet of Cargar_Trabajadores_Integral.</summary>
    Private Sub CatTrabajadores_Integral()
        ' The column names are the basic list with des_, rfc_empresa, cve_regpatronal and
        ' categoria_ names inserted after their keys. Their order must match the cell indexes used
        ' in Cargar_Trabajadores_Integral.
        Columnas("id clave nombre a_paterno a_materno alta_reingreso activo t_factor des_factor categoria_factor factor s_diario s_variable s_integrado " &
                 "s_infonavit cve_empresa des_empresa rfc_empresa cve_regpatronal des_regpatronal cve_sucursal des_sucursal cve_depto des_depto cve_ccosto " &
                 "des_ccosto cve_puesto des_puesto calle numero colonia cp municipio estado telefono1 telefono2 telefono3 sexo edo_civil escolaridad f_nacimiento " &
                 "l_nacimiento nom_padre nom_madre nacionalidad carrera localidad rfc cta_banco descanso1 descanso2 tipo_nomina des_nomina categoria_nomina turno " &
                 "des_turno forma_pago derecho_ptu afiliacion curp tipo_contrato semana_reducida unidad_medica llamar_a telefono_a tipo_sangre numero_tarjeta correo")
    End Sub

    ''' <summary>
    ''' One text column and style per name, in order: id is Integer, alta_reingreso and f_nacimiento are
    ''' dates, the rest strings.
    ''' </summary>
    Private Sub Columnas(ByVal Nombres As String)
        ' Rows are cleared before columns so the column collection is emptied with no rows
        ' depending on it. Switching layouts therefore discards any loaded data.
        dt.Clear()
        dt.Columns.Clear()
        ' Clearing the grid styles together with the columns keeps each MappingName pointing at a
        ' column that exists in the new layout.
        TableStyle1.GridColumnStyles.Clear()
        ' Names must be separated by exactly one space. The callers' string pieces each end with a
        ' space before the next one is joined, which keeps that spacing intact.
        For Each n As String In Nombres.Split(" "c)
            ' Because id is Integer, the _linea counter stores directly. The two DateTime columns
            ' are where sheet cells can fail type conversion during a load.
            dt.Columns.Add(n, If(n = "id", GetType(Integer), If(n = "alta_reingreso" OrElse n = "f_nacimiento", GetType(DateTime), GetType(String))))
            ' MappingName ties each grid column to the dt column of the same name. NullText set to
            ' an empty string shows DBNull cells as blank, and id gets a narrow width of 25
            ' against 80 for every other column.
            TableStyle1.GridColumnStyles.Add(New DataGridTextBoxColumn With {.HeaderText = n, .NullText = "", .Width = If(n = "id", 25, 80), .MappingName = n})
        Next
    End Sub

End Class
End Namespace
