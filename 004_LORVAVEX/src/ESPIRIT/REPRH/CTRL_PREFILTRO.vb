' Lets a user pick companies, branches and departments from three checked lists filled from
' catalog tables on Load, and turns the checked keys into filter text. Checking a company narrows
' the branch list through a RowFilter on the branch table's default view. Checking branches
' decides whether the department list is enabled. The cargado flag gates both SelectedIndexChanged
' handlers: it starts False, and CheckAllItems, setFiltroSQL and clbClaves set it True. It is
' cleared whenever code moves a list's SelectedItem, so those moves do not re-enter the handlers.
Imports System.Windows.Forms.CheckedListBox

Namespace ESPIRIT.REPRH
Partial Public Class CTRL_PREFILTRO
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Catalog tables bound as DataSource of the three lists; dtSUCURSALES is also filtered in
    ''' place through its DefaultView.
    ''' </summary>
    Private dtCOMPANIAS, dtSUCURSALES, dtDEPTOS As DataTable
    Private dsCATALOGOS As DataSet
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    ''' <summary>
    ''' Index of the company last tracked by the company handler, which unchecks the item at this
    ''' index when another company becomes selected.
    ''' </summary>
    Private chklcompapun As Integer
    Private cargado As Boolean = False
    ''' <summary>
    ''' Set True by armaCadenaSQL and by the company handler; the branch handler only rebuilds the
    ''' branch list in Str while this is True.
    ''' </summary>
    Private info As Boolean = False

    Public Event clb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Last branch IN clause built by the branch handler; its length decides whether departments
    ''' are enabled.
    ''' </summary>
    Private Str As String = ""

    Private _is_filtroDepto As Boolean   ' 1.2.1.5

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Propiedades"


    ''' <summary>
    ''' The getter rebuilds the filter from the current checks on every read; the setter discards
    ''' its value.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Filtro = setFiltroSQL()
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' Column name written before " in " in the company clause of the filter; campoSuc and
    ''' campoDepto play the same role for the other two lists.
    ''' </summary>
    Public Property campoCia() As String
        Get
            campoCia = compania
        End Get
        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            campoSuc = sucursal
        End Get
        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property

    Public Property campoDepto() As String
        Get
            campoDepto = depto
        End Get
        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property

    ' 1.2.1.5
    Public Property IsFiltroDepartamento() As Boolean
        Get
            IsFiltroDepartamento = _is_filtroDepto
        End Get
        Set(ByVal Value As Boolean)
            _is_filtroDepto = Value
        End Set
    End Property

#End Region

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        chklCompanias.DataSource = dtCOMPANIAS
        chklCompanias.DisplayMember = "nombre_compania"
        ' ValueMember columns supply the keys quoted in every filter string; DisplayMember only
        ' sets what the user reads.
        chklCompanias.ValueMember = "CLAVE_COMPANIA"
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales
        chklSucursales.DataSource = dtSUCURSALES
        chklSucursales.DisplayMember = "nombre_sucursal"
        chklSucursales.ValueMember = "CLAVE_SUCURSAL"
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        chklDeptos.DataSource = dtDEPTOS
        chklDeptos.DisplayMember = "clave_nombre"
        chklDeptos.ValueMember = "CLAVE_DEPTO"

    End Sub

    Private Sub CheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)

        Dim x As Integer
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Checked)
            chkList.SetItemChecked(x, True)
        Next

    End Sub
    Private Sub UnCheckListItems_(ByVal chkList As System.Windows.Forms.CheckedListBox)

        Dim x As Integer
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Unchecked)
            chkList.SetItemChecked(x, False)
        Next

    End Sub

    Public Sub CheckAllItems()
        ' Checks only the first company, but the branch filter below uses whatever company is
        ' currently selected. Load must have run and the list must hold at least one company.
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0
        ' The DataView LIKE with a trailing * is a prefix match: a selected key "01" keeps
        ' branches whose company key starts with "01".
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
        CheckListItems_(chklSucursales)
        CheckListItems_(chklDeptos)

        ' From here on the change handlers react to user clicks.
        cargado = True

    End Sub

    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklDeptos)
    End Sub

    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click

        If sender Is btnSeleccion1 Then
            ' The last argument 1 makes selecdeselec re-run the branch handler so department
            ' availability follows the new branch checks.
            selecdeselec(sender, chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(sender, chklDeptos, btnSeleccion2, e, 0)
        End If

    End Sub

    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal e As System.EventArgs, ByVal opcion As Integer)

        ' A caption starting with "S" means "check all". For example, "Seleccionar" becomes
        ' "Deseleccionar" by replacing the capital S, and the else branch turns it back. An empty
        ' checked set always leads to checking all.
        Dim dice As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or dice = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            ' The branch handler does nothing unless cargado and info are both True.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    Private Function setFiltroSQL() As String
        Dim tmpFiltro As String = ""
        Try


            ' armaCadenaSQL moves SelectedItem on each list, so cargado is cleared to keep the
            ' handlers from reacting.
            cargado = False
            tmpFiltro = armaCadenaSQL(chklCompanias, compania, "[", "]")
            tmpFiltro += armaCadenaSQL(chklSucursales, sucursal, "[", "]")
            ' Departments join the filter under the same condition that validaListas uses to
            ' require them.
            If Label3.Enabled = True Or _is_filtroDepto = True Then  ' 1.2.1.5
                tmpFiltro += armaCadenaSQL(chklDeptos, depto, "[", "]")
            End If

            If tmpFiltro <> "" Then
                ' Drops the trailing " And " (5 characters). For example, "cia in ['01'] And suc
                ' in ['A'] And " becomes "cia in ['01'] And suc in ['A']".
                tmpFiltro = Mid(tmpFiltro, 1, Len(tmpFiltro) - 5)
            End If

            cargado = True

            Return tmpFiltro

        Catch ex As Exception
            ' After the message the function returns Nothing, and cargado stays False.
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Builds "campo in " + startChar + quoted keys + endChar + " And ". It reads each key by
    ''' selecting the checked item, so the list's selection ends on the last checked item. With no
    ''' checked item, the Mid below removes startChar instead of a comma.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim cadena As String = campo + " in " + startChar
        Dim i As Integer
        With chkList.CheckedItems
            For i = 0 To .Count - 1
                chkList.SelectedItem = .Item(i)
                cadena += "'" & chkList.SelectedValue.ToString.Trim & "',"
            Next
        End With
        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena += endChar + " And "
        info = True
        Return cadena
    End Function

    ''' <summary>
    ''' Returns "" for an unknown option or an empty branch or department list, and returns Nothing
    ''' if an exception is caught. The Finally block restores cargado in every case.
    ''' </summary>
    Public Function clbClaves(ByVal Opcion As String)
        Dim tmpFiltro As String = ""
        Try

            cargado = False
            If Opcion = "Compania" Then
                tmpFiltro = armaCadenaToF4(chklCompanias)
            ElseIf Opcion = "Sucursal" And chklSucursales.Items.Count > 0 Then
                tmpFiltro = armaCadenaToF4(chklSucursales)
            ElseIf Opcion = "Departamento" And chklDeptos.Items.Count > 0 Then
                tmpFiltro = armaCadenaToF4(chklDeptos)
            Else
                tmpFiltro = ""
            End If

            Return tmpFiltro

        Catch ex As Exception
            MessageBox.Show("clbClaves :" & ex.Message)
        Finally
            cargado = True
        End Try

    End Function

    ''' <summary>
    ''' With keys "01" and "02" checked this returns "('01','02')". With nothing checked, cadena is
    ''' never assigned and Nothing is returned.
    ''' </summary>
    Public Function armaCadenaToF4(ByVal chkList As System.Windows.Forms.CheckedListBox) As String
        Dim cadena As String
        Dim i As Integer
        If chkList.CheckedItems.Count > 0 Then
            cadena = "("
            With chkList.CheckedItems
                For i = 0 To .Count - 1
                    chkList.SelectedItem = .Item(i)
                    cadena += "'" & chkList.SelectedValue.ToString.Trim & "',"
                Next
            End With
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena += ")"
        End If
        Return cadena
    End Function

    ''' <summary>
    ''' Checks in order and stops at the first list with nothing checked, which shows a message and
    ''' receives focus.
    ''' </summary>
    Public Function validaListas() As Boolean

        If elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf Label3.Enabled = True Or _is_filtroDepto = True Then ' 1.2.1.5
            If elemenMarcados(chklDeptos, "el(los) Departamento(s)") Then
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True when nothing is checked, which is the failing case for validaListas.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count <= 0 Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkList.Focus()
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado = True Then
            ' Listeners are notified before the checks below change anything.
            RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs())
            If chklcompapun <> chklCompanias.SelectedIndex Then
                ' Unchecks the previously tracked company when the user selects another one.
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then  'Si algún elemento está marcado, recuadrar sucursales.
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False

                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
                ' Each time a company is checked, the branch button caption flips between its "S"
                ' and "Des" forms.
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Lets the next branch selection rebuild the branch clause.
                info = True
            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' An empty LIKE pattern keeps only rows with an empty company key, so the branch
                ' list empties, and departments are switched off.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
                btnSeleccion2.Enabled = False
                chklDeptos.Enabled = False
                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Both lists are re-enabled only after the user dismisses the message.
            chklCompanias.Enabled = True
            chklSucursales.Enabled = True

        End If
    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged

        If cargado = True Then
            RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs())

            If (Label3.Enabled = True Or _is_filtroDepto = True) AndAlso info = True Then  ' 1.2.2.5
                Cursor.Current = Cursors.WaitCursor
                chklSucursales.Enabled = False
                ' info and cargado are cleared before armaCadenaSQL moves the branch selection. The
                ' nested SelectedIndexChanged calls that causes then do nothing. armaCadenaSQL sets
                ' info back to True when it ends.
                info = False
                cargado = False
                Str = Me.armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                cargado = True
                ' For "CLAVE_SUCURSAL" with no branch checked, Str is "CLAVE_SUCURSAL in ) And "
                ' at 24 characters. One key 'A' gives 28 characters. So departments become
                ' available only when at least one branch is checked.
                If Str.Length < 25 Then
                    btnSeleccion2.Enabled = False
                    chklDeptos.Enabled = False
                Else
                    btnSeleccion2.Enabled = True
                    chklDeptos.Enabled = True
                End If
                chklSucursales.Enabled = True
            End If

        End If
    End Sub

End Class
End Namespace
