' Computes one worker's perception concepts for a payroll period by writing into the shared
' concepts collection. Each method first settles a concept's Total, either from captured values
' (Cap1, Cap2, Cap3) or from a formula over the period's day counts, the worker's daily wage and
' gPARAMS02. It then splits that Total into Exento and Gravado. Most fully taxable concepts add
' their Total to the PGR1 accumulator; 30 (p_30_AGUINALDO_), 31 and 32B add their taxable part to
' PGR2 instead, so both accumulators must be set before these run, and each method should run once
' per calculation because a repeat adds again. Errors are shown in a message box and not rethrown,
' which leaves the collection partly updated.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_ADMINISTRACION
Imports LORVAVEX.ESPIRIT.DB_INTERFAZ
Imports LORVAVEX.ESPIRIT.SP_PARAMETROS

Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO
    ''' <summary>
    ''' Zero used as the "nothing captured" test for Cap fields, as the reset value for Totals and
    ''' as the floor for computed caps.
    ''' </summary>
    Private Const SUELDO_CERO As Double = 0
#Region "dclaraciones privadas"
    ''' <summary>
    ''' When concept 27B is not captured, its Total is not reset here, so whatever value it already
    ''' holds is still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total     'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                ' Exento is forced to zero, so Gravado always equals Total. For example, Cap1 500
                ' gives PGR1 +500 and Gravado 500.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The Total is reset to zero before the capture check, so an uncaptured 27D adds nothing to
    ''' PGR1 and leaves Gravado at 0.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                .Item("27D").Total = SUELDO_CERO
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total     'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same reset, capture, PGR1 and fully taxable pattern as 27D, applied to
    ''' concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                .Item("27E").Total = SUELDO_CERO
                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total   'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same reset and capture pattern for concept 28. A captured Cap1 of 0 also
    ''' yields a Total of 0.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                .Item("28").Total = SUELDO_CERO
                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total   'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 is reset to zero and then takes Cap1 when captured. p_29_OTRAS_PERCEPCIONES_
    ''' writes the same key and also adds to PGR1, so running both in one calculation counts 29 in
    ''' PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                .Item("29").Total = SUELDO_CERO
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total  'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same reset and capture pattern for concept 29B, and the whole amount goes
    ''' to PGR1 as taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                .Item("29B").Total = SUELDO_CERO
                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total 'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero value of Cap1, Cap2 and Cap3 without checking Capturado. If all
    ''' three are zero, the Total is not reset and its previous value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If .Item("29").Cap1 <> SUELDO_CERO Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> SUELDO_CERO Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> SUELDO_CERO Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total 'SE SUMA PARA EL GRAVADO DE PERCEPCIONES
                .Item("29").Exento = 0    'SE VA TODA  GRAVADO YA QUE SON PERCEPCIONES EXTRAS
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable. Computes concept 30 and charges its exempt part against an annual cap tracked
    ''' through EX30 in mANUALES. The taxable remainder goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Holds the exempt room still left for the year, after the annual accumulation is
        ' subtracted.
        Dim mTOTAL As Double
        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If .Item("30").Capturado = True Then
                    ' Cap1 is read as a number of days and takes precedence. Cap2 is read as a
                    ' ready amount. If both are zero, the Total is zero.
                    If .Item("30").Cap1 <> SUELDO_CERO Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> SUELDO_CERO Then
                        .Item("30").Total = .Item("30").Cap2
                    Else : .Item("30").Total = SUELDO_CERO
                    End If
                Else
                    ' When not captured, Cap1 is still read as days. For example, Cap1 15 ×
                    ' SueldoDiario 400 gives 6000, and an empty Cap1 gives 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'cuando hay una reingreso que no da de baja el aguinaldo se queda abierto todo el año para pagarse 
                mTOTAL = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Comparing the string forms makes values that print identically count as fully
                ' used, leaving exactly zero room. Otherwise the accumulation is subtracted; for
                ' example, 3000 − 1000 leaves 2000.
                If CStr(mTOTAL) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mTOTAL = SUELDO_CERO
                Else
                    mTOTAL = mTOTAL - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' The remaining room is floored at zero, so an accumulation above the ceiling
                ' never produces a negative exemption.
                mTOTAL = IIf(mTOTAL <= SUELDO_CERO, 0, mTOTAL)

                '**CONCEPTO TIPO EXENTO (Maximo UMA por varianza)**
                If .Item("30").Total > mTOTAL Then
                    ' With Total 6000 and room 2000, EX30 gets 2000, PGR2 grows by 4000, Exento is
                    ' 2000 and Gravado is 4000.
                    .Item("EX30").Total = mTOTAL 'EXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total) 'GRAVADO
                    .Item("30").Exento = mTOTAL
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the Total fits within the room, all of it is exempt and PGR2 grows by
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total 'EXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total) 'GRAVADO
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable. Computes concept 30 either from a captured amount or as a proportional share of
    ''' the yearly days taken from the integration table. It splits the amount against the same
    ''' annual cap and records the exempt part in EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The exempt cap is 30 daily reference wages, either UMA or the minimum wage
                ' depending on Exento_UMA, less the annual EX30 accumulation, floored at zero. It
                ' does not add the taxable part to PGR2.
                Dim aMonto As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                If aMonto < 0 Then aMonto = 0
                ' The number of days in the month of the period's start date. It is used only for
                ' the 31-day extra-day rule below.
                Dim aDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                '**PROCEDIMIENTO para la captura
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    ' Strictly greater cap means the whole amount is exempt. With aMonto 2000 and
                    ' Total 1500, Exento is 1500 and Gravado is 0. With Total 2500, Exento is 2000
                    ' and Gravado is 500.
                    If aMonto > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = SUELDO_CERO
                    Else
                        .Item("30").Exento = aMonto
                        .Item("30").Gravado = .Item("30").Total - aMonto
                    End If
                    ' **CONCEPTO TIPO EXENTO
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim aPagoConfianzaQuincenal As Integer = 0
                    Dim aAniosLaborados As Integer
                    Dim aRegTiposIntegracion() As DataRow
                    Dim aDiasAguinaldoEsteAnio As Double

                    'Following code to handle the extra day paid for workers having salary just with "confianza" tipo trabajador is NOT  original
                    'Siempre abra ingresado en empleados en frecuencia de pago quincenal, es decir 15 dias
                    If aDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        ' One extra paid day is added only when the month has 31 days, the period
                        ' category starts with "Q", the period closes the month, the worker type
                        ' starts with "C" and PagoConfianza is on. For example, 15 DNOM days
                        ' become 16.
                        aPagoConfianzaQuincenal = 1   'Pago confianza siempre es quincenal y mensual
                    End If

                    ' Completed years of service, and the +1 turns the result into the current
                    ' year of service. Joining in December with a period ending the next January
                    ' gives 0 + 1 = 1.
                    aAniosLaborados = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Looks up the row for the worker type and the current year of service. Single
                    ' quotes in the type are doubled so it stays a valid filter literal.
                    ' Antiguedad is compared as a quoted text value.
                    aRegTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aAniosLaborados & "'")
                    ' When no row matches, the per-day factor stays 0, which makes the Total,
                    ' Exento and EX30 all zero.
                    If aRegTiposIntegracion.Length > 0 Then
                        ' Turns the yearly day count into a per-day factor. For example, 15 days /
                        ' 365 ≈ 0.0411.
                        aDiasAguinaldoEsteAnio = CInt(aRegTiposIntegracion(0)("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the per-day factor, so anything reading Cap1
                    ' afterwards sees the factor and not the captured days.
                    .Item("30").Cap1 = aDiasAguinaldoEsteAnio
                    ' The factor is multiplied by the paid days (DNOM + DPEND + any extra day) and
                    ' the daily wage. For example, 15/365 × 15 × 400 ≈ 246.58.
                    .Item("30").Total = aDiasAguinaldoEsteAnio * (.Item("DNOM").Total + .Item("DPEND").Total + aPagoConfianzaQuincenal) * mTRABAJADOR.SueldoDiario

                    If aMonto > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = SUELDO_CERO
                    Else
                        .Item("30").Exento = aMonto
                        .Item("30").Gravado = .Item("30").Total - aMonto
                    End If
                    ' EX30 records only the exempt part. Unlike p_30_AGUINALDO_, this method adds
                    ' nothing to PGR2.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When captured, concept 31 takes the first non-zero of Cap1, Cap2 and Cap3, or zero if none
    ''' is set. When not captured, it keeps its existing Total. Its exempt part is capped per call,
    ''' not against an annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> SUELDO_CERO Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> SUELDO_CERO Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> SUELDO_CERO Then
                        .Item("31").Total = .Item("31").Cap3
                    Else : .Item("31").Total = SUELDO_CERO
                    End If
                End If

                '**CONCEPTO TIPO EXENTO (Maximo 15 UMA)
                Dim mCOMP As Double
                ' The cap is 15 reference daily wages. For example, UMA_Diario 100 gives 1500, so
                ' a Total of 4000 yields EX31 1500, PGR2 +2500, Exento 1500 and Gravado 2500.
                mCOMP = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mCOMP Then
                    .Item("EX31").Total = mCOMP
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mCOMP
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the cap, the whole Total is exempt and PGR2 grows by zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like 27B, an uncaptured 31A keeps its previous Total, which is still added to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, concept 32B takes Cap1, or Cap2 if Cap1 is zero, or zero if both are empty.
    ''' Uncaptured, it keeps its previous Total.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'PROCEDIMIENTO para la captura
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> SUELDO_CERO Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> SUELDO_CERO Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else : mCONCEPTOS.Item("32B").Total = SUELDO_CERO
                    End If
                End If
                ' The full 32B amount goes to PGR2 rather than PGR1, and Exento stays 0.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 40 from a captured amount or from gPARAMS02 settings chosen by the worker's
    ''' CategoriaFactor. The result is fully taxable and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'PROCEDIMIENTO para la captura
        Try
            With mCONCEPTOS
                Dim aCONCEPTO As CLS_CONCEPTO
                Dim aMETODO_PAGO_CALCULO As Integer  '(0-MONTO,1-PUNTAJE), (0-MONTO,1-PORCPS)
                Dim aMONTO_VARIABLE As Double

                ' AplicaUma "SI" selects the UMA daily value as the reference wage; any other
                ' value selects the minimum wage.
                Dim aKUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim aKSM As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim aKDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                ' The ceiling on computed amounts is the reference wage times DNOM days. For
                ' example, 100 × 15 = 1500.
                Dim aTOPE_EXENTO As Double = aKUMA * aKDNOM

                aCONCEPTO = .Item("40")
                ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero if
                ' none is set, and skips the ceiling.
                If aCONCEPTO.Capturado Then
                    If aCONCEPTO.Cap1 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap1
                    ElseIf aCONCEPTO.Cap2 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap2
                    ElseIf aCONCEPTO.Cap3 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap3
                    Else : aCONCEPTO.Total = SUELDO_CERO
                    End If
                Else
                    If CStr(mTRABAJADOR.CategoriaFactor.Trim) = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > SUELDO_CERO Then
                            ' Category "C" with a Cp factor pays reference wage × factor × days
                            ' present (DVIG − DAUS). For example, 100 × 0.1 × (15 − 1) = 140.
                            ' Otherwise it pays the fixed Cc amount.
                            aCONCEPTO.Total = (aKUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioPuntualidadCc > SUELDO_CERO Then
                            aCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > SUELDO_CERO Then
                            ' Other categories try the Sp factor first, then Sc prorated as a
                            ' 15-day amount: Sc / 15 × days present. If no parameter is positive,
                            ' the Total keeps its previous value.
                            aCONCEPTO.Total = (aKUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioPuntualidadSc > SUELDO_CERO Then
                            aCONCEPTO.Total = (gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        End If
                    End If
                    ' Only computed amounts reach this ceiling. A Total equal to or above it is
                    ' set to exactly the ceiling.
                    If aCONCEPTO.Total >= aTOPE_EXENTO Then
                        aCONCEPTO.Total = aTOPE_EXENTO
                    End If
                End If
                aCONCEPTO.Exento = SUELDO_CERO
                aCONCEPTO.Gravado = aCONCEPTO.Total - aCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 40B takes Cap1 when captured. Otherwise it assigns fixed amounts by company, branch
    ''' and position prefix, and the later checks override the earlier ones. The result is added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                )

        Try
            With mCONCEPTOS
                Dim aRestoDias As Double

                'PROCEDIMIENTO para la captura
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absence days beyond DIAST, floored at zero. For example, DAUS 2 and DIAST 1
                    ' leave 1, which cancels the amount in the check below.
                    aRestoDias = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    aRestoDias = IIf(aRestoDias < SUELDO_CERO, 0, aRestoDias)
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    ' The prefix test covers only the first two characters, so any position
                    ' starting with "32" qualifies.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' For company 001 positions with prefix 188, 187 or 32, any remaining absence
                    ' day sets the amount back to zero.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 3) = "188" Or Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 2) = "32" Or Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 3) = "187") AndAlso aRestoDias > SUELDO_CERO Then
                        .Item("40B").Total = SUELDO_CERO
                    End If

                    ' This runs last and does not look at absences, so company 005, branch 012,
                    ' position prefix 188 always gets 100. If no rule matches, the Total keeps its
                    ' previous value.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(CStr(mTRABAJADOR.ClavePuesto.Trim), 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If
                'OBTENGO EL PUNTO GRAVADO 
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = SUELDO_CERO
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41 the same way as p_40_PremioPuntualidad, using the PremioAsistencia
    ''' parameters. The result is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim aCONCEPTO As CLS_CONCEPTO
                Dim aMETODO_PAGO_CALCULO As Integer  '(0-MONTO,1-PUNTAJE), (0-MONTO,1-PORCPS)
                Dim aMONTO_VARIABLE As Double

                Dim aKUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim aKSM As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim aKDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim aTOPE_EXENTO As Double = aKUMA * aKDNOM

                aCONCEPTO = .Item("41")
                If aCONCEPTO.Capturado Then
                    If aCONCEPTO.Cap1 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap1
                    ElseIf aCONCEPTO.Cap2 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap2
                    ElseIf aCONCEPTO.Cap3 <> SUELDO_CERO Then
                        aCONCEPTO.Total = aCONCEPTO.Cap3
                    Else : aCONCEPTO.Total = SUELDO_CERO
                    End If
                Else
                    ' For category "C", the Cp factor is checked before the fixed Cc amount. For
                    ' other categories, Sc is checked before Sp, which is the reverse of the order
                    ' concept 40 uses.
                    If CStr(mTRABAJADOR.CategoriaFactor.Trim) = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > SUELDO_CERO Then
                            aCONCEPTO.Total = (aKUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioAsistenciaCc > SUELDO_CERO Then
                            aCONCEPTO.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > SUELDO_CERO Then
                            ' Sc is treated as a 15-day amount prorated over days present. For
                            ' example, 300 / 15 × 14 = 280, which is then limited by the ceiling
                            ' below.
                            aCONCEPTO.Total = (gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        ElseIf gPARAMS02.PremioAsistenciaSp > SUELDO_CERO Then
                            aCONCEPTO.Total = (aKUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                        End If
                    End If
                    If aCONCEPTO.Total >= aTOPE_EXENTO Then
                        aCONCEPTO.Total = aTOPE_EXENTO
                    End If
                End If
                aCONCEPTO.Exento = SUELDO_CERO
                aCONCEPTO.Gravado = aCONCEPTO.Total - aCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region
End Class
