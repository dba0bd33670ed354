' Computes a worker's settlement by loading one calculation-concept list from the business layer
' and handing it, with the worker, period, concept, balance, overtime and manual-entry
' collections, to ProcesarCalculo.
Imports System.Windows.Forms
Imports Minetra.BusinessLogic
Imports LORVAVEX.Espirit.BusinessLayer
Imports LORVAVEX.Espirit.BusinessLayer.V11.BusinessLayer
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.INTERFACE

Partial Public Class CLS_NOMINA_BASE_fin_SQL
    Inherits CLS_NOMINA_BASE_SQL


    ''' <summary>
    ''' Any exception is shown in a message box and passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            Dim BaCo As CLS_ConceptosCalculoBAL = New CLS_ConceptosCalculoBAL
            Dim pConceptosCalculo As List(Of CLS_ConceptosCalculoInfo) = New List(Of CLS_ConceptosCalculoInfo)
            ' The concept list is looked up with the fixed key 5 and fully determines which
            ' concepts ProcesarCalculo evaluates.
            pConceptosCalculo = BaCo.GetConceptosCalculo(5)
            ProcesarCalculo(pConceptosCalculo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoNomina : " + ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace after the
            ' user has seen the message.
            Throw
        End Try

    End Sub

End Class
