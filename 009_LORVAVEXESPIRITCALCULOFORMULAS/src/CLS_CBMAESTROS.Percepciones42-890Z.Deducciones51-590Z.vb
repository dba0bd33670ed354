' Computes a worker's payroll concepts for one period by reading and writing entries of the shared
' concepts collection, keyed by concept code. It covers concept 42 and its exempt part, concepts
' 44, 44A and 44Z, the voucher concepts 45, 49 and 53, concept 46, the adjustments 890Z, 590Z and
' 50, and the withholding split into 51 and 51A. Monthly accumulations come from the annual
' collection and balances from mSALDOS, and every routine returns Nothing, so results exist only
' as changes to those entries. Some routines add into the running totals PSGR and PGR1, and the
' d_51 routines read PGR1, so call order matters: 44 and 44A before 44Z, 45 before 53, and
' anything adding to PGR1 before d_51. Captures (Capturado, Cap1 to Cap3) override calculated
' values throughout, and any error is shown in a message box and leaves whatever was already
' written.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CBMAESTROS : Implements I_FORMULARIO

#Region "CODIGOS DE PERCEPCIONES GRAVADAS AL SALARIO: SGR"


    ''' <summary>
    ''' Sets concept 42, writes its exempt part to EX42 and adds the non-exempt rest to PSGR. A
    ''' captured Cap1 is used as is; otherwise the amount comes from daily salary, payable days and
    ''' a rate picked by worker type. Department and position exclusions are comma-delimited lists
    ''' searched for the trimmed key wrapped in commas, so ",D01," matches D01 but not D011, and a
    ''' match jumps to L0 leaving 42, EX42 and PSGR untouched. Mode "F" drops vacation days and,
    ''' unless IsFiniquito is set, zeroes the concept.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal MOD_CALCULO As String)
        Dim TopeFactor42 As Double
        Dim Exento42 As Double
        Dim DiasS42 As Double
        Dim Diario42 As Double
        Dim PorcFondoAhorro1 As Double
        Dim VP42 As Double = 0.0
        Dim PorcFondoAhorroLey As Double
        Dim Pdias As Double

        Try
            With mPERIODO
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                '
                'Calcular el Tope del Factor.
                TopeFactor42 = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '
                ' Two daily factors are chosen independently: TopeFactor42 (AplicaUma equal to
                ' "SI") sizes the cap on the calculated amount, while this one (Exento_UMA) sizes
                ' the monthly exempt room, so the two settings can differ for the same concept.
                Dim ExentoFactor42 As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '
                'Obtenemos dias de Vacaciones ( VP42 )
                'validamos si son con-interrupcion, si es asi omitirlo y solo tomar los dias normales y de administracion
                '
                VP42 = mCONCEPTOS("DVAC").Total
                ' In mode "F" the DVAC days count neither toward the Exento42 cap nor toward the
                ' payable days used for the calculated amount.
                If MOD_CALCULO = "F" Then VP42 = 0.0
                '
                '
                Exento42 = TopeFactor42 * 30 * 10 * 0.13
                ' The cap is TopeFactor42 × 39, spread over 30 days and multiplied by the period's
                ' days; e.g. factor 100 with DNOM 15 and no other days gives 100 × 39 / 30 × 15 =
                ' 1950. It limits only the calculated amount, never a captured one.
                Exento42 = Exento42 / 30 * (mCONCEPTOS("DNOM").Total + VP42 + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)
                '
                Diario42 = ExentoFactor42 * 30 * 10 * 0.13
                ' Diario42 is the exempt room left this month: ExentoFactor42 × 39 less the EX42
                ' already accumulated in the month; e.g. 3900 minus 3000 accumulated leaves 900,
                ' and a negative result is floored to 0 on the next line.
                Diario42 = Diario42 - mA("EX42").AcumuladoMensual
                Diario42 = IIf(Diario42 <= 0, 0, Diario42)

                Dim DiasNormales = .Dias
                    '4.3.168l RESPETAR CAPTURA DEL PREANTILLA. FOSOA DIARIO CAPTURAS
                    '
                    If mCONCEPTOS("42").Capturado Then
                        ' On the captured path Cap1 becomes the amount with no rate and no
                        ' Exento42 cap; only the exempt part is held to the monthly room in
                        ' Diario42.
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        PorcFondoAhorro1 = mCONCEPTOS("42").Total
                        ' The exempt part is the smaller of the captured amount and the remaining
                        ' room; e.g. capture 1200 with Diario42 900 gives Exento 900, so 300 later
                        ' reaches PSGR.
                        If PorcFondoAhorro1 > Diario42 Then
                            mCONCEPTOS("42").Exento = Diario42
                        Else
                            mCONCEPTOS("42").Exento = PorcFondoAhorro1
                        End If
                        '20200127 aunq es capturado, hay que eliminar la captura si es finiquito, ya que la prestación si ocupa pagarse en ambas por paterno pero el ahorro NO (Empleado y empresa)
                        If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                            ' This follows the same "F" rule on the captured path: Cap1–Cap3,
                            ' Total and Exento go to 0 and Capturado becomes False.
                            PorcFondoAhorro1 = 0.0 : mCONCEPTOS("42").Cap1 = PorcFondoAhorro1 : mCONCEPTOS("42").Cap2 = PorcFondoAhorro1 : mCONCEPTOS("42").Cap3 = PorcFondoAhorro1 : mCONCEPTOS("42").Total = PorcFondoAhorro1 : mCONCEPTOS("42").Capturado = False : mCONCEPTOS("42").Exento = PorcFondoAhorro1
                        End If
                        '
                    Else
                        '
                        ' If NO VA (fondo depto) Then GoTo L0
                        If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo L0
                        '
                        'If NO VA (fondo puesto) Then GoTo L0
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo L0
                        'DVIG + VP42(Vacaciones pagadas) + SEPD + DPEND - (DAUS - DIASO)
                        DiasS42 = mC("DVIG").Total + VP42 + mC("SEPD").Total + mC("DPEND").Total
                        Pdias = VP42 + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        Dim mNoPagados As Double = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                        ' Payable days are DVIG plus vacation, DIASC, DPEND and SEPD days, less
                        ' absences not offset by DIASO; e.g. DVIG 15, DAUS 2, DIASO 0 and the rest
                        ' 0 gives 15 - 2 = 13, and a negative count is floored to 0 below.
                        DiasS42 = (mC("DVIG").Total + Pdias) - mNoPagados
                        '
                        If DiasS42 <= 0 Then DiasS42 = 0.0
                        '
                        '
                        '20200127 AHORRO NO AU
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ' Only the first character of the trimmed worker type decides the
                            ' rate: "S" selects FondoAhorroSp, and anything else, including an
                            ' empty type, takes FondoAhorroCp on the Else branch.
                            PorcFondoAhorroLey = gPARAMS02.FondoAhorroSp
                        Else
                            PorcFondoAhorroLey = gPARAMS02.FondoAhorroCp
                        End If
                        ' Amount = daily salary × payable days × rate; e.g. 500 × 13 × 0.1 = 650,
                        ' which the Exento42 cap below may still reduce.
                        PorcFondoAhorro1 = (mTRABAJADOR.SueldoDiario * DiasS42) * PorcFondoAhorroLey
                        'guardamos el factor capturado
                        mC("42").Cap1 = DiasS42
                        '20200127 aunq es capturado, hay que eliminar la captura si es finiquito, ya que la prestación si ocupa pagarse en ambas por paterno pero el ahorro NO (Empleado y empresa)
                        If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                            ' The reset on the calculated path also overwrites the day count just
                            ' stored in Cap1; Exento is then rewritten from the zero amount by the
                            ' lines that follow.
                            PorcFondoAhorro1 = 0.0 : mCONCEPTOS("42").Cap1 = PorcFondoAhorro1 : mCONCEPTOS("42").Cap2 = PorcFondoAhorro1 : mCONCEPTOS("42").Cap3 = PorcFondoAhorro1 : mCONCEPTOS("42").Total = PorcFondoAhorro1 : mCONCEPTOS("42").Capturado = False
                        End If
                        '
                        '
                        If PorcFondoAhorro1 > Exento42 Then PorcFondoAhorro1 = Exento42
                        ' The exempt part is the smaller of the capped amount and the monthly
                        ' room; e.g. amount 650 with Diario42 900 is fully exempt, while Diario42
                        ' 400 leaves 250 for PSGR.
                        If PorcFondoAhorro1 > Diario42 Then mCONCEPTOS("42").Exento = Diario42 Else mCONCEPTOS("42").Exento = PorcFondoAhorro1
                        '
                    End If
                    ' For the captured path this repeats Cap1, or 0 after the "F" reset; for the
                    ' calculated path it stores the amount after the Exento42 cap.
                    mCONCEPTOS("42").Total = PorcFondoAhorro1
                    'CALCULAMOS LOS EXENTOS PARA EL FONDO DE AHORRO
                    mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                    '
                    'El exento de 13 UMA no se acumula *******************
                    mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)
                    '
                End With
        Catch EX As Exception
            ' After an error, execution falls through to L0, so any concepts already written keep
            ' the values set before the failure.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try

L0:
        ' Every routine in this class returns Nothing; callers see results only through the
        ' collections passed in.
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets concept 44 from a capture (first non-zero of Cap1, Cap2, Cap3, else 0) or, when not
    ''' captured, from balance "54" if that balance exists; with no balance the Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'tomarlo del saldo 54 el cual debe estar previamente registrado por una importacion Excel
            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("54") IsNot Nothing Then .Total = mSALDOS("54").Saldo
                End If
                ' Exento and Gravado are zeroed on every path, including when the balance is
                ' missing, so this concept never contributes an exempt or taxed split.
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Same rules as p_44_DevolucionFondoAhorroTrabajador, applied to concept 44A and balance
    ''' "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'tomarlo del saldo 54 el cual debe estar previamente registrado por una importacion Excel
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("54A") IsNot Nothing Then .Total = mSALDOS("54A").Saldo
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, then zeroes those three so only 44Z carries the combined
    ''' amount; because it reads their Totals, it must run after the routines that set them. A
    ''' capture takes the first non-zero of Cap1, Cap2, Cap3, and with all three 0 the 44Z Total is
    ''' left unchanged rather than set to 0. The three source concepts are zeroed either way.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' solo finiquitos en proceso de finiquito se realiza liquidiacion de facahorro= liquidacion de fondo de ahorro del trabajador mas fondo AHORRO empresa
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' e.g. 44 = 3000, 44A = 3000 and 28 = 500 give 44Z = 6500.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0.0
                .Item("44A").Total = 0.0
                .Item("28").Total = 0.0
                .Item("44Z").Exento = 0.0
                .Item("44Z").Gravado = 0.0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Puts the voucher base in 45 and the paid, fully exempt voucher amount in 49 and EX49, then
    ''' adds 45 minus 49's exempt part to PSGR. A captured Cap1 is limited only by the monthly room,
    ''' while the calculated amount applies only to CategoriaFactor "S" and is limited by both
    ''' Exento49 and the monthly room. Other workers without a capture get 0 in 45, 49 and EX49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TopeFactor49 As Double
        Dim Exento49 As Double
        Dim ValesDespensa As Double


        Dim PorcDespensa As Double
        Dim DiasTotal As Double
        Dim Vales_Ex_MesAcumulado2 As Double
        Dim QuinceAguinaldoDias As Double
        Dim PorcValesDespensaOrd As Double
        Dim Tope_Uma As Double

        Try
            With mPERIODO
                Dim mDiasDespensa As Double
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                '
                '   DIAS A CONSIDERAR PARA DESPENSA "MES PROYECTA"
                mDiasDespensa = mC("DVIG").Total + mC("DVAC").Total + mC("SEPD").Total + mC("DPEND").Total
                ' Days are DVIG + DVAC + SEPD + DPEND less absences not offset by DIASO; e.g. 15 +
                ' 0 + 0 + 0 - (1 - 0) = 14.
                mDiasDespensa = mDiasDespensa - (mC("DAUS").Total - mC("DIASO").Total)
                '20200417 SI EL TRABAJADOR ES BAJA EN EL PERIODO, EL PRORRATO A CONSIDERAR ES DE SU FECHA INGRESO A LA FECHA FIN DE QUINCENA, PENSANDO QUE NO EMPIECE A MEDIO MES Y SEA BAJA A FIN
                If (mT.FechaIngreso >= .FechaInicial) And (mT.FechaIngreso <= .FechaFinal) Then 'entonces es alta en el periodo
                    ' A hire date inside the period replaces that count with calendar days from
                    ' hire to period end, both inclusive; e.g. hired on the 10th with the period
                    ' ending on the 15th gives 15 - 10 + 1 = 6, and absences are then ignored.
                    mDiasDespensa = DateDiff(DateInterval.Day, mT.FechaIngreso, .FechaFinal) + 1
                End If
                'DEPENDIENDO SI ES PRIMER QUINCENA QUE PAGA ESA QUINCE COMPLETA SI NO PROPORCIONAL
                'DIAS SEGUN LO QUE PAGO HASTA ESE MOMENTO DEL PERIODO EN LOS MESES ANTERIORES DEL PERIODO
                DiasTotal = mA("DVIG").AcumuladoMensual + mA("DVAC").AcumuladoMensual + mA("SEPD").AcumuladoMensual + mA("DPEND").AcumuladoMensual
                DiasTotal = DiasTotal - (mA("DAUS").AcumuladoMensual - mA("DIASO").AcumuladoMensual)
                '
                '
                Dim Dias_Mes_Aguinaldo = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                TopeFactor49 = IIf(mC("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) ' 

                '
                Dim Dias_Del_Aguinaldo As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '

                ' Exento49 caps the calculated amount at the daily factor times 15 plus the DPEND
                ' days; e.g. factor 100 and DPEND 0 gives 1500.
                QuinceAguinaldoDias = (15 + mC("DPEND").Total)
                Exento49 = TopeFactor49 * QuinceAguinaldoDias

                ' The monthly room is the daily factor × 30 less EX49 already accumulated this
                ' month, floored at 0 two lines below; e.g. 100 × 30 - 2500 = 500.
                Tope_Uma = Dias_Del_Aguinaldo * 30

                Vales_Ex_MesAcumulado2 = mA("EX49").AcumuladoMensual
                Tope_Uma = Tope_Uma - Vales_Ex_MesAcumulado2

                Tope_Uma = IIf(Tope_Uma <= 0, 0, Tope_Uma)


                'VALES DE DESPENSA*********************
                'validamos si es sindicalizado y si aplica vales de despensa
                PorcValesDespensaOrd = 0.0 : PorcDespensa = 0.0
                ' PorcDespensa was reset just above and ValesDespensa starts at 0, so a worker
                ' neither captured nor in category "S" ends with 0 in 45 and 49.
                If mC("45").Capturado Then ' dejamos capturar el propio monto del bono
                    '
                    PorcDespensa = mC("45").Cap1
                    ' The captured amount stays whole in 45, while only the part within the
                    ' monthly room goes to 49.
                    If PorcDespensa > Tope_Uma Then
                        ValesDespensa = Tope_Uma
                    Else
                        ValesDespensa = PorcDespensa
                    End If
                Else
                    If mT.CategoriaFactor.Trim = "S" Then
                        PorcValesDespensaOrd = gPARAMS02.ValesDespensaSp
                        ' e.g. daily salary 400 × 14 days × rate 0.1 = 560; against Exento49 1500
                        ' and room 500 this stores 560 in 45 and 500 in 49.
                        PorcDespensa = (mT.SueldoDiario * mDiasDespensa) * PorcValesDespensaOrd  '%
                        If PorcDespensa > Exento49 Then
                            PorcDespensa = Exento49
                        End If
                        If PorcDespensa > Tope_Uma Then
                            ValesDespensa = Tope_Uma
                        Else
                            ValesDespensa = PorcDespensa
                        End If
                    End If
                End If

                mC("45").Total = PorcDespensa
                mC("49").Total = ValesDespensa
                mC("49").Exento = ValesDespensa
                mC("EX49").Total = ValesDespensa

                ' The part of 45 above the exempt voucher amount is taxed; in the example above
                ' 560 - 500 = 60 is added to PSGR.
                mC("PSGR").Total += (mC("45").Total - mC("49").Exento)
            End With
        Catch EX As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try


        Return Nothing
    End Function

    ''' <summary>
    ''' Acts only when Subsidio_Incap is non-zero, and Capturado is not consulted. Cap1 is read as
    ''' days paid at 0.4 of the daily salary, Cap2 as days at the full daily salary, and Cap3 as a
    ''' fixed amount. The first non-zero one wins, and with all three 0 the Total is not changed.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then ' 0=No aplica ; 1=Subsidio es gravado ; 2=Subsidio es exento
                        If mCONCEPTOS("46").Cap1 <> 0 Then
                            ' e.g. daily salary 500 and Cap1 3 gives 500 × 0.4 × 3 = 600.
                            mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                        ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                            mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("46").Cap2
                        ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                            mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                        End If
                        ' A non-zero setting other than 1 or 2 leaves Exento and Gravado as they
                        ' were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS("46").Exento = 0.0
                            mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                            mCONCEPTOS("46").Gravado = 0.0
                        End If
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Only a captured 890Z changes, taking Cap1 and ignoring Cap2 and Cap3; without a capture the
    ''' existing Total is kept.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & EX.Message)
        End Try

        Return Nothing
    End Function

