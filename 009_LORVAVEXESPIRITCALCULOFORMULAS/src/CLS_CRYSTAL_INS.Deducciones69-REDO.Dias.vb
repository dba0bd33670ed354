' Computes payroll deductions and day counts for one worker in one period by reading and writing
' entries of the concept collection passed to each method. Each method gets the worker, the period
' and the collection, returns no value, and gives its result by setting Total (and sometimes Cap1)
' on the concept keyed by its code. Most methods only copy a captured amount into Total. The
' day-count methods count matching rows in shared global DataTables over a date window picked by
' global parameters, and the rounding method rewrites the net total and the deductions total.
' Errors are shown in a message box and swallowed, so a failing concept keeps whatever was written
' before the exception.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_INS
	Implements I_FORMULARIO

       ''' <summary>
       ''' Union dues for workers whose type code starts with "SM". A captured amount wins outright.
       ''' Otherwise the amount depends on the company key. For "001" or "002" it is 5% of the daily
       ''' wage times the DNOM concept total: a daily wage of 500 and DNOM 7 give 500 × 0.05 × 7 =
       ''' 175. For "004" it is a flat 284. Any other company or worker type leaves Total as it was.
       ''' This method and d_77_HrsNoLaboradas_ both write concept "77", so the stored value comes
       ''' from whichever of the two runs last.
       ''' </summary>
       Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   ' Inside this inner With the dot refers to the worker, which is why every
                   ' access to the concept collection names it in full.
                   With mTRABAJADOR
                       If mCONCEPTOS.Item("77").Capturado Then
                           ' A captured value skips every company rule; Exit Function inside the
                           ' Try leaves straight away with Total equal to Cap1.
                           mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                           Exit Function
                       End If
                       ' Mid takes the first two characters of the trimmed type code; a shorter
                       ' code just fails the comparison.
                       If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                           If (.ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002") Then
                               ' DNOM is read through the collection's default indexer, so it must
                               ' already hold this period's total when this runs for the product
                               ' to reflect the current period.
                               mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS("DNOM").Total
                           End If
                           If (.ClaveCompania.Trim = "004") Then
                               ' A fixed amount that does not depend on wage or days for this
                               ' company.
                               mCONCEPTOS.Item("77").Total = 284
                           End If

                       End If

                   End With
               End With
           Catch ex As Exception
               ' The exception is only displayed; the caller carries on as if the concept had been
               ' computed.
               MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Parking deduction: when concept "78" is captured, Cap1 becomes Total. When it is not
       ''' captured, Total is left as it was, not set to zero.
       ''' </summary>
       Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("78").Capturado Then
                       .Item("78").Total = .Item("78").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Same captured-only rule for concept "78A"; nothing is computed when there is no capture.
       ''' </summary>
       Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("78A").Capturado Then
                       .Item("78A").Total = .Item("78A").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "79"; an uncaptured concept keeps its previous Total.
       ''' </summary>
       Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("79").Capturado Then
                       .Item("79").Total = .Item("79").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "80".
       ''' </summary>
       Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("80").Capturado Then
                       .Item("80").Total = .Item("80").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "81".
       ''' </summary>
       Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("81").Capturado Then
                       .Item("81").Total = .Item("81").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "82".
       ''' </summary>
       Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("82").Capturado Then
                       .Item("82").Total = .Item("82").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "83".
       ''' </summary>
       Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("83").Capturado Then
                       .Item("83").Total = .Item("83").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "84".
       ''' </summary>
       Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("84").Capturado Then
                       .Item("84").Total = .Item("84").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "84A".
       ''' </summary>
       Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("84A").Capturado Then
                       .Item("84A").Total = .Item("84A").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
           End Try

       End Function
       ''' <summary>
       ''' Captured-only copy for concept "69"; the worker and period arguments are not read.
       ''' </summary>
       Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '69. Notas de Consumo
               With mCONCEPTOS
                   If .Item("69").Capturado Then
                       .Item("69").Total = .Item("69").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Captured-only copy for concept "73"; the amount comes entirely from Cap1.
       ''' </summary>
       Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '73. Cuota EMME=(Ingresar en la configuración de pagos- )
               With mCONCEPTOS
                   If .Item("73").Capturado Then
                       .Item("73").Total = .Item("73").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Hours not worked, also stored in concept "77". Total is set to zero first, so an
       ''' uncaptured concept ends at 0, unlike the copy-only methods. Cap1 holds hours, each priced
       ''' at one eighth of the daily wage. Cap2, when non-zero, is a direct amount, and because it
       ''' is assigned second it replaces the hours result. Example: a daily wage of 400 and Cap1 3
       ''' give 400 / 8 × 3 = 150; adding Cap2 200 makes Total 200.
       ''' </summary>
       Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       ' Clears any value already in concept "77", including one written by
                       ' d_77_CUOTA_SINDICAL_MUSICOS_ if that ran earlier.
                       mCONCEPTOS.Item("77").Total = 0
                       If mCONCEPTOS.Item("77").Capturado Then
                           ' A zero hour count is skipped, so Total stays 0 unless Cap2 supplies
                           ' an amount.
                           If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                               mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                           End If
                           If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                               mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                           End If
                       End If
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Captured-only copy for concept "85".
       ''' </summary>
       Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '85. Reposición de Tarjeta de Vales= (Captura en la configuración de pagos)
               With mCONCEPTOS
                   If .Item("85").Capturado Then
                       .Item("85").Total = .Item("85").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Captured-only copy for concept "86".
       ''' </summary>
       Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '86. Reposición Tarjeta Nómina= (Captura en la configuración de pagos)
               With mCONCEPTOS
                   If .Item("86").Capturado Then
                       .Item("86").Total = .Item("86").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Captured-only copy for concept "87".
       ''' </summary>
       Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '87. Fondo Fijo= (Captura en la configuración de pagos)
               With mCONCEPTOS
                   If .Item("87").Capturado Then
                       .Item("87").Total = .Item("87").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Captured-only copy for concept "90".
       ''' </summary>
       Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '90. Desc. Anticipo de Nomina (Captura en la configuración de pagos)
               With mCONCEPTOS
                   If .Item("90").Capturado Then
                       .Item("90").Total = .Item("90").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Captured-only copy for concept "91", which has the same description as "90" but its own
       ''' key.
       ''' </summary>
       Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               '91. Desc. Anticipo de Nomina (Captura en la configuración de pagos)
               With mCONCEPTOS
                   If .Item("91").Capturado Then
                       .Item("91").Total = .Item("91").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Overdraft: Cap1 is always filled from CLS_CONCEPTO.GetSobreGiro, using the worker key,
       ''' the period's current sequence and the period key. Capturado is not checked, so a manually
       ''' captured Cap1 is overwritten. Total then mirrors Cap1.
       ''' </summary>
       Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   With mTRABAJADOR
                       With mPERIODO
                           ' The innermost With is the period, so .SecuenciaActual and .Clave are
                           ' period members; the worker key has to be written through mTRABAJADOR.
                           mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                           mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Rounding for cash pay. It acts only when the payment type, trimmed and upper-cased, is
       ''' "EFECTIVO". TOTA must already hold the net amount and DEDU the deductions, because both
       ''' are rewritten here. For other payment types REDO, TOTA and DEDU are not touched.
       ''' </summary>
       Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           ' REDONDEO
           Try
               With mCONCEPTOS

                   Dim mTotalRedondo As Double
                   If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                       ' Math.Round to zero decimals uses the default to-even rule at the
                       ' midpoint: 1234.40 becomes 1234, 1234.60 becomes 1235, and 1234.50 becomes
                       ' 1234.
                       mTotalRedondo = Math.Round(.Item("TOTA").Total, 0)

                       Dim mDiferencia As Double
                       ' The difference is positive when TOTA was rounded down and negative when
                       ' it was rounded up: 1234.40 gives 0.40, 1234.60 gives -0.40.
                       mDiferencia = .Item("TOTA").Total - mTotalRedondo
                       ' Rounding to two decimals removes the binary residue of the Double
                       ' subtraction, so REDO holds an exact cent amount.
                       mDiferencia = Math.Round(mDiferencia, 2)
                       .Item("REDO").Total = mDiferencia


                       ' TOTA is replaced only after the difference has been taken from its old
                       ' value; reversing these steps would make REDO always zero.
                       .Item("TOTA").Total = mTotalRedondo
                       ' DEDU is adjusted by the stored REDO, so the same two-decimal amount
                       ' appears in both. With 1234.40, DEDU rises by 0.40; with 1234.60 it falls
                       ' by 0.40.
                       .Item("DEDU").Total += .Item("REDO").Total
                   End If
               End With

           Catch ex As Exception
               MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Bonus days come only from capture: Cap1 is copied to Total when captured, and otherwise
       ''' Total is left unchanged.
       ''' </summary>
       Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("DAGU").Capturado Then
                       .Item("DAGU").Total = .Item("DAGU").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Profit-sharing days, same captured-only rule as the bonus days above.
       ''' </summary>
       Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mCONCEPTOS
                   If .Item("DPTU").Capturado Then
                       .Item("DPTU").Total = .Item("DPTU").Cap1
                   End If
               End With
           Catch ex As Exception
               MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Unjustified absence days. A captured Cap1 wins. Otherwise, and only when the global
       ''' PagoVigencia is "NO", it counts this worker's rows of type 'F' in gdtFALTAS dated inside
       ''' the window, caps the count for payroll type "1", and stores it in both Cap1 and Total.
       ''' For any other PagoVigencia value both are left unchanged. The method is Overridable, so a
       ''' derived class can replace the rule.
       ''' </summary>
       Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO
                           Dim mFALTAS As Integer = 0

                           If mCONCEPTOS.Item("DIASF").Capturado Then
                               mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                               Exit Function
                           End If
                           If gPARAMS02.PagoVigencia = "NO" Then
                               Dim mCadena As String
                               Dim mFechaInicial, mFechaFinal As Date
                               ' A cut type of "A" uses the period's cut dates as the window; any
                               ' other value uses the period's start and end dates.
                               If gPARAMS02.TipoCorteAusentismo = "A" Then
                                   mFechaInicial = .FechaCorteInicial
                                   mFechaFinal = .FechaCorteFinal
                               Else
                                   mFechaInicial = .FechaInicial
                                   mFechaFinal = .FechaFinal
                               End If
                               ' When the worker's last movement date falls inside the window,
                               ' counting starts from that date. With a window from the 1st to the
                               ' 15th and a movement on the 10th, only the 10th to the 15th are
                               ' counted; a movement outside the window leaves it unchanged.
                               If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                   mFechaInicial = mTRABAJADOR.FechaUltimoMov
                               End If

                               ' DataTable.Select filter string. Doubling single quotes keeps a
                               ' key that contains an apostrophe inside its literal, and the dates
                               ' are written as day/month/year text. Each matching row counts as
                               ' one day.
                               mCadena = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                               mFALTAS = gdtFALTAS.Select(mCadena).Length
                               ' The cap of 6 applies only to payroll type "1": 8 matching rows
                               ' become 6 there, while other payroll types keep 8.
                               If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mFALTAS > 6 Then
                                   mFALTAS = 6
                               End If
                               mCONCEPTOS.Item("DIASF").Cap1 = mFALTAS
                               mCONCEPTOS.Item("DIASF").Total = mFALTAS
                           End If
                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
           End Try
       End Function

	''' <summary>
	''' Paternity leave days. Unlike the absence count, it runs whenever the concept is not
	''' captured, with no PagoVigencia check. It counts this worker's 'PP' rows in gdtAUSENTISMOSc
	''' over the same absence window rules, with no cap, and writes the count to Cap1 and Total.
	''' </summary>
	Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mPPAD As Integer = 0

						If mCONCEPTOS.Item("DPXP").Capturado Then
							mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
							Exit Function
						End If
						Dim mCadena As String
						Dim mFechaInicial, mFechaFinal As Date
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFechaInicial = .FechaCorteInicial
							mFechaFinal = .FechaCorteFinal
						Else
							mFechaInicial = .FechaInicial
							mFechaFinal = .FechaFinal
						End If
						' Same rule as for absences: a last movement inside the window moves the
						' start of the count up to that date.
						If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
							mFechaInicial = mTRABAJADOR.FechaUltimoMov
						End If

                           ' The filter shape matches the absence filter; only the table searched
                           ' and the type code differ.
                           mCadena = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
						mPPAD = gdtAUSENTISMOSc.Select(mCadena).Length
						mCONCEPTOS.Item("DPXP").Cap1 = mPPAD
						mCONCEPTOS.Item("DPXP").Total = mPPAD
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
		End Try
	End Function

       ''' <summary>
       ''' General-illness disability days. It follows the absence pattern, but the window comes
       ''' from TipoCorteIncapacidades, and it counts rows in gdtINCAPACIDADES, which uses the
       ''' columns CLAVE_TRABAJADOR and FECHA, with type 'I' and classification 'E'.
       ''' </summary>
       Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO
                           Dim mINCAP As Integer = 0

                           If mCONCEPTOS.Item("DINCAP").Capturado Then
                               mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                               Exit Function
                           End If
                           If gPARAMS02.PagoVigencia = "NO" Then
                               Dim mCadena As String
                               Dim mFechaInicial, mFechaFinal As Date
                               If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                   mFechaInicial = .FechaCorteInicial
                                   mFechaFinal = .FechaCorteFinal
                               Else
                                   mFechaInicial = .FechaInicial
                                   mFechaFinal = .FechaFinal
                               End If
                               If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                   mFechaInicial = mTRABAJADOR.FechaUltimoMov
                               End If

                               ' Each matching disability row counts as one day; the worker key is
                               ' quoted the same way as in the other filters.
                               mCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                               mINCAP = gdtINCAPACIDADES.Select(mCadena).Length
                               ' Categories starting with "S" are capped at 6 days, so 9 matching
                               ' rows become 6.
                               If Mid(.Categoria, 1, 1) = "S" And mINCAP > 6 Then
                                   mINCAP = 6
                               End If
                               ' Categories starting with "Q" are capped at 15 only when
                               ' CategoriaFactor is "C" and PagoConfianza is set: 20 rows become
                               ' 15, but if any condition fails the count stays 20. A category
                               ' cannot start with both letters, so at most one cap applies.
                               If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mINCAP > 15 Then ' PERSONAL CONFIANZA
                                   mINCAP = 15
                               End If

                               mCONCEPTOS.Item("DINCAP").Cap1 = mINCAP
                               mCONCEPTOS.Item("DINCAP").Total = mINCAP
                           End If
                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Maternity disability days. It uses the same window, table and caps as the general-illness
       ''' count, but selects classification 'M'.
       ''' </summary>
       Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO

                           Dim mINCAP As Integer = 0

                           If mCONCEPTOS.Item("DIASM").Capturado Then
                               mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                               Exit Function
                           End If
                           If gPARAMS02.PagoVigencia = "NO" Then
                               Dim mCadena As String
                               Dim mFechaInicial, mFechaFinal As Date
                               If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                   mFechaInicial = .FechaCorteInicial
                                   mFechaFinal = .FechaCorteFinal
                               Else
                                   mFechaInicial = .FechaInicial
                                   mFechaFinal = .FechaFinal
                               End If
                               If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                   mFechaInicial = mTRABAJADOR.FechaUltimoMov
                               End If

                               mCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                               mINCAP = gdtINCAPACIDADES.Select(mCadena).Length
                               If Mid(.Categoria, 1, 1) = "S" And mINCAP > 6 Then
                                   mINCAP = 6
                               End If
                               ' Unlike the general-illness rule, this cap of 15 does not check
                               ' CategoriaFactor; a "Q" category with PagoConfianza set is enough.
                               If Mid(.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And mINCAP > 15 Then ' PERSONAL CONFIANZA
                                   mINCAP = 15
                               End If

                               ' Cap1 and Total both get the capped count, so later readers of
                               ' either see the same number of days.
                               mCONCEPTOS.Item("DIASM").Cap1 = mINCAP
                               mCONCEPTOS.Item("DIASM").Total = mINCAP
                           End If
                       End With
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
           End Try
       End Function

   End Class
