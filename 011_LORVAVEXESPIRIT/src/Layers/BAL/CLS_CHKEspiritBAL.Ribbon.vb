' Seeds the ribbon configuration store with the default Espirit menu tree when that store holds no
' entries for the Espirit program. CreaMenuRibbon checks whether any Espirit row exists and, if
' none does, calls one builder per ribbon tab in a fixed order. Each builder reads the current
' configuration table and, if its tab caption is absent, inserts a three-level tree. The tab is
' written with ItemType 0 and ParentId 0, its groups with ItemType 1 under the id InsertParent
' returned, and its buttons with ItemType 2 under the group id. Each button's MenuOptionId and
' caption come from a row looked up by name in the table that GetOptionMenu returns. Builders
' share no fields, only the stored rows, and each builder's failures are caught and shown in a
' message box so that the next builder still runs.
Imports System
Imports System.Data
Imports System.Security.Cryptography
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports System.Data.OleDb
Imports MinetraData
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Layers.BAL
    Partial Public Class CLS_CHKEspiritBAL
        Inherits CLS_AssemblyStructure

#Region "Ribbon"

        ''' <summary>
        ''' Runs the tab builders only when the configuration table has no row at all with
        ''' ProgramCode 'Espirit'. Once any single Espirit row exists, none of the builders is
        ''' reached from here, even if some tabs were never written.
        ''' </summary>
        Private Sub CreaMenuRibbon()
            ' IIf maps a match count above zero to False and zero matches to True, so the block
            ' runs only on an empty Espirit configuration. IIf evaluates both branch values and
            ' returns Object, which is converted to Boolean for the If. GetSimpleTable runs
            ' outside any Try here, so an exception it throws goes to this method's caller.
            If IIf(New CLS_RibbonConfiguration().GetSimpleTable.Select("ProgramCode = 'Espirit'").Length > 0, False, True) Then
                ' Order matters: each builder tests only Description and ProgramCode.
                ' VerifyEspirit_Nomina_Ribbon writes a group captioned 'Incidencias', so
                ' VerifyEspirit_Incidencias_Ribbon must run before it. If the order were swapped,
                ' the Incidencias tab check would find that group row and skip the whole
                ' Incidencias tab.
                VerifyEspirit_RecursosHumanos_Ribbon()
                VerifyEspirit_Incidencias_Ribbon()
                VerifyEspirit_Nomina_Ribbon()
                VerifyEspirit_Finiquitos_Ribbon()
                VerifyEspirit_SeguroSocial_Ribbon()
                VerifyEspirit_RelojChecador_Ribbon()
                VerifyEspirit_Fiscales_Ribbon()
                VerifyEspirit_Utileria_Ribbon()

            End If

        End Sub

        ''' <summary>
        ''' Builds the 'Recursos Humanos' tab with two groups, 'Administracion de Personal' (two
        ''' buttons) and 'Contratos' (four buttons). Every row it inserts carries ProgramCode
        ''' 'Espirit'.
        ''' </summary>
        Private Sub VerifyEspirit_RecursosHumanos_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            ' Snapshot of the stored configuration, read once before the Try. Rows inserted by
            ' earlier builders are visible here because each builder fetches its own copy. An
            ' exception from this call is not caught by this method's handler.
            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' The filter uses the column name Description, while the entity property is
                ' Descripcion. The test does not look at ItemType or ParentId, so a group or
                ' button with the same caption also counts as present and suppresses the whole
                ' tab.
                If _menu.Select("Description = 'Recursos Humanos' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Recursos Humanos"
                    ' A ParentId of 0 together with ItemType 0 marks a top-level tab row.
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    ' InsertParent returns the id of the new row, and that id becomes the ParentId
                    ' of every group created below. Both group blocks in this method depend on
                    ' itmMenuId staying unchanged.
                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Administracion de Personal"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    ' ItemType 1 marks a group under the tab. Its id, held in itmMenuId_1, is the
                    ' parent of the buttons added in the loop that follows.
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("ABC de Trabajadores")
                    lstItems.Add("Relación Empleados")

                    ' Loads the catalogue of menu options. Column 0 of each row is read as the
                    ' option id and column 1 as its caption. The table is reloaded before each
                    ' group even though the loop only reads it.
                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        ' Takes the first row whose Opcion equals the list text. When no row
                        ' matches, Select returns an empty array and GetValue(0) throws. The Catch
                        ' then reports the error, and rows already inserted by this method are not
                        ' removed. With duplicate Opcion values, only the first returned row is
                        ' used.
                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        ' CInt and CStr throw on a DBNull id or caption, which also ends the
                        ' builder through the Catch.
                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        ' The stored caption comes from the catalogue row, not from the list text.
                        ' DataTable comparisons are case-insensitive unless the table's
                        ' CaseSensitive is set, so the saved spelling is the catalogue's own.
                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        ' Buttons are written with InsertChild instead of InsertParent, and no id
                        ' is kept because nothing is nested beneath a button.
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Contratos"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    ' itmMenuId_1 is overwritten here, so the buttons of this second group attach
                    ' to 'Contratos' and not to 'Administracion de Personal'. The tab id in
                    ' itmMenuId is still the group's parent.
                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Tipos de Documentos")
                    lstItems.Add("Documentos Varios")
                    lstItems.Add("Contratos")
                    lstItems.Add("Contratos Masivos")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next

                End If

            Catch ex As Exception
                ' Any failure inside the Try is shown as an information message titled with this
                ' method's name and is then swallowed, so CreaMenuRibbon goes on to the next tab.
                ' The tab ends up partly built, and CreaMenuRibbon will not retry it later because
                ' Espirit rows now exist.
                MessageBox.Show(ex.Message, "VerifyEspirit_RecursosHumanos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the 'Incidencias' tab with a single group, 'Personal', holding seven option
        ''' buttons.
        ''' </summary>
        Private Sub VerifyEspirit_Incidencias_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' Matches any Espirit row captioned 'Incidencias', including the group of that
                ' name that VerifyEspirit_Nomina_Ribbon writes. That is why CreaMenuRibbon calls
                ' this builder first.
                If _menu.Select("Description = 'Incidencias' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Incidencias"
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Personal"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Captura Ausentismos")
                    ' Each list entry is a lookup key into the Opcion column and must match a
                    ' catalogue value as stored, apart from letter case. The text is used exactly
                    ' as written.
                    lstItems.Add("Captura Incapacidade")
                    lstItems.Add("Captura Vacaciones")
                    lstItems.Add("Captura Hrs. Extra")
                    lstItems.Add("Ausentismos por Fecha")
                    lstItems.Add("Interface Reloj")
                    lstItems.Add("Lista de Asistencia")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        ' The name is placed inside single quotes in the filter expression. A name
                        ' containing an apostrophe would alter the expression, and none of the
                        ' names listed here contain one.
                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next

                End If

            Catch ex As Exception
                ' Swallows the error after reporting it, leaving any tab and group rows already
                ' inserted.
                MessageBox.Show(ex.Message, "VerifyEspirit_Incidencias_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the 'Calculo de Nomina' tab with three groups: 'Incidencias' (five buttons),
        ''' 'Calculo' (ten) and 'Procesos Especiales' (three). All three groups hang off the same
        ''' tab id.
        ''' </summary>
        Private Sub VerifyEspirit_Nomina_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' Only the tab caption 'Calculo de Nomina' is tested, so an existing tab with that
                ' caption skips all three groups.
                If _menu.Select("Description = 'Calculo de Nomina' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Calculo de Nomina"
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    ' This group shares its caption with the tab built by
                    ' VerifyEspirit_Incidencias_Ribbon. After this row exists, that builder's
                    ' existence check succeeds and it inserts nothing.
                    _ribbonItem.Descripcion = "Incidencias"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Capturas x Concepto")
                    lstItems.Add("Capturas x Empleado")
                    lstItems.Add("Capturas Saldos")
                    lstItems.Add("Carga Percep/Deduc")
                    lstItems.Add("Carga Tiempo Extra")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        ' For this five-item group, the loop issues five catalogue lookups and
                        ' five InsertChild calls. A miss on any item, for example the fourth,
                        ' leaves the first three buttons stored.
                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    ' Second group; its new id replaces the previous group id in itmMenuId_1
                    ' before the ten 'Calculo' buttons are added.
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Calculo"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Frecuencias de Pago")
                    ' Accented entries must match the catalogue text including accents. A
                    ' DataTable comparison ignores case but not diacritics by default.
                    lstItems.Add("Cálculo General")
                    lstItems.Add("Cálculo Individual")
                    lstItems.Add("Detalle de Nómina")
                    lstItems.Add("Recibos")
                    lstItems.Add("Nomiexcel")
                    lstItems.Add("Bancos Integral")
                    lstItems.Add("Cierre de Nómina")
                    lstItems.Add("Consulta Acumulados")
                    lstItems.Add("Interfase Contable")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    ' Third group; it again takes its parent from itmMenuId and reuses itmMenuId_1
                    ' for its buttons.
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Procesos Especiales"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    ' Keys are matched exactly as written here against the Opcion column, so this
                    ' entry needs a catalogue row spelled the same way.
                    lstItems.Add("Cáculo de PTU")
                    lstItems.Add("Cálculo de Aguinaldo")
                    lstItems.Add("Ajuste Anual de ISR")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next


                End If

            Catch ex As Exception
                ' Because all three groups sit in one Try, a lookup failure in the 'Calculo' group
                ' also prevents 'Procesos Especiales' from being created.
                MessageBox.Show(ex.Message, "VerifyEspirit_Nomina_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the 'Finiquitos' tab with one group, also captioned 'Finiquitos', holding five
        ''' option buttons.
        ''' </summary>
        Private Sub VerifyEspirit_Finiquitos_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' The tab and its group share the caption 'Finiquitos', so either row alone
                ' satisfies this test and blocks the whole tab.
                If _menu.Select("Description = 'Finiquitos' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Finiquitos"
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Finiquitos"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    ' The group id returned here, not the tab id, becomes the ParentId of the five
                    ' buttons.
                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Tipos de Finiquito")
                    lstItems.Add("Cálculo de Finiquito")
                    lstItems.Add("Nómina Finiquitos")
                    lstItems.Add("Cierre de Finiquito")
                    lstItems.Add("Consulta Finiquito")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next

                End If

            Catch ex As Exception
                ' Reports and swallows the failure, leaving any rows written before it.
                MessageBox.Show(ex.Message, "VerifyEspirit_Finiquitos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the 'Seguro Social' tab with three groups: a same-named 'Seguro Social' group
        ''' (seven buttons), 'Interface IDSE' (one) and 'Interface SUA' (four).
        ''' </summary>
        Private Sub VerifyEspirit_SeguroSocial_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' As with Finiquitos, the tab and its first group share a caption, so either row
                ' stops every insert below.
                If _menu.Select("Description = 'Seguro Social' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Seguro Social"
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Seguro Social"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Salarios Minimos")
                    lstItems.Add("Porcentajes de Pagos")
                    lstItems.Add("Registro del UMA")
                    lstItems.Add("Cálculo de Variables")
                    lstItems.Add("Liq. Mensual")
                    lstItems.Add("Liq. Bimestral")
                    lstItems.Add("Movimientos Masivos")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    ' The group caption is set freely here. Only button captions come from the
                    ' option catalogue, so this text and the button's text need not agree.
                    _ribbonItem.Descripcion = "Interface IDSE"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    ' The single-item list still goes through the lookup loop. The key must match
                    ' the Opcion value exactly, which here differs in spelling from the group
                    ' caption above.
                    lstItems.Add("Interfase IDSE")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    ' Third group; it attaches to the tab id, and itmMenuId_1 is rebound so its
                    ' four buttons hang under 'Interface SUA'.
                    _ribbonItem.Descripcion = "Interface SUA"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Alta de Trabajadores")
                    lstItems.Add("Movimientos")
                    lstItems.Add("Ausentismos")
                    lstItems.Add("Incapacidades")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next

                End If

            Catch ex As Exception
                ' A failure in any of the three groups ends the builder here, and any groups not
                ' yet created are skipped.
                MessageBox.Show(ex.Message, "VerifyEspirit_SeguroSocial_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the 'Reloj Checador' tab with two groups, 'Generales' and 'Registros', each
        ''' holding three option buttons.
        ''' </summary>
        Private Sub VerifyEspirit_RelojChecador_Ribbon()
            Dim itmMenuId As Integer
            Dim itmMenuId_1 As Integer
            Dim lstItems As New List(Of String)
            Dim _facade_rm As New CLS_RibbonConfiguration

            Dim _ribbonItem As CLS_RibbonConfigurationInfo

            Dim _menu As DataTable = _facade_rm.GetSimpleTable()
            Dim _opciones As DataTable
            Try

                ' Skips the tab when any Espirit row already carries the caption 'Reloj Checador'.
                If _menu.Select("Description = 'Reloj Checador' and ProgramCode = 'Espirit'").Length <= 0 Then
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Reloj Checador"
                    _ribbonItem.ParentId = 0
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 0
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId = _facade_rm.InsertParent(_ribbonItem)
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Generales"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Turnos y Horarios")
                    lstItems.Add("Captura de Festivos")
                    lstItems.Add("Mensajes Personales")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next
                    ' Second group; it reuses the tab id as parent and replaces itmMenuId_1 so the
                    ' 'Registros' buttons attach to it.
                    _ribbonItem = New CLS_RibbonConfigurationInfo()
                    _ribbonItem.Descripcion = "Registros"
                    _ribbonItem.ParentId = itmMenuId
                    _ribbonItem.Order = 0
                    _ribbonItem.ItemType = 1
                    _ribbonItem.ProgramCode = "Espirit"

                    itmMenuId_1 = _facade_rm.InsertParent(_ribbonItem)
                    lstItems.Clear()

                    lstItems.Add("Control Acceso")
                    lstItems.Add("Checadas Diarias")
                    lstItems.Add("Historial de Turnos")

                    _opciones = _facade_rm.GetOptionMenu()

                    For Each menuItem As String In lstItems
                        _ribbonItem = New CLS_RibbonConfigurationInfo()

                        Dim r As DataRow

                        ' The same lookup is used for each of the three keys. A missing key throws
                        ' before InsertChild, so no button is written for that key or for the keys
                        ' after it.
                        r = CType(_opciones.Select(String.Format("Opcion = '{0}'", menuItem)).GetValue(0), DataRow)

                        Dim optionId As Integer = CInt(r(0))
                        Dim opcion As String = CStr(r(1))

                        _ribbonItem.Descripcion = opcion
                        _ribbonItem.ItemType = 2
                        _ribbonItem.MenuOptionId = optionId
                        _ribbonItem.Order = 0
                        _ribbonItem.ParentId = itmMenuId_1
                        _ribbonItem.ProgramCode = "Espirit"
                        _facade_rm.InsertChild(_ribbonItem)
                    Next

                End If

            Catch ex As Exception
                ' Reports and swallows the failure, and CreaMenuRibbon then continues with the
                ' builders that follow this one.
                MessageBox.Show(ex.Message, "VerifyEspirit_RelojChecador_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub

#End Region

    End Class
End Namespace
