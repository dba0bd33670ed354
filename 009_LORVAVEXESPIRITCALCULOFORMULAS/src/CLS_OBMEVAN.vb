' Computes the "06A" concept of a payroll run and stores it in place in the concept collection. A
' base pay is built from the DNOM, DPEND, SEPD and DAUS totals. For workers with category factor
' "S" on payroll type 3 whose trimmed position key is in a fixed list, the 06A total becomes
' either the captured amount or 135/7 of that base. Whatever value the total ends up with, it is
' floored at zero and reported as fully taxable. Errors are shown in a Windows Forms message box
' and are not passed on to the caller.
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

#Region "06A Bono Auxiliar de Servicio Público"
    ''' <summary>
    ''' Results are written into the 06A entry of mCONCEPTOS and no return value is assigned, so
    ''' callers read the collection afterwards. Of the parameters, only mTRABAJADOR, mPERIODO and
    ''' mCONCEPTOS are read here.
    ''' </summary>
    Function p_06A_BonoAuxiliar(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' The base pay starts as the sum of the DNOM and DPEND totals.
                Dim lSueldo As Double = .Item("DNOM").Total + .Item("DPEND").Total
                ' SEPD is added only when that sum is positive. IIf evaluates both branches, so
                ' SEPD is looked up either way. Example: DNOM 700, DPEND 0 and SEPD 50 give 750.
                lSueldo = IIf(lSueldo > 0, lSueldo + .Item("SEPD").Total, lSueldo)

                ' DAUS is subtracted unconditionally, so the base can go negative. Continuing the
                ' example, a DAUS of 100 leaves 650.
                lSueldo -= .Item("DAUS").Total

                ' VB's And evaluates both conditions. The payroll type must be exactly 3.
                If mTRABAJADOR.CategoriaFactor = "S" And mPERIODO.TipoNomina = 3 Then
                    ' The key is compared after leading and trailing spaces are removed, so " 001
                    ' " matches "001". Keys outside the list leave the 06A total as it was.
                    Select Case Trim(mTRABAJADOR.ClavePuesto)
                        Case "001",
                             "001021",
                             "002021",
                             "004021",
                             "005021",
                             "007021",
                             "008021",
                             "011021",
                             "012021",
                             "015021",
                             "016021",
                             "017021",
                             "020021",
                             "021021",
                             "022021",
                             "023021",
                             "025021",
                             "026021",
                             "027021",
                             "028021",
                             "029021",
                             "030021",
                             "032021",
                             "033021", 'SECRETARIA
                             "035021",
                             "036021",
                             "038021",
                             "040021",
                             "045201",
                             "047021",
                             "048021",
                             "049021",
                             "050021",
                             "051021",
                             "052021",
                             "053021",
                             "054021",
                             "055021",
                             "056021",
                             "058021",
                             "059021",
                             "060021",
                             "061021",
                             "062021",
                             "063021",
                             "064021",
                             "065021",
                             "066021",
                             "067021",
                             "068021",
                             "069021",
                             "073021",
                             "074021",
                             "075021",
                             "076021",
                             "077021",
                             "079021",
                             "080021",
                             "081021",
                             "082021",
                             "083021",
                             "084021",
                             "085021",
                             "086021",
                             "087021",
                             "088021",
                             "089021",
                             "090021",
                             "093021",
                             "096021",
                             "097021",
                             "098021",
                             "099021",
                             "100021",
                             "101021",
                             "102021",
                             "103021",
                             "104021",
                             "105021",
                             "106021",
                             "107021",
                             "108021",
                             "109021",
                             "110021",
                             "111021",
                             "112021",
                             "113021",
                             "114021",
                             "115021",
                             "116021",
                             "118021",
                             "119021",
                             "120021",
                             "121021",
                             "125021",
                             "126021",
                             "127021",
                             "128021",
                             "131021",
                             "132021",
                             "134021",
                             "135021",
                             "136021",
                             "137021",
                             "138021",
                             "139021",
                             "140021",
                             "141021",
                             "142021",
                             "143021",
                             "145021",
                             "146021",
                             "147021",
                             "148021",
                             "150021",
                             "152021",
                             "153021",
                             "154021",
                             "155021",
                             "156021",
                             "157021",
                             "158021",
                             "161021",
                             "162021",
                             "163021",
                             "166021",
                             "167021",
                             "168021",
                             "169021",
                             "170021",
                             "171021",
                             "172021",
                             "173021",
                             "174021",
                             "175021",
                             "176021",
                             "177001",
                             "178021",
                             "182021",
                             "183021",
                             "184021",
                             "185021",
                             "186021",
                             "200",
                             "200021",
                             "201",
                             "202",
                             "204",
                             "209012",
                             "244021",
                             "245021",
                             "246021",
                             "247021",
                             "248021",
                             "249021"
                            ' A captured entry overrides the formula, and its Cap1 value is copied
                            ' as the total.
                            If .Item("06A").Capturado Then
                                .Item("06A").Total = .Item("06A").Cap1
                            Else
                                ' Otherwise the bonus is 135/7 of the base, so a base of 650 gives
                                ' about 12535.71. A negative base gives a negative total here,
                                ' which the floor below resets.
                                .Item("06A").Total = 135.0 / 7 * lSueldo
                            End If
                    End Select
                End If
                ' The floor runs for every worker, including those skipped above, so a negative
                ' total already stored in 06A is also set to 0.
                If .Item("06A").Total <= 0 Then
                    .Item("06A").Total = 0
                End If

                ' No part of the bonus is exempt, so Gravado always equals Total.
                .Item("06A").Exento = 0
                .Item("06A").Gravado = .Item("06A").Total - .Item("06A").Exento

            End With
        Catch ex As Exception
            ' The exception is not rethrown. Any 06A fields set before the failure keep their new
            ' values, and the rest keep their old ones.
            MessageBox.Show("p_06A_BonoAuxiliar : " & ex.Message)
        End Try
    End Function
#End Region

End Class
