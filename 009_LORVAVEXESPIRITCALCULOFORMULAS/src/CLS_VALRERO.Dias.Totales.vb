' Computes day-count concepts for one worker in one pay period (incapacity, several kinds of
' absence, rest days, vacation and payroll days) plus a capped social-welfare exemption. Each
' result is written into the shared concept collection rather than returned. Most formulas follow
' one pattern. A captured concept keeps its captured value. Otherwise a date window is taken from
' the period by a global parameter, moved to start at the worker's last movement date when that
' date falls inside it, and the matching rows in a global table are counted. c_DAUS and c_DNOM
' read totals the other formulas write, and c_49 reads DNOM, so they give current results only
' when called after those formulas. Errors are shown in a message box and swallowed, leaving
' whatever was written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore

Partial Public Class CLS_VALRERO
	Implements I_FORMULARIO

	''' <summary>
	''' Counts incapacity rows of tipo 'I' and clasificacion 'T' for the worker in gdtINCAPACIDADES
	''' and stores the count in both Cap1 and Total of DIAST. Its window follows
	''' TipoCorteIncapacidades rather than the absence setting the sibling formulas use. When
	''' PagoVigencia is not "NO" and the concept is not captured, DIAST is left untouched.
	''' </summary>
	Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIAST").Capturado = True Then
				' A captured concept wins: its typed-in Cap1 becomes Total and no table is read.
				oConceptos.Item("DIAST").Total = oConceptos.Item("DIAST").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				' Parameter "A" selects the period's cut dates; any other value uses the period's
				' own start and end dates.
				If gPARAMS02.TipoCorteIncapacidades = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				' The worker key is trimmed and both dates are written as dd/MM/yyyy, so FECHA is
				' compared against date literals in that form; each matching row counts as one
				' day.
				Filtro = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
				i = gdtINCAPACIDADES.Select(Filtro).Length
				'Si es quincenal no lo pasamos de 6
				If Mid(oPeriodo.Categoria, 1, 1) = "S" And i > 6 Then
					i = 6
				End If
				' Writing Cap1 as well keeps it equal to Total, so a later captured pass or the
				' Cap1 sum for DAUS sees the same number.
				oConceptos.Item("DIAST").Cap1 = i
				oConceptos.Item("DIAST").Total = i
			End If
			'fin 29/10/13 -------------------------------------------------------------------------
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Same steps as the incapacity formula but driven by TipoCorteAusentismo. It counts gdtFALTAS
	''' rows whose tipo is 'O', matched on cve146 and dated by fha194, and writes the result to
	''' DIASO Cap1 and Total with the same cap of 6.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASO").Capturado = True Then
				oConceptos.Item("DIASO").Total = oConceptos.Item("DIASO").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				' fha194 is compared with the window dates formatted dd/MM/yyyy, and the worker
				' key is trimmed before it is matched against cve146.
				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='O')"
				i = gdtFALTAS.Select(Filtro).Length
				'Si es quincenal no lo pasamos de 6
				If Mid(oPeriodo.Categoria, 1, 1) = "S" And i > 6 Then
					i = 6
				End If
				oConceptos.Item("DIASO").Cap1 = i
				oConceptos.Item("DIASO").Total = i
			End If
			'fin 29/10/13 ---------------------------------------------------------------------

		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Identical to the DIASO formula except that it counts gdtFALTAS rows of tipo 'P' and writes
	''' DIASP.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASP").Capturado = True Then
				oConceptos.Item("DIASP").Total = oConceptos.Item("DIASP").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
				i = gdtFALTAS.Select(Filtro).Length
				'Si es quincenal no lo pasamos de 6
				If Mid(oPeriodo.Categoria, 1, 1) = "S" And i > 6 Then
					i = 6
				End If
				oConceptos.Item("DIASP").Cap1 = i
				oConceptos.Item("DIASP").Total = i
			End If
			'fin 29/10/13 ---------------------------------------------------------------------

		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Identical to the DIASO formula except that it counts gdtFALTAS rows of tipo 'R' and writes
	''' DIASR.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASR").Capturado = True Then
				oConceptos.Item("DIASR").Total = oConceptos.Item("DIASR").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
				i = gdtFALTAS.Select(Filtro).Length
				'Si es quincenal no lo pasamos de 6
				If Mid(oPeriodo.Categoria, 1, 1) = "S" And i > 6 Then
					i = 6
				End If
				oConceptos.Item("DIASR").Cap1 = i
				oConceptos.Item("DIASR").Total = i
			End If
			'fin 29/10/13 ---------------------------------------------------------------------
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Identical to the DIASO formula except that it counts gdtFALTAS rows of tipo 'S' and writes
	''' DIASS; that 'S' is a row type, a different field from the Categoria letter tested below.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASS").Capturado = True Then
				oConceptos.Item("DIASS").Total = oConceptos.Item("DIASS").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
				i = gdtFALTAS.Select(Filtro).Length
				'Si es quincenal no lo pasamos de 6
				If Mid(oPeriodo.Categoria, 1, 1) = "S" And i > 6 Then
					i = 6
				End If
				oConceptos.Item("DIASS").Cap1 = i
				oConceptos.Item("DIASS").Total = i
			End If
			'fin 29/10/13 ---------------------------------------------------------------------
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Sums seven concepts (DIASF, DIASO, DIASP, DIASR, DIASS, DIASJ, DIASU) into DAUS, Cap1 with
	''' Cap1 and Total with Total, only when PagoVigencia is "NO". There is no captured check, so
	''' DAUS is overwritten on every such call, and the values it reads must already be set by their
	''' own formulas.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			' si pagamos de acuerdo a la vigencia del trabajador...
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If

				' Ausentismos generales 
				oConceptos.Item("DAUS").Cap1 = (oConceptos.Item("DIASF").Cap1 + oConceptos.Item("DIASO").Cap1 + oConceptos.Item("DIASP").Cap1 + oConceptos.Item("DIASR").Cap1 + oConceptos.Item("DIASS").Cap1 + oConceptos.Item("DIASJ").Cap1 + oConceptos.Item("DIASU").Cap1)
				oConceptos.Item("DAUS").Total = (oConceptos.Item("DIASF").Total + oConceptos.Item("DIASO").Total + oConceptos.Item("DIASP").Total + oConceptos.Item("DIASR").Total + oConceptos.Item("DIASS").Total + oConceptos.Item("DIASJ").Total + oConceptos.Item("DIASU").Total)

			End If
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts rows of tipo 'C' in gdtAUSENTISMOSc for the worker within the window and writes only
	''' Total. Unlike the gdtFALTAS formulas, there is no cap of 6 and Cap1 is not set here.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASC").Capturado = True Then
				oConceptos.Item("DIASC").Total = oConceptos.Item("DIASC").Cap1
				Exit Function
			End If
			'si pagamos de acuerdo a la vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
				i = gdtAUSENTISMOSc.Select(Filtro).Length
				oConceptos.Item("DIASC").Total = i
			End If
			'fin 9/10/13 ---------------------------------------------------------------------


		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Same as the DIASC formula with tipo 'D', writing only DDESC.Total, uncapped.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0

			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DDESC").Capturado = True Then
				oConceptos.Item("DDESC").Total = oConceptos.Item("DDESC").Cap1
				Exit Function
			End If

			'si pagomos de acuerdo a la fecha de vigencia del trabajador
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If


				Filtro = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
				i = gdtAUSENTISMOSc.Select(Filtro).Length
				oConceptos.Item("DDESC").Total = i
			End If
			'fin 29/10/13 ---------------------------------------------------------------------
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
	End Function



	''' <summary>
	''' Counts the worker's 'X' rows in gdtDESCANSOSANTI and writes the count to DIASX.Total; as the
	''' note below says, these days are treated as accumulated across periods.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0
			'inicio 29/10/13 ---------------------------------------------------------------------
			If oConceptos.Item("DIASX").Capturado = True Then
				oConceptos.Item("DIASX").Total = oConceptos.Item("DIASX").Cap1
				Exit Function
			End If

			'ojo los días de descanso por vacaciones son acumulativos de las quincenas.... es? resp. 
			'entonces no se filtrana por fecha se supone que siempre se veran todos los que ha tenido...

			' si pagamos de acuerdo a la VIGENCIA del trabajador...
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim Filtro As String = ""
				Dim FechaI As Date
				Dim FechaF As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					FechaI = oPeriodo.FechaCorteInicial
					FechaF = oPeriodo.FechaCorteFinal
				Else 'quincena
					FechaI = oPeriodo.FechaInicial
					FechaF = oPeriodo.FechaFinal
				End If

				' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
				If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
					FechaI = mTRABAJADOR.FechaUltimoMov
				End If

				' The filter has no date terms, so the window computed above does not narrow the
				' count: all of the worker's X rows count, whatever their date.
				Filtro = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
				i = gdtDESCANSOSANTI.Select(Filtro).Length
				oConceptos.Item("DIASX").Total = i

			End If
			'fin 29/10/13 ---------------------------------------------------------------------
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Adds vacation days from two tables. Rows of key 'V' in gdtVACACIONES inside the window go to
	''' Cap1, all of the worker's 'V' rows in gdtVACACIONESANTI go to Cap2, and Total is their sum.
	''' It runs whatever PagoVigencia holds and takes its window from TipoCorteVacaciones.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim i As Integer = 0
			Dim j As Integer = 0

			'inicio 14/02/2017 ------------------------
			If oConceptos.Item("DVAC").Capturado = True Then
				oConceptos.Item("DVAC").Total = oConceptos.Item("DVAC").Cap1
				Exit Function
			End If

			Dim Filtro As String = ""
			Dim FechaI As Date
			Dim FechaF As Date
			If gPARAMS02.TipoCorteVacaciones = "A" Then
				FechaI = oPeriodo.FechaCorteInicial
				FechaF = oPeriodo.FechaCorteFinal
			Else 'quincena
				FechaI = oPeriodo.FechaInicial
				FechaF = oPeriodo.FechaFinal
			End If

			' si los ausentismos empezaron antes de la fecha inicial, los tomamos en cuenta 
			If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
				FechaI = mTRABAJADOR.FechaUltimoMov
			End If


			'tabla de vacaciones positvas (en tu calendario)
			Filtro = "(CLAVE_TRABAJADOR = '" & oTrabajador.Clave.Trim & "') and (fecha >= '" & Format(FechaI, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
			i = gdtVACACIONES.Select(Filtro).Length
			'tabla de vacaciones negativas (pagadas) en el selest
			Filtro = "(CLAVE_TRABAJADOR = '" & oTrabajador.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
			' There are no date terms here, so every 'V' row of the worker counts. Example: 3
			' in-window days plus 2 such rows give Cap1 3, Cap2 2 and Total 5.
			j = gdtVACACIONESANTI.Select(Filtro).Length
			oConceptos.Item("DVAC").Cap1 = i
			oConceptos.Item("DVAC").Cap2 = j
			oConceptos.Item("DVAC").Total = i + j
			'fin 14/02/2017 ---------------------------------------------------------------------

		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes payroll days DNOM from days worked, SEPD, vacation and absence concepts, then
	''' subtracts V01, the count of 'V' rows in gdtVACACIONESPERANT inside the vacation window, and
	''' floors the result at 0. It reads DVAC, DIASC, DIASZ, SEPD and DVIG, so those should already
	''' hold this period's values. Under PagoVigencia "NO" it also copies several concepts' Total
	''' into Cap1 and recomputes DAUS.
	''' </summary>
	Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim vDAUS As Double = 0
		Dim vDINCAP As Double = 0
		Dim vDNOM As Double = 0


		Try
			oTRABAJADOR = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS


			'---------parametros---------------
			Dim FechaI As Date
			Dim FechaF As Date
			Dim Filtro As String
			Dim V01 As Integer = 0
			If gPARAMS02.TipoCorteVacaciones = "A" Then
				FechaI = oPERIODO.FechaCorteInicial
				FechaF = oPERIODO.FechaCorteFinal
			Else 'quincena
				FechaI = oPERIODO.FechaInicial
				FechaF = oPERIODO.FechaFinal
			End If
			'si la fecha de vigencia del trabajador es igual o mayor a la fecha inicial, entonces se actualiza 
			'la inicial a la de vigencia
			If mTRABAJADOR.FechaUltimoMov >= FechaI And mTRABAJADOR.FechaUltimoMov <= FechaF Then
				FechaI = mTRABAJADOR.FechaUltimoMov
			End If
			Filtro = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(FechaI, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
			' V01 is counted before the captured check, but a captured DNOM exits without using
			' it.
			V01 = gdtVACACIONESPERANT.Select(Filtro).Length

			' A captured DNOM is copied to DVIG as well as to its own Total, and nothing below
			' runs.
			If oCONCEPTOS.Item("DNOM").Capturado = True Then
				oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Cap1
				oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DNOM").Cap1
				Exit Function
			End If

			'fin 9/10/13 ---------------------------------------------------------------------

			' si pagamos de acuerdo a la vigencia del trabajador... 
			If gPARAMS02.PagoVigencia = "SI" Then
				'-------------------VIGENCIA=SI---------------------------------------
				oCONCEPTOS.Item("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Cap1

				'aplicamos seprodi 
				vDNOM = (oCONCEPTOS.Item("DNOM").Total)
				' vDAUS and vDINCAP are still 0 in this branch, so this step only adds SEPD.
				' Example: 15 days worked, DVAC.Cap1 2, SEPD 1 and V01 1 give 13, then 14, then
				' 13.
				oCONCEPTOS.Item("DNOM").Total = vDNOM - (vDAUS + vDINCAP) + oCONCEPTOS.Item("SEPD").Total
				oCONCEPTOS.Item("DNOM").Total -= V01

			Else
				'------------------- VIGENCIA NO ----------------------------------
				If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCONCEPTOS.Item("DVIG").Total > 6 Then
					vDNOM = 6 + oCONCEPTOS.Item("SEPD").Total
				Else
					vDNOM = (oTRABAJADOR.DiasTrabajados + oCONCEPTOS.Item("SEPD").Total)
				End If

				' Only vDAUS is subtracted from the base. It combines in-window vacation
				' (DVAC.Cap1, not Cap2) with the DIASC and DIASZ totals.
				vDAUS = oCONCEPTOS.Item("DVAC").Cap1 + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DIASZ").Total
				vDINCAP = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total + oCONCEPTOS.Item("DIASU").Total

				' Example: a base of 15, DVAC.Cap1 2, DIASC 1 and DIASZ 0 give 12. An 'S' category
				' then caps it at 6, and a V01 of 1 later leaves 5.
				oCONCEPTOS.Item("DNOM").Total = vDNOM - vDAUS
				'a las quincenales no les pagamos más de 6 dias.
				If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCONCEPTOS.Item("DNOM").Total > 6 Then
					oCONCEPTOS.Item("DNOM").Total = 6
				End If
				' This floor applies before V01 is subtracted; the final floor below catches a
				' value that turns negative after it.
				If oCONCEPTOS.Item("DNOM").Total < 0 Then
					oCONCEPTOS.Item("DNOM").Total = 0
				End If
				'Se pasan los totales a cap1
				oCONCEPTOS.Item("DIASF").Cap1 = oCONCEPTOS.Item("DIASF").Total
				oCONCEPTOS.Item("DINCAP").Cap1 = oCONCEPTOS.Item("DINCAP").Total
				oCONCEPTOS.Item("DIASM").Cap1 = oCONCEPTOS.Item("DIASM").Total
				oCONCEPTOS.Item("DIAST").Cap1 = oCONCEPTOS.Item("DIAST").Total
				oCONCEPTOS.Item("DIASO").Cap1 = oCONCEPTOS.Item("DIASO").Total
				oCONCEPTOS.Item("DIASP").Cap1 = oCONCEPTOS.Item("DIASP").Total
				oCONCEPTOS.Item("DIASR").Cap1 = oCONCEPTOS.Item("DIASR").Total
				oCONCEPTOS.Item("DIASS").Cap1 = oCONCEPTOS.Item("DIASS").Total
				oCONCEPTOS.Item("DIASU").Cap1 = oCONCEPTOS.Item("DIASU").Total
				oCONCEPTOS.Item("DIASZ").Cap1 = oCONCEPTOS.Item("DIASZ").Total

				'Ausentismos generales
				oCONCEPTOS.Item("DAUS").Cap1 = (oCONCEPTOS.Item("DIASF").Cap1 + oCONCEPTOS.Item("DIASO").Cap1 + oCONCEPTOS.Item("DIASP").Cap1 + oCONCEPTOS.Item("DIASR").Cap1 + oCONCEPTOS.Item("DIASS").Cap1 + oCONCEPTOS.Item("DIASJ").Cap1 + oCONCEPTOS.Item("DIASU").Cap1)
				' Total mirrors the Cap1 sum above using each concept's Total; both match what
				' c_DAUS_DiasDeAusentismos writes, using the Cap1 values just copied.
				oCONCEPTOS.Item("DAUS").Total = (oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total + oCONCEPTOS.Item("DIASJ").Total + oCONCEPTOS.Item("DIASU").Total)

				' A captured DVIG replaces the DNOM computed above, and V01 is still taken off
				' afterwards.
				If gPARAMS02.PagoVigencia = "NO" Then
					If oCONCEPTOS.Item("DVIG").Capturado = True Then
						oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DVIG").Total
					End If
				End If
				oCONCEPTOS.Item("DNOM").Total -= V01
			End If

			' Final floor for both branches: for example, 2 days with a V01 of 3 give -1, which is
			' stored as 0.
			If oCONCEPTOS.Item("DNOM").Total < 0 Then
				oCONCEPTOS.Item("DNOM").Total = 0
			End If

		Catch ex As Exception
			' The worker key is included so a failure can be traced to one worker; the exception
			' is swallowed and DNOM keeps whatever it last held.
			Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Adds the totals of each 'P' type concept listed in ConceptosPrevisionSocial into concept 49.
	''' It then sets EX49 to that total plus concept 45's exempt part, capped at a ceiling equal to
	''' the daily UMA or minimum wage times the DNOM plus DPEND days.
	''' </summary>
	Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim mTOT As Integer
		Dim oConcepto As CLS_CONCEPTO
		Dim vClave As String

		Try
			oCONCEPTOS = mCONCEPTOS
			' mTOT is an Integer, so a fractional day sum is rounded on assignment.
			mTOT = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total

			' The ceiling is truncated, not rounded: a daily rate of 100.5 over 7 days gives
			' 703.5, so the ceiling is 703. AplicaUma "SI" on concept 49 picks UMA_Diario; any
			' other value picks SalarioMinimoDf.
			Dim vTope As Double = CDbl(Decimal.Truncate(CDec(CDbl(IIf(oCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mTOT)))

			'META, sumamos todos los conceptos q tengan marca P, 49,50,51...
			For Each oConcepto In mCONCEPTOS
				vClave = oConcepto.Clave.Trim() & ","
				' Spaces are stripped from the list and a comma is prepended to it, and the key is
				' wrapped in commas, so only whole keys match. With ",49,50,51", key 50 matches
				' through ",50," while key 5 does not. TipoConcepto must also be exactly "P" after
				' trimming.
				If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & vClave) <> 0 And oConcepto.TipoConcepto.Trim() = "P" Then
					' 49.Total is added to, not reset, so it starts from whatever value it held
					' before this call.
					oCONCEPTOS.Item("49").Total += oConcepto.Total
				End If
			Next

			oCONCEPTOS.Item("EX49").Total = oCONCEPTOS.Item("49").Total + oCONCEPTOS.Item("45").Exento
			' Example: 49 at 500 and a 45 exempt part of 300 give 800, which is cut to a ceiling
			' of 703.
			If oCONCEPTOS.Item("EX49").Total > vTope Then
				oCONCEPTOS.Item("EX49").Total = vTope
			End If
		Catch ex As Exception
			Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function
End Class
