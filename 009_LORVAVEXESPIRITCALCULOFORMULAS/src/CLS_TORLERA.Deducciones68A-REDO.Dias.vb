' Computes payroll deduction ("D") and accumulator ("C") concept totals for one worker and one
' period by writing into the shared concept collection passed in, keyed by concept code. Most
' methods copy the captured amount Cap1 into Total when the concept was captured. A few derive the
' total from the worker's daily wage, from an overdraft lookup, or by counting rows in global
' absence tables. Every method takes the same three arguments, changes mCONCEPTOS in place and
' shows any exception in a message box rather than raising it. Order matters where one method
' reads a Total written elsewhere, as the rounding step does with TOTA and DEDU.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<< CONCEPTOS "D" >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Template shared by the simple formulas below: Total is written only when Capturado is
        ' True, so a concept that was not captured keeps whatever Total it already held rather
        ' than being reset to zero. None of these functions assigns a return value, so a caller
        ' always receives Nothing.
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("68A").Capturado = True Then
                    'formula
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            ' The method name is prefixed so the dialog identifies which formula failed; after the
            ' message the function simply ends, leaving any Totals already written in place, and
            ' the calculation run continues.
            Dim s As String = "d_68A_DESCUENTO_DENTISTA_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Reads and writes the same concept code 69 as d_69_NotasConsumo_; both copy Cap1, so calling
    ''' either or both gives the same Total.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("69").Capturado = True Then
                    'formula
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_69_DESCUENTO_TIENDA_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("70").Capturado = True Then
                    'formula
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_70_SEGURO_AUTOMOVIL_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("71D").Capturado = True Then
                    'formula
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_71D_DESCUENTO_CALZADO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("72").Capturado = True Then
                    'formula
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Shares concept code 73 with d_73_CuotaEMME_, whose body is identical, so the result does not
    ''' depend on which of the two is called.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("73").Capturado = True Then
                    'formula
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("74").Capturado = True Then
                    'formula
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_74_UNIFORMES_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("75").Capturado = True Then
                    'formula
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_75_DESCUENTOS_COMEDOR_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Shares concept code 77 with d_77_HrsNoLaboradas_, which does not behave the same way: that
    ''' method first zeroes Total and may compute it from the wage. When both run, the later one
    ''' decides Total. For example, if 77 is not captured, calling this method leaves Total
    ''' unchanged, while calling the other sets it to 0.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("77").Capturado = True Then
                    'formula
                    .Item("77").Total = .Item("77").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("78").Capturado = True Then
                    'formula
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_78_ESTACIONAMIENTO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("78A").Capturado = True Then
                    'formula
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("79").Capturado = True Then
                    'formula
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_79_AGUINALDO_SINDICATO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("80").Capturado = True Then
                    'formula
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("81").Capturado = True Then
                    'formula
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_81_MULTA_SINDICAL_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("82").Capturado = True Then
                    'formula
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("83").Capturado = True Then
                    'formula
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("84").Capturado = True Then
                    'formula
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_84_DUPLICADO_GAFETE_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("84A").Capturado = True Then
                    'formula
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_84A_LITE_SUPPORT_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("69").Capturado = True Then
                    'formula
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_69_NotasConsumo_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("73").Capturado = True Then
                    'formula
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_73_CuotaEMME_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the simple template, Total is cleared to 0 up front, so a concept that was not
    ''' captured ends at zero rather than keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                .Item("77").Total = 0
                'formula
                If .Item("77").Capturado = True Then
                    ' Cap1 is taken as a count of hours priced at SueldoDiario / 8 per hour. With
                    ' SueldoDiario 400 and Cap1 3, the hourly rate is 50 and Total becomes 150.
                    If Not .Item("77").Cap1 = 0 Then
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' Checked after the hours branch, so a non-zero Cap2 replaces the wage-based
                    ' amount outright as a fixed total. With Cap1 3 and Cap2 200, Total ends at
                    ' 200, whatever the wage is.
                    If Not .Item("77").Cap2 = 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_77_HrsNoLaboradas_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("85").Capturado = True Then
                    'formula
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_85_ReposicionTarjetaVales_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("86").Capturado = True Then
                    'formula
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_86_ReposicionTarjetaNomina_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("87").Capturado = True Then
                    'formula
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_87_FONDO_FIJO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_89_DESCUENTO_HORAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                Dim TotalHRS As Double = 0
                ' Two partial amounts start at zero so that a missing hours or minutes capture
                ' simply adds nothing to the sum.
                Dim TotalMinutos As Double = 0
                'Total la formula SIMPLE
                If .Item("89").Capturado = True Then
                    'formula
                    If Not .Item("89").Cap1 = 0 Then
                        ' Hours part: Cap1 hours multiplied by the hourly rate, which is the daily
                        ' wage over an eight-hour day.
                        TotalHRS = (mTRABAJADOR.SueldoDiario / 8) * .Item("89").Cap1
                    End If
                    If Not .Item("89").Cap2 = 0 Then
                        ' Minutes part: the hourly rate divided by 60 gives a per-minute rate.
                        ' With SueldoDiario 480, the hour costs 60 and the minute costs 1, so Cap1
                        ' 2 and Cap2 30 give 120 + 30 = 150.
                        TotalMinutos = ((mTRABAJADOR.SueldoDiario / 8) / 60) * .Item("89").Cap2
                    End If
                End If
                ' Assigned outside the Capturado test, so an uncaptured concept 89 is always reset
                ' to 0 instead of keeping an older Total.
                .Item("89").Total = TotalHRS + TotalMinutos

                ' RPGR1 receives a copy of the result on every call. It therefore always equals
                ' concept 89's Total after this method, including the zero case.
                .Item("RPGR1").Total = .Item("89").Total
            End With
        Catch ex As Exception
            Dim s As String = "d_89_DESCUENTO_HORAS_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("90").Capturado = True Then
                    'formula
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'variables
                'Total la formula SIMPLE
                If .Item("91").Capturado = True Then
                    'formula
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is refreshed on every run from CLS_CONCEPTO.GetSobreGiro, using the trimmed
                ' worker key, the period's current sequence and the period key. Capturado is not
                ' consulted, so any manually captured value for 99 is replaced.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' Total mirrors the amount just fetched, so 99 reflects the lookup result
                ' directly.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            Dim s As String = "d_99_SobreGiro_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only to workers whose trimmed, upper-cased payment type is
                ' EFECTIVO; for every other payment type, TOTA, REDO and DEDU are left untouched.
                ' This step reads TOTA and DEDU, so it has to run after those totals are computed.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round to zero decimals uses .NET's default round-half-to-even rule. A
                    ' total of 1234.5 becomes 1234, while 1235.5 becomes 1236.
                    Dim MyTotalA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder is the original total minus the rounded one and can be
                    ' negative. For a TOTA of 1234.56, MyTotalA is 1235 and the remainder is
                    ' -0.44.
                    Dim MyTotalR As Double = .Item("TOTA").Total - MyTotalA
                    ' Rounded to cents to drop binary floating-point residue from the subtraction,
                    ' so REDO holds a clean value such as -0.44 instead of -0.4399999.
                    MyTotalR = Math.Round(MyTotalR, 2)
                    .Item("REDO").Total = MyTotalR
                    .Item("TOTA").Total = MyTotalA
                    ' The remainder is added to deductions so the whole amount stays consistent. A
                    ' remainder of -0.44 lowers DEDU by 0.44 as TOTA rises to 1235. A TOTA of
                    ' 1234.30 gives a remainder of 0.30, which raises DEDU by 0.30 as TOTA drops
                    ' to 1234. A second call finds TOTA already whole, computes a remainder of 0,
                    ' and leaves all three totals unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            Dim s As String = "d_REDO_REDONDEO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ' <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<< CUMULOS "C" >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
