' Runs the fund-refund, profit-sharing (PTU), special-period, contingency and second special
' payroll variants that the I_FORMULARIO interface exposes, for one worker at a time. Each variant
' first checks mTRABAJADOR.CalcularNomina, then calls its formula steps in a fixed order, passing
' the same concept collection mCONCEPTOS to every step. The contingency and second special
' variants run no steps at all. The first three variants show an error and rethrow it, while the
' last two show it and carry on.
Imports LORVAVEX.ESPIRIT.REPORTES

Imports Espirit_INVERT.CLS_SELECT_QUERY
Imports Espirit_INVERT.MOD_RECURSOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN2
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Applies the savings-fund refund flow: the worker-side refund, then the company-side refund,
    ''' then the summary steps, then deductions and the electronic payroll net.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception ends the remaining steps for this worker. It is shown and rethrown, so
        ' the caller does not save the totals written by earlier steps.
        Try

            ' A worker with CalcularNomina False gets no step here and is left unmarked, unlike
            ' the PTU flow, which marks such a worker.
            If mTRABAJADOR.CalcularNomina Then

                '  DEVOLUCION DEL FONDO DE AHORRO  =========================
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Both refunds go into mCONCEPTOS before any summary step runs, so those steps see
                ' the refunded amounts.
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time, after the exempt and taxable steps.
                ' Moving or dropping either call changes which mCONCEPTOS values it reads.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This flow calls no ISPT step, so only what c_DEDU_DEDUCCIONES_ computes reaches
                ' the net step.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The message names the class and method so the failing variant can be told apart, and
            ' Throw keeps the original stack trace.
            MessageBox.Show("CLS_CRYSTAL_CUN2.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Applies the profit-sharing flow: PTU days, then the PTU payment and the CCT compensation,
    ''' then totals, the PTU tax, alimony, deductions, net and the 2 percent payroll tax.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                'PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU payment step follows the days step, which writes into mCONCEPTOS first.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This step takes the annual, balance and overtime collections as well, unlike the
                ' other PTU steps.
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The PTU tax runs after the perception and exempt totals, and before alimony and
                ' deductions, which come after it.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Calculal los 2 por ciento sobre nominas
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Of all the variants, only this flow handles a worker whose CalcularNomina is
                ' False, passing them to c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN2.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Applies the special-period flow: fee income and the bonus, then totals, then a tax path
    ''' chosen by concept 29's Reglamento and the period's tax table, then alimony, deductions, net
    ''' and the 2 percent tax.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then


                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' BONO
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'ISPT *************************************************************************************************
                If mCONCEPTOS("29").Reglamento = 80 Then

                    ' Reached only when concept 29's Reglamento is 80. A Reglamento other than 80
                    ' or 86 computes no ISPT at all. The trim lets a code such as " 99" match as
                    ' "99".
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        ' The Select has no Case Else, so an ISPTProyectaPeriodo of 0 or 4 with
                        ' table 99 computes no ISPT.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1  'PROYECTAR ACUMULANDO DESDE EL MES 1
                                'ISPT ANUAL ***************** 
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                'END************* ISPT ANUAL **** 

                            Case 2 ' PROYECTAR DESDE EL PERIODO Y SOBREESCRIBIR SUBS EN CALCULO ORIGINAL
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 3 ' PROYECTAR DESDE EL PERIODO Y SUMARLO COMO UN OTRO INGRESO SI EL SUSIDIO ACUMULADO ES MAYOR AL QUE ENTA CAUDANDO EN EL PERIODO
                                'las siguientes lineas cambian el ISPT a Proyectado pero sin cambiar los SUBS  
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N") 'N= NOMINAS A CALCULAR

                        End Select

                    Else
                        'ISPT PARA PERIODOS NORMALES EN FUNCION A LA TABLA DE ISPT USADA
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If


                ElseIf mCONCEPTOS("29").Reglamento = 86 Then

                    'ISPT ANUALIZADOS *************************************************************************************************
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'END************* ISPT ANUALIZADOS **** 

                End If

                'END ************ ISPT *************************************************************************************************

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions run after the tax and the alimony steps, and the net step uses them,
                ' so these three calls must stay in this order.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Calculal los 2 por ciento sobre nominas
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' This message has no class prefix, unlike the first two variants.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only checks CalcularNomina and does nothing either way.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' This Catch shows the error without rethrowing it, so the caller goes on.
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Like the contingency variant, this one runs no steps whatever CalcularNomina holds.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2



        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception

            ' The error is shown and not rethrown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)

        End Try

    End Sub


End Class
