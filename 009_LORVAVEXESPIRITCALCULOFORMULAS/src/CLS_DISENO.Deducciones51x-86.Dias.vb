' Computes per-worker payroll deductions and day-count concepts by reading and writing entries of
' the concept collection passed in, keyed by codes such as "61", "51B" or "DIASF". Each routine
' follows the same pattern: when the concept is marked Capturado, its Total comes from the
' captured fields. Otherwise the Total is derived from the worker's daily wage, gPARAMS02
' settings, other concepts' totals, CLS_IMPUESTOS tax calculations, or row counts in the global
' tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES. Several routines read totals of other
' concepts ("56", "08A", "PGR2", "31A", "PGR3"), so those must already be computed when these run.
' Results are written onto the concept objects rather than returned. Any exception is shown in a
' message box and swallowed, leaving the concept as it was at the point of failure.
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.FUNCIONES_001
Imports LORVAVEX.ESPIRIT.FUNCIONES_002
Imports LORVAVEX.ESPIRIT.FUNCIONES_NOMBRAMIENTOS


Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' When captured, Cap1 takes priority and is read as a number of days multiplied by the
    ''' worker's daily wage. Cap2 is used as a direct amount only when Cap1 is zero, and with both
    ''' at zero the total is cleared. For example, SueldoDiario 400 and Cap1 2 give 800 whatever
    ''' Cap2 holds. An uncaptured concept is left untouched here.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado = True Then
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 'Días
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2 'Directo
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is only reported to the user, so the payroll run goes on with whatever
            ' Total the concept already had; the other routines handle errors the same way.
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured Cap1 is copied straight into Total, and an uncaptured concept keeps its
    ''' existing Total. The routines for concepts 65, 68, 84, 85 and 86 below follow this same rule.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception

            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception

            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only when concept 56 has a non-zero total for this period, so 56 must be computed
    ''' before this runs. Otherwise concept 66 is forced to zero, even when it is captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    'CAPTURADO
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        ' acumulado menos la capturada sea menor que el INFONAVIT a descontar
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then 'QA295
                            'si es fin de bimestre
                            If mPERIODO.IsBimestreFin Then
                                ' At the last period of the bimester, the remainder is charged so
                                ' the bimester adds up exactly to the policy amount. With a policy
                                ' of 300, 225 accumulated gives 75 and 250 accumulated gives 50.
                                .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit - (mANUALES.Item("66").AcumuladoBimestral))
                            Else
                                ' Earlier periods get an equal share of the policy; for example,
                                ' 300 over 4 periods gives 75 each. The amount already accumulated
                                ' only decides whether anything is charged, not how much.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre  'Entre el numero de periodos que existen en el bimestre.
                            End If
                        Else : .Item("66").Total = 0 : End If
                    End If
                Else : .Item("66").Total = 0 : End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then .Item("68").Total = (.Item("68").Cap1)
            End With
        Catch ex As Exception

            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the extra ISR attributable to PTU amounts whose concepts carry Reglamento
    ''' 86. Each amount is first scaled to a monthly portion. The tax on the wage base plus that
    ''' portion is then compared with the tax on the base alone, and the resulting marginal rate is
    ''' applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impMensual As New CLS_IMPUESTOS
        Dim impMensualPTU As New CLS_IMPUESTOS
        Dim impMensualPTUSin As New CLS_IMPUESTOS

        Dim factor As Double
        Try
            With mCONCEPTOS
                Dim diasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The base uses a fixed 30 days of daily wage, unlike d_51xx_REGLAMENTO_79_, which
                ' uses the real number of days in the period's starting month.
                Dim baseGravMensual As Double = mTRABAJADOR.SueldoDiario * 30  'Base gravable grabado en el recibo.
                Dim gravadoISPT As Double = 0
                Dim gravadoISPTExc As Double = 0
                Dim vPTU As Double
                Dim vPTUGrav As Double
                Dim difISPT As Double
                Dim factorGrav As Double
                ' Baseline ISR on the wage alone; every tax difference below is measured against
                ' this value. It is computed before the captured check, so it also runs when 51B
                ' ends up captured.
                impMensual.CalculoReglamento113SinSubsEmp_(baseGravMensual)  'ISR determinado sin Crédito.

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' PTU grabada.
                    If .Item("08A").Reglamento = 86 Then

                        ' The PTU from concept 08A is kept apart in gravadoISPTExc, while the
                        ' other two sources accumulate in gravadoISPT. All three parts are added
                        ' together at the end.
                        vPTU = .Item("08A").Total
                        ' Converts the PTU to a monthly equivalent by dividing it by 365 and
                        ' multiplying by 30.4; a PTU of 3650 gives 3650 / 365 * 30.4 = 304.
                        vPTUGrav = vPTU / 365 * 30.4
                        Dim baseGrav_Separado As Double = baseGravMensual + vPTUGrav
                        ' The same CLS_IMPUESTOS instance is reused by each block. Its ISPT is
                        ' read right after each call, so every block compares its own base against
                        ' the baseline.
                        impMensualPTU.CalculoReglamento113SinSubsEmp_(baseGrav_Separado)  'Se calcula el ISR con REGLAMENTO de la PTU separada.

                        difISPT = impMensualPTU.ISPT - impMensual.ISPT
                        If vPTUGrav <> 0 Then
                            ' factorGrav is the marginal rate on the monthly portion. If the tax
                            ' rises by 30.4 when 304 is added, the factor is 0.1, and applying it
                            ' to the whole PTU of 3650 gives 365. A zero monthly portion skips the
                            ' division and contributes nothing.
                            factorGrav = difISPT / vPTUGrav
                            gravadoISPTExc = vPTU * factorGrav
                        Else
                            gravadoISPTExc = 0
                        End If
                    Else
                        gravadoISPTExc = 0
                    End If


                    ' PTU grabada.
                    If .Item("31").Reglamento = 86 Then

                        ' This block is gated by the Reglamento of concept 31, but it takes its
                        ' amount from the total of PGR2.
                        vPTU = .Item("PGR2").Total
                        vPTUGrav = vPTU / 365 * 30.4
                        Dim baseGrav_Separado As Double = baseGravMensual + vPTUGrav
                        impMensualPTU.CalculoReglamento113SinSubsEmp_(baseGrav_Separado)  'Se calcula el ISR con REGLAMENTO de la PTU separada.

                        difISPT = impMensualPTU.ISPT - impMensual.ISPT
                        If vPTUGrav <> 0 Then
                            factorGrav = difISPT / vPTUGrav
                            ' Added with += so that the 31A block below accumulates onto the same
                            ' figure.
                            gravadoISPT += vPTU * factorGrav
                        Else
                            gravadoISPT += 0
                        End If
                    Else
                        gravadoISPT += 0
                    End If

                    ' PTU grabada.
                    If .Item("31A").Reglamento = 86 Then

                        ' Same method again, this time using concept 31A's own total as the PTU
                        ' amount.
                        vPTU = .Item("31A").Total
                        vPTUGrav = vPTU / 365 * 30.4
                        Dim baseGrav_Separado As Double = baseGravMensual + vPTUGrav
                        impMensualPTU.CalculoReglamento113SinSubsEmp_(baseGrav_Separado)  'Se calcula el ISR con REGLAMENTO de la PTU separada.

                        difISPT = impMensualPTU.ISPT - impMensual.ISPT
                        If vPTUGrav <> 0 Then
                            factorGrav = difISPT / vPTUGrav
                            gravadoISPT += vPTU * factorGrav
                        Else
                            gravadoISPT += 0
                        End If
                    Else
                        gravadoISPT += 0
                    End If


                    ' The final deduction is the sum of all three parts, and a negative sum is
                    ' clamped to zero. When no source carries Reglamento 86, every part stays at 0
                    ' and so does 51B.
                    .Item("51B").Total = gravadoISPT + gravadoISPTExc
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C by applying the worker's effective monthly ISR rate to the total of PGR3.
    ''' Unlike 51B, no base-plus-amount recalculation is made; only the average rate on the wage
    ''' itself is used.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim diasMes As Integer
        Dim baseGravMensual As Double
        Dim factor As Double = 0
        Dim impMensual As New CLS_IMPUESTOS
        Dim gravadoISPT As Double
        Try
            Dim c_51xx As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

            If c_51xx.Capturado Then
                c_51xx.Total = c_51xx.Cap1
            Else
                diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base uses the actual number of days (28 to 31) in the month where
                ' the period starts.
                baseGravMensual = mTRABAJADOR.SueldoDiario * diasMes   'Base gravable mensual.
                ' Uses CalculoReglamento113_, whereas d_51x_REGLAMENTO_86_PTU_ uses
                ' CalculoReglamento113SinSubsEmp_.
                impMensual.CalculoReglamento113_(baseGravMensual)  'ISR determinado sin Crédito.
                ' The effective rate is ISR divided by the base. A daily wage of 500 in a 31-day
                ' month gives a base of 15500, an ISPT of 1550 gives a factor of 0.1, and a PGR3
                ' total of 2000 then yields 200. A zero base leaves the factor at 0, so 51C
                ' becomes 0 instead of dividing by zero.
                If baseGravMensual <> 0 Then factor = impMensual.ISPT / baseGravMensual  'Tasa efectiva aplicada.
                gravadoISPT = mCONCEPTOS.Item("PGR3").Total * factor  'Obtiene el gravado para el ISPT.

                c_51xx.Total = gravadoISPT
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region 'DEDUCCIONES

