' Computes the payroll tax withholding concepts of a concept collection keyed by string codes.
' Every routine reads and overwrites the Total of entries in that shared collection, and the
' functions assign no return value. Most routines use the same capture rule: when a concept is
' Capturado or has a nonzero capture, the first nonzero of Cap1, Cap2 and Cap3 replaces the
' calculated Total. Some routines read totals written by others, so call order matters: 51F reads
' 51J, and 51G and 51J read 01A. Each routine catches any exception and shows it in a MessageBox,
' so totals written before the failure are kept.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_LICENCIAS
Imports LORVAVEX.ESPIRIT.MOD_EVENTOS
Imports LORVAVEX.ESPIRIT.MOD_Tabla_ISR
Imports LORVAVEX.ESPIRIT.MOD_TABLAS_
Imports LORVAVEX.ESPIRIT.MOD_PERIODOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_GLOBAL_FORMULAS
Imports System.Math
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports System.Data.OleDb
#End Region '#Region "IMPORTS"

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

#Region "IMPUESTOS 2018"

    ''' <summary>
    ''' Projects the taxable base over the remaining sequences of the month and spreads the
    ''' outstanding tax over them. With SecuenciasMes 4, SecuenciaActual 3, a PGR1 Total of 10000
    ''' and 20000 accumulated, the base is 10000*2+20000 = 40000. If the bracket tax is 6000 and
    ''' 3000 of IMP1 has already accumulated, IMP1 becomes 3000/2 = 1500. Results are written to
    ''' IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc _
                                   , mPERIODO As CLS_PERIODO _
                                   , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' This is declared outside the Try so the Catch can put the worker's Clave in the message.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
#Region "VARIABLES_"
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LI As Double
            Dim CF As Double
            Dim A As Double
            Dim L As Double
            Dim LRS As Double
            Dim CUOTAS As Double
            Dim BASEGRAV As Double

            Dim TABLA_415 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_416 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_417 As CLS_TABLAS_IMPUESTOS

            Dim MesesRestantes As Integer
            ' Counts the current sequence as well: with 4 sequences in the month and the current
            ' one being 4, one sequence remains.
            MesesRestantes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            ' Keeps the divisor at least 1, so the later divisions by MesesRestantes cannot be
            ' zero or flip the sign.
            If MesesRestantes <= 0 Then MesesRestantes = 1

#End Region '#Region "VARIABLES_"

#Region "PERCEPCIONES GRAVADAS"
            ' A captured PGR1 is used as the whole base as it stands. It is not multiplied by the
            ' remaining sequences, and the accumulated amount is not added.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                BASEGRAV = CONCEPTOS("PGR1").Total
            Else
                ' The taxable base is this period's total repeated for each remaining sequence,
                ' plus what has already been accumulated in the month.
                BASEGRAV = CONCEPTOS("PGR1").Total * MesesRestantes + ANUALES("PGR1").AcumuladoMensual
            End If
#End Region '#Region "PERCEPCIONES GRAVADAS"

