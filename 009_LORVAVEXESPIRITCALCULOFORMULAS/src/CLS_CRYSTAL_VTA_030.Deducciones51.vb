' Computes a worker's tax deductions for one payroll run by reading and writing the Total, Cap1 to
' Cap3, Capturado, Exento, Gravado and Saldo fields of concepts, each looked up by a string code
' in the collection passed in. Most methods follow one pattern: they compute a Total, then let a
' captured amount replace it, either the first nonzero of Cap1, Cap2 and Cap3 or Cap1 alone. The
' methods share no state of their own, only the concept collection, so call order matters: 51F
' reads the 51J total, and the regulation 86 method zeroes totals that d_51_ISPT_SA_ writes. Every
' method catches its own exceptions and shows them in a message box, which leaves any totals
' already written in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.INVERT.COMUN
Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds the regular period tax: tax from table 113 (IMP1), subsidy from table 114 split into
    ''' SUBS and SUBN, and credit from table 115 (CRED). It then puts the net into 51 when positive
    ''' and into 51A otherwise. It is Overridable, so a derived class can replace the whole
    ''' calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The worker reference is kept outside the Try so that the Catch block can put the
        ' worker's Clave in the error message.
        Dim mT As CLS_TRABAJADORc
        mT = mTRABAJADOR
        Try
            With mCONCEPTOS
                Dim DiasMes As Double = gPARAMS02.DiasProyecta ' DIAS DEL MES
                ' This fixed value replaces the parameter read on the line above, so every
                ' projection to a month and back uses 30.4166 days.
                DiasMes = 30.4166


                ''---Inicio--------------
                Dim DiasTrab As Double = .Item("DNOM").Total + .Item("DPEND").Total
                ' This projects the period's taxable pay to a month. For example, 1500 over 15
                ' days gives 1500 / 15 * 30.4166 = 3041.66. With DiasTrab at zero the base is set to
                ' zero below.
                Dim base As Double = ((.Item("PGR1").Total / DiasTrab) * DiasMes)

                ' The first nonzero captured amount is written back into the PGR1 Total itself,
                ' not only into base. Other concepts that later read PGR1 therefore see the
                ' captured figure. No Capturado check is made here.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    base = ((.Item("PGR1").Total / DiasTrab) * DiasMes)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    base = ((.Item("PGR1").Total / DiasTrab) * DiasMes)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    base = ((.Item("PGR1").Total / DiasTrab) * DiasMes)
                End If
                ' With Double arithmetic, dividing by zero days gives infinity or NaN rather than
                ' an exception. This reset keeps the table lookups below working on a finite base.
                If DiasTrab = 0 Then base = 0


                '***************************************************************
                '***fecha 2017-12-12
                '***para calculo de impuesto hacer un ajuste a base imponible
                '***si esta asrgado algun concepto para modificar el total gravable
                '***el cual se debe calcular como donde variable base es importe gravable 
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(base)
                ' All three table rows are chosen by the same monthly base. Their limits and
                ' quotas are therefore monthly figures that must be scaled back to DiasTrab days.
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(base)
                '---Inicio----FECHA: Mayo 15, 2008------------****
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(base)
                '---Fin-------FECHA: Mayo 15, 2008------------****

                Dim LI113 As Double = Tabla113.LimiteInferior
                Dim CF113 As Double = Tabla113.CuotaFija
                ' Excedente is held as a percentage, so 10 becomes 0.10.
                Dim PE113 As Double = Tabla113.Excedente / 100
                ' Monthly tax is the excess over the lower limit times the rate, plus the fixed
                ' quota. For example, a base of 3041.66, a limit of 2000, a rate of 0.10 and a
                ' quota of 100 give 1041.66 * 0.10 + 100 = 204.17.
                Dim ISR As Double = ((base - LI113) * PE113) + CF113
                ' This scales the monthly tax back to the days worked. Continuing the example,
                ' 204.17 / 30.4166 * 15 is about 100.68.
                .Item("IMP1").Total = ISR / DiasMes * DiasTrab


                ' Unlike PGR1 and CRED, the IMP1 override applies only when the concept is flagged
                ' as captured.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If


                End If

            
                '***************************************************************

                Dim LI114 As Double = Tabla114.LimiteInferior
                Dim CF114 As Double = Tabla114.CuotaFija
                Dim PE114 As Double = Tabla114.Excedente / 100
                ' The subsidy multiplies the excess over the table 114 limit by both the table 113
                ' rate and the table 114 rate, adds the table 114 quota, and then applies
                ' gPARAMS02.FactorSubcidio.
                Dim SUBS_ As Double = (((((base - LI114) * PE113) * PE114) + CF114) * gPARAMS02.FactorSubcidio) ' OJO INTEGRACION 2010

                .Item("SUBS").Total = SUBS_ / DiasMes * DiasTrab
                ' SUBN holds the part of the same amount that the factor leaves out. With a factor
                ' of 1 it is zero, and with 0.5 it equals SUBS.
                .Item("SUBN").Total = (((((base - LI114) * PE113) * PE114) + CF114) - SUBS_) / DiasMes * DiasTrab

                ' Only the fixed quota of the table 115 row is used. It is prorated to the days
                ' worked in the same way as IMP1.
                Dim Cred As Double = Tabla115.CuotaFija
                .Item("CRED").Total = Cred / DiasMes * DiasTrab
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' SUBS and CRED are both subtracted from the tax, but SUBN is not. For example,
                ' IMP1 100, SUBS 30 and CRED 20 give 51 = 50 and 51A = 0, while IMP1 40 gives 51 =
                ' 0 and 51A = -10.
                Dim RES As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If RES > 0 Then
                    .Item("51").Total = RES
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = RES
                End If



                ' Overriding 51 does not touch 51A. After a capture, both can hold nonzero
                ' amounts.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' 51A can be overridden even when Capturado is off, because any nonzero Cap value
                ' is enough.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            ' Reading mT.Clave here will itself throw if the worker reference was Nothing.
            MessageBox.Show("d_51_ISPT_SA_ (" & mT.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Taxes the amounts of concepts 30, 21 and 29 that use regulation 86, with a marginal rate.
    ''' The method takes the tax on one month of salary plus a monthly share of the amount,
    ''' subtracts the tax on the salary alone, and applies the resulting rate to the whole amount.
    ''' The sum goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Impuesto_30_bis As Double
        Dim Impuesto_21 As Double
        Dim Impuesto_29 As Double

        Dim SueldoMes As Double
        Dim DiasTrabajados As Integer

        ' A separate tax object is kept for the salary-only figure so that its ISPT can be
        ' subtracted from each extraordinary calculation below.
        Dim ImpuestoObjNormal As New CLS_IMPUESTOS
        Dim ImpuestoObjExtraordinario As New CLS_IMPUESTOS
        Dim ImpuestoObjOtros As New CLS_IMPUESTOS
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS



            With Conceptos

                Impuesto_29 = 0
                Impuesto_30_bis = 0
                Impuesto_21 = 0
                ' The month is fixed at 30 days here, whatever the period's actual length.
                DiasTrabajados = 30

                SueldoMes = mTRABAJADOR.SueldoDiario * DiasTrabajados

                'Reglamento para ordinario
                'Primer paso calculo ordinario
                ImpuestoObjNormal.CalculoReglamento113SinSubsEmp_(SueldoMes)

                ' Any regulation other than 86 leaves concept 30 out of the sum.
                If .Item("30").Reglamento = 86 Then

                    If .Item("51B").Capturado = True Then
                        ' A captured 51B supplies the concept 30 amount from Cap1 only. The later
                        ' 51B assignment also uses this Cap1 directly.
                        Impuesto_30_bis = .Item("51B").Cap1
                    Else
                        Dim IMP51_30 As Double
                        Dim DiasProporcionales As Double
                        Dim TotalMasPorporcional As Double
                        Dim Impuesto_30N As Double
                        Dim ProporcionalImpuesto As Double

                        ' Only the taxable part counts, meaning the total less its exempt amount.
                        IMP51_30 = .Item("30").Total - .Item("EX30").Total

                        ' Despite its name, this is a money amount: the monthly share of the
                        ' yearly amount. For example, 12000 / 365 * 30 = 986.30.
                        DiasProporcionales = (IMP51_30 / 365) * DiasTrabajados

                        TotalMasPorporcional = SueldoMes + DiasProporcionales

                        ImpuestoObjExtraordinario.CalculoReglamento113SinSubsEmp_(TotalMasPorporcional)

                        ' This is the extra tax caused by adding the monthly share on top of the
                        ' salary.
                        Impuesto_30N = ImpuestoObjExtraordinario.ISPT - ImpuestoObjNormal.ISPT

                        If DiasProporcionales <> 0 Then
                            ' The extra tax per unit of monthly share is applied to the full
                            ' taxable amount. For example, 200 / 986.30 = 0.2028, and 0.2028 *
                            ' 12000 gives about 2433.
                            ProporcionalImpuesto = Impuesto_30N / DiasProporcionales
                            Impuesto_30_bis = (IMP51_30 * ProporcionalImpuesto)
                        Else
                            Impuesto_30_bis = 0
                        End If

                        ' When 890Z or 590Z is captured with a nonzero Cap1, the concept 30 tax is
                        ' dropped.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            Impuesto_30_bis = 0
                        End If
                    End If

                Else
                    Impuesto_30_bis = 0
                End If

                '************************************************************

                If .Item("21").Reglamento = 86 Then
                    Dim IMP51_21 As Double
                    Dim DiasProporcionales As Double
                    Dim TotalMasPorporcional As Double
                    Dim Impuesto_21N As Double
                    Dim ProporcionalImpuesto21 As Double

                    ' Concept 21 follows the same marginal method as concept 30. It has no capture
                    ' check of its own.
                    IMP51_21 = .Item("21").Total - .Item("EX21").Total

                    DiasProporcionales = (IMP51_21 / 365) * DiasTrabajados

                    TotalMasPorporcional = SueldoMes + DiasProporcionales

                    ' This object is reused for concept 29 below. Its ISPT is overwritten there,
                    ' which is harmless only because Impuesto_21 has already been taken from it.
                    ImpuestoObjOtros.CalculoReglamento113SinSubsEmp_(TotalMasPorporcional)

                    Impuesto_21N = ImpuestoObjOtros.ISPT - ImpuestoObjNormal.ISPT

                    If DiasProporcionales <> 0 Then
                        ProporcionalImpuesto21 = Impuesto_21N / DiasProporcionales
                        Impuesto_21 = (IMP51_21 * ProporcionalImpuesto21)
                    Else
                        Impuesto_21 = 0
                    End If


                Else
                    Impuesto_21 = 0
                End If
                '************************************************************

                If .Item("29").Reglamento = 86 Then
                    Dim IMP51_29 As Double
                    Dim DiasProporcionales As Double
                    Dim TotalMasPorporcional As Double
                    Dim Impuesto_29N As Double
                    Dim ProporcionalImpuesto29 As Double

                    ' The concept 29 amount is taken in full, with no exempt part subtracted.
                    IMP51_29 = .Item("29").Total

                    DiasProporcionales = (IMP51_29 / 365) * DiasTrabajados

                    TotalMasPorporcional = SueldoMes + DiasProporcionales

                    ImpuestoObjOtros.CalculoReglamento113SinSubsEmp_(TotalMasPorporcional)

                    Impuesto_29N = ImpuestoObjOtros.ISPT - ImpuestoObjNormal.ISPT

                    If DiasProporcionales <> 0 Then
                        ProporcionalImpuesto29 = Impuesto_29N / DiasProporcionales
                        Impuesto_29 = (IMP51_29 * ProporcionalImpuesto29)
                    Else
                        Impuesto_29 = 0
                    End If

                Else
                    Impuesto_29 = 0
                End If

                '************************************************************
                'AJUSTE DE ISPT IMPORTE TOTAL
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' A negative sum of the three parts is floored at zero. A captured value,
                    ' however, is used as it is.
                    .Item("51B").Total = Impuesto_30_bis + Impuesto_21 + Impuesto_29

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If


                ' In a period marked special but not special 2, the regular tax concepts are
                ' zeroed. This zeroing lasts only if d_51_ISPT_SA_ does not run afterward and
                ' write them again.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_030.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    'd_51xx
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Sets 51C either from a captured amount or from the PGR3 total times the worker's
        ' effective monthly tax rate. A negative result is moved to concept 800.
        Dim Dias As Integer
        Dim SueldoMes As Double
        Dim TasaMensual As Double = 0
        Dim AjusteSaldoFiscal As Double
        Dim ImpuestoObj As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS("51C")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        ' A captured concept whose three Cap values are all zero ends up with a
                        ' total of 0.
                        .Total = 0
                    End If
                Else
                    ' The month length is the real number of days in the month of the period's
                    ' start date, for example 28 or 31.
                    Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMes = mTRABAJADOR.SueldoDiario * Dias
                    ImpuestoObj.CalculoReglamento113SinSubsEmp_(SueldoMes)
                    ' The effective rate is the tax divided by the salary. A zero daily salary
                    ' makes the divisor zero, which in Double arithmetic gives NaN or infinity
                    ' rather than an exception.
                    TasaMensual = ImpuestoObj.ISPT / SueldoMes
                    AjusteSaldoFiscal = (mCONCEPTOS("PGR3").Total * TasaMensual)
                    ' A negative adjustment is posted to 800 as a positive amount, and 51C gets
                    ' zero. For example, a PGR3 total of -1000 at a rate of 0.10 sets 800 to 100.
                    If AjusteSaldoFiscal < 0 Then
                        mCONCEPTOS("800").Total = AjusteSaldoFiscal * -1
                        .Total = 0
                    Else
                        .Total = AjusteSaldoFiscal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes a captured annual adjustment entered on 51D by its sign. A negative Cap1 becomes a
    ''' positive 890Z total and a positive Cap1 becomes the 590Z total, so -500 sets 890Z to 500.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then


                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then

                            mCONCEPTOS("890Z").Total = .Cap1 * -1

                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1

                        End If
                    End If

                    ' 51D is fully cleared and uncaptured once its value has been moved. A second
                    ' call in the same run then finds nothing to post, and 51D itself adds no
                    ' amount.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a nonzero captured amount changes 51B. Otherwise the existing total, such as the one
    ''' from the regulation 86 calculation, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or else draws 51C from the worker's pending balances, one
    ''' installment per balance record.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CS As CLS_SALDOS
            Dim TotalGravado As Double


            'CASO AJUSTE SE QUITE CREDITO AL SALARIO POR QUE YA NO LO REBASA en aguinaldo asimilado

            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51C").Capturado = True Then
                    If .Item("51C").Cap1 <> 0 Then

                        .Item("51C").Total = .Item("51C").Cap1

                    Else

                        ' A captured concept with a zero Cap1 is forced to 0, even if Cap2 or Cap3
                        ' holds a value.
                        .Item("51C").Total = 0
                    End If
                ElseIf (Not mSALDOS Is Nothing) Then
                    ' This branch is reached only when 51C is not captured and a balance
                    ' collection was supplied.
                    For Each CS In mSALDOS
                        If CS.ClaveConcepto = "51C" Then
                            ' The remaining balance is the amount left after this period's
                            ' installment.
                            TotalGravado = CS.Saldo - CS.Descuento
                            With mCONCEPTOS("51C")
                                ' A positive remainder takes the installment; otherwise the whole
                                ' remaining balance is taken. For example, balance 300 and
                                ' installment 100 add 100 and leave 200, while balance 80 and
                                ' installment 100 add 80 and leave 0. The += adds to any total
                                ' already present.
                                .Total += IIf(TotalGravado > 0, CS.Descuento, CS.Saldo)
                                ' Each matching record overwrites the concept's Saldo, so with
                                ' several 51C records only the last remainder stays.
                                mCONCEPTOS("51C").Saldo = IIf(TotalGravado > 0, TotalGravado, 0)
                            End With
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a nonzero captured amount changes 51E. Otherwise its total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 even when it is zero. Whether captured or not, Exento and Gravado
    ''' are cleared, so the concept adds nothing to exempt or taxable amounts.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51C uses the same captured-Cap1 rule, with Exento and Gravado cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51C").Capturado = True Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51D uses the same captured-Cap1 rule, with Exento and Gravado cleared.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51D").Capturado = True Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51E uses the same captured-Cap1 rule, with Exento and Gravado cleared.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51E").Capturado = True Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is always ten percent of the 01A total, for example 5000 gives 500. There is no capture
    ''' check, so any captured amount is overwritten.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim valor15 As Double
                valor15 = .Item("01A").Total * (10 / 100)
                .Item("51G").Total = valor15
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51H uses the same captured-Cap1 rule, with Exento and Gravado cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51H").Capturado = True Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51I uses the same captured-Cap1 rule, with Exento and Gravado cleared.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51I").Capturado = True Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                If .Item("51J").Capturado = True Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is stored as a negative amount, 16 percent of 01A.
                    ' For example, 01A = 5000 gives -800.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                If .Item("51F").Capturado = True Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' This reads the 51J total, so 51J must already be set. Two thirds of it with
                    ' the sign flipped turns -800 into 533.33.
                    .Item("51F").Total = ((.Item("51J").Total / 3) * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
