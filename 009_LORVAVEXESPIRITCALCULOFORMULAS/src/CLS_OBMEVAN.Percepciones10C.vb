''' <summary>
''' The member that CLS_OBMEVAN_fin calls and that no piece of CLS_OBMEVAN holds (its own overtime computes 10C inside
''' p_10_HORAS_EXTRAS_): the same-named member of the sibling class CLS_CRYSTAL_B2B_513, which holds that logic.
''' </summary>
Partial Public Class CLS_OBMEVAN
    Private ReadOnly mCRYSTAL_B2B_513 As New CLS_CRYSTAL_B2B_513

    Public Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Return mCRYSTAL_B2B_513.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSHrs)
    End Function
End Class