#Region "IMPUESTO PROYECTADO"
            ' Tests the period Total and not BASEGRAV, so a zero current total zeroes the tax even
            ' when earlier periods accumulated income.
            If CONCEPTOS("PGR1").Total > 0 Then
                '-------------------------------------------------------------------------------
                '1.- Obtención de tablas de aplicación para la Base Gravada Proyectada:
                '-------------------------------------------------------------------------------
                TABLA_415 = Nothing
                ' TABLA_416 is looked up but no value from it is read in this routine. Only the
                ' 415 row (tax bracket) and the 417 row (CuotaFija used as the credit) feed the
                ' results.
                TABLA_416 = Nothing
                TABLA_417 = Nothing

                TABLA_415 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASEGRAV)
                TABLA_416 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASEGRAV)
                TABLA_417 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASEGRAV)


                '-------------------------------------------------------------------------------
                '2.- Obtención del Impuesto Sobre la Renta:
                '-------------------------------------------------------------------------------
                '2.1.- Cálcula del IMPUESTO SOBRE LA RENTA (PROYECTADO):
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    ' Bracket formula: (base - LimiteInferior) * Excedente% + CuotaFija. With a
                    ' row of 8000, 500 and 20 and a base of 10000, the tax is 2000*0.2+500 = 900.
                    LI = TABLA_415.LimiteInferior   'Limite inferior
                    CF = TABLA_415.CuotaFija        'Cuota fija
                    A = TABLA_415.Excedente / 100   'Porcentaje sobre el excedente del límite inferior
                    L = (BASEGRAV - LI) * A
                    CUOTAS = L + CF                 'Suma de la cuota fija mas el percentil

                    ' Subtracts the tax already accumulated in the month, leaving what is still
                    ' owed for the rest of the month.
                    CONCEPTOS("IMP1").Total = CUOTAS - ANUALES("IMP1").AcumuladoMensual
                End If

                '2.2.- Cálculo del SUBSIDIO AL EMPLEO MIXTO:
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed amount of the row matching the projected base, less
                    ' what was already credited in the month.
                    LRS = TABLA_417.CuotaFija
                    CONCEPTOS("CRED").Total = (LRS) - ANUALES("CRED").AcumuladoMensual
                End If
                ' The division also applies to captured IMP1 and CRED values, so a captured figure
                ' is read as the amount for all remaining sequences and gets spread over them.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / MesesRestantes
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / MesesRestantes
            Else
                ' No current taxable income clears tax, credit and subsidy, so 51 and 51A come
                ' from a zero difference below.
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If
#End Region '#Region "IMPUESTO PROYECTADO"

#Region "DETERMINACIÓN DEL ISR A RETENER"
            '-------------------------------------------------------------------------------
            '3.- Detrminación del Impuesto Sobre la Renta a retener
            '-------------------------------------------------------------------------------
            Dim IMPUESTO As Double
            ' A positive net goes to 51 as tax to withhold. A negative net goes to 51A and keeps
            ' its negative sign.
            IMPUESTO = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            ' When the net is exactly zero, neither branch runs, and 51 and 51A keep the totals
            ' they had before this call.
            If IMPUESTO > 0 Then
                CONCEPTOS("51").Total = IMPUESTO
                CONCEPTOS("51A").Total = 0
            ElseIf IMPUESTO < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = IMPUESTO
            End If

            '-------------------------------------------------------------------------------
            'Se toman en cuenta Modificaciones realizadas a los valores calculados:
            '-------------------------------------------------------------------------------
            If CONCEPTOS("51").Capturado = True Then
                ' If 51 is captured but all three captures are zero, the calculated 51 stays, but
                ' 51A is still cleared.
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If
            ' Checked after 51, so when both are captured, 51A wins and 51 ends at zero.
            If CONCEPTOS("51A").Capturado = True Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If
#End Region '#Region "DETERMINACIÓN DEL ISR A RETENER"

        Catch ex As System.Exception
            ' The worker key in the message identifies which employee failed during a batch run.
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

#End Region '#Region "IMPUESTOS 2018"

#Region "IMPUESTO PROYECTADO SUBSIDIO MENSUAL"

    ''' <summary>
    ''' Delegates the whole monthly subsidy calculation to CalculaISRNominaIncisoCMixto and passes
    ''' Operacion through. Any error it raises is only shown in a message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            '-------------------------------------------------------------------------------
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As System.Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region '#Region "IMPUESTO PROYECTADO SUBSIDIO MENSUAL"

#Region "IMPUESTOS 2019"

    ''' <summary>
    ''' Annualises nothing. It scales the period's taxable income to a month of 30.4166 days, takes
    ''' the monthly tax, subsidy and credit from the tables, and scales each back to the days paid.
    ''' With PGR1 5000 over 15 days, the monthly base is 5000/15*30.4166 ≈ 10138.87. A monthly tax T
    ''' then becomes T/30.4166*15 for the period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , mPERIODO As CLS_PERIODO _
                                   , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
