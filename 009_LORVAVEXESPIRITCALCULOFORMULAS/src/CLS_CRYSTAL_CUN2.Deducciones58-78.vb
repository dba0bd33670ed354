' Computes deduction concepts 58 through 78 for one worker and one period. Each public function
' writes its result into the Total of one entry in the passed concept collection, and no function
' sets a return value of its own. Most concepts just copy Cap1 when the entry is flagged
' Capturado. Concepts 58, 58A, 58B, 59, 60A, 65A, 66 and 77 fall back to rules keyed on trimmed
' company, branch, worker-type and category codes, on the daily wage, on the DNOM/DVAC/DPEND
' day-count entries and on period flags. Some functions read other concepts' Totals (DNOM, 40, 41,
' 56), and some read amounts already accumulated in mANUALES, so those must be filled before these
' functions run. Shared amounts come from the global gPARAMS02, and every function catches its own
' exceptions and reports them in a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_CUN2 : Implements I_FORMULARIO


#Region "CUOTAS SINDICALES Y DESCUENTOS SINDICALES"

    ''' <summary>
    ''' The steps run in a fixed order. A captured amount wins outright. Next, the flat
    ''' gPARAMS02.CuotaSindicalMonto rule exits early. Only the remaining workers reach the
    ''' per-company formulas. Total is never cleared here, so a worker who matches no branch keeps
    ''' whatever Total concept 58 already held.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        '  58	 CUOTA SINDICAL 																																		
        '  	 CAL	I/ 58  S/D  SI  "29" Y N 2003 Y NO SM Y (DNOM).POR 0.03 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "2"  Y N 2003 Y NO SM Y (DNOM).POR 0.02 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "3"  Y N 2003 Y (DNOM+DVAC+DPEND).POR .03(D) QUINCENA
        '  	 TOPE	200.00 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "4" Y N 2003 Y SMA Y INICIO (MES) = 200 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "4" Y N 2003 Y NO SMA Y FIN (MES) = 200 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "5" Y N 2003 Y = "5" Y FIN (MES) = 200 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "6" Y N 2003 Y NO SM Y (DNOM).POR 0.02 QUINCENAL
        '  	 CAL	I/ 58  S/D  SI  "12" Y N 2003 Y TOPE EN UMA/2 PERIODO
        Try
            ' IIf evaluates both arguments before choosing, so both globals are read on every
            ' call. Any AplicaUma text other than exactly "SI" selects SalarioMinimoDf. Only the
            ' company 012 branch at the end uses this value.
            Dim uma As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS

                '*** CAL	I/ 58  S/D  CAP 58///////////////////////////////////
                If .Item("58").Capturado Then
                    ' When the entry is flagged Capturado, Cap1 is copied as is and Exit Try skips
                    ' every rule below. Even a Cap1 of zero therefore overrides the computed
                    ' amount.
                    .Item("58").Total = .Item("58").Cap1
                    Exit Try
                End If
                '*** CAL	I/ 58  S/D  SI 
                '//////////////////////////////////////////////////////////////	'   "29"	y N 2003 y NO SM y ROW(459) SM-CURP(DNOM).POR 0.03
                '   "2"	    y N 2003 y NO SM y ROW(452) SM-CURP(DNOM).POR 0.02
                '   "3"	    y N 2003     y (DNOM+DVAC+DPEND).POR .03(D) 
                '   TOPE	200.00 QUINCENAL	
                '   "4"     y N 2003 y     SMA       y INICIO = 200
                '   "4"     y N 2003 y NO SMA       y FIN = 200
                '   "5-5"   y N 2003               y FIN = 200(Sindicato)
                '   "6"     y N 2003 y NO SM y (DNOM).POR 0.02
                '	"12"	y N 2003 	y TOPE EN UMA/2 PERIODO	
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        Not (mTRABAJADOR.ClaveCompania.Trim = "029" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "002" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "003" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "004" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "005" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "006" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "012") Or _
                            (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    ' The condition above groups as (category S And amount nonzero And company not
                    ' in the listed seven) Or (company 005 And branch not 005), because And binds
                    ' tighter than Or. The second group ignores category and amount, so any 005
                    ' worker outside branch 005 takes the flat amount here, even a zero one. Every
                    ' Or operand is evaluated, since Or does not short-circuit.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Exit Try
                End If

                ' Besides the listed companies, category S workers of any company arrive here when
                ' CuotaSindicalMonto is zero. These Ifs are independent rather than ElseIf.
                ' Company codes exclude each other, and the two 004 tests split on worker type, so
                ' at most one assignment runs.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    '*** CAL	I/ 58  S/D  SI 
                    '//////////////////////////////////////////////////////////////	'   "29"	y N 2003 y NO SM y ROW(459) SM-CURP(DNOM).POR 0.03
                    If mTRABAJADOR.ClaveCompania.Trim = "029" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Mid(...,1,2) takes the first two characters of the trimmed type, so
                        ' every type beginning with SM, SMA included, is skipped. DNOM's Total
                        ' acts as a day count: a daily wage of 300 over 15 days gives 300 * 0.03 *
                        ' 15 = 135.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If
                    '   "2"	    y N 2003 y NO SM y ROW(452) SM-CURP(DNOM).POR 0.02
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' This is the same formula at 2%: a wage of 400 over 15 days gives 400 *
                        ' 0.02 * 15 = 120.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    '   "3"	    y N 2003        y (DNOM+DVAC+DPEND).POR .03(D)
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' There is no worker-type filter here, and the day base adds the DVAC and
                        ' DPEND Totals to DNOM: 300 * 0.03 * (12 + 3 + 0) = 135. All three entries
                        ' must already be filled for this period.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If

                    '   TOPE	200.00 QUINCENAL	
                    '   "4"     y N 2003 y     SMA       y INICIO = 200
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim = "SMA" And mPERIODO.IsMesInicio = True Then
                        ' This is an exact match on SMA, unlike the two-character prefix tests.
                        ' The flat amount is charged in the period flagged IsMesInicio, without
                        ' looking at what mANUALES has accumulated.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    '   "4"     y N 2003 y NO SMA       y FIN = 200
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin = True Then
                        ' Every other 004 worker type is charged at IsMesFin, and only when
                        ' mANUALES shows nothing accumulated for 58 this month, so a month that
                        ' already carries a charge posts nothing more. When any test fails, Total
                        ' keeps its earlier value.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    '   "5-5"   y N 2003               	y FIN = 200(Sindicato)
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin = True Then
                        ' Only branch 005 of company 005 can get here, because other 005 branches
                        ' already left at the flat-amount exit. The charge lands at month end, and
                        ' other periods leave Total as it was.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    '   "6"     y N 2003 Y NO SM y (DNOM).POR 0.02
                    If mTRABAJADOR.ClaveCompania.Trim = "006" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' As for 029 and 002, SM worker types are excluded here, e.g. 300 * 0.02
                        ' * 15 = 90.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    '	"12"	y N 2003 	y TOPE EN UMA/2 PERIODO	
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        ' The charge is half the daily value chosen at the top, independent of
                        ' wage and days. With AplicaUma = "SI" and a UMA_Diario of 100, the charge
                        ' is 50.
                        .Item("58").Total = uma / 2
                    End If
                End If
            End With

        Catch ex As Exception
            ' Any exception, such as a Nothing string reaching .Trim, is shown in a message box
            ' and swallowed. Total keeps whatever was assigned before the failure, and the caller
            ' receives no other signal.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 58A applies only to category S workers of companies 009 and 012, and everyone
        ' else keeps their existing Total. The capture check sits inside that gate, so a captured
        ' 58A for any other worker is not copied.
        Try
            With mCONCEPTOS
                '			58A	 SEGURO DE VIDA CROC
                '			CAL	I/ 58A  S/D  "9" Y SEGURO - 69 ANUAL
                '			CAL	I/ 58A  S/D  "12" Y CATEG "S" "69" SM
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        ' A capture takes precedence, and Exit Try skips the monthly spreading
                        ' below.
                        .Item("58A").Total = .Item("58A").Cap1
                        Exit Try
                    End If
                    '*** CAL	I/ 58A  S/D  "9" Y SEGURO - 69 ANUAL
                    '//////////////////////////////////////////////////////////////							
                    If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                        ' This spreads a monthly target of 69. At month end the period charges
                        ' whatever mANUALES still lacks: after 34.5 accumulated it charges 69 -
                        ' 34.5 = 34.5, and after 40 it charges 29.
                        .Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                    Else
                        ' Every period that is not a month end charges 69 / 2 = 34.5. So does a
                        ' month end where 69 or more has already accumulated, because that case
                        ' also falls into this Else.
                        .Item("58A").Total = 69 / 2
                    End If
                End If
            End With

        Catch ex As Exception
            ' Errors are reported and swallowed, as in the other functions, so 58A may be left
            ' partly computed.
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        '  			58B	 OTROS DESCUENTOS SINDICAL
        '  		 	CAL	I/ 58B  S/D  "9" Y OTROS - 5 ANUAL
        '  		 	CAL	I/ 58B  S/D  "12" Y CATEG "S" "5" SM
        Try
            ' This gate and the capture placement mirror 58A exactly: only category S workers of
            ' 009 or 012 are touched.
            With mCONCEPTOS
                '*** CAL	I/ 58B  S/D  "9" Y OTROS - 5 ANUAL
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                        Exit Try
                    End If
                    '//////////////////////////////////////////////////////////////
                    If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                        ' The target is 5 per month, so month end charges the remainder: 5 - 2.5 =
                        ' 2.5, or 2 after 3 has accumulated.
                        .Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                    Else
                        ' Other periods, and a month end already at or above 5, charge 5 / 2 =
                        ' 2.5.
                        .Item("58B").Total = 5 / 2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "DESCUENTOS DE COMPRA DE ALIMENTOS"
    ' 
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uma As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                ' Total is zeroed first. Every path that assigns nothing, including any category
                ' other than C, therefore ends at 0 rather than at a value left from an earlier
                ' pass.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        ' A nonzero Cap1 is taken as a direct amount, and Cap2 is consulted only
                        ' when Cap1 is zero.
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        If .Item("59").Cap2 <> 0 Then
                            ' For example, a Cap2 of 4 with an Alimentos value of 55 gives 220.
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos    '   CAPTURA VALOR MENUS ALIMENTOS * VALOR ALIMENTOS
                        Else
                            .Item("59").Total = 0
                        End If
                    End If
                Else
                    'CONSIDERADOS
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Without a capture, category C workers are charged the sum of concepts 40
                        ' and 41 as already computed for this period, so those two must be
                        ' evaluated before 59.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "OTROS CONCEPTOS RARIOS"

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 60A	SEGURO DE VIDA                                                                        
        ' CAL	I/ 60A  S/D  SI "5-5"y N 2003 
        ' CAL	I/ 60A  S/D  SI EXTERNOS Y NO SINDICATO Y NO 6 MESES = 45 QUINCENAL
        Try
            With mCONCEPTOS
                ' Zeroing first means only a capture or the 005/005 rule can give this concept a
                ' nonzero amount.
                .Item("60A").Total = 0
                '*** 60A	SEGURO DE VIDA                                                                        
                '*** CAL	I/ 60A  S/D  SI 
                ' 5-5                     	y N 2003 
                ' EXTERNOS y  21             	y NO SINDICATO y NO 6 MESES = 45 QUINCENAL
                If .Item("60A").Capturado Then
                    ' A flagged capture copies Cap1, zero included, and exits before the category
                    ' rule.
                    .Item("60A").Total = .Item("60A").Cap1
                    Exit Try
                End If
                '  ***//////////////////////////////////////////////////////////////
                '*** CAL	I/ 60A  S/D  SI 
                '//////////////////////////////////////////////////////////////	
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' Category S workers of company 005, branch 005, receive the global
                        ' SeguroVidaSindicato amount every period. All other uncaptured workers
                        ' stay at 0.
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "ANTICIPOS Y PRESTAMOS"
    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' This is computed on every call, with no Capturado check. Cap1 multiplies the
                    ' daily wage and Cap2 is added as a fixed sum: 2 * 300 + 150 = 750. With both
                    ' captures at zero, the result is 0.
                    .Item("61").Total = ((mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    ' There is no computed fallback: without the Capturado flag, Total is left as
                    ' it was.
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    ' This only copies Cap1 when the entry is flagged. An unflagged entry keeps
                    ' its previous Total, since nothing resets it.
                    .Item("65").Total = .Item("65").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION)
        '" L 65A	GASTOS FUNERALES                                                                      
        '" CAL	I/ 65A  S/D  SI 
        '" CAL	I/ 65A  S/D  SI 2 =(1000)
        '" CAL	I/ 65A  S/D  29-NO SM <> 5 Q 
        '===========================================================
        Try
            With mCONCEPTOS
                '*** CAL	I/ 65A  S/D  SI 
                '//////////////////////////////////////////////////////////////
                '" CAL	I/ 65A  S/D  SI 2 =(1000)
                '//////////////////////////////////////////////////////////////		
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                    ' A capture wins, and Exit Try skips the fixed-amount rule.
                    Exit Try
                End If
                '//////////////////////////////////////////////////////////////
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "029" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    ' A fixed 5 is charged on each call for category S workers in company 029. The
                    ' type test is an exact comparison with SMA, not the two-character SM prefix
                    ' used by concept 58, so a plain SM type is still charged. Other workers keep
                    ' their existing Total.
                    .Item("65A").Total = 5
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 65B	ANTICIPO CAJA CHICA
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    ' This copies Cap1 only when the entry is flagged Capturado, and there is no
                    ' rule-based amount.
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 65C	Descuento llamadas
        Try
            With mCONCEPTOS

                If .Item("65C").Capturado Then
                    ' A flagged capture sets Total to Cap1, even when Cap1 is zero. Otherwise
                    ' Total is untouched.
                    .Item("65C").Total = .Item("65C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 65F	Reposicion tarjeta
        Try
            With mCONCEPTOS

                If .Item("65F").Capturado Then
                    ' Same capture-only pattern: nothing is written unless Capturado is set.
                    .Item("65F").Total = .Item("65F").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "BIMESTRAL (BUSCAR EN TABLA LA PERIODICIDAD 82)"
    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Concept 66 is charged only when concept 56 already has a nonzero Total for
                    ' this period, so 56 must run first. Otherwise 66 is forced to 0, even over a
                    ' capture.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0 Then
                                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3.
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' When all three captures are zero, this copies Cap1 and the
                                ' result is 0.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            'SEGURO DE VIVIENDA POR BIMESTRE
                            If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' The closing period of the bimester charges the exact
                                    ' remainder: a policy of 250 with 187.5 accumulated gives
                                    ' 62.5. This makes the bimester total equal the policy
                                    ' whatever the earlier shares were.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                Else
                                    ' Earlier periods charge an even share without checking the
                                    ' accumulated amount, for example 250 over a PeriodosBimestre
                                    ' of 4 gives 62.5. Any shortfall is made up only in the
                                    ' closing period.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "RENTAS"

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    ' This is capture only: Cap1 is copied when flagged, and an unflagged entry
                    ' keeps its prior Total.
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "OTROS DESCUENTOS"

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 68	RESPONSABILIDADES                                                                     
        '" CAL	I/ 68  S/D  SI 
        '" CAL	I/ 68  S/D  ALG= "45"
        '===========================================================
        Try
            With mCONCEPTOS
                '*** CAL	I/ 68  S/D  SI 
                '//////////////////////////////////////////////////////////////
                '" CAL	I/ 68  S/D  ALG= "45"
                '//////////////////////////////////////////////////////////////	
                If .Item("68").Capturado Then
                    ' Only the capture path is implemented in code, so an unflagged 68 keeps
                    ' whatever Total it already had.
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    ' This copies the captured Cap1 and otherwise leaves 68A unchanged.
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 69	DESCUENTO TIENDA                                                                      
        '" CAL	I/ 69  S/D  SI 
        '" CAL	I/ 69  S/D  ALG= "45"
        '===========================================================
        Try
            With mCONCEPTOS
                '*** CAL	I/ 69  S/D  SI 
                '//////////////////////////////////////////////////////////////
                If .Item("69").Capturado Then
                    ' Same capture-only pattern: Total moves only when Capturado is set.
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 70	SEGURO AUTOMOVIL                                                                      
        '" CAL	I/ 70  S/D  SI 
        '===========================================================
        Try
            With mCONCEPTOS
                '*** CAL	I/ 70  S/D  SI 
                '//////////////////////////////////////////////////////////////
                If .Item("70").Capturado Then
                    ' A flagged entry gets Cap1, and an unflagged one is not reset.
                    .Item("70").Total = .Item("70").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 71D	DESCUENTO CALZADO                                                                     
        '" CAL	I/ 71D  S/D  SI 
        '" CAL	I/ 71D  S/D  ALG= "45"
        '===========================================================
        Try
            With mCONCEPTOS


                '*** CAL	I/ 71D  S/D  SI 
                '//////////////////////////////////////////////////////////////
                '" CAL	I/ 71D  S/D  ALG= "45"
                '//////////////////////////////////////////////////////////////		
                If .Item("71D").Capturado Then
                    ' Concept 71D is written only from its capture, with no formula behind it.
                    .Item("71D").Total = .Item("71D").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "  "

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 72	FUNCIONARIOS EMPLEADOS                                                                
        '" CAL	I/ 72  S/D  SI 
        '===========================================================
        Try
            With mCONCEPTOS
                '*** CAL	I/ 72  S/D  SI 
                '//////////////////////////////////////////////////////////////
                If .Item("72").Capturado Then
                    ' This copies Cap1 when flagged, and there is no fallback amount.
                    .Item("72").Total = .Item("72").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 73	CUOTA REPOSICION EQUIPO                                                                
        '" CAL	I/ 73  S/D  SI 
        '===========================================================
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    ' Capture only: unflagged entries keep their previous Total.
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 74	UNIFORMES                                                                                 
        '" CAL	I/ 74  S/D  SI 
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    ' The flagged capture is copied as the amount, and nothing else sets 74.
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 75	DESCUENTOS COMEDOR                                                                    
        '" CAL	I/ 75  S/D  SI 
        '===========================================================
        Try
            With mCONCEPTOS
                '" CAL	I/ 75  S/D  SI 
                If .Item("75").Capturado Then
                    ' This copies Cap1 only under Capturado. Concept 59 is a separate entry and is
                    ' not read here.
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 77	CUOTA SINDICAL MUSICOS                                                                
        '" CAL	I/ 77  S/D  "29" O "2" Y 2003 Y (DNOM) = DNOM*(DIA BASE)*5%
        '===========================================================
        Try

            With mCONCEPTOS
                If .Item("77").Capturado Then
                    ' A capture wins, and Exit Try skips both company rules.
                    .Item("77").Total = .Item("77").Cap1
                    Exit Try
                End If

                ' Only worker types whose first two characters are SM reach these rules. That is
                ' the complement of the SM exclusion in concept 58, so for companies 029 and 002 a
                ' worker can match only one of the two percentage rules.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    '*** CAL	I/ 77  S/D  "29" O "2" Y 2003 Y (DNOM) = DNOM*(DIA BASE)*5%
                    '//////////////////////////////////////////////////////////////////////////////////////////////////
                    If mTRABAJADOR.ClaveCompania.Trim = "029" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                        ' The charge is 5% of the daily wage per DNOM day: 300 * 0.05 * 15 = 225.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                    End If
                    '*** CAL	I/ 77  S/D  "4" Y 2003 = 1.16*UMA*2
                    '//////////////////////////////////////////////////////////////////////////////////////////////////
                    If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        ' Company 004 gets a fixed 284 per call, not derived from the uma
                        ' parameters or the wage. SM workers of other companies leave Total
                        ' unchanged.
                        .Item("77").Total = 284  '1.16 * UMA * 2
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '" L 78	ESTACIONAMIENTO                                                                       
        '" CAL	I/ 78  S/D  SI 
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    ' Capture only: Cap1 is copied when flagged, and an unflagged 78 keeps its
                    ' earlier Total.
                    .Item("78").Total = .Item("78").Cap1
                End If

            End With
        Catch ex As Exception
            ' As everywhere in this file, the error is shown and swallowed, so callers cannot tell
            ' a failed calculation from a zero one.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function

#End Region

End Class