#End Region

#Region "CODIGOS DE DEDUCCIONES GYS: DGYS"


    ''' <summary>
    ''' Same pattern as p_890Z_AJUSTE_, applied to deduction 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & EX.Message)
        End Try

        Return Nothing
    End Function
#End Region

#Region "CODIGOS DE PERCEPCIONES GYS: PGYS"

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 regardless of Capturado and adds the Total to
    ''' PGR1, the base the d_51 routines read. It must therefore run before them, and only once per
    ''' calculation, since each call adds again. The whole amount is taxed.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' With all captures 0, whatever Total concept 50 already held is still added to
                ' PGR1.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
        End Try

        Return Nothing
    End Function

#End Region

#Region "CODIGOS DE DEDUCCIONES GRAVADAS AL SALARIO:  DGYS"


    ''' <summary>
    ''' Makes deduction 53 match concept 45. A capture writes Cap1 to both, but 49, EX49 and PSGR
    ''' keep what p_45_ValesDespensa set. Without a capture 53 copies 45's Total, so
    ''' p_45_ValesDespensa must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("53").Capturado Then
                    mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                    mCONCEPTOS("45").Total = mCONCEPTOS("53").Cap1
                Else
                    mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & EX.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Computes a monthly tax on PGR1 and a credit from tables, prorates both to the period and
    ''' nets them into 51 or 51A. At month end the base is the real month total and earlier amounts
    ''' are subtracted. Otherwise the base is projected from the daily average over DiasProyecta
    ''' days and the result is scaled to this period's days. PGR1, IMP1, CRED, 51 and 51A each
    ''' accept a captured override.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim mP As CLS_PERIODO = mPERIODO
                    Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim LimiteInferior, CuotaFija, Excedente As Double
                    Dim DiasProyecta = gPARAMS02.DiasProyecta
                    Dim ISPT_MensualProyecta As Double
                    Dim Dias_Mensual_Proyecta As Double
                    Dim Dias_Mensual_Acumulados As Double

                    ' CORREGIR PROCESO DE REDONDEO DE SUELOS 20210521
                    Dias_Mensual_Proyecta = mC("DVIG").Total + mC("SEPD").Total + mC("DPEND").Total + mC("DVAC").Total + mC("DIASC").Total
                    ' Period days count DVIG, SEPD, DPEND, DVAC and DIASC minus all DAUS days;
                    ' unlike the routines for 42 and 45, DIASO does not offset absences here.
                    Dias_Mensual_Proyecta = Dias_Mensual_Proyecta - mC("DAUS").Total
                    'los dias que iremos acumulando tmbn, ya que para si salio de baja el nteo ya no sigue acumulando
                    Dias_Mensual_Acumulados = mA("DVIG").AcumuladoMensual + mA("SEPD").AcumuladoMensual + mA("DPEND").AcumuladoMensual + mA("DVAC").AcumuladoMensual + mA("DIASC").AcumuladoMensual
                    Dias_Mensual_Acumulados = Dias_Mensual_Acumulados - mA("DAUS").AcumuladoMensual


                    If mC("PGR1").Total > 0 Then