#Region "VARIABLES_"
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim LI As Double
            Dim CF As Double
            Dim A As Double
            Dim L As Double
            Dim LRS As Double
            Dim CUOTAS As Double
            Dim BASEGRAV As Double

            Dim LI4 As Double
            Dim CF4 As Double
            Dim A4 As Double
            Dim L4 As Double
            Dim LRS4 As Double
            Dim CUOTAS4 As Double
            Dim ISRSE As Double

            Dim TABLA_415 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_416 As CLS_TABLAS_IMPUESTOS
            Dim TABLA_417 As CLS_TABLAS_IMPUESTOS

            ' The parameter value is replaced on the next line, so every proration in this routine
            ' uses 30.4166 days per month.
            Dim DIAS_MES As Double = gPARAMS02.DiasProyecta
            DIAS_MES = 30.4166
            Dim DIASP As Double

            Dim BASEGR As Double
#End Region '#Region "VARIABLES_"

            ' The paid days are the nominal days plus the pending days. At zero, the Double
            ' divisions below give non-finite values instead of raising an error.
            DIASP = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

#Region "PERCEPCIONES GRAVADAS"
            ' The base is computed before the capture check, so a period with no captures still
            ' gets a monthly base.
            BASEGR = (CONCEPTOS("PGR1").Total / DIASP) * DIAS_MES

            ' The PGR1 captures are applied whether or not Capturado is set, and the first nonzero
            ' one replaces both the total and the monthly base.
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                BASEGR = (CONCEPTOS("PGR1").Total / DIASP) * DIAS_MES
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                BASEGR = (CONCEPTOS("PGR1").Total / DIASP) * DIAS_MES
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                BASEGR = (CONCEPTOS("PGR1").Total / DIASP) * DIAS_MES
            End If

#End Region '#Region "PERCEPCIONES GRAVADAS"

#Region "IMPUESTO PROYECTADO"
            '-------------------------------------------------------------------------------
            '1.- Obtención de tablas de aplicación para la Base Gravada Proyectada:
            '-------------------------------------------------------------------------------
            TABLA_415 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASEGR)
            ' TABLA_416 feeds the subsidised-tax split below, and TABLA_417 supplies the
            ' employment credit. All three rows are chosen by the same monthly base.
            TABLA_416 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASEGR)
            TABLA_417 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASEGR)

            '-------------------------------------------------------------------------------
            '2.- Obtención del Impuesto Sobre la Renta:
            '-------------------------------------------------------------------------------
            '2.1.- Cálcula del IMPUESTO SOBRE LA RENTA (PROYECTADO):

            LI = TABLA_415.LimiteInferior   'Limite inferior
            CF = TABLA_415.CuotaFija        'Cuota fija
            A = TABLA_415.Excedente / 100   'Porcentaje sobre el excedente del límite inferior
            ' The bracket formula is evaluated on the monthly base, and the result is a monthly
            ' tax.
            L = (BASEGR - LI) * A
            CUOTAS = L + CF                 'Suma de la cuota fija mas el percentil

            'Nuevo
            CONCEPTOS("IMP1").Total = (CUOTAS / DIAS_MES) * DIASP
            ' The monthly tax is prorated to DIASP days before any capture is applied. A captured
            ' IMP1 replaces the prorated figure directly.
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            '2.2.- Cálculo del SUBSIDIO AL EMPLEO:
            '2.2.1.- Cálcula del IMPUESTO SOBRE LA RENTA:
            LI4 = TABLA_416.LimiteInferior   'Limite inferior SUBSIDIO
            ' These values come from the subsidy row, but they are combined with A, the excedente
            ' rate from TABLA_415.
            CF4 = TABLA_416.CuotaFija        'Cuota fija SUBSIDIO
            A4 = TABLA_416.Excedente / 100   'Porcentaje sobre el excedente del límite inferior SUBSIDIO
            ' The excess over the subsidy row's lower limit is multiplied by both rates, A from
            ' the tax row and A4 from the subsidy row.
            L4 = (BASEGR - LI4) * A * A4
            CUOTAS4 = L4 + CF4               'Suma de la cuota fija mas el percentil

            ' These two hold the split of CUOTAS4 driven by gPARAMS02.FactorSubcidio. With CUOTAS4
            ' 400 and a factor of 0.6, 240 is subsidised and 160 is not, and each part is then
            ' prorated to DIASP days.
            Dim ISRSUBSIDIADO As Double
            Dim ISRNOSUBSIDIADO As Double

            'Nuevo
            ISRSUBSIDIADO = CUOTAS4 * gPARAMS02.FactorSubcidio
            ' SUBS is subtracted from the tax below. SUBN is stored only for reporting in this
            ' routine.
            CONCEPTOS("SUBS").Total = (ISRSUBSIDIADO / DIAS_MES) * DIASP
            ISRNOSUBSIDIADO = CUOTAS4 - ISRSUBSIDIADO
            CONCEPTOS("SUBN").Total = (ISRNOSUBSIDIADO / DIAS_MES) * DIASP

            '2.2.2.- Cálculo del SUBSIDIO AL EMPLEO:
            LRS = TABLA_417.CuotaFija
            ' The credit is the fixed amount of the 417 row for the monthly base, prorated the
            ' same way as the tax.
            ISRSE = LRS

            'NUEVO
            CONCEPTOS("CRED").Total = (ISRSE / DIAS_MES) * DIASP

            ' Like PGR1, the CRED captures are applied without checking Capturado.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            '-------------------------------------------------------------------------------
            '3.- Detrminación del Impuesto Sobre la Renta a retener
            '-------------------------------------------------------------------------------
            Dim IMPUESTO As Double
            ' Both the subsidised portion and the credit reduce the prorated tax.
            IMPUESTO = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            ' Unlike d_51_ISPT_Proyecta, a zero net falls into the Else branch, so both 51 and 51A
            ' become zero.
            If IMPUESTO > 0 Then
                CONCEPTOS("51").Total = IMPUESTO
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = IMPUESTO
            End If

            '-------------------------------------------------------------------------------
            'Se toman en cuenta Modificaciones realizadas a los valores calculados:
            '-------------------------------------------------------------------------------
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' The 51A captures are applied without checking Capturado. In this routine, capturing
            ' one of 51 or 51A does not clear the other.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If

