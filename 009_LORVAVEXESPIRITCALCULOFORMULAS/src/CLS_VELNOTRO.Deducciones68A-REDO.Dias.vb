' Per-concept payroll formulas: each method takes a worker, a period and the concept collection,
' and writes its result into that collection's entries rather than returning it. Most are
' pass-throughs that copy the captured amount Cap1 into Total when the concept is flagged
' Capturado. A few compute instead: hour and minute deductions from the daily wage, an overdraft
' from CLS_CONCEPTO.GetSobreGiro, cash rounding that moves cents out of TOTA into REDO and DEDU,
' and absence-day counts read from the global tables gdtFALTAS and gdtAUSENTISMOSc under the rules
' in gPARAMS02. Every method catches its own exceptions and shows them in a message box, so a
' failure leaves the collection partly updated and the caller continues.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_VELNOTRO : Implements I_FORMULARIO

    ''' <summary>
    ''' Pass-through pattern shared by most methods here: when the concept is flagged Capturado,
    ''' Total takes Cap1 unchanged; otherwise Total is not touched and keeps any earlier value,
    ''' because nothing resets it. Any exception, such as one from an Item lookup, only produces a
    ''' message box, and the function ends with its default return value.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same "69" entry as d_69_NotasConsumo_ with the same rule, so running either one,
    ''' or both in any order, gives the same Total.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "70": Total equals Cap1 only when captured.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "71D".
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "72".
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares the "73" entry and the same rule with d_73_CuotaEMME_.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares the "77" entry with d_77_HrsNoLaboradas_, which resets Total and computes it
    ''' differently, so the final Total of "77" depends on which of the two runs last.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado = True Then
                    .Item("77").Total = .Item("77").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "78".
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "78A".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "81".
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "84A".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Duplicates the "69" rule of d_69_DESCUENTO_TIENDA_.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Duplicates the "73" rule of d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc
                mTrab = mTRABAJADOR
                ' Total is reset to 0 before the capture check, so an uncaptured "77" ends at 0
                ' instead of keeping a stale amount.
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    ' Cap1 is read as hours and priced at an hourly rate of SueldoDiario / 8; for
                    ' example, SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = mTrab.SueldoDiario / 8 * .Item("77").Cap1
                    ' A nonzero Cap2 is taken as a direct amount and replaces the hour-based
                    ' result; for example, Cap1 3 with Cap2 100 ends at 100, not 150.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "85".
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "86".
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "87".
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Function d_89_DESCUENTO_HORAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Mtra As CLS_TRABAJADORc
                Mtra = mTRABAJADOR
                ' Despite their names, Horas and Minutos hold money amounts, and starting both at
                ' 0 makes an uncaptured concept total 0.
                Dim Horas, Minutos As Double
                Horas = 0 : Minutos = 0
                If .Item("89").Capturado = True Then
                    ' Cap1 counts hours at SueldoDiario / 8 per hour.
                    If .Item("89").Cap1 <> 0 Then Horas = Mtra.SueldoDiario / 8 * .Item("89").Cap1
                    ' Cap2 counts minutes at one sixtieth of the hourly rate, and the two parts
                    ' add up; for example, SueldoDiario 480, Cap1 2 and Cap2 30 give 120 + 30 =
                    ' 150.
                    If .Item("89").Cap2 <> 0 Then Minutos = (Mtra.SueldoDiario / 8) / 60 * .Item("89").Cap2
                End If
                ' Placed outside the capture check, so Total is always overwritten and becomes 0
                ' when "89" is not captured.
                .Item("89").Total = Horas + Minutos
                ' Mirrors the result into "RPGR1", so anything that reads RPGR1 must run after
                ' this method.
                .Item("RPGR1").Total = .Item("89").Total
            End With
        Catch ex As Exception
            MessageBox.Show("d_89_DESCUENTO_HORAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "90".
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through on "91".
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The overdraft is fetched for the trimmed worker key, the period's current
                ' sequence and the period key, and stored in Cap1 without any Capturado check, so
                ' a captured value is always replaced by the fetched one.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mXX, mAA As Double
            With mCONCEPTOS
                ' Rounding is applied only to workers whose payment type, trimmed and upper-cased,
                ' is "EFECTIVO"; for every other type REDO, TOTA and DEDU stay unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds midpoints to even, so 1234.50 becomes 1234
                    ' while 1235.50 becomes 1236.
                    mXX = Math.Round(.Item("TOTA").Total, 0)
                    ' The leftover is the original total minus the whole amount; it is negative
                    ' when TOTA rounded up, e.g. 1234.56 - 1235 = -0.44, and positive when it
                    ' rounded down, e.g. 1234.40 - 1234 = 0.40.
                    mAA = (.Item("TOTA").Total - mXX)
                    ' Rounding to cents removes the tiny fractional residue that the Double
                    ' subtraction can leave.
                    mAA = Math.Round(mAA, 2)

                    .Item("REDO").Total = mAA
                    .Item("TOTA").Total = mXX
                    ' Adds the leftover to DEDU, so net pay (TOTA) becomes whole while DEDU
                    ' absorbs the cents. With 1234.56, DEDU falls by 0.44 and TOTA becomes 1235. A
                    ' second call finds TOTA already whole, so it sets REDO to 0 and adds nothing
                    ' to DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for DAGU, copied from Cap1 only when captured.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for DPTU, copied from Cap1 only when captured.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim Z As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim q As CLS_PERIODO = mPERIODO

            Dim cantFaltas As Integer = 0 : Dim fi, ff As DateTime, rr As String = ""


            ' A captured value wins. Otherwise the count is derived from gdtFALTAS, and only when
            ' gPARAMS02.PagoVigencia is "NO"; under any other setting Total is left untouched.
            If Z.Item("DIASF").Capturado = True Then
                Z.Item("DIASF").Total = Z.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Cut-off type "A" counts absences between the period's cut-off dates; any
                    ' other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then : fi = q.FechaCorteInicial : ff = q.FechaCorteFinal
                    Else : fi = q.FechaInicial : ff = q.FechaFinal : End If

                    ' If the worker's last movement date falls inside the window, the window
                    ' starts there, so absences logged before that date are not counted.
                    If W.FechaUltimoMov >= fi And W.FechaUltimoMov <= ff Then fi = W.FechaUltimoMov

                    ' DataTable.Select filter: the worker key has single quotes doubled so that
                    ' the string literal stays intact, both dates are written as dd/MM/yyyy text,
                    ' and only rows with tipo 'F' match.
                    rr = "(cve146='" & W.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' Every matching row counts as one day, so duplicate rows for the same date
                    ' each add to the count.
                    cantFaltas = gdtFALTAS.Select(rr).Length
                    ' For payroll type "1" the count is capped at 6; for example, 8 matching rows
                    ' give 6, while other payroll types keep the full count.
                    If W.ClaveTipoNomina.Trim = "1" And cantFaltas > 6 Then cantFaltas = 6
                    ' The computed count is written to Cap1 as well as Total, so later reads of
                    ' Cap1 see it even though Capturado stays false.
                    Z.Item("DIASF").Cap1 = cantFaltas
                    Z.Item("DIASF").Total = cantFaltas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim Z As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim q As CLS_PERIODO = mPERIODO
            Dim cantFaltas As Integer = 0 : Dim fi, ff As DateTime, rr As String = ""

            ' Follows the same flow as c_DIASF_DiasFaltaInjustificada, except that there is no
            ' PagoVigencia gate, rows come from gdtAUSENTISMOSc with tipo 'PP', and there is no
            ' cap on the count.
            If Z.Item("DPXP").Capturado = True Then
                Z.Item("DPXP").Total = Z.Item("DPXP").Cap1
            Else

                ' Cut-off type "A" selects the cut-off dates; any other value selects the period
                ' dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then : fi = q.FechaCorteInicial : ff = q.FechaCorteFinal
                Else : fi = q.FechaInicial : ff = q.FechaFinal : End If

                ' Moves the window start up to the last movement date when that date lies inside
                ' the window.
                If W.FechaUltimoMov >= fi And W.FechaUltimoMov <= ff Then fi = W.FechaUltimoMov

                rr = "(cve146='" & W.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                cantFaltas = gdtAUSENTISMOSc.Select(rr).Length
                ' Cap1 and Total both receive the row count; a window with no matching rows writes
                ' 0.
                Z.Item("DPXP").Cap1 = cantFaltas
                Z.Item("DPXP").Total = cantFaltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