#Region "CONCEPTOS DIAS ESPECIALES"

    ''' <summary>
    ''' Only a captured Cap1 is copied into Total, and an uncaptured DAGU keeps its prior total.
    ''' c_DPTU_DIAS_PTU_ below does the same for DPTU.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region 'CONCEPTOS DIAS ESPECIALES


#Region "CONCEPTOS EN DIAS (AUSENTISMOS)"
    'Dias incapacidades, permisos, faltas, etc
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DIASF counts rows of type 'F' in gdtFALTAS for the worker within a date window. The
        ' counting routines in this region share this skeleton: a captured Cap1 wins, and
        ' otherwise the count runs only when PagoVigencia is "NO" (DPXP skips that check). An
        ' uncaptured concept is left untouched in any other case.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String
                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DIASF"

                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        ' A TipoCorteAusentismo of "A" selects the period's cut-off dates; any
                        ' other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, counting starts
                        ' from that date, so rows dated earlier are excluded. A movement outside
                        ' the window leaves it unchanged. Both ends of the window are inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        ' DataTable.Select filter on the trimmed worker key, the date column
                        ' bounded by the window formatted dd/MM/yyyy, and the row type.
                        query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='F')"

                        ' en dias pagados enla tabla de faltas
                        registros = gdtFALTAS.Select(query).Length

                        ' The count is capped at 6 when the period's Categoria begins with "S"; 8
                        ' matching rows yield 6, while 4 stay 4.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And registros > 6 Then registros = 6

                        ' capturado no se toca , acumulado 30
                        .Item("DIASF").Cap1 = registros
                        .Item("DIASF").Total = registros
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    '  Permiso por Paternidad V2.1.6.25
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the other absence counts, this one runs without checking PagoVigencia. It draws
        ' on gdtAUSENTISMOSc with type 'PP', and it applies no upper cap.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar permisos del concepto "DPXP"

                ''''''''' '2.0.0.22
                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    ' los cálculos no requieren del pago de la vigencia.
                    Dim vFecha_Inicial As Date
                    Dim vFecha_Final As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFecha_Inicial = mPERIODO.FechaCorteInicial
                        vFecha_Final = mPERIODO.FechaCorteFinal
                    Else
                        vFecha_Inicial = mPERIODO.FechaInicial
                        vFecha_Final = mPERIODO.FechaFinal
                    End If

                    ' Same window narrowing as DIASF: a last movement inside the window moves its
                    ' start forward.
                    If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                    query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='PP')"


                    ' en dias pagados enla tabla de permiso paternidad
                    registros = gdtAUSENTISMOSc.Select(query).Length

                    ' capturado no se toca , acumulado 
                    .Item("DPXP").Cap1 = registros
                    .Item("DPXP").Total = registros
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    'Dias incapacidades, permisos, faltas, etc
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts incapacity rows in gdtINCAPACIDADES, whose columns are CLAVE_TRABAJADOR and FECHA
        ' rather than cve146 and fha194, filtered by tipo 'I' and clasificacion 'E'. DIASM and
        ' DIAST below differ only in clasificacion, using 'M' and 'T'.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DINCAP"

                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        ' Incapacity counts take their window choice from TipoCorteIncapacidades,
                        ' not TipoCorteAusentismo, so the two kinds can use different windows.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                        ' en dias pagados enla tabla de incapacidades
                        registros = gdtINCAPACIDADES.Select(query).Length

                        ' capturado no se toca , acumulado 30
                        .Item("DINCAP").Cap1 = registros
                        .Item("DINCAP").Total = registros
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    'Dias incapacidades, permisos, faltas, etc
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as DINCAP with clasificacion 'M', and no cap on the count.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DIASM"

                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                        ' en dias pagados enla tabla de incapacidades
                        registros = gdtINCAPACIDADES.Select(query).Length

                        ' capturado no se toca , acumulado 30
                        .Item("DIASM").Cap1 = registros
                        .Item("DIASM").Total = registros
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    'Dias incapacidades, permisos, faltas, etc
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as DINCAP with clasificacion 'T', and no cap on the count.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DIAST"

                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                        ' en dias pagados enla tabla de incapacidades
                        registros = gdtINCAPACIDADES.Select(query).Length

                        ' capturado no se toca , acumulado 30
                        .Item("DIAST").Cap1 = registros
                        .Item("DIAST").Total = registros
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    'Dias Permiso Solidario
    'Tipo 15
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as DIASF but with type 'O'. The cap of 6 depends on the worker's trimmed
        ' ClaveTipoNomina being "1", not on the period category.
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DIASO"

                If .Item("DIASO").Capturado = True Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='O')"

                        ' en dias pagados enla tabla de faltas
                        registros = gdtFALTAS.Select(query).Length

                        ' With ClaveTipoNomina "1", 9 matching rows become 6, while other payroll
                        ' types keep the full count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then registros = 6

                        ' capturado no se toca 
                        .Item("DIASO").Cap1 = registros
                        .Item("DIASO").Total = registros
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    'dias permiso sin sueldo
    'Tipo 09
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same skeleton as DIASO, counting type 'P' rows in gdtFALTAS, including the cap of 6 for
        ' ClaveTipoNomina "1".
        Try
            With mCONCEPTOS

                ' variables para obtener query de cada concepto
                Dim query As String


                Dim registros As Integer = 0

                ' codigo para validar incapacidades del concepto "DIASP"

                ''''''''' '2.0.0.22
                If .Item("DIASP").Capturado = True Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    ' los cálculos requieren del pago de la vigencia.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim vFecha_Inicial As Date
                        Dim vFecha_Final As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFecha_Inicial = mPERIODO.FechaCorteInicial
                            vFecha_Final = mPERIODO.FechaCorteFinal
                        Else
                            vFecha_Inicial = mPERIODO.FechaInicial
                            vFecha_Final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And mTRABAJADOR.FechaUltimoMov <= vFecha_Final Then vFecha_Inicial = mTRABAJADOR.FechaUltimoMov

                        query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='P')"

                        ' en dias pagados enla tabla de faltas
                        registros = gdtFALTAS.Select(query).Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then registros = 6

                        ' capturado no se toca , acumulado 30
                        .Item("DIASP").Cap1 = registros
                        .Item("DIASP").Total = registros
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

#End Region 'CONCEPTOS EN DIAS (AUSENTISMOS)

End Class ' CLS_DISENO
