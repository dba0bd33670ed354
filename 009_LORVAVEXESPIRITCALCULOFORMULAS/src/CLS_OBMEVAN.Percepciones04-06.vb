' Three payroll concepts are computed, each filling the Total, Exento and Gravado values of
' entries in the shared mCONCEPTOS collection, which are looked up by code. The extra-hours
' concept is priced from the daily salary. The pending-days concept also adds into the DIASPA and
' PGR1 running totals. Reimbursement is fully exempt. Each method shows any error in a message box
' and rethrows it.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.Conceptos
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is reset first, so when the concept is not captured it ends at zero rather
                ' than keeping an earlier value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Cap1 is paid at the hourly rate and Cap2 is added as a flat amount. For
                    ' example, with a daily salary of 400, Cap1 of 3 and Cap2 of 20, the result is
                    ' 400/8*3 + 20 = 170, all of it taxed.
                    .Item("04").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("04").Cap1
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            ' Errors are shown and then rethrown to the caller.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            Throw
        End Try
    End Function
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                ' If the concept is not captured or Cap1 is zero, concept 05 is left untouched,
                ' and its existing Total is still added to PGR1 below.
                If .Item("DPEND").Capturado AndAlso .Item("DPEND").Cap1 <> 0 Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    .Item("05").Cap1 = .Item("DPEND").Total
                    ' For example, 2 pending days at a daily salary of 300 give 600.
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' These use +=, so every call adds again, and DIASPA and PGR1 must start from the
                ' right value before this runs.
                .Item("DIASPA").Total += .Item("DPEND").Total
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
            Throw
        End Try
    End Function
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is not reset here, so an uncaptured concept keeps its prior Total, and all
                ' of it is exempt.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
            Throw
        End Try
    End Function

End Class
End Namespace