#Region "CALCULO DE CUMULOS"
    ''' <summary>
    ''' Accumulator for concept DAGU that follows the simple template: Cap1 is copied into Total
    ''' only when the concept was captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "c_DAGU_DIAS_AGUINALDO_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept DPTU; if it was not captured, Total is left as it was.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            Dim s As String = "c_DPTU_DIAS_PTU_ : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' A captured value always wins. Otherwise, provided parameter PagoVigencia is "NO", the day
    ''' count comes from the global gdtFALTAS table of unjustified absences. Being Overridable, a
    ''' derived class can replace this whole rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim I As Integer = 0
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' For any PagoVigencia value other than "NO", an uncaptured DIASF is not
                    ' computed here, and both Cap1 and Total keep their previous values.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim SQL As String, dFechaIni As Date, dFechaFin As Date
                        ' TipoCorteAusentismo "A" counts absences within the period's cut-off
                        ' window; any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFechaIni = mPERIODO.FechaCorteInicial
                            dFechaFin = mPERIODO.FechaCorteFinal
                        Else
                            dFechaIni = mPERIODO.FechaInicial
                            dFechaFin = mPERIODO.FechaFinal
                        End If
                        ' When the worker's last movement date falls inside the window, counting
                        ' starts from that date. For a window from the 1st to the 15th and a
                        ' movement on the 10th, only absences from the 10th to the 15th are
                        ' counted. The non-short-circuit And evaluates both comparisons, which is
                        ' harmless here.
                        If mTRABAJADOR.FechaUltimoMov >= dFechaIni And mTRABAJADOR.FechaUltimoMov <= dFechaFin Then
                            dFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Filter expression for DataTable.Select: apostrophes in the worker key
                        ' are doubled so they stay inside the quoted literal, the dates are
                        ' written as dd/MM/yyyy text in quotes, and only rows of type F are
                        ' matched.
                        SQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                        ' The result is the number of matching rows, not a sum of any column, so
                        ' each absence row counts as one day.
                        I = gdtFALTAS.Select(SQL).Length
                        ' For payroll type "1" the count is capped at 6. Eight matching rows yield
                        ' 6, while four rows stay 4.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                            I = 6
                        End If
                        ' The computed count is stored in Cap1 as well as Total, so later code
                        ' reading Cap1 sees the same figure as a captured value would provide.
                        .Item("DIASF").Cap1 = I
                        .Item("DIASF").Total = I
                    End If
                End If
            End With
        Catch ex As Exception
            Dim s As String = "c_DIASF_DiasFaltaInjustificada: " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
    ''' <summary>
    ''' Same window and last-movement rules as the unjustified-absence count, with three
    ''' differences. It has no PagoVigencia gate, so an uncaptured DPXP is always recomputed. It
    ''' reads gdtAUSENTISMOSc instead of gdtFALTAS. It applies no cap for any payroll type.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim I As Integer = 0
                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim SQL As String, dFechaIni As Date, dFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaIni = mPERIODO.FechaCorteInicial
                        dFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        dFechaIni = mPERIODO.FechaInicial
                        dFechaFin = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= dFechaIni And mTRABAJADOR.FechaUltimoMov <= dFechaFin Then
                        dFechaIni = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Filter matches rows of type PP for this worker within the chosen dates,
                    ' escaping apostrophes and formatting dates exactly as the unjustified-absence
                    ' filter does.
                    SQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    I = gdtAUSENTISMOSc.Select(SQL).Length
                    ' As with DIASF, the row count is written to both Cap1 and Total, so each
                    ' matching record counts as one day.
                    .Item("DPXP").Cap1 = I
                    .Item("DPXP").Total = I
                End If
            End With
        Catch ex As Exception
            Dim s As String = "c_DPXP_DiasPermisoPaternidad : " & ex.Message
            MessageBox.Show(s)
        End Try
    End Function
#End Region
End Class