#End Region '#Region "IMPUESTO PROYECTADO"
        Catch ex As System.Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region '#Region "IMPUESTOS 2019"

#Region "IMPUESTOS 2019_ Reglamentarios"
    ''' <summary>
    ''' Computes 51B as the tax on annual items (concepts 30, 21 and 29) flagged with Reglamento 86.
    ''' Each item is spread over a 30-day month and added to a 30-day salary base. The increase in
    ''' tax on that base gives a rate, which is then applied to the item's full taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc _
                                   , mPERIODO As CLS_PERIODO _
                                   , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Impuesto de días pendientes
        'PARCH. Se ocupa Reglamento 86 en sintaxis completa para evitar ArithmeticException con Crystal Reports
        Try
            ' The concept codes used below: 30 with exempt part EX30, 21 with EX21, 29 with no
            ' exempt part, and the adjustment concepts 890Z and 590Z.
            Dim CN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ISRDP As Double
            Dim ISR29 As Double
            Dim ISR21 As Double
            Dim ISRAA As Double

            Dim IMPUESTO86 As New CLS_IMPUESTOS
            Dim IMPUESTODP86 As New CLS_IMPUESTOS
            Dim IMPUESTO2986 As New CLS_IMPUESTOS
            ISRDP = 0
            ISR29 = 0
            ISR21 = 0
            ISRAA = 0

            ' Fixed month length used for the salary base and for prorating each annual item.
            Dim Dias As Integer = 30

            'Aqui se calcula el impuesto de Nominas tradicionales
            'Se usan ingresos gravados y criterios tradicionales
            'ISR de percepciones oridinarias

            Dim BASEGRAV1 As Double = mTRABAJADOR.SueldoDiario * Dias

            ' This is the reference tax on the salary alone. Each item's marginal tax is measured
            ' against it.
            IMPUESTO86.CalculoReglamento113SinSubsEmp_(BASEGRAV1)

            ' Only concepts whose Reglamento is 86 are taxed here. Any other value leaves their
            ' part at zero.
            If CN("30").Reglamento = 86 Then    'Aguinaldo (30)
                ' A captured 51B skips the aguinaldo calculation. Its Cap1 is also used as the
                ' final 51B further down.
                If CN("51B").Capturado Then   'Si fue capturado el valor se respeta, no se calcula
                    ISRDP = CN("51B").Cap1
                Else
                    '1) Sacar la Base Gravable total de nómina del ejercicio
                    '2) Sacar el impuesto de toda la percepción gravada

                    '3) Aplicar la fórmula:

                    'Si la empresa opera mas que el aguinaldo 
                    '+Ingresos menores 
                    ' - Retenciones de impuestos
                    Dim BASEGRAV2 As Double = CN("30").Total - CN("EX30").Total
                    ' With SueldoDiario 300 the salary base is 9000. A taxable aguinaldo of 4000
                    ' (6000 - 2000 exempt) gives 4000/365*30 ≈ 328.77 per month, for a combined
                    ' base of 9328.77.
                    Dim INGRESO_GRAVADO2 As Double = BASEGRAV2 / 365 * Dias
                    Dim BG_TOTAL2 As Double = BASEGRAV1 + INGRESO_GRAVADO2
                    IMPUESTODP86.CalculoReglamento113SinSubsEmp_(BG_TOTAL2)

                    ' Marginal tax is the tax on salary plus the monthly share, minus the tax on
                    ' salary alone. Dividing by the monthly share gives the effective rate, which
                    ' is applied to the full 4000.
                    Dim NETO = IMPUESTODP86.ISPT - IMPUESTO86.ISPT
                    ' The guard prevents dividing by zero when the item has no taxable amount.
                    If INGRESO_GRAVADO2 <> 0 Then
                        Dim PorcentajeImpuesto As Double = NETO / INGRESO_GRAVADO2
                        ISRDP = BASEGRAV2 * PorcentajeImpuesto
                    Else
                        ISRDP = 0
                    End If

                    ' When an annual adjustment has been captured with a nonzero amount in 890Z or
                    ' 590Z, the aguinaldo tax is dropped.
                    If (CN("890Z").Capturado Or CN("590Z").Capturado) And (CN("890Z").Cap1 <> 0 Or CN("590Z").Cap1 <> 0) Then
                        ISRDP = 0
                    End If
                End If
            Else
                ISRDP = 0
            End If
            ' Prima vacacional follows the same marginal-rate method, using its taxable part after
            ' EX21.
            If CN("21").Reglamento = 86 Then    'Prima Vac. (21)
                Dim ING21 As Double = CN("21").Total - CN("EX21").Total
                Dim ING21_29_60 As Double = ING21 / 365 * Dias
                Dim BG_TOTAL85 As Double = BASEGRAV1 + ING21_29_60
                ' IMPUESTO2986 is reused for concept 29 below. Each use recalculates before
                ' reading ISPT, so the values do not carry over.
                IMPUESTO2986.CalculoReglamento113SinSubsEmp_(BG_TOTAL85)
                Dim NETO = IMPUESTO2986.ISPT - IMPUESTO86.ISPT
                If ING21_29_60 <> 0 Then
                    Dim PorcentajeImpuesto As Double = NETO / ING21_29_60
                    ISR21 = ING21 * PorcentajeImpuesto
                Else
                    ISR21 = 0
                End If
            Else
                ISR21 = 0
            End If

            ' Prima dominical uses the same method, but its full total is treated as taxable.
            If CN("29").Reglamento = 86 Then    'Prima Dominical (29)
                Dim ING29 As Double = CN("29").Total      'Se omite exento
                Dim ING29_21_30 As Double = ING29 / 365 * Dias
                Dim BG_TOTAL2938 As Double = BASEGRAV1 + ING29_21_30
                'Para nómina grabada
                IMPUESTO2986.CalculoReglamento113SinSubsEmp_(BG_TOTAL2938)
                Dim NETO = IMPUESTO2986.ISPT - IMPUESTO86.ISPT
                If ING29_21_30 <> 0 Then
                    Dim PorcentajeImpuesto As Double = NETO / ING29_21_30
                    ISR29 = ING29 * PorcentajeImpuesto
                Else
                    ISR29 = 0
                End If
            Else
                ISR29 = 0
            End If

            ' A captured 51B overrides the combined calculation with Cap1.
            If CN("51B").Capturado Then
                CN("51B").Total = CN("51B").Cap1
            Else
                ' ISRAA is never assigned a nonzero value here, so 51B is the sum of the three
                ' item taxes. Negative marginal results are clamped to zero.
                CN("51B").Total = ISRDP + ISR21 + ISR29 + ISRAA
                If CN("51B").Total < 0 Then
                    CN("51B").Total = 0
                End If
            End If

            ' For a special period that is not also IsEspecial2, the regular tax, credit and
            ' withholding concepts are cleared, leaving only 51B.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CN("51A").Total = 0
                CN("51").Total = 0
                CN("IMP1").Total = 0
                CN("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN_034.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes 51C either from a capture or by applying the effective tax rate of a one-month salary
    ''' to PGR3. A negative result moves to concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc _
                                          , mPERIODO As CLS_PERIODO _
                                          , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim CN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' C1 is the same object stored in the collection, so assigning C1.Total updates 51C in
            ' place.
            Dim C1 As CLS_CONCEPTO = CN("51C")

            ' If the concept is captured but all three captures are zero, 51C is set to zero
            ' instead of being calculated.
            If C1.Capturado Then
                If C1.Cap1 <> 0 Then
                    C1.Total = C1.Cap1
                ElseIf C1.Cap2 <> 0 Then
                    C1.Total = C1.Cap2
                ElseIf C1.Cap3 <> 0 Then
                    C1.Total = C1.Cap3
                Else
                    C1.Total = 0
                End If
            Else
                'Calculos
                Dim dias As Integer
                Dim base As Double
                Dim p As Double = 0
                Dim Importe As Double

                ' The month length comes from the period's start date, so a 31-day month with
                ' SueldoDiario 200 gives a base of 6200.
                dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                base = mTRABAJADOR.SueldoDiario * dias
                Dim LTI_ As New CLS_IMPUESTOS
                With LTI_
                    .CalculoReglamento113SinSubsEmp_(base)
                    ' The rate is tax over base. A zero daily wage makes base zero, and p becomes
                    ' a non-finite Double rather than raising an error.
                    p = .ISPT / base
                End With

                ' With p = 0.1 and PGR3 3000, 51C becomes 300. A PGR3 of -3000 instead sets 800 to
                ' 300 and 51C to 0.
                Importe = mCONCEPTOS("PGR3").Total * p
                If Importe < 0 Then
                    mCONCEPTOS("800").Total = Importe * -1
                    C1.Total = 0
                Else
                    C1.Total = Importe
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SUBSIDIO_CAUSADO"

#Region "IMPUESTO SOBRE LA RENTA 2012"
    ''' <summary>
    ''' Turns a one-off capture on 51D into 890Z or 590Z and then clears 51D. A capture is therefore
    ''' used only once per run, and 51D never keeps a total of its own.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc _
                                    , mPERIODO As CLS_PERIODO _
                                    , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , mSALDOS As CLS_SALDOS_COLLECTION _
                                    , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The capture sign decides the target: Cap1 of -500 puts 500 in 890Z, and Cap1 of 500
            ' puts 500 in 590Z. Only Cap1 is read.
            Dim C1 As CLS_CONCEPTO = mCONCEPTOS("51D") 'Ajuste de Ispt

            If C1.Capturado Then
                If C1.Cap1 <> 0 Then
                    If C1.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = C1.Cap1 * -1
                    ElseIf C1.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = C1.Cap1
                    End If
                End If
                ' Every capture field and the flag are reset, so calling the routine again does
                ' not move the same amount twice.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Applies the 51B captures without checking Capturado. With no nonzero capture, the existing
    ''' total is left as it is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first nonzero capture wins: Cap1, then Cap2, then Cap3.
            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51C from a capture or, when it is not captured, by collecting payments from the
    ''' worker's 51C balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , mPERIODO As CLS_PERIODO _
                                    , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Once the concept is captured, only Cap1 is used. A zero Cap1 sets 51C to zero.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balances collection, an uncaptured 51C keeps the total it already had.
                If Not mSALDOS Is Nothing Then
                    Dim c As CLS_SALDOS
                    Dim PendienteISPT As Double
                    ' Every balance with key 51C adds to the total, so several matching balances
                    ' add up, on top of any total that was already there.
                    For Each c In mSALDOS
                        If c.ClaveConcepto = "51C" Then
                            ' With Saldo 1000 and Descuento 300, the pending amount is 700: 300 is
                            ' charged and 700 stays as the balance. With Saldo 200 and Descuento
                            ' 300, only 200 is charged and the balance becomes 0.
                            PendienteISPT = c.Saldo - c.Descuento
                            ' IIf evaluates both branches and returns Object, which is converted
                            ' back to Double when added.
                            mCONCEPTOS("51C").Total += IIf(PendienteISPT > 0, c.Descuento, c.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(PendienteISPT > 0, PendienteISPT, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#Region "SUBSIDIO_EMPLEO"
    ''' <summary>
    ''' Applies the 51E captures without checking Capturado and leaves the existing total when all
    ''' are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-------------------------------------------------------------------------------
            'Total Creido Anterior
            '-------------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The first nonzero capture wins: Cap1, then Cap2, then Cap3.
            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "IMPUESTOS A RETENER (DISTINTOS QUE NO SUMAN AL ISR)" 'ISR RLISR ART 1-34-1-42

    ''' <summary>
    ''' This routine and the ones after it for 51C, 51D, 51E, 51H and 51I have the same shape. A
    ''' captured Cap1 replaces the total, and the exempt and taxed parts are cleared, so these
    ''' concepts do not add to any exempt or taxable base.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only Cap1 is read. A captured zero still sets the total to zero.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If
            ' The exempt and taxed parts are cleared even when no capture exists, on every call.
            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 51B, applied to concept 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51C").Capturado Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If
            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule, applied to 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51D").Capturado Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If
            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Capturado Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            End If
            CONCEPTOS("51E").Exento = 0
            CONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds a flat 10% of the 01A total, for example 1000 on 10000. There is no capture check,
    ''' so any capture on 51G is overwritten.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The routine reads whatever 01A holds at the time of the call, so 01A has to be final
            ' before this runs.
            Dim ISR As Double = CONCEPTOS("01A").Total * 0.1
            CONCEPTOS("51G").Total = ISR
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture and clearing rule, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51H").Capturado Then
                CONCEPTOS("51H").Total = CONCEPTOS("51H").Cap1
            End If
            CONCEPTOS("51H").Exento = 0
            CONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture and clearing rule, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51I").Capturado Then
                CONCEPTOS("51I").Total = CONCEPTOS("51I").Cap1
            End If
            CONCEPTOS("51I").Exento = 0
            CONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores 16% of 01A as a negative amount unless it is captured. For example, 01A of 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51J").Capturado Then
                CONCEPTOS("51J").Total = CONCEPTOS("51J").Cap1
            Else
                ' The negative sign is reversed by d_51F_IVA_RETENIDO_, which depends on this
                ' total.
                CONCEPTOS("51J").Total = CONCEPTOS("01A").Total * 0.16 * -1
            End If
            CONCEPTOS("51J").Exento = 0
            CONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes two thirds of 51J and flips its sign, so a 51J of -1600 gives 1066.67.
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ must run first, or the previous 51J is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51F").Capturado Then
                CONCEPTOS("51F").Total = CONCEPTOS("51F").Cap1
            Else
                ' If 51J is captured as a positive amount, this produces a negative 51F.
                CONCEPTOS("51F").Total = CONCEPTOS("51J").Total / 3 * 2 * -1
            End If
            CONCEPTOS("51F").Exento = 0
            CONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
