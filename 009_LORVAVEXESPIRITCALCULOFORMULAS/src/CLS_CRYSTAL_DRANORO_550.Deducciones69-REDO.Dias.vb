' Fills in payroll deduction concepts and day-count concepts for one worker in one period by
' reading and writing entries in the concept collection it is given, keyed by codes such as "77",
' "TOTA" or "DIASF". Most functions copy the captured amount Cap1 into Total when the concept was
' captured. The rest compute values: union dues from worker type and company, unworked hours from
' the daily wage, an overdraft from CLS_CONCEPTO.GetSobreGiro, cash rounding of the net total, and
' day counts from the shared tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES filtered by
' dates chosen from gPARAMS02. No function sets a return value, so results exist only in the
' collection, and callers must run them after the concepts they read (DNOM, TOTA, DEDU) hold final
' totals. Every exception is caught and shown in a message box prefixed with the function name,
' and the step stops there, so any assignment already made stays in place.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms
Imports System.Data

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "Cuota Sindical"

    ''' <summary>
    ''' Union dues for concept "77": a captured amount always wins; otherwise only worker types
    ''' whose first two characters are "SM" are charged. Companies "001" and "002" pay 5% of the
    ''' daily wage per payroll day, for example SueldoDiario 400 and DNOM 15 give 400 * 0.05 * 15 =
    ''' 300. Company "004" pays a flat 284. Any other company leaves Total as it was. DNOM must
    ''' already be calculated.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Try

            cCONCEPTOS = mCONCEPTOS
            CTRABAJADOR = mTRABAJADOR

            If cCONCEPTOS("77").Capturado Then
                cCONCEPTOS("77").Total = cCONCEPTOS("77").Cap1
            Else
                ' Mid from position 1 for 2 characters compares only the prefix, so "SM" and "SMX"
                ' both qualify, while "S" alone does not.
                If Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If CTRABAJADOR.ClaveCompania.Trim = "001" Or CTRABAJADOR.ClaveCompania.Trim = "002" Then
                        '0.05 X el Sueldo Diario X ( Numero de días de nómina )
                        cCONCEPTOS("77").Total = ((CTRABAJADOR.SueldoDiario * 0.05) * cCONCEPTOS("DNOM").Total)
                    End If
                    ' This is a separate If rather than ElseIf, but the company keys are distinct,
                    ' so at most one of the two assignments runs.
                    If CTRABAJADOR.ClaveCompania.Trim = "004" Then
                        'Se agrega Clave 004 para todos los sindicalizados el 25/05/2020
                        cCONCEPTOS("77").Total = 284
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Estacionamiento"

    ''' <summary>
    ''' Captured-only concept: when it is not captured, Total is neither reset nor computed, so it
    ''' keeps whatever value it already held.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("78").Capturado Then
                cCONCEPTOS("78").Total = cCONCEPTOS("78").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Pago Boletos de Avión"

    ''' <summary>
    ''' Same captured-only rule for concept "78A": Cap1 becomes Total, and nothing changes when the
    ''' concept is not captured.
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("78A").Capturado Then
                cCONCEPTOS("78A").Total = cCONCEPTOS("78A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Aguinaldo sindicato"

    ''' <summary>
    ''' Captured-only concept "79"; no amount is derived from wage or period.
    ''' </summary>
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("79").Capturado Then
                cCONCEPTOS("79").Total = cCONCEPTOS("79").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Ayuda pro familiar"

    ''' <summary>
    ''' Captured-only concept "80"; the worker and period arguments are not read.
    ''' </summary>
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("80").Capturado Then
                cCONCEPTOS("80").Total = cCONCEPTOS("80").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Multa Sindical"

    ''' <summary>
    ''' Captured-only concept "81"; an uncaptured concept keeps its prior Total.
    ''' </summary>
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("81").Capturado Then
                cCONCEPTOS("81").Total = cCONCEPTOS("81").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Gastos medicos menores"

    ''' <summary>
    ''' Captured-only concept "82": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("82").Capturado Then
                cCONCEPTOS("82").Total = cCONCEPTOS("82").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Gastos medicos mayores"

    ''' <summary>
    ''' Captured-only concept "83": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("83").Capturado Then
                cCONCEPTOS("83").Total = cCONCEPTOS("83").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Duplicado Gafete"

    ''' <summary>
    ''' Captured-only concept "84": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("84").Capturado Then
                cCONCEPTOS("84").Total = cCONCEPTOS("84").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

#End Region   'Diciembre 14, 2016 SE AGREGA ESTE CONCEPTO PARA CALCULO

#Region "Lite Support"

    ''' <summary>
    ''' Captured-only concept "84A": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("84A").Capturado Then
                cCONCEPTOS("84A").Total = cCONCEPTOS("84A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

#End Region    ''octubre 7 2019

#Region "Nota Consumo"

    ''' <summary>
    ''' Captured-only concept "69": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("69").Capturado Then
                cCONCEPTOS("69").Total = cCONCEPTOS("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Cuota EMME"

    ''' <summary>
    ''' Captured-only concept "73": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("73").Capturado Then
                cCONCEPTOS("73").Total = cCONCEPTOS("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Horas no laboradas"

    ''' <summary>
    ''' Writes concept "77", the same key used by d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the
    ''' two runs later decides the final Total. This function resets Total to 0 first, so an
    ''' uncaptured concept ends at 0.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Try

            cCONCEPTOS = mCONCEPTOS
            CTRABAJADOR = mTRABAJADOR

            cCONCEPTOS("77").Total = 0

            If cCONCEPTOS("77").Capturado Then
                ' Cap1 is read as hours: the hourly rate is the daily wage divided by 8, so
                ' SueldoDiario 400 and Cap1 3 give 50 * 3 = 150.
                If cCONCEPTOS("77").Cap1 <> 0 Then
                    cCONCEPTOS("77").Total = (CTRABAJADOR.SueldoDiario / 8) * cCONCEPTOS("77").Cap1
                End If

                ' Cap2 is checked after Cap1, so a nonzero Cap2 replaces the hour-based amount,
                ' e.g. Cap2 200 yields 200 even when Cap1 is 3.
                If cCONCEPTOS("77").Cap2 <> 0 Then
                    cCONCEPTOS("77").Total = cCONCEPTOS("77").Cap2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Reposición tarjeta vales"

    ''' <summary>
    ''' Captured-only concept "85": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("85").Capturado Then
                cCONCEPTOS("85").Total = cCONCEPTOS("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Reposición tarjeto nomina"

    ''' <summary>
    ''' Captured-only concept "86": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("86").Capturado Then
                cCONCEPTOS("86").Total = cCONCEPTOS("86").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FONDO FIJO"

    ''' <summary>
    ''' Captured-only concept "87": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("87").Capturado Then
                cCONCEPTOS("87").Total = cCONCEPTOS("87").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "ANTICIPO DE NOMINA DESCUENTO"

    ''' <summary>
    ''' Captured-only concept "90": Total mirrors Cap1 when captured.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("90").Capturado Then
                cCONCEPTOS("90").Total = cCONCEPTOS("90").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same body as the function above but for concept "91", so the two codes are captured and
    ''' totalled independently.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("91").Capturado Then
                cCONCEPTOS("91").Total = cCONCEPTOS("91").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Sobregiro"

    ''' <summary>
    ''' Overdraft concept "99": unlike the captured-only functions, Cap1 is overwritten on every run
    ''' with the value GetSobreGiro returns for the worker key, the period's current sequence and
    ''' the period key. Any captured Cap1 is therefore replaced.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CPERIODO As CLS_PERIODO

        Try

            cCONCEPTOS = mCONCEPTOS
            CTRABAJADOR = mTRABAJADOR
            CPERIODO = mPERIODO

            cCONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(CTRABAJADOR.Clave.Trim, CPERIODO.SecuenciaActual, CPERIODO.Clave)
            cCONCEPTOS("99").Total = cCONCEPTOS("99").Cap1

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

#End Region 'Octubre 05,2011

#Region "Redondeo"

    ''' <summary>
    ''' Cash rounding runs only when TipoPago, trimmed and upper-cased, is "EFECTIVO"; other payment
    ''' types leave TOTA, REDO and DEDU untouched.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Dadas las necesidades por parte del departamento de Nomina se necesita hacer el redondeo de los
        'centavos que se tienen al momento del calculo. Esto es utilizando la funcion Round del Total Liquido
        'al Efectivo. Y las diferencias que se van teniendo se van acumulando e incluyéndose en las
        'deducciones.
        'Para esto se debe crear un nuevo concepto el cual será el contenedor de las diferencias que se
        'van generando.
        'Vr 1.

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' Holds the net total rounded to whole units.
        Dim Vr1 As Double

        Try
            cCONCEPTOS = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim DIF As Double = 0

                ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234 and
                ' 1235.5 becomes 1236. A value such as 1234.56 becomes 1235.
                Vr1 = Math.Round(cCONCEPTOS("TOTA").Total, 0) ' Redondeamos el valor a pesos enteros

                ' The difference is positive when the total was rounded down and negative when
                ' rounded up: 1234.56 - 1235 = -0.44.
                DIF = cCONCEPTOS("TOTA").Total - Vr1

                ' Rounding to two decimals strips floating-point residue from the subtraction, for
                ' example -0.4400000000000546 becomes -0.44.
                DIF = Math.Round(DIF, 2)

                cCONCEPTOS("REDO").Total = DIF
                cCONCEPTOS("TOTA").Total = Vr1
                ' REDO is added to DEDU, so -0.44 lowers deductions by 0.44. A second call finds
                ' TOTA already whole, sets REDO to 0 and adds nothing, while the earlier addition
                ' to DEDU remains.
                cCONCEPTOS("DEDU").Total += cCONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Componentes de DIAS"

    ''' <summary>
    ''' Captured-only day concept "DAGU": Total mirrors Cap1 when captured.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("DAGU").Capturado Then
                cCONCEPTOS("DAGU").Total = cCONCEPTOS("DAGU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only day concept "DPTU": Total mirrors Cap1 when captured.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("DPTU").Capturado Then
                cCONCEPTOS("DPTU").Total = cCONCEPTOS("DPTU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days: a captured Cap1 wins. Otherwise rows are counted only when
    ''' PagoVigencia is "NO"; under any other setting Total is left unchanged. Each matching row in
    ''' gdtFALTAS counts as one day.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CPERIODO As CLS_PERIODO
        Dim FI As Date, FF As Date, ll As Integer
        Dim strWHERE As String


        Try

            CTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            CPERIODO = mPERIODO

            ll = 0

            If cCONCEPTOS("DIASF").Capturado Then
                cCONCEPTOS("DIASF").Total = cCONCEPTOS("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                ' selects its ordinary start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = CPERIODO.FechaCorteInicial
                    FF = CPERIODO.FechaCorteFinal
                Else
                    FI = CPERIODO.FechaInicial
                    FF = CPERIODO.FechaFinal
                End If

                ' When the worker's last movement date falls inside the range, counting starts at
                ' that date, so absences recorded before it are not counted.
                If CTRABAJADOR.FechaUltimoMov >= FI And CTRABAJADOR.FechaUltimoMov <= FF Then
                    FI = CTRABAJADOR.FechaUltimoMov
                End If

                ' Filter on worker key, date column fha194 within FI..FF inclusive, and type 'F',
                ' with dates written as dd/MM/yyyy text.
                strWHERE = "(cve146='" & CTRABAJADOR.Clave.Trim & "') and " & _
                           "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                           "(tipo ='F')"

                'Primeras faltas (Contador)
                ll = gdtFALTAS.Select(strWHERE).Length

                ' Payroll type "1" is capped at 6 days, so 8 matching rows yield 6, and other
                ' types keep the raw count.
                If CTRABAJADOR.ClaveTipoNomina.Trim = "1" And ll > 6 Then
                    ll = 6
                End If

                ' The count is written to both Cap1 and Total, so later steps see it as if it had
                ' been entered.
                cCONCEPTOS("DIASF").Cap1 = ll
                cCONCEPTOS("DIASF").Total = ll
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternality leave days: unlike the other counting functions, this one has no PagoVigencia
    ''' check, so uncaptured concepts are always recounted. It uses gdtAUSENTISMOSc with type 'PP',
    ''' the absence cut-off setting and no cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CPERIODO As CLS_PERIODO
        Dim FI As Date, FF As Date, ll As Integer
        Dim strWHERE As String


        Try

            CTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            CPERIODO = mPERIODO

            ll = 0

            If cCONCEPTOS("DPXP").Capturado Then
                cCONCEPTOS("DPXP").Total = cCONCEPTOS("DPXP").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = CPERIODO.FechaCorteInicial
                    FF = CPERIODO.FechaCorteFinal
                Else
                    FI = CPERIODO.FechaInicial
                    FF = CPERIODO.FechaFinal
                End If

                If CTRABAJADOR.FechaUltimoMov >= FI And CTRABAJADOR.FechaUltimoMov <= FF Then
                    FI = CTRABAJADOR.FechaUltimoMov
                End If

                strWHERE = "(cve146='" & CTRABAJADOR.Clave.Trim & "') and " & _
                           "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                           "(tipo ='PP')"

                ll = gdtAUSENTISMOSc.Select(strWHERE).Length

                cCONCEPTOS("DPXP").Cap1 = ll
                cCONCEPTOS("DPXP").Total = ll
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness incapacity days: a captured Cap1 wins; otherwise rows are counted only when
    ''' PagoVigencia is "NO". The date range comes from TipoCorteIncapacidades, and the filter runs
    ''' on gdtINCAPACIDADES using its own column names, with type 'I' and classification 'E'.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CPERIODO As CLS_PERIODO
        Dim FI As Date, FF As Date, ll As Integer
        Dim strWHERE As String


        Try

            CTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            CPERIODO = mPERIODO

            ll = 0

            If cCONCEPTOS("DINCAP").Capturado Then
                cCONCEPTOS("DINCAP").Total = cCONCEPTOS("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FI = CPERIODO.FechaCorteInicial
                    FF = CPERIODO.FechaCorteFinal
                Else
                    FI = CPERIODO.FechaInicial
                    FF = CPERIODO.FechaFinal
                End If

                If CTRABAJADOR.FechaUltimoMov >= FI And CTRABAJADOR.FechaUltimoMov <= FF Then
                    FI = CTRABAJADOR.FechaUltimoMov
                End If

                strWHERE = "(CLAVE_TRABAJADOR='" & CTRABAJADOR.Clave.Trim & "') and " & _
                           "(FECHA>='" & Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                           "(tipo ='I') and " & _
                           "(clasificacion = 'E')"

                ll = gdtINCAPACIDADES.Select(strWHERE).Length

                ' Periods whose category starts with "S" are capped at 6 days.
                If Mid(CPERIODO.Categoria, 1, 1) = "S" And ll > 6 Then
                    ll = 6
                End If

                ' Periods whose category starts with "Q" are capped at 15 only for workers with
                ' CategoriaFactor "C" and only when PagoConfianza is set; for example 20 rows give
                ' 15, or 20 if PagoConfianza is off.
                If Mid(CPERIODO.Categoria, 1, 1) = "Q" And CTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And ll > 15 Then
                    ll = 15
                End If

                cCONCEPTOS("DINCAP").Cap1 = ll
                cCONCEPTOS("DINCAP").Total = ll
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity days: same date range, movement-date adjustment and caps as DINCAP, but
    ''' counting classification 'M'. The nested If behaves like DINCAP's ElseIf, leaving Total
    ''' unchanged when the concept is not captured and PagoVigencia is not "NO".
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CPERIODO As CLS_PERIODO
        Dim FI As Date, FF As Date
        Dim strWHERE As String
        Dim ll As Integer

        Try

            CTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            CPERIODO = mPERIODO

            ll = 0

            If cCONCEPTOS("DIASM").Capturado Then
                cCONCEPTOS("DIASM").Total = cCONCEPTOS("DIASM").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FI = CPERIODO.FechaCorteInicial
                        FF = CPERIODO.FechaCorteFinal
                    Else
                        FI = CPERIODO.FechaInicial
                        FF = CPERIODO.FechaFinal
                    End If

                    If CTRABAJADOR.FechaUltimoMov >= FI And CTRABAJADOR.FechaUltimoMov <= FF Then
                        FI = CTRABAJADOR.FechaUltimoMov
                    End If

                    strWHERE = "(CLAVE_TRABAJADOR='" & CTRABAJADOR.Clave.Trim & "') and " & _
                       "(FECHA>='" & Format(FI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='I') and " & _
                       "(clasificacion = 'M')"

                    ll = gdtINCAPACIDADES.Select(strWHERE).Length

                    ' The 6-day cap for "S" periods and the 15-day cap below apply to maternity
                    ' days exactly as to general illness.
                    If Mid(CPERIODO.Categoria, 1, 1) = "S" And ll > 6 Then
                        ll = 6
                    End If

                    If Mid(CPERIODO.Categoria, 1, 1) = "Q" And CTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And ll > 15 Then
                        ll = 15
                    End If


                    cCONCEPTOS("DIASM").Cap1 = ll
                    cCONCEPTOS("DIASM").Total = ll

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

End Class
