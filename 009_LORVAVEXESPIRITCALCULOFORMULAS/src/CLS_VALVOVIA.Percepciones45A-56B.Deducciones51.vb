' Computes one worker's amounts for several earning concepts ("Percepciones") and the deduction
' concepts built around "51" ("Deducciones"). Every method writes its results into the shared
' concept collection, keyed by codes such as "PGR1", "IMP1", "CRED", "51" and "51A"; none returns
' a value. The earning methods set Total from captured values Cap1–Cap3 or from SueldoDiario, then
' split it into Exento and Gravado. p_50 and p_56B also add their Total to "PGR1", which the 51
' methods read as the taxable base, so those earnings must run first. Methods ending in "_R_" do
' the same work on a parallel set of codes ending in R, and none of the R earnings adds to PGR1 or
' PGR1R. Each method catches any exception, shows it in a MessageBox and returns, so a failure can
' leave some totals written and others stale.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.CompilerServices
Imports LORVAVEX.ESPIRIT.BDMINETRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Imports LORVAVEX.ESPIRIT
Imports MinetraLogic
Imports Procnasa.FORMULAS


Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
    '
    '
    '
    '================================================================================================================
    '   Percepciones
    '
    Public Function p_45A_R_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                ' Total is reset first, so an uncaptured concept ends at 0 rather than keeping a
                ' value from an earlier run over the same collection.
                .Item("45AR").Total = 0
                ' When the concept is captured, only Cap1 is read; Cap2 and Cap3 are ignored for
                ' this concept.
                If .Item("45AR").Capturado Then .Item("45AR").Total = .Item("45AR").Cap1
                '- - -
                .Item("45AR").Exento = 0
                ' With Exento forced to 0, Gravado equals Total. Keeping the Total − Exento form
                ' means any nonzero Exento set above would lower the taxable part without further
                ' changes.
                .Item("45AR").Gravado = .Item("45AR").Total - .Item("45AR").Exento
                '- - -
            End With
        Catch ex As System.Exception
            ' The exception is shown and swallowed, so the caller cannot tell that it happened and
            ' the concept may be left with Total at 0.
            MessageBox.Show("p_45A_R_ComplementoVales : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept "46" only when gPARAMS02.Subsidio_Incap is nonzero, and does not add the
    ''' result to PGR1. The first nonzero capture, checked in the order Cap1, Cap2, Cap3, decides
    ''' the formula.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                ' The inner With makes .SueldoDiario refer to the worker. That is why every
                ' concept access below spells out mCONCEPTOS.
                With mTRABAJADOR
                    ' Subsidio_Incap acts as a switch (any nonzero value enables the block) and as
                    ' a mode: 1 makes the whole Total taxable and 2 makes it all exempt. Any other
                    ' nonzero value computes Total but leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap Then
                        ' Cap1 is tested as a Boolean, so any nonzero value qualifies. It
                        ' multiplies 40% of the daily salary; for example, SueldoDiario 500 and
                        ' Cap1 3 give 500 × 0.4 × 3 = 600. If all three captures are zero, Total
                        ' is not reset and keeps its previous value.
                        If mCONCEPTOS.Item("46").Cap1 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 Then
                            ' Cap2 multiplies the full daily salary; for example, 500 × 3 = 1500.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 Then
                            ' Cap3 is taken as a fixed amount with no salary factor.
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If
                        '
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            ' Mode 1: the whole amount is taxable.
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If
                        '
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            ' Mode 2: the whole amount is exempt.
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                        '
                    End If
                End With
            End With
        Catch ex As System.Exception
            ' Errors are reported and swallowed; "46" may be left with a new Total but the old
            ' Exento and Gravado.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rules as p_46_SUBSIDIO_POR_INCAP_, applied to "46R", but with no Subsidio_Incap
    ''' gate: the result is always computed and always fully taxable.
    ''' </summary>
    Public Function p_46_R_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Cap1 is tested as a Boolean. Example: SueldoDiario 500, Cap1 2 → 500 × 0.4 ×
                    ' 2 = 400. With no capture, Total keeps its previous value.
                    If mCONCEPTOS.Item("46R").Cap1 Then
                        mCONCEPTOS.Item("46R").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46R").Cap1
                    ElseIf mCONCEPTOS.Item("46R").Cap2 Then
                        mCONCEPTOS.Item("46R").Total = .SueldoDiario * mCONCEPTOS.Item("46R").Cap2
                    ElseIf mCONCEPTOS.Item("46R").Cap3 Then
                        mCONCEPTOS.Item("46R").Total = mCONCEPTOS.Item("46R").Cap3
                    End If
                    '
                    mCONCEPTOS.Item("46R").Exento = 0
                    ' Exento is 0, so Gravado copies Total, including a stale Total when nothing
                    ' was captured.
                    mCONCEPTOS.Item("46R").Gravado = mCONCEPTOS.Item("46R").Total - mCONCEPTOS.Item("46R").Exento
                    '
                End With
            End With
        Catch ex As System.Exception
            ' The exception is reported and swallowed; the caller continues with whatever values
            ' were already written.
            MessageBox.Show("p_46_R_SUBSIDIO_POR_INCAP_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like p_45A_R_ComplementoVales except that Total is not reset first. When the concept
    ''' is not captured, it keeps the value it already holds, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                ' When captured, only Cap1 is read.
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                ' PGR1 is incremented, not recomputed, so running this method twice on the same
                ' collection counts concept "50" twice in the base the 51 methods tax.
                .Item("PGR1").Total += .Item("50").Total
                ' Exento is fixed at 0, so the whole amount is taxable.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                '- - -
            End With
        Catch ex As System.Exception
            ' Reports and swallows the error; PGR1 may already include this amount if the failure
            ' came after the increment.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart of p_50 on "50R". It does not add anything to PGR1 or PGR1R.
    ''' </summary>
    Public Function p_50_R_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                ' Only Cap1 is used, and an uncaptured concept keeps its previous Total.
                If .Item("50R").Capturado Then .Item("50R").Total = .Item("50R").Cap1
                .Item("50R").Exento = 0
                ' Gravado equals Total because Exento is 0.
                .Item("50R").Gravado = .Item("50R").Total - .Item("50R").Exento
                '- - -
            End With
        Catch ex As System.Exception
            ' The exception is reported and swallowed.
            MessageBox.Show("p_50_R_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets "56B" from the first nonzero capture, adds it to PGR1 and marks it fully taxable. The
    ''' extra collection parameters are not read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                '
                If .Item("56B").Cap1 Then
                    ' Each Cap is tested as a Boolean, so any nonzero value wins in the order
                    ' Cap1, Cap2, Cap3. Example: Cap1 0, Cap2 250, Cap3 90 → Total 250. If all
                    ' three are zero, Total keeps its previous value.
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                '
                '
                .Item("PGR1").Total += .Item("56B").Total

                ' The PGR1 increment just before this runs even when nothing was captured, so a
                ' stale Total still reaches the tax base.
                .Item("56B").Exento = 0
                ' With Exento at 0, Gravado equals Total.
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
                '- - -
            End With
        Catch ex As System.Exception
            ' The exception is reported and swallowed.
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' R counterpart of p_56B on "56BR". The result is not added to PGR1 or PGR1R.
    ''' </summary>
    Public Function p_56B_R_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '
        '
        Try
            '================================================================================================================
            '   Percepciones
            '
            With mCONCEPTOS
                '
                If .Item("56BR").Cap1 Then
                    ' The first nonzero capture wins; with none, Total keeps its previous value.
                    .Item("56BR").Total = .Item("56BR").Cap1
                ElseIf .Item("56BR").Cap2 Then
                    .Item("56BR").Total = .Item("56BR").Cap2
                ElseIf .Item("56BR").Cap3 Then
                    .Item("56BR").Total = .Item("56BR").Cap3
                End If
                '
                '
                .Item("56BR").Exento = 0
                ' Fully taxable, because Exento is 0.
                .Item("56BR").Gravado = .Item("56BR").Total - .Item("56BR").Exento
                '- - -
            End With
        Catch ex As System.Exception
            ' The exception is reported and swallowed.
            MessageBox.Show("p_56B_R_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function




    '
    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    '
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        Dim objResfau85 As New CLS_IMPUESTOS
        ' objResfau85 holds the tax on the 30-day salary base alone. objResfau86 holds the tax on
        ' that base plus a monthly share of a bonus concept. The difference between their ISPT
        ' values is the extra tax attributed to the bonus. After each
        ' CalculoReglamento113SinSubsEmp_ call, the object's ISPT is read.
        Dim objResfau86 As New CLS_IMPUESTOS
        Dim objResfauISR As New CLS_IMPUESTOS
        Try
            '================================================================================================================
            '   Deducciones
            '
            With mCONCEPTOS
                Dim DiasMesCalculo As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                '
                Dim SdResfau852 As Double 'objResfau85.Sueldo
                Dim AguinaldoProporcional852 As Double
                Dim Integrado852 As Double
                Dim AguinaldoLey1852 As Double 'objResfau85.AguinaldoLey
                Dim ISPTTotal852 As Double 'objResfau85.ISPT
                Dim IsptporDia As Double
                Dim IsptporDia1138 As Double


                ' IsptPor45 collects the contributions of "31" and "31A" and is finally stored in
                ' "51B".
                Dim IsptPor45 As Double
                '
                SdResfau852 = mTRABAJADOR.SueldoDiario * 30
                IsptPor45 = 0

                ' The reference tax is computed once on SdResfau852 (SueldoDiario × 30; for
                ' example, 400 × 30 = 12000) and reused for both bonus concepts.
                objResfau85.CalculoReglamento113SinSubsEmp_(SdResfau852)
                '
                If .Item("31").Reglamento = 86 Then
                    ' Only concepts whose Reglamento equals 86 take part. For "31", the taxable
                    ' amount is its Total minus the Total of "EX31".
                    AguinaldoLey1852 = .Item("31").Total - .Item("EX31").Total
                    ' Converts the bonus into a monthly share by dividing by 365 and multiplying
                    ' by 30.4; for example, 6000 → 6000 / 365 × 30.4 ≈ 499.73.
                    AguinaldoProporcional852 = (AguinaldoLey1852 / 365) * 30.4
                    ' The integrated base is 12000 + 499.73 = 12499.73, which is taxed through
                    ' objResfau86.
                    Integrado852 = SdResfau852 + AguinaldoProporcional852
                    '
                    objResfau86.CalculoReglamento113SinSubsEmp_(Integrado852)
                    '
                    ISPTTotal852 = objResfau86.ISPT - objResfau85.ISPT
                    ' The guard avoids dividing by a zero monthly share; in that case nothing is
                    ' added.
                    If AguinaldoProporcional852 <> 0 Then
                        ' The extra tax per unit of monthly share; for example, a difference of
                        ' 100 / 499.73 ≈ 0.2001.
                        IsptporDia1138 = ISPTTotal852 / AguinaldoProporcional852
                        ' That rate is applied to the whole taxable bonus: 6000 × 0.2001 ≈ 1200.66
                        ' is added to IsptPor45.
                        IsptPor45 = IsptPor45 + (AguinaldoLey1852 * IsptporDia1138)
                    Else
                        IsptPor45 = IsptPor45 + 0
                    End If
                Else
                    IsptPor45 = IsptPor45 + 0
                End If
                '
                If .Item("31A").Reglamento = 86 Then
                    ' For "31A", the full Total is used as the bonus; no exempt concept is
                    ' subtracted here.
                    AguinaldoLey1852 = .Item("31A").Total
                    AguinaldoProporcional852 = (AguinaldoLey1852 / 365) * 30.4
                    ' The base is rebuilt from the same SdResfau852, and objResfau86 is
                    ' recalculated, so the "31" result does not leak into this step. Both
                    ' contributions add up in IsptPor45.
                    Integrado852 = SdResfau852 + AguinaldoProporcional852
                    '
                    objResfau86.CalculoReglamento113SinSubsEmp_(Integrado852)
                    '
                    ISPTTotal852 = objResfau86.ISPT - objResfau85.ISPT
                    If AguinaldoProporcional852 <> 0 Then
                        IsptporDia1138 = ISPTTotal852 / AguinaldoProporcional852
                        IsptPor45 = IsptPor45 + (AguinaldoLey1852 * IsptporDia1138)
                    Else
                        IsptPor45 = IsptPor45 + 0
                    End If
                Else
                    IsptPor45 = IsptPor45 + 0
                End If
                '

                'Agui Adic Compacta
                .Item("51B").Total = IsptPor45


            End With
        Catch ex As System.Exception
            ' "51B" is assigned last inside the Try, so any earlier failure leaves it with its
            ' previous Total. The message label differs from the method name.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function



    'tabla
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        '
        Try
            ' Per-period version: looks up tax and subsidy for PGR1 directly in the table named by
            ' mPERIODO.Tabla_Ispt, without any month accumulation. It is Overridable, so a derived
            ' class can replace it.
            With mTRABAJADOR
                '================================================================================================================
                '   Deducciones
                '
                With mCONCEPTOS
                    Dim BaseGravable As Double
                    Dim Impuesto As Double
                    Dim Credito As Double
                    Dim Suma As Double
                    ' PGR1 must already hold every taxable earning for the period, so earning
                    ' methods that add to it, such as p_50 and p_56B, must run before this one.
                    BaseGravable = .Item("PGR1").Total
                    '
                    Impuesto = 0
                    ' Both values start at zero, so a base of zero or less skips the table lookups
                    ' and gives IMP1 and CRED a Total of 0.
                    Credito = 0
                    '
                    If BaseGravable > 0 Then
                        '
                        Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
                        ' Both lookups use the trimmed table name. IMP1 and CRED are overwritten
                        ' on each run rather than added to.
                        Credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
                        '
                    End If
                    '
                    .Item("IMP1").Total = Impuesto
                    ' CRED is stored as the positive subsidy, and the net below subtracts it from
                    ' IMP1.
                    .Item("CRED").Total = Credito
                    '
                    Suma = .Item("IMP1").Total - .Item("CRED").Total
                    '
                    If Suma > 0 Then
                        ' A positive net goes wholly to "51", and "51A" is cleared. If the net is
                        ' exactly zero, neither branch runs and both keep their earlier totals.
                        .Item("51").Total = Suma
                        .Item("51A").Total = 0
                    ElseIf Suma < 0 Then
                        .Item("51").Total = 0
                        ' A negative net is divided by 15 and multiplied by DVIG − DAUS. Example:
                        ' Suma −120, DVIG 15, DAUS 3 → −120 / 15 × 12 = −96.
                        .Item("51A").Total = (Suma / 15) * (.Item("DVIG").Total - .Item("DAUS").Total)
                    End If
                    '
                    '-
                    If .Item("51").Capturado Then
                        ' A captured "51" clears "51A" and takes the first nonzero of Cap1–Cap3.
                        ' If all three are zero, "51" keeps its computed value.
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    '-
                    If .Item("51A").Capturado Then
                        ' This check comes after the one for "51". When both concepts are
                        ' captured, "51" is zeroed and "51A" takes its capture, so "51A" wins.
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                    '
                End With
            End With
        Catch ex As System.Exception
            ' The worker's Clave is included so the message identifies whose calculation failed.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart of d_51_ISPT_SegunTabla, working on PGR1R, IMP1R, CREDR, 51R and 51AR. Unlike
    ''' the plain version, a negative net is stored in 51AR as is, with no day scaling.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        '
        Try
            With mTRABAJADOR
                '================================================================================================================
                '   Deducciones
                '
                With mCONCEPTOS
                    Dim BaseGravable As Double
                    Dim Impuesto As Double
                    Dim Credito As Double
                    Dim Suma As Double
                    ' The base is read from PGR1R; the R earning methods in this class do not add
                    ' to it.
                    BaseGravable = .Item("PGR1R").Total
                    '
                    Impuesto = 0
                    ' A base of zero or less skips both lookups, so IMP1R and CREDR become 0.
                    Credito = 0
                    '
                    If BaseGravable > 0 Then
                        '
                        Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
                        Credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BaseGravable)
                        '
                    End If
                    '
                    .Item("IMP1R").Total = Impuesto
                    ' CREDR is subtracted from IMP1R to get the net.
                    .Item("CREDR").Total = Credito
                    '
                    Suma = .Item("IMP1R").Total - .Item("CREDR").Total
                    '
                    If Suma > 0 Then
                        ' A positive net goes to 51R and clears 51AR. A zero net leaves both
                        ' unchanged.
                        .Item("51R").Total = Suma
                        .Item("51AR").Total = 0
                    ElseIf Suma < 0 Then
                        .Item("51R").Total = 0
                        ' Stored unscaled; for example, −120 stays −120.
                        .Item("51AR").Total = Suma
                    End If
                    '
                    '-
                    If .Item("51R").Capturado Then
                        ' A captured 51R clears 51AR and takes the first nonzero capture.
                        .Item("51AR").Total = 0
                        If .Item("51R").Cap1 <> 0 Then
                            .Item("51R").Total = .Item("51R").Cap1
                        ElseIf .Item("51R").Cap2 <> 0 Then
                            .Item("51R").Total = .Item("51R").Cap2
                        ElseIf .Item("51R").Cap3 <> 0 Then
                            .Item("51R").Total = .Item("51R").Cap3
                        End If
                    End If
                    '-
                    If .Item("51AR").Capturado Then
                        ' Checked after 51R, so when both are captured, 51AR wins and 51R becomes
                        ' 0.
                        .Item("51R").Total = 0
                        If .Item("51AR").Cap1 <> 0 Then
                            .Item("51AR").Total = .Item("51AR").Cap1
                        ElseIf .Item("51AR").Cap2 <> 0 Then
                            .Item("51AR").Total = .Item("51AR").Cap2
                        ElseIf .Item("51AR").Cap3 <> 0 Then
                            .Item("51AR").Total = .Item("51AR").Cap3
                        End If
                    End If
                    '
                End With
            End With
        Catch ex As System.Exception
            ' Reports the failure with the worker's Clave and swallows it.
            MessageBox.Show("d_51_R_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function




    ''' <summary>
    ''' Projects the taxable base to a span of DiasProyeccion days, or uses the month-to-date total
    ''' at month end. It applies table 113 for tax and table 115 for subsidy. The results are then
    ''' either prorated back to this period's days or, at month end, reduced by what the month
    ''' already accumulated. The net goes to "51" or "51A", with captured overrides applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        '
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' All members are accessed with full prefixes, so the nested With blocks
                        ' do not change what any expression refers to.
                        With mANUALES
                            '================================================================================================================
                            '   Deducciones
                            '
                            Dim DiasProyecta As Double
                            ' DiasProyeccion, from gPARAMS02.DiasProyecta, is the projection span;
                            ' the local DiasProyecta is this period's day count. A zero span makes
                            ' the Double divisions below yield Infinity or NaN rather than raise
                            ' an exception.
                            Dim DiasProyeccion As Double = gPARAMS02.DiasProyecta
                            Dim BaseGravable As Double
                            Dim BaseGProyectada As Double
                            Dim LimInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim Subsidio As Double
                            Dim PorcExcedenteSuperior As Double
                            Dim ImpuestoSuperior As Double
                            Dim SumaAcumuladoSobreExced As Double
                            Dim SumaAcumuladoCuotaFija As Double
                            Dim Diferencia As Double
                            Dim Acumulado As Double
                            '
                            '------------ mod
                            DiasProyecta = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total
                            ' DiasProyecta, just above, adds this period's DVIG, DPEND, DVAC,
                            ' DIASC and SEPD. Acumulado adds only the monthly accumulations of
                            ' DVIG, DPEND and DVAC.
                            Acumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            ' The month's total days so far. It is used only to rescale a negative
                            ' "51A" at month end.
                            SumaAcumuladoCuotaFija = DiasProyecta + Acumulado
                            '
                            If mCONCEPTOS.Item("PGR1").Total > 0.0 Then
                                If mPERIODO.IsMesFin Then
                                    ' At month end, the base is the month's accumulated PGR1 plus
                                    ' this period's PGR1; for example, 8000 + 7000 = 15000. IIf
                                    ' evaluates both of its arguments before choosing.
                                    BaseGProyectada = IIf(DiasProyecta > 0, (mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total), 0)
                                Else
                                    ' Otherwise, the month's taxable income is spread per day and
                                    ' projected to DiasProyeccion days. Example: accumulated 0,
                                    ' PGR1 7000, DiasProyecta 15, span 30.4 → 7000 / 15 × 30.4 ≈
                                    ' 14186.67. When DiasProyecta is 0, the division still runs
                                    ' inside IIf but its result is discarded.
                                    BaseGProyectada = IIf(DiasProyecta > 0, (mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total) / DiasProyecta * DiasProyeccion, 0)
                                End If
                                '
                                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                    ' The first nonzero capture replaces both PGR1's Total and the
                                    ' projected base, so a captured base bypasses projection
                                    ' entirely.
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1").Total
                                ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1").Total
                                ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1").Total
                                End If
                                '
                                Dim objTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGProyectada)
                                ' Each table object is chosen by BaseGProyectada. Table 113
                                ' supplies the lower limit, fixed fee and rate for the tax, and
                                ' table 115's CuotaFija supplies the subsidy.
                                Dim objTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGProyectada)
                                Dim objTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGProyectada)
                                '
                                LimInferior = objTablaImpuestos113.LimiteInferior
                                CuotaFija = objTablaImpuestos113.CuotaFija
                                ' Excedente is stored as a percentage; for example, 20 becomes
                                ' 0.20.
                                Excedente = objTablaImpuestos113.Excedente / 100
                                '
                                ImpuestoSuperior = (BaseGProyectada - LimInferior) * Excedente + CuotaFija

                                ' ImpuestoSuperior, just above, is (base − LimiteInferior) × rate
                                ' + CuotaFija. For example, (14186.67 − 10000) × 0.20 + 1000 =
                                ' 1837.33. At month end, the tax already accumulated in IMP1 is
                                ' subtracted, which can produce a negative amount.
                                If mPERIODO.IsMesFin Then
                                    SumaAcumuladoSobreExced = ImpuestoSuperior - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    SumaAcumuladoSobreExced = ImpuestoSuperior
                                    ' Outside month end, the projected tax is prorated to this
                                    ' period's days: 1837.33 / 30.4 × 15 ≈ 906.58.
                                    SumaAcumuladoSobreExced = (SumaAcumuladoSobreExced / DiasProyeccion) * DiasProyecta
                                End If


                                ' Stored before the capture check so that a capture can replace
                                ' it.
                                mCONCEPTOS.Item("IMP1").Total = SumaAcumuladoSobreExced
                                '
                                'Checa Capturado
                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    ' Only applied when IMP1 is Capturado. Each Cap is tested as a
                                    ' Boolean, so the first nonzero value wins.
                                    If mCONCEPTOS.Item("IMP1").Cap1 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                    ElseIf mCONCEPTOS.Item("IMP1").Cap2 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                                    ElseIf mCONCEPTOS.Item("IMP1").Cap3 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                                    End If
                                End If
                                ' SUBS is always zeroed here, so it adds nothing to the net below.
                                mCONCEPTOS.Item("SUBS").Total = 0

                                ' The subsidy is the fixed amount in the table-115 row for the
                                ' projected base.
                                Subsidio = objTablaImpuestos115.CuotaFija

                                If mPERIODO.IsMesFin Then
                                    ' At month end, the subsidy already credited this month is
                                    ' subtracted.
                                    Subsidio = Subsidio - mANUALES.Item("CRED").AcumuladoMensual
                                Else
                                    ' Otherwise, it is prorated by DiasProyecta / DiasProyeccion,
                                    ' the same way as the tax.
                                    Subsidio = (Subsidio / DiasProyeccion) * DiasProyecta
                                End If

                                mCONCEPTOS.Item("CRED").Total = Subsidio
                                '
                                'Checa Capturado
                                If mCONCEPTOS.Item("CRED").Cap1 Then
                                    ' Unlike IMP1, CRED is not gated on Capturado: any nonzero Cap
                                    ' replaces the computed subsidy.
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                ElseIf mCONCEPTOS.Item("CRED").Cap2 Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                                ElseIf mCONCEPTOS.Item("CRED").Cap3 Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                                End If
                                '
                            Else
                                ' When PGR1 is zero or negative, all three concepts become 0. The
                                ' net is then 0, so "51" and "51A" keep their earlier totals.
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                            End If
                            '
                            '


                            Diferencia = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
                            '
                            If Diferencia > 0 Then
                                ' The net is IMP1 − (SUBS + CRED). A positive net goes to "51" and
                                ' clears "51A".
                                mCONCEPTOS.Item("51").Total = Diferencia
                                mCONCEPTOS.Item("51A").Total = 0
                            ElseIf Diferencia < 0 Then
                                mCONCEPTOS.Item("51").Total = 0
                                ' A negative net goes to "51A", and a net of zero leaves both
                                ' unchanged.
                                mCONCEPTOS.Item("51A").Total = Diferencia
                            End If
                            '------------------------------------------
                            If mCONCEPTOS.Item("IMP1").Total < 0 Then
                                ' A negative IMP1, possible at month end when the accumulated tax
                                ' exceeds the recalculated tax, is moved as a positive amount to
                                ' "800", and both 51 concepts are cleared. For example, −50 gives
                                ' "800" = 50. Otherwise "800" is not touched.
                                mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = 0
                            End If
                            '------------------------------------------
                            If mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total < 0 Then
                                ' At month end, a negative "51A" is rescaled by the month's days
                                ' over DiasProyeccion; for example, −200 / 30.4 × 30 ≈ −197.37.
                                ' VB's And evaluates both operands.
                                mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("51A").Total / DiasProyeccion) * SumaAcumuladoCuotaFija
                            End If
                            '-
                            If mCONCEPTOS.Item("51").Capturado Then
                                ' A captured "51" clears "51A" and takes the first nonzero
                                ' capture.
                                mCONCEPTOS.Item("51A").Total = 0
                                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                                End If
                            End If
                            '-
                            If mCONCEPTOS.Item("51A").Capturado Then
                                ' Checked last, so when both concepts are captured, "51A" wins and
                                ' "51" is zeroed.
                                mCONCEPTOS.Item("51").Total = 0
                                If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                                ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                                End If
                            End If
                            '
                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' The message label differs from the method name but includes the worker's Clave.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R counterpart of d_51_ISPT_, working on the R codes, with the same projection, tables and
    ''' capture rules. It has no step that moves a negative IMP1R to another concept.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        '
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            '================================================================================================================
                            '   Deducciones
                            '
                            Dim DiasProyecta As Double
                            Dim DiasProyeccion As Double = gPARAMS02.DiasProyecta
                            Dim BaseGravable As Double
                            Dim BaseGProyectada As Double
                            Dim LimInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim Subsidio As Double
                            Dim PorcExcedenteSuperior As Double
                            Dim ImpuestoSuperior As Double
                            Dim SumaAcumuladoSobreExced As Double
                            Dim SumaAcumuladoCuotaFija As Double
                            Dim Diferencia As Double
                            Dim Acumulado As Double
                            '
                            '------------ mod
                            DiasProyecta = mCONCEPTOS.Item("DVIGR").Total + mCONCEPTOS.Item("DPENDR").Total + mCONCEPTOS.Item("DVACR").Total + mCONCEPTOS.Item("DIASCR").Total + mCONCEPTOS.Item("SEPDR").Total
                            ' Accumulates DVIGR, DPENDR and DVACR only; DIASCR and SEPDR count in
                            ' DiasProyecta but not here.
                            Acumulado = mANUALES.Item("DVIGR").AcumuladoMensual + mANUALES.Item("DPENDR").AcumuladoMensual + mANUALES.Item("DVACR").AcumuladoMensual
                            'Acumuladomensual pueden ser 44 y 17
                            SumaAcumuladoCuotaFija = DiasProyecta + Acumulado
                            '
                            If mCONCEPTOS.Item("PGR1R").Total > 0.0 Then
                                If mPERIODO.IsMesFin Then
                                    ' Month end: accumulated PGR1R plus this period's amount, with
                                    ' no projection.
                                    BaseGProyectada = IIf(DiasProyecta > 0, (mANUALES.Item("PGR1R").AcumuladoMensual + mCONCEPTOS.Item("PGR1R").Total), 0)
                                Else
                                    ' Projected to DiasProyeccion days from this period's day
                                    ' count. A zero day count yields 0 through IIf.
                                    BaseGProyectada = IIf(DiasProyecta > 0, (mANUALES.Item("PGR1R").AcumuladoMensual + mCONCEPTOS.Item("PGR1R").Total) / DiasProyecta * DiasProyeccion, 0)
                                End If

                                '
                                If mCONCEPTOS.Item("PGR1R").Cap1 <> 0 Then
                                    ' The first nonzero capture replaces both PGR1R and the
                                    ' projected base.
                                    mCONCEPTOS.Item("PGR1R").Total = mCONCEPTOS.Item("PGR1R").Cap1
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1R").Total
                                ElseIf mCONCEPTOS.Item("PGR1R").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("PGR1R").Total = mCONCEPTOS.Item("PGR1R").Cap2
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1R").Total
                                ElseIf mCONCEPTOS.Item("PGR1R").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("PGR1R").Total = mCONCEPTOS.Item("PGR1R").Cap3
                                    BaseGProyectada = mCONCEPTOS.Item("PGR1R").Total
                                End If
                                '
                                Dim objTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGProyectada)
                                ' Rows are chosen by the projected base; table 113 drives the tax
                                ' and table 115 the subsidy.
                                Dim objTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGProyectada)
                                Dim objTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGProyectada)
                                '
                                LimInferior = objTablaImpuestos113.LimiteInferior
                                CuotaFija = objTablaImpuestos113.CuotaFija
                                ' Converts the percentage to a fraction.
                                Excedente = objTablaImpuestos113.Excedente / 100
                                '
                                ImpuestoSuperior = (BaseGProyectada - LimInferior) * Excedente + CuotaFija
                                '
                                If mPERIODO.IsMesFin Then
                                    ' Month end: the IMP1R already accumulated is subtracted from
                                    ' the recalculated tax.
                                    SumaAcumuladoSobreExced = ImpuestoSuperior - mANUALES.Item("IMP1R").AcumuladoMensual
                                Else
                                    SumaAcumuladoSobreExced = ImpuestoSuperior
                                    ' Otherwise, prorated to this period's days: tax /
                                    ' DiasProyeccion × DiasProyecta.
                                    SumaAcumuladoSobreExced = (SumaAcumuladoSobreExced / DiasProyeccion) * DiasProyecta


                                End If

                                ' Written before the capture check, so a capture can override it.
                                mCONCEPTOS.Item("IMP1R").Total = SumaAcumuladoSobreExced
                                '
                                'Checa Capturado
                                If mCONCEPTOS.Item("IMP1R").Capturado Then
                                    ' Applied only when Capturado; the first nonzero Cap wins.
                                    If mCONCEPTOS.Item("IMP1R").Cap1 Then
                                        mCONCEPTOS.Item("IMP1R").Total = mCONCEPTOS.Item("IMP1R").Cap1
                                    ElseIf mCONCEPTOS.Item("IMP1R").Cap2 Then
                                        mCONCEPTOS.Item("IMP1R").Total = mCONCEPTOS.Item("IMP1R").Cap2
                                    ElseIf mCONCEPTOS.Item("IMP1R").Cap3 Then
                                        mCONCEPTOS.Item("IMP1R").Total = mCONCEPTOS.Item("IMP1R").Cap3
                                    End If
                                End If
                                ' SUBSR is always zeroed, so only CREDR reduces the net.
                                mCONCEPTOS.Item("SUBSR").Total = 0

                                Subsidio = objTablaImpuestos115.CuotaFija
                                '
                                If mPERIODO.IsMesFin Then
                                    ' Month end: the subsidy already credited this month is
                                    ' subtracted.
                                    Subsidio = Subsidio - mANUALES.Item("CREDR").AcumuladoMensual
                                Else
                                    ' Otherwise, prorated the same way as the tax.
                                    Subsidio = (Subsidio / DiasProyeccion) * DiasProyecta
                                End If

                                mCONCEPTOS.Item("CREDR").Total = Subsidio
                                '
                                'Checa Capturado
                                If mCONCEPTOS.Item("CREDR").Cap1 Then
                                    ' Not gated on Capturado: any nonzero Cap replaces the
                                    ' computed CREDR.
                                    mCONCEPTOS.Item("CREDR").Total = mCONCEPTOS.Item("CREDR").Cap1
                                ElseIf mCONCEPTOS.Item("CREDR").Cap2 Then
                                    mCONCEPTOS.Item("CREDR").Total = mCONCEPTOS.Item("CREDR").Cap2
                                ElseIf mCONCEPTOS.Item("CREDR").Cap3 Then
                                    mCONCEPTOS.Item("CREDR").Total = mCONCEPTOS.Item("CREDR").Cap3
                                End If
                                '
                            Else
                                ' A non-positive PGR1R zeroes all three, so the net is 0 and 51R
                                ' and 51AR keep their earlier totals.
                                mCONCEPTOS.Item("IMP1R").Total = 0
                                mCONCEPTOS.Item("SUBSR").Total = 0
                                mCONCEPTOS.Item("CREDR").Total = 0
                            End If

                            Diferencia = mCONCEPTOS.Item("IMP1R").Total - (mCONCEPTOS.Item("SUBSR").Total + mCONCEPTOS.Item("CREDR").Total)
                            '
                            If Diferencia > 0 Then
                                ' A positive net goes to 51R and clears 51AR.
                                mCONCEPTOS.Item("51R").Total = Diferencia
                                mCONCEPTOS.Item("51AR").Total = 0
                            ElseIf Diferencia < 0 Then
                                mCONCEPTOS.Item("51R").Total = 0
                                ' A negative net goes to 51AR; a zero net changes neither.
                                mCONCEPTOS.Item("51AR").Total = Diferencia
                            End If

                            '------------------------------------------
                            If mPERIODO.IsMesFin And mCONCEPTOS.Item("51AR").Total < 0 Then
                                ' At month end, a negative 51AR is rescaled by the month's days
                                ' over DiasProyeccion.
                                mCONCEPTOS.Item("51AR").Total = (mCONCEPTOS.Item("51AR").Total / DiasProyeccion) * SumaAcumuladoCuotaFija
                            End If
                            '-
                            If mCONCEPTOS.Item("51R").Capturado Then
                                ' A captured 51R clears 51AR and takes the first nonzero capture.
                                mCONCEPTOS.Item("51AR").Total = 0
                                If mCONCEPTOS.Item("51R").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51R").Total = mCONCEPTOS.Item("51R").Cap1
                                ElseIf mCONCEPTOS.Item("51R").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51R").Total = mCONCEPTOS.Item("51R").Cap2
                                ElseIf mCONCEPTOS.Item("51R").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51R").Total = mCONCEPTOS.Item("51R").Cap3
                                End If
                            End If
                            '-
                            If mCONCEPTOS.Item("51AR").Capturado Then
                                ' Checked last, so 51AR wins when both are captured.
                                mCONCEPTOS.Item("51R").Total = 0
                                If mCONCEPTOS.Item("51AR").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51AR").Total = mCONCEPTOS.Item("51AR").Cap1
                                ElseIf mCONCEPTOS.Item("51AR").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51AR").Total = mCONCEPTOS.Item("51AR").Cap2
                                ElseIf mCONCEPTOS.Item("51AR").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51AR").Total = mCONCEPTOS.Item("51AR").Cap3
                                End If
                            End If
                            '
                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' Reports with the worker's Clave and swallows the exception.
            MessageBox.Show("d_51_R_ISPT_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A different projection: the current PGR1 is multiplied by the number of periods left in the
    ''' month and added to the month's accumulation. The remaining tax and subsidy are then spread
    ''' evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        '
        '
        '
        '
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            '================================================================================================================
                            '   Deducciones
                            '
                            Dim DiasProyecta As Integer
                            Dim BaseGravable As Double
                            Dim BaseGProyectada As Double
                            Dim LimInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim ImpuestoSuperior As Double
                            Dim SumaAcumuladoSobreExced As Double
                            '
                            DiasProyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            '
                            If DiasProyecta <= 0 Then DiasProyecta = 1
                            '
                            If mCONCEPTOS.Item("PGR1").Capturado Then
                                ' DiasProyecta, computed just above, counts the remaining periods
                                ' including the current one; for example, SecuenciasMes 4 and
                                ' SecuenciaActual 2 give 3. Values of zero or less are clamped to
                                ' 1, so the later divisions never divide by zero. A captured PGR1
                                ' takes Cap1 alone, even when it is zero, and is used directly as
                                ' the base.
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                BaseGProyectada = mCONCEPTOS.Item("PGR1").Total
                            Else
                                ' Example: PGR1 3000 × 3 remaining periods + 2500 accumulated =
                                ' 11500.
                                BaseGProyectada = (mCONCEPTOS.Item("PGR1").Total * DiasProyecta) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If
                            '
                            If mCONCEPTOS.Item("PGR1").Total > 0.0 Then
                                '
                                '-- Para ISR
                                Dim objTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGProyectada)
                                ' Table rows are chosen by the projected base; table 113 drives
                                ' the tax and table 115 the subsidy.
                                Dim objTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGProyectada)
                                Dim objTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGProyectada)

                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    ' A captured IMP1 takes Cap1 only, which is then still divided
                                    ' by the remaining periods below.
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                Else
                                    LimInferior = objTablaImpuestos113.LimiteInferior
                                    CuotaFija = objTablaImpuestos113.CuotaFija
                                    Excedente = objTablaImpuestos113.Excedente / 100
                                    ImpuestoSuperior = (BaseGProyectada - LimInferior) * Excedente + CuotaFija
                                    ' The month's tax minus the tax already withheld; for example,
                                    ' 1500 − 300 = 1200.
                                    mCONCEPTOS.Item("IMP1").Total = ImpuestoSuperior - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If mCONCEPTOS.Item("CRED").Capturado Then
                                    ' A captured CRED takes Cap1 only.
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                Else
                                    SumaAcumuladoSobreExced = objTablaImpuestos115.CuotaFija
                                    ' The table-115 subsidy minus the subsidy already credited
                                    ' this month.
                                    mCONCEPTOS.Item("CRED").Total = SumaAcumuladoSobreExced - mANUALES.Item("CRED").AcumuladoMensual
                                End If
                                '
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / DiasProyecta
                                ' IMP1 and CRED are both divided by the remaining periods; for
                                ' example, 1200 / 3 = 400 this period.
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / DiasProyecta
                            Else
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                                ' SUBS is zeroed only in this branch and is not part of the net
                                ' below.
                                mCONCEPTOS.Item("SUBS").Total = 0
                            End If
                            '
                            '
                            SumaAcumuladoSobreExced = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                            '
                            If SumaAcumuladoSobreExced > 0 Then
                                ' The net is IMP1 − CRED. A positive net goes to "51"; a zero net
                                ' leaves both 51 concepts unchanged.
                                mCONCEPTOS.Item("51").Total = SumaAcumuladoSobreExced
                                mCONCEPTOS.Item("51A").Total = 0
                            ElseIf SumaAcumuladoSobreExced < 0 Then
                                mCONCEPTOS.Item("51").Total = 0
                                ' A negative net goes to "51A" without any rescaling.
                                mCONCEPTOS.Item("51A").Total = SumaAcumuladoSobreExced
                            End If
                            '-

                            If mCONCEPTOS.Item("51").Capturado Then
                                ' The first nonzero capture wins. "51A" is cleared afterwards,
                                ' which gives the same result as the other methods.
                                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                                End If

                                mCONCEPTOS.Item("51A").Total = 0
                            End If
                            '-
                            If mCONCEPTOS.Item("51A").Capturado Then
                                If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                    ' The "51A" capture is applied after the "51" capture.
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                                ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                                End If

                                ' Zeroing "51" last makes "51A" win when both are captured.
                                mCONCEPTOS.Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' Reports with the worker's Clave and swallows the exception.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
