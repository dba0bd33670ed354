' Forwards CreaEstructura to a CLS_dbTIPOPAGODAL object created with each instance, and adds only
' error wrapping around that call.
Namespace BusinessLayer
	Public Class CLS_dbTIPOPAGOBAL


		#Region "Constants"

		Public Const BookName As String = ""
		Public Const SubSetName As String = ""

        #End Region

        #Region "Variables Miembro"

        Private m_EntityObjectDAL As New Espirit.DataLayer.CLS_dbTIPOPAGODAL
		Public Const TemplateVersion As String = "4.4.7.5"

        #End Region

        #Region "Obtener Informacion"


		#End Region

		#Region "Crear Estructura"

		Public Function CreaEstructura() As Boolean
			Try
				m_EntityObjectDAL.CreaEstructura()
			Catch ex As Exception
				' The original exception is kept as InnerException, and its message gets the class
				' and method name as a prefix.
				Throw New Exception(String.Format("CLS_dbTIPOPAGOBAL.CreaEstructura: {0}", ex.Message), ex)
			End Try
		End Function

	#End Region

	End Class
End Namespace
