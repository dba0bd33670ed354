' Calculates payroll concept amounts for one worker and one period by writing Total, Cap1, Exento
' and Gravado into entries of a concept collection looked up by code. Most methods follow one
' pattern: a captured concept takes its days from Cap1 and multiplies them by the worker's daily
' salary, or takes a direct amount from Cap2. An uncaptured concept takes its days from a
' companion day-count entry in the same collection. Several methods also write those companion
' entries, and p_02_SeptimoDia adds to DNOM with +=, so call order matters: p_01_Sueldo assigns
' DNOM and must run before p_02_SeptimoDia. Every method catches its own exceptions and shows them
' in a message box instead of passing them to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Inside p_05_DiasPendientes this name refers to that method's Operacion parameter, because
    ''' Visual Basic names ignore case and a parameter hides a field of the same name.
    ''' </summary>
    Private OPERACION As String

    ''' <summary>
    ''' Fills concept 01 using the first case that applies. A captured 01 uses Cap1 days, then a
    ''' Cap2 amount, then zero. A captured DVIG supplies the days. Otherwise a kardex-based vigencia
    ''' formula is used in mode "N", with days × salary as the fallback. Example: SueldoDiario 300
    ''' and a captured Cap1 of 7 give Total 2100 and DNOM.Total 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) _
                              As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEPTOS_f As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_f As CLS_PERIODO
            mTRAB = mTRABAJADOR
            mCONCEPTOS_f = mCONCEPTOS
            mPERIODO_f = mPERIODO

            'buscar la vigencias de los sueldos, iniciar mientra aqui se encuntran vigentes

            If mCONCEPTOS_f.Item("01").Capturado Then
                ' Cap1 wins over Cap2 when both are filled, so an amount in Cap2 is ignored
                ' whenever a day count is present.
                If mCONCEPTOS_f.Item("01").Cap1 <> 0 Then
                    'Capturado por dias nominales
                    mCONCEPTOS_f.Item("DNOM").Total = mCONCEPTOS_f.Item("01").Cap1
                    ' DNOM is assigned, not added to, just before this line; p_02_SeptimoDia later
                    ' adds its own days to it.
                    mCONCEPTOS_f.Item("01").Total = mTRAB.SueldoDiario * mCONCEPTOS_f.Item("01").Cap1
                ElseIf mCONCEPTOS_f.Item("01").Cap2 <> 0 Then
                    'Capturado en el campo 2 (Importe).
                    mCONCEPTOS_f.Item("01").Total = mCONCEPTOS_f.Item("01").Cap2
                Else
                    'Capturado en cero
                    mCONCEPTOS_f.Item("01").Total = 0
                End If
            ElseIf mCONCEPTOS_f.Item("DVIG").Capturado Then
                'Capturado por dias vigentes
                '   1). Primeramente el concepto DVIG
                mCONCEPTOS_f.Item("01").Cap1 = mCONCEPTOS_f.Item("DVIG").Total
                ' Cap1 is overwritten with DVIG's total before multiplying, so the stored day
                ' count matches the days that were paid.
                mCONCEPTOS_f.Item("01").Total = mTRAB.SueldoDiario * mCONCEPTOS_f.Item("01").Cap1
            Else
                ' Cap1 is set from DVIG before the mode test, so it holds the DVIG day count on
                ' both inner paths, even when the vigencia formula supplies the total.
                mCONCEPTOS_f.Item("01").Cap1 = mCONCEPTOS_f.Item("DVIG").Total

                'formula especial con sueldos
                mTRAB.LoadKardexBasico()

                ' The worker's kardex must already be loaded by the call above, because this check
                ' and the vigencia calculation both work from the worker's movement history for
                ' the company and payroll type.
                Dim int_indicador = mTRAB.GetValidaSueldosVigenciaMovimiento(mTRAB.ClaveCompania.Trim, mPERIODO_f.TipoNomina.ToString.Trim)

                'si aplica la formula, si no aplicó no entrara
                If int_indicador And modo = "N" Then

                    ' The worker object is passed to its own method, and the result is read back
                    ' from its vig_sueldo_diario property; that value becomes the whole 01 total
                    ' without being multiplied by Cap1.
                    mTRAB.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRAB, mPERIODO_f.TipoNomina.ToString.Trim)
                    mCONCEPTOS_f.Item("01").Total = mTRAB.vig_sueldo_diario

                Else

                    '   2). Pero tambien puede ser capturado por dias nominales
                    mCONCEPTOS_f.Item("01").Total = mTRAB.SueldoDiario * mCONCEPTOS_f.Item("01").Cap1

                End If

            End If

            'Los impuestos 
            mCONCEPTOS_f.Item("01").Exento = 0
            ' Exento is fixed at 0 just before this line, so the whole sueldo amount is taxable.
            mCONCEPTOS_f.Item("01").Gravado = mCONCEPTOS_f.Item("01").Total - mCONCEPTOS_f.Item("01").Exento

        Catch ex As Exception
            ' A failure only shows this message; any entries written before the error keep their
            ' new values, and the caller carries on.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills concept 02. A captured Cap1 is priced at the daily salary and also recorded in DNOM
    ''' and SEPD; an uncaptured 02 takes its days from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                  As Object
        '-----------------------------------------------------------------------------
        '             Cuando Se Capture Por Dias
        '   Cuando se capture por importe Toma el Valor del Importe Capturado
        '    Y Cuando No, Toma el Dato del Concepto Septimo Dia de CONCEPTOS
        '-----------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' The concept is kept in a local variable for reads and writes, but the tax lines at
            ' the end reach it again through the collection by code.
            mCONCEPTO = mCONCEPTOS.Item("02")

            If mCONCEPTO.Capturado Then
                ' Example: Cap1 1 and SueldoDiario 300 give Total 300. If p_01_Sueldo left DNOM at
                ' 7, it becomes 8, and SEPD.Total becomes 1.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ' The += adds to whatever DNOM already holds, which is why p_01_Sueldo, which
                    ' assigns DNOM, has to run first.
                    mCONCEPTOS.Item("DNOM").Total += mCONCEPTO.Cap1
                    mCONCEPTOS.Item("SEPD").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    ' A Cap2 amount is used as is and leaves DNOM and SEPD unchanged.
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                'Asignando el Concepto para el Calculo del Septimo Dia de Vacaciones
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When gPARAMS02.PagoVigencia is "NO", the days come from SEPD's Cap1 field;
                    ' with any other setting they come from SEPD's Total.
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If
                'Y Calculando El Importe del Concepto
                mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Los impuestos 
            mCONCEPTOS.Item("02").Exento = 0
            ' Fully taxable: Gravado equals Total because Exento was just set to 0.
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02A as a deduction, so its Total always ends at zero or below. The days come
    ''' from a captured Cap1 or from DIASF, and a captured Cap2 amount is forced negative.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                  As Object
        'Cuando Se capture por dias nominales,
        'Cuando se capture por importe toma el valor del importe capturado,
        'Y cuando no lo capturan, toma el valor del concepto DIASF de CONCEPTOS
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' All later reads and writes for 02A go through this local reference, including the
            ' tax fields.
            mCONCEPTO = mCONCEPTOS.Item("02A")

            If mCONCEPTO.Capturado Then

                If mCONCEPTO.Cap1 <> 0 Then
                    ' The captured days are written back to DIASF, so other code that reads DIASF
                    ' sees the same count. Example: 2 days × 300 gives Total -600.
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    ' Cap2 may be entered as positive or negative; the check after this branch
                    ' makes a positive amount negative, so 450 and -450 both end as -450.
                    mCONCEPTO.Total = mCONCEPTO.Cap2

                Else
                    mCONCEPTO.Total = 0
                End If
                'la operacione se invierte
                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If
            Else
                ' With DIASF.Total 3 and SueldoDiario 300, Cap1 becomes 3 and Total -900.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            ' Gravado is negative here, so this deduction lowers the taxable base by the same
            ' amount it lowers pay.
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like p_02A_FaltaInjust but uses DINCAP as the companion day count. The result is zero
    ''' or negative: Cap1 days × salary × -1, or a Cap2 amount with its sign forced negative.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                   As Object
        'Cuando Se capture por dias incapacidad, 
        'Cuando se captura por importe, toma el valor del importe capturado,
        'Y cuando no lo capturan, toma el valor del concepto DINCAP de CONCEPTOS
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02B")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    ' DINCAP is overwritten, not added to, with the captured days.
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                ' Only a positive Total is flipped; a zero or negative Total is left alone.
                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If

            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                ' Uncaptured example: DINCAP.Total 4 and SueldoDiario 250 give Cap1 4 and Total
                ' -1000.
                mCONCEPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DIASM as the companion day count. The Total ends at zero or
    ''' below, and captured Cap1 days are copied into DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASM 
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02C")
            If mCONCEPTO.Capturado Then

                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = mCONCEPTO.Cap1
                    ' Example: Cap1 5 at SueldoDiario 200 gives Total -1000, and DIASM.Total
                    ' becomes 5.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                ' A Cap2 amount entered as 800 is stored as -800.
                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If

            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DIAST as the companion day count. Captured days go into DIAST,
    ''' and an uncaptured 02D reads its days from DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIAST
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02D")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = mCONCEPTO.Cap1
                    ' The -1 factor makes the Cap1 path negative directly; the sign check below
                    ' only affects the Cap2 path.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If
            Else
                ' If DIAST.Total is 0, both Cap1 and Total become 0.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with DIASO as the companion day count. The Total always ends at zero
    ''' or below.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASO
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02E")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    ' DIASO takes the captured days so that later readers of DIASO agree with this
                    ' concept's Cap1.
                    mCONCEPTOS.Item("DIASO").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                ' Forces a positive Cap2 amount to negative, for example 300 to -300.
                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with DIASP as the companion day count. Cap1 wins over Cap2, and an
    ''' uncaptured 02F copies DIASP.Total into Cap1.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASP
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02F")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = mCONCEPTO.Cap1
                    ' Example: Cap1 1.5 at SueldoDiario 400 gives Total -600.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                ' After this line the Total is zero or negative on every captured path.
                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with DIASR as the companion day count. Captured days are written into
    ''' DIASR, and an uncaptured 02G reads them back from DIASR.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASR
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02G")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = mCONCEPTO.Cap1
                    ' The deduction is priced as whole days of SueldoDiario; Cap1 is used without
                    ' any further conversion.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If

                If mCONCEPTO.Total > 0 Then : mCONCEPTO.Total = mCONCEPTO.Total * -1 : End If
            Else
                ' Example: DIASR.Total 2 at SueldoDiario 300 gives Total -600.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 02H with DIASS as the companion day count. It checks Cap1, then Cap2, then
    ''' Cap3, and unlike the other deduction methods here it does not force the sign of a captured
    ''' amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Incapacidad, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASS
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02H")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = mCONCEPTO.Cap1
                    ' Only this Cap1 path and the uncaptured path are multiplied by -1. Example: 3
                    ' days at 300 gives -900.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    ' The Cap2 and Cap3 amounts are stored with the sign they were entered with,
                    ' so a positive entry raises pay.
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
                ' Uncaptured example: DIASS.Total 1 at SueldoDiario 350 gives Total -350.
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02I as a positive payment rather than a deduction, with DIASC as the companion
    ''' day count. The Cap1 days are paid at the daily salary, and a Cap2 amount is used as is.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias sin sueldo, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DIASC
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02I")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = mCONCEPTO.Cap1
                    ' Cap1 days are stored in DIASC and paid at the daily salary.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Uncaptured example: DIASC.Total 2 at SueldoDiario 300 gives Cap1 2 and Total
                ' 600.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02P as a positive payment, with DPXP as the companion day count. Cap1 days ×
    ''' daily salary, or a Cap2 amount, or DPXP's total days when the concept is not captured.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                      As Object
        'Cuando Se capture por dias Si Sueldo, 
        'Cuando se capture por importe, toma el valor del importe capturado
        'Y cuando no lo capturan, toma el valor del concepto DPXP
        '------------------------------------------------------------------------------
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("02P")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DPXP").Total = mCONCEPTO.Cap1
                    ' Example: Cap1 5 at SueldoDiario 300 gives Total 1500, and DPXP.Total becomes
                    ' 5.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                ' DPXP.Total 0 gives a Total of 0, so the payment depends on DPXP having been
                ' filled beforehand.
                mCONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            'Los impuestos 
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 03 from a captured amount held in Cap1 rather than Cap2, and treats it as
    ''' fully taxable.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                    As Object

        Try
            Dim mCONCEPTOS_f As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_f = mCONCEPTOS

            ' When 03 is not captured, Total is not reset, so it keeps whatever value it already
            ' had. The tax lines below are then computed from that value.
            If mCONCEPTOS_f.Item("03").Capturado Then
                mCONCEPTOS_f.Item("03").Total = mCONCEPTOS_f.Item("03").Cap1
            End If

            'Los impuestos 
            mCONCEPTOS_f.Item("03").Exento = 0
            ' Gravado equals Total, because Exento is always 0 for this concept.
            mCONCEPTOS_f.Item("03").Gravado = mCONCEPTOS_f.Item("03").Total - mCONCEPTOS_f.Item("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 04. A captured Cap1 is priced with gPARAMS02.CuartosExtras and a Cap2 amount
    ''' is used as is. Otherwise the count and cost come from a calculation over the worker's
    ''' records for the period dates. Example: Cap1 3 with CuartosExtras 50 gives Total 150.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                       As Object
        'fecha: 16-julio-2015
        'se realiza el calculo del concepto 04 en base a la detección de horas extra por turno
        Dim DT_CUARTOS As New DataTable

        Try
            Dim mCONCEPTOS_f As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB_f As CLS_TRABAJADORc
            Dim mPERIODO_f As CLS_PERIODO
            Dim DRegistro As DataRow

            Dim RESULTADO As Double = 0
            Dim CANTIDAD As Integer = 0

            mCONCEPTOS_f = mCONCEPTOS
            mTRAB_f = mTRABAJADOR
            mPERIODO_f = mPERIODO

            ' The reset means any path that does not assign Total leaves 04 at zero, including the
            ' case where the calculation returns no table.
            mCONCEPTOS_f.Item("04").Total = 0

            If mCONCEPTOS_f.Item("04").Capturado Then

                If mCONCEPTOS_f.Item("04").Cap1 <> 0 Then
                    mCONCEPTOS_f.Item("04").Total = mCONCEPTOS_f.Item("04").Cap1 * gPARAMS02.CuartosExtras
                ElseIf mCONCEPTOS_f.Item("04").Cap2 <> 0 Then
                    mCONCEPTOS_f.Item("04").Total = mCONCEPTOS_f.Item("04").Cap2
                Else
                    mCONCEPTOS_f.Item("04").Total = 0
                End If

            Else

                ' The company and worker keys are trimmed, and the form key is trimmed and
                ' upper-cased, before they go to the calculation. The CuartosExtras parameter is
                ' also passed, so the same unit value is used on both the captured and the
                ' calculated paths.
                DT_CUARTOS = CLS_CALCULO.CalculoCuartosExtras(mTRAB_f.ClaveCompania.Trim,
                                                                mTRAB_f.Clave.Trim,
                                                                mPERIODO_f.FechaInicial,
                                                                mPERIODO_f.FechaFinal,
                                                                gPARAMS02.CuartosExtras,
                                                                gPARAMS02.ClaveFormulario.ToUpper.Trim)



                If Not DT_CUARTOS Is Nothing Then
                    If DT_CUARTOS.Rows.Count > 0 Then
                        ' Only the first row is read; any further rows in the table are ignored.
                        DRegistro = DT_CUARTOS.Rows(0)

                        ' A DBNull in either column counts as 0, so a row with no cost still gives
                        ' a total of 0 instead of an error.
                        RESULTADO = IIf(Not IsDBNull(DRegistro("COSTO_TOTAL")), DRegistro("COSTO_TOTAL"), 0)
                        CANTIDAD = IIf(Not IsDBNull(DRegistro("TOTAL_CUARTOS")), DRegistro("TOTAL_CUARTOS"), 0)

                    End If

                    ' These assignments sit outside the row-count check, so an empty but non-null
                    ' table still sets Cap1 and Total to 0.
                    mCONCEPTOS_f.Item("04").Cap1 = CANTIDAD
                    mCONCEPTOS_f.Item("04").Total = RESULTADO


                End If

            End If

            'Los impuestos 
            mCONCEPTOS_f.Item("04").Exento = 0
            ' Fully taxable, like the other earning concepts in this file.
            mCONCEPTOS_f.Item("04").Gravado = mCONCEPTOS_f.Item("04").Total - mCONCEPTOS_f.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DPEND (days) and concept 05 (their pay). It uses, in order: captured DPEND days, a
    ''' captured 05 amount, or, only when Operacion is "N", days counted from a recent movement or
    ''' hire date that fell inside the previous period while the worker had no earnings in that
    ''' period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal Operacion As String) _
                                         As Object
        Try
            Dim mCONCEPTOS_f As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPERIODO_f As CLS_PERIODO

            mCONCEPTOS_f = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERIODO_f = mPERIODO

            ' Both entries start at zero, so every path that does not assign them leaves both
            ' concepts empty.
            mCONCEPTOS_f.Item("DPEND").Total = 0
            mCONCEPTOS_f.Item("05").Total = 0


            If mCONCEPTOS_f.Item("DPEND").Capturado Then

                ' A captured DPEND whose Cap1 is 0 leaves both entries at zero. Because of the
                ' ElseIf, a captured 05 is not consulted in that case.
                If mCONCEPTOS_f.Item("DPEND").Cap1 <> 0 Then

                    mCONCEPTOS_f.Item("DPEND").Total = mCONCEPTOS_f.Item("DPEND").Cap1
                    mCONCEPTOS_f.Item("05").Cap1 = mCONCEPTOS_f.Item("DPEND").Total
                    ' Example: DPEND Cap1 4 at SueldoDiario 300 gives 05.Cap1 4 and 05.Total 1200.
                    mCONCEPTOS_f.Item("05").Total = mCONCEPTOS_f.Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                End If


            ElseIf mCONCEPTOS_f.Item("05").Capturado Then

                If mCONCEPTOS_f.Item("05").Cap1 <> 0 Then

                    ' Here Cap1 of 05 is taken as the amount itself, not as days, so it is not
                    ' multiplied by the salary.
                    mCONCEPTOS_f.Item("05").Total = mCONCEPTOS_f.Item("05").Cap1

                End If

            Else

                ' Outside mode "N", an uncaptured DPEND and 05 stay at zero.
                If Operacion.Trim = "N" Then

                    ' The movement branch needs PercPeriodoAnt to be 0 and the last movement code
                    ' to be "A" or "R". The movement date is checked only inside this branch, so
                    ' if it falls outside the previous period the hire-date branch below is not
                    ' tried.
                    If (mTRAB.PercPeriodoAnt = 0 And (mTRAB.UltimoMovimiento = "A" Or mTRAB.UltimoMovimiento = "R")) Then


                        If (mTRAB.FechaUltimoMov >= mTRAB.FechaInicialPeriodoAnt And
                            mTRAB.FechaUltimoMov <= mTRAB.FechaFinalPeriodoAnt) Then


                            ' Example: the movement is dated the 10th and the current period
                            ' starts on the 16th, so DateDiff by DayOfYear gives 6 days, the same
                            ' as a count by Day.
                            mCONCEPTOS_f.Item("DPEND").Total =
                            DateDiff(DateInterval.DayOfYear, mTRAB.FechaUltimoMov, mPERIODO_f.FechaInicial)

                            ' A movement dated after the current period start would give a
                            ' negative count, so it is limited to 0.
                            If mCONCEPTOS_f.Item("DPEND").Total < 0 Then : mCONCEPTOS_f.Item("DPEND").Total = 0 : End If

                            mCONCEPTOS_f.Item("05").Cap1 = mCONCEPTOS_f.Item("DPEND").Total
                            mCONCEPTOS_f.Item("05").Total = mCONCEPTOS_f.Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    ElseIf (mTRAB.PercPeriodoAnt = 0 And mTRAB.UltimoMovimiento.Trim = "" AndAlso
                            (mTRAB.FechaIngreso >= mTRAB.FechaInicialPeriodoAnt And
                             mTRAB.FechaIngreso <= mTRAB.FechaFinalPeriodoAnt)) Then

                        ' Reached only when there was no movement code, PercPeriodoAnt is 0, and
                        ' the hire date lies within the previous period. The count runs from the
                        ' hire date to the current period start.
                        mCONCEPTOS_f.Item("DPEND").Total =
                            DateDiff(DateInterval.DayOfYear, mTRAB.FechaIngreso, mPERIODO_f.FechaInicial)

                        ' As in the movement branch, negative day counts are clamped to zero
                        ' before they are priced.
                        If mCONCEPTOS_f.Item("DPEND").Total < 0 Then : mCONCEPTOS_f.Item("DPEND").Total = 0 : End If

                        mCONCEPTOS_f.Item("05").Cap1 = mCONCEPTOS_f.Item("DPEND").Total
                        mCONCEPTOS_f.Item("05").Total = mCONCEPTOS_f.Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                End If

            End If

            'Los impuestos 
            mCONCEPTOS_f.Item("05").Exento = 0
            ' The 05 amount is fully taxable, whichever path produced it.
            mCONCEPTOS_f.Item("05").Gravado = mCONCEPTOS_f.Item("05").Total - mCONCEPTOS_f.Item("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 06 from a captured amount in Cap1. Unlike every other concept in this file, it
    ''' is recorded as fully exempt from tax.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                            As Object
        'REEMBOLSO DE INFONAVIT '
        Try
            Dim mCONCEPTOS_f As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_f = mCONCEPTOS

            ' An uncaptured 06 keeps its current Total, and the exemption below is still applied
            ' to that value.
            If mCONCEPTOS_f.Item("06").Capturado Then
                mCONCEPTOS_f.Item("06").Total = mCONCEPTOS_f.Item("06").Cap1
            End If

            'Los impuestos 
            mCONCEPTOS_f.Item("06").Exento = mCONCEPTOS_f.Item("06").Total
            ' Exento equals Total and Gravado is 0. Example: a captured 500 gives Exento 500 and
            ' Gravado 0, so it adds nothing to the taxable base.
            mCONCEPTOS_f.Item("06").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function


End Class
