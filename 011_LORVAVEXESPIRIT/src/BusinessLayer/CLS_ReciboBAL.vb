' Passes receipt queries unchanged to a single CLS_ReciboDAL created with the object, and
' ConnectionString reads and writes that same instance's property.
Imports LORVAVEX.ESPIRIT.DataLayer

Namespace BusinessLayer
    ''' <summary>
    ''' Stamped payroll receipts and the receipt settings, through CLS_ReciboDAL on ConnectionString
    ''' (the system database unless set).
    ''' </summary>
    Public Class CLS_ReciboBAL
        ''' <summary>
        ''' Created once per BAL instance, so a connection string set through the property stays on
        ''' it for every later call of this object.
        ''' </summary>
        Private m_EntityObjectDAL As New CLS_ReciboDAL

        Public Property ConnectionString() As String
            Get
                Return m_EntityObjectDAL.ConnectionString
            End Get
            Set(ByVal value As String)
                m_EntityObjectDAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Every filter, the dates included, goes through as text in the same order.
        ''' </summary>
        Public Function GetRecibosTimbrados(Tipo As String, Empresa As String, Sucursal As String, TipoNomina As String, Periodo As String, FechaInicio As String, FechaFinal As String, origen As String) As DataTable
            Return m_EntityObjectDAL.GetRecibosTimbrados(Tipo, Empresa, Sucursal, TipoNomina, Periodo, FechaInicio, FechaFinal, origen)
        End Function

        Public Function GetRecibosIdGuardata() As Integer
            Return m_EntityObjectDAL.GetRecibosIdGuardata()
        End Function
    End Class
End Namespace
