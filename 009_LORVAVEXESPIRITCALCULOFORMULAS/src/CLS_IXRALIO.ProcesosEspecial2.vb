Imports System.Data.OleDb
Imports MinetraLogic
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports Procnasa.Business.Calculo

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            Dim NOMINA As Boolean = mTRABAJADOR.CalcularNomina

        Catch ex As Exception
            ' The message is shown in a modal box, blocking until dismissed, and the error is
            ' then passed on to the caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
            Throw
        End Try
    End Sub



End Class