#Region "MES PROYECTA"
                        'formamos el limitador mensual para despues obtener la base del salario mensual y obtener el impuesto y credito 
                        ' mes proyecta
                        If mP.IsMesFin Then

                            ' At month end the base is the month's accumulated PGR1 plus this
                            ' period's. Otherwise it is the daily average times DiasProyecta; e.g.
                            ' no prior days, 15 days now, PGR1 6000 and DiasProyecta 30 give 6000
                            ' / 15 × 30 = 12000. Zero payable days gives base 0.
                            ISPT_MensualProyecta = IIf(Dias_Mensual_Proyecta > 0, mA("PGR1").AcumuladoMensual + mC("PGR1").Total, 0)

                        Else ' si es primer quincena
                            'el impuesto mensual proyectado lo formamos tomando el ispt de la quincena y consideramos que asi o mas se respeta por el mes quedando como pagos anticipados de impuestos sobre sueldos del resto del mes
                            ISPT_MensualProyecta = IIf(Dias_Mensual_Proyecta > 0, ((mA("PGR1").AcumuladoMensual + mC("PGR1").Total) / (Dias_Mensual_Acumulados + Dias_Mensual_Proyecta) * DiasProyecta), 0)

                        End If
#End Region
                        '******** CAPTURAS **********
                        'validamos si aplica captura
                        'validamos si tiene captura de bono marcado
                        If mC("PGR1").Cap1 <> 0 Then
                            ' A captured PGR1 replaces both the period total and the base
                            ' directly, so no projection applies to it; Cap1 takes precedence over
                            ' Cap2, then Cap3.
                            mC("PGR1").Total = mC("PGR1").Cap1
                            ISPT_MensualProyecta = mC("PGR1").Total
                        ElseIf mC("PGR1").Cap2 <> 0 Then
                            mC("PGR1").Total = mC("PGR1").Cap2
                            ISPT_MensualProyecta = mC("PGR1").Total
                        ElseIf mC("PGR1").Cap3 <> 0 Then ' es el mes proyecta
                            mC("PGR1").Total = mC("PGR1").Cap3
                            ISPT_MensualProyecta = mC("PGR1").Total
                        End If
                        Dim mTI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_MensualProyecta)
                        Dim mTI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_MensualProyecta)
                        Dim mTI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_MensualProyecta)
                        LimiteInferior = mTI113.LimiteInferior
                        CuotaFija = mTI113.CuotaFija
                        ' The percentage becomes a fraction for the formula on the next line; e.g.
                        ' base 12000, lower limit 10000, percentage 20 and fixed fee 1000 give
                        ' (12000 - 10000) × 0.2 + 1000 = 1400.
                        Excedente = mTI113.Excedente / 100
                        '
                        'Impuesto.
                        Dim ISPTMensual As Double = (ISPT_MensualProyecta - LimiteInferior) * Excedente + CuotaFija

                        If mP.IsMesFin = True Then
                            ' At month end the IMP1 already booked this month is subtracted, so
                            ' the month as a whole totals the table amount.
                            ISPTMensual = ISPTMensual - mA("IMP1").AcumuladoMensual
                        Else
                            ' Outside month end the monthly tax is prorated by days; with the
                            ' example, 1400 / 30 × 15 = 700.
                            ISPTMensual = (ISPTMensual / DiasProyecta) * Dias_Mensual_Proyecta
                        End If
                        mC("IMP1").Total = ISPTMensual
                        'validamos si no tiene captura de bono marcado
                        If mC("IMP1").Capturado Then
                            mC("IMP1").Total = mC("IMP1").Cap1
                        End If
                        ' mSUBSIDIO EMPLEO *****
                        '
                        mC("SUBS").Total = 0
                        '"******************************************************
                        '
                        Dim SaldoCredito As Double = mTI115.CuotaFija


                        If mP.IsMesFin = True Then
                            SaldoCredito = SaldoCredito - mA("CRED").AcumuladoMensual
                            ' At month end the remaining credit is still prorated by this period's
                            ' days over mP.Dias, while the tax on the same path is not prorated.
                            SaldoCredito = (SaldoCredito / mP.Dias) * Dias_Mensual_Proyecta
                        Else
                            SaldoCredito = (SaldoCredito / DiasProyecta) * Dias_Mensual_Proyecta
                        End If
                        'Crédito Al Salario
                        mC("CRED").Total = SaldoCredito
                        'validamos si no tiene captura de bono marcado
                        If mC("CRED").Capturado Then
                            mC("CRED").Total = mC("CRED").Cap1
                        End If
                    Else 'pgr1<=0 NO INICIALIZAMOS
                        ' With no positive PGR1, IMP1 and CRED are both 0, so the net is 0 and
                        ' neither 51 nor 51A is written below.
                        mC("IMP1").Total = 0
                        mC("SUBS").Total = 0
                        mC("CRED").Total = 0
                    End If

                    ' The sign picks the target: a positive net goes to 51 and a negative one goes
                    ' to 51A, still negative; exactly 0 leaves both unchanged.
                    Dim ISR_LEY = mC("IMP1").Total - mC("CRED").Total

                    If ISR_LEY > 0 Then
                        mC("51").Total = ISR_LEY
                        mC("51A").Total = 0
                    ElseIf ISR_LEY < 0 Then
                        mC("51").Total = 0
                        mC("51A").Total = ISR_LEY
                    End If
                    If mC("51").Capturado Then ' solo ejemplo en este bono aplica en quincena
                        ' A captured 51 replaces it with Cap1 and clears 51A; the 51A check comes
                        ' after, so if both are captured 51A wins and 51 ends at 0.
                        mC("51").Total = mC("51").Cap1
                        mC("51A").Total = 0
                    End If
                    If mC("51A").Capturado Then ' solo ejemplo en este bono aplica en quincena
                        mC("51").Total = 0
                        mC("51A").Total = mC("51A").Cap1
                    End If
                End With
            End With
        Catch EX As Exception
            ' mT is assigned before anything can fail, so the worker key is available for the
            ' message.
            MessageBox.Show("d_51_ISR_ (" & mT.Clave.Trim & "): " & EX.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Projects by pay sequences instead of days: this period's PGR1 times the sequences left in
    ''' the month, plus the month's accumulated PGR1, forms the monthly base. The monthly tax and
    ''' credit on that base, less amounts already booked, are split evenly over the remaining
    ''' sequences. Each later period therefore recomputes from the real accumulations.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim mP As CLS_PERIODO = mPERIODO
                    Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim LimiteInferior, CuotaFija, Excedente As Double
                    Dim ISPT_MensualProyecta As Double
                    Dim ISR As Double

                    ' Counts the sequences left including this one; e.g. with 2 per month,
                    ' sequence 1 gives 2 and sequence 2 gives 1. Values at or below 0 are raised
                    ' to 1, so the later divisions never use 0.
                    Dim NROSECUENCIAS_RESTANTES = mP.SecuenciasMes - mP.SecuenciaActual + 1
                    'si es mes fin habra 1, osea solo lo que captura en este periodo
                    If NROSECUENCIAS_RESTANTES <= 0 Then NROSECUENCIAS_RESTANTES = 1
                    'aqui hay que proyectar el acumulado sobre todo el mes ya que la secuencia se reinicia en cada quincena siendo que un mes puede tener hasta 4 quincenas
                    'si NO trae captura total entonces es lo que calculo de la quincena y se proyecta sobre el resto del mes
                    If mC("PGR1").Capturado Then
                        mC("PGR1").Total = mC("PGR1").Cap1
                        ISPT_MensualProyecta = mC("PGR1").Total
                    Else
                        ' e.g. PGR1 5000 in sequence 1 of 2 with nothing accumulated gives 10000;
                        ' in sequence 2 with 5000 accumulated it gives 5000 × 1 + 5000 = 10000
                        ' again.
                        ISPT_MensualProyecta = (mC("PGR1").Total * NROSECUENCIAS_RESTANTES) + mA("PGR1").AcumuladoMensual
                    End If

                    ' Checked after a capture may have replaced the Total, so a captured PGR1 of 0
                    ' or less also skips the tax.
                    If mC("PGR1").Total > 0 Then ' si no tiene saldo PGR1 pos no entramos al impuesto
                        'obtenemos la table del impuesto con los datos de la proyeccion
                        Dim mTI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_MensualProyecta)
                        Dim mTI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_MensualProyecta)
                        Dim mTI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_MensualProyecta)


                        '"******************************************************
                        'formamos el limitador mensual para despues obtener la base del salario mensual y obtener el impuesto y credito 
                        '
                        'ISR bruto del mes proyecta
                        If mC("IMP1").Capturado Then
                            mC("IMP1").Total = mC("IMP1").Cap1
                        Else
                            LimiteInferior = mTI113.LimiteInferior
                            CuotaFija = mTI113.CuotaFija
                            Excedente = mTI113.Excedente / 100
                            ISR = (ISPT_MensualProyecta - LimiteInferior) * Excedente + CuotaFija
                            ' Subtracting the month's earlier IMP1 leaves what is still owed; e.g.
                            ' table tax 1400 with 700 already booked leaves 700.
                            mC("IMP1").Total = ISR - mA("IMP1").AcumuladoMensual
                        End If
                        '
                        'CREDITO AL SALARIO.
                        If mC("CRED").Capturado Then
                            mC("CRED").Total = mC("CRED").Cap1
                        Else
                            Dim SaldoCredito As Double = mTI115.CuotaFija
                            mC("CRED").Total = SaldoCredito - mA("CRED").AcumuladoMensual
                        End If
                        'YA NO SE TOMA EL TOTAL SINO EL TOTAL PARA LA SECUENCIA
                        mC("IMP1").Total = mC("IMP1").Total / NROSECUENCIAS_RESTANTES
                        ' Like IMP1 on the previous line, CRED is divided even when captured.
                        ' Continuing the example, sequence 1 books 1400 / 2 = 700 and sequence 2
                        ' books (1400 - 700) / 1 = 700.
                        mC("CRED").Total = mC("CRED").Total / NROSECUENCIAS_RESTANTES
                    Else 'if no tiene base no hay ISPT
                        mC("IMP1").Total = 0.0
                        mC("CRED").Total = 0.0
                        mC("SUBS").Total = 0.0
                    End If
                    'ISPT LEY del mes
                    Dim ISPT_LEY = mC("IMP1").Total - mC("CRED").Total
                    '
                    If ISPT_LEY > 0 Then
                        ' A positive net goes to 51; the ElseIf puts a negative net into 51A,
                        ' still negative, and exactly 0 leaves both as they were.
                        mC("51").Total = ISPT_LEY
                        mC("51A").Total = 0.0
                    ElseIf ISPT_LEY < 0 Then
                        mC("51").Total = 0.0
                        mC("51A").Total = ISPT_LEY
                    End If
                    If mC("51").Capturado Then
                        '
                        If mC("51").Cap1 <> 0 Then
                            ' A captured 51 takes the first non-zero of Cap1, Cap2, Cap3, keeping
                            ' the computed Total when all are 0, and then clears 51A. The 51A
                            ' check runs afterwards, so it wins if both are captured.
                            mC("51").Total = mC("51").Cap1
                        ElseIf mC("51").Cap2 <> 0 Then
                            mC("51").Total = mC("51").Cap2
                        ElseIf mC("51").Cap3 <> 0 Then
                            mC("51").Total = mC("51").Cap3
                        End If

                        mC("51A").Total = 0.0
                    End If
                    '
                    If mC("51A").Capturado Then
                        '
                        If mC("51A").Cap1 <> 0 Then
                            mC("51A").Total = mC("51A").Cap1
                        ElseIf mC("51A").Cap2 <> 0 Then
                            mC("51A").Total = mC("51A").Cap2
                        ElseIf mC("51A").Cap3 <> 0 Then
                            mC("51A").Total = mC("51A").Cap3
                        End If

                        mC("51").Total = 0.0
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mT.Clave.Trim & "): " & EX.Message)
        End Try

        Return Nothing
    End Function
#End Region

End Class
