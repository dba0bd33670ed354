' Computes one worker's day-count concepts for a payroll period, plus the social-welfare concept
' 49, by reading and writing entries of the shared concept collection keyed by short codes. Most
' day methods follow one path. A concept flagged Capturado keeps its Cap1 as Total. Otherwise a
' date window is taken from the period's cut dates or ordinary dates, its start moves to the
' worker's last movement date when that date falls inside, and the worker's rows in a global table
' within the window are counted as days. c_DAUS and c_DNOM combine those counts, so the counters
' must run before them, and c_49 then reads DNOM. Each method catches its own errors and shows
' them in a message box, leaving the collection as far as it got.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_SALARIOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.DAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_CALCULO
Imports LORVAVEX.ESPIRIT.FUNCIONES

Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN2
	Implements I_FORMULARIO

#Region "dias"


	''' <summary>
	''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' for the worker and
	''' writes the count to both Cap1 and Total of DIAST. The function has no return type, so it
	''' returns Object, and since nothing is assigned to it callers get Nothing; the result travels
	''' only through mCONCEPTOS. Counting runs only when PagoVigencia is "NO". Under any other
	''' setting an uncaptured DIAST keeps whatever Total it already had.
	''' </summary>
	Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        ' A captured value wins: Cap1 is copied to Total with no table lookup and
                        ' no cap, so a manual entry above 6 or 15 stays as entered.
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                ' A TipoCorteIncapacidades of "A" counts over the period's cut
                                ' dates; any other value uses the ordinary period dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' A worker whose last movement lies inside the window is counted only
                            ' from that date. For a window from 01/03 to 15/03 and a movement on
                            ' 10/03, only rows from 10/03 to 15/03 count. Both ends of the test
                            ' are inclusive.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Each matching row counts as one day, so the table needs one row per
                            ' day of incapacity. The dates go into the filter as dd/MM/yyyy text,
                            ' and no matching rows gives zero.
                            WHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            mDias = gdtINCAPACIDADES.Select(WHERE).Length
                            ' A period category starting with "S" caps the count at 6, so 8 rows
                            ' become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDias > 6 Then
                                mDias = 6
                            End If
                            ' For categories starting with "Q", the 15-day cap applies only to
                            ' workers with CategoriaFactor "C" while PagoConfianza is set. Other Q
                            ' workers keep the full count, so 17 rows stay 17.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If mDias > 15 Then
                                    mDias = 15
                                End If
                            End If
                            ' The count goes into Cap1 as well as Total; c_DNOM later copies Total
                            ' back over Cap1 and sums the Totals into DAUS.
                            mCONCEPTOS.Item("DIAST").Cap1 = mDias
                            mCONCEPTOS.Item("DIAST").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			' An exception ends the method after the message. Concepts written before the failure
			' keep their new values, and the caller gets no error.
			MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the same flow as c_DIAST, but counts rows of tipo 'O' in gdtFALTAS. The worker key
	''' is matched in cve146 and the date in fha194. The window follows TipoCorteAusentismo, and the
	''' result goes to Cap1 and Total of DIASO.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            mDias = gdtFALTAS.Select(WHERE).Length
                            'Solo el ClaveTipoNomina 1 se restringe a 6 dias
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                                mDias = 6
                            End If
                            mCONCEPTOS.Item("DIASO").Cap1 = mDias
                            mCONCEPTOS.Item("DIASO").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the same flow as c_DIASO for tipo 'P': counts the worker's gdtFALTAS rows in the
	''' window, caps at 6 only for ClaveTipoNomina "1", and writes the count to Cap1 and Total of
	''' DIASP.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            mDias = gdtFALTAS.Select(WHERE).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                                mDias = 6
                            End If
                            mCONCEPTOS.Item("DIASP").Cap1 = mDias
                            mCONCEPTOS.Item("DIASP").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the same flow as c_DIASO for tipo 'R' in gdtFALTAS, with the same 6-day cap for
	''' ClaveTipoNomina "1", and writes the result to Cap1 and Total of DIASR.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            mDias = gdtFALTAS.Select(WHERE).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                                mDias = 6
                            End If
                            mCONCEPTOS.Item("DIASR").Cap1 = mDias
                            mCONCEPTOS.Item("DIASR").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the same flow as c_DIASO for tipo 'S' in gdtFALTAS, with the same 6-day cap for
	''' ClaveTipoNomina "1", and writes the result to Cap1 and Total of DIASS.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            mDias = gdtFALTAS.Select(WHERE).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                                mDias = 6
                            End If
                            mCONCEPTOS.Item("DIASS").Cap1 = mDias
                            mCONCEPTOS.Item("DIASS").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 into Cap1 and Total into Total, so
	''' those five must already hold this period's values. Nothing is written unless PagoVigencia is
	''' "NO". c_DNOM later overwrites DAUS with a wider sum that also includes DINCAP, DIASM and
	''' DIAST, so the value left in DAUS depends on which of the two runs last.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						If gPARAMS02.PagoVigencia = "NO" Then
							Dim mFechaInicial As Date
							Dim mFechaFinal As Date
							If gPARAMS02.TipoCorteAusentismo = "A" Then
								mFechaInicial = .FechaCorteInicial
								mFechaFinal = .FechaCorteFinal
							Else
								mFechaInicial = .FechaInicial
								mFechaFinal = .FechaFinal
							End If
							If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
								mFechaInicial = mTRABAJADOR.FechaUltimoMov
							End If
							' For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give
							' DAUS 4. Cap1 and Total are summed separately, so they can differ
							' when a concept was captured.
							mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
							mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts rows of tipo 'C' in gdtAUSENTISMOSc for the worker over the absence window. Unlike
	''' the gdtFALTAS counters, it applies no cap and writes only Total, leaving Cap1 as it was.
	''' c_DNOM subtracts this Total together with DVAC before it subtracts absences.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            mDias = gdtAUSENTISMOSc.Select(WHERE).Length
                            mCONCEPTOS.Item("DIASC").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts rows of tipo 'D' in gdtAUSENTISMOSc with the same window rules and no cap, and writes
	''' the count to DDESC's Total only. c_DNOM does not read DDESC.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            mDias = gdtAUSENTISMOSc.Select(WHERE).Length
                            mCONCEPTOS.Item("DDESC").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts rows of tipo 'X' in gdtAUSENTISMOSc with the same window rules and no cap, and writes
	''' the count to DIASX's Total only; Cap1 is left as it was.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            mDias = gdtAUSENTISMOSc.Select(WHERE).Length
                            mCONCEPTOS.Item("DIASX").Total = mDias
                            End If
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts the worker's rows in gdtVACACIONES with CLAVE_AUSENTISMO 'V' and writes the count to
	''' DVAC's Total. Unlike the other counters, it runs whatever PagoVigencia holds.
	''' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever runs later decides the value
	''' c_DNOM subtracts.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim WHERE As String


		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
                        Dim mDias As Integer = 0
                        If mCONCEPTOS.Item("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' The window follows TipoCorteVacaciones, which is separate from the
                            ' incapacity and absence settings, so vacations can be cut on
                            ' different dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            WHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mDias = gdtVACACIONES.Select(WHERE).Length
                            mCONCEPTOS.Item("DVAC").Total = mDias
                        End If
                    End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Derives the payable days DNOM from worked days minus vacation, paid-leave and absence days,
	''' and clamps the result at zero. A captured DNOM sets both DNOM and DVIG to its Cap1. Failing
	''' that, a captured DVIG passes its Total to DNOM. Only when neither is captured does the
	''' method compute DNOM. It reads DVAC, DIASC, SEPD and eight absence concepts, so those must be
	''' filled first, and c_49 reads the DNOM it leaves.
	''' </summary>
	Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mDiasCal As Double
		' Days removed before absences: DVAC plus DIASC. Double locals start at zero.
		Dim mDiasNoCal As Double
		Dim mDiasNoCal2 As Double

		Try
			With mTRABAJADOR
				With mCONCEPTOS

                        If .Item("DNOM").Capturado Then
							.Item("DNOM").Total = .Item("DNOM").Cap1
							.Item("DVIG").Total = .Item("DNOM").Cap1
						ElseIf .Item("DVIG").Capturado Then
							.Item("DNOM").Total = .Item("DVIG").Total
						Else
							' Under "SI", mDiasNoCal and mDiasNoCal2 are still zero, so DNOM ends
							' as DiasTrabajados minus DVAC plus SEPD. For example, 15 worked days,
							' 2 vacation days and SEPD 1 give 14. No absence concept is subtracted
							' in this branch.
							If gPARAMS02.PagoVigencia = "SI" Then     'Cuando es "SI" la tabla TRABAJADORc no hace carga en el proceso de movimientos
								.Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
								mDiasCal = .Item("DNOM").Total
								.Item("DNOM").Total = mDiasCal - (mDiasNoCal + mDiasNoCal2) + .Item("SEPD").Total
							Else
								' Example: 15 worked days with SEPD 0, DVAC 2 and DIASC 1 gives 12
								' before absences.
								mDiasCal = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
								mDiasNoCal = .Item("DVAC").Total + .Item("DIASC").Total
								mDiasNoCal2 = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
								.Item("DNOM").Total = mDiasCal - mDiasNoCal

								' Negative intermediate values become zero here. The absences are
								' then subtracted, and the check at the end clamps again.
								If .Item("DNOM").Total < 0.0 Then
									.Item("DNOM").Total = 0.0
								End If

								' Each absence concept's computed Total is copied into its Cap1,
								' replacing any earlier Cap1, so the two agree before DAUS is
								' summed.
								.Item("DIASF").Cap1 = .Item("DIASF").Total
								.Item("DINCAP").Cap1 = .Item("DINCAP").Total
								.Item("DIASM").Cap1 = .Item("DIASM").Total
								.Item("DIAST").Cap1 = .Item("DIAST").Total
								.Item("DIASO").Cap1 = .Item("DIASO").Total
								.Item("DIASP").Cap1 = .Item("DIASP").Total
								.Item("DIASR").Cap1 = .Item("DIASR").Total
								.Item("DIASS").Cap1 = .Item("DIASS").Total

								' This DAUS covers eight concepts, three more than c_DAUS adds,
								' and it replaces whatever c_DAUS stored.
								.Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
								.Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
								.Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

								' Continuing the example, DIASF 1 and DIAST 2 make DAUS 3, and
								' DNOM goes from 12 to 9.
								.Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
							End If
                        End If
                        ' This check applies to every branch, so a captured negative DNOM or DVIG
                        ' also ends as zero.
                        If .Item("DNOM").Total < 0.0 Then
                            .Item("DNOM").Total = 0.0
                        End If
				End With
			End With
		Catch ex As Exception
			' The message includes the worker key so the failing record can be found; DNOM keeps
			' whatever was last written.
			MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function


#End Region

#Region "ConceptosGenerales"

	'---------------------------------------Conceptos------------------------------------------
	Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Days for the limit are DNOM plus DPEND, converted by CInt. CInt rounds to the nearest
		' whole number, with halves going to the even neighbour, so 14.5 becomes 14 and 15.5
		' becomes 16.
		Dim PrevSocial As Integer
		Dim nParte As String
		Dim mLimitePrevisionSocial As Double

        Try
            With mCONCEPTOS
                PrevSocial = CInt(.Item("DNOM").Total + .Item("DPEND").Total)

                ' The limit is the daily rate times those days, truncated toward zero. The rate is
                ' UMA_Diario when concept 49's AplicaUma is "SI" and SalarioMinimoDf otherwise.
                ' For example, a rate of 100.75 over 15 days gives 1511.25, kept as 1511.
                mLimitePrevisionSocial = CDbl(Math.Truncate(CDec(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * PrevSocial)))

                ' Adds the Total of each perception concept (TipoConcepto "P") listed in
                ' ConceptosPrevisionSocial onto 49's Total. The loop does not reset 49 first, so
                ' any value it already holds is kept and added to.
                For Each mCTO As CLS_CONCEPTO In mCONCEPTOS
                    ' The surrounding commas match a whole key, so every key in
                    ' ConceptosPrevisionSocial must end with a comma, including the last one.
                    nParte = "," & mCTO.Clave.Trim & ","
                    ' Spaces are removed and a leading comma added, so the list "10, 20," becomes
                    ' ",10,20,". Key 20 matches ",20,", while key 2 finds no ",2,". InStr returns
                    ' the match position, or zero, and the And with the type test is nonzero only
                    ' when both hold.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), nParte) And mCTO.TipoConcepto.Trim = "P" Then
                        .Item("49").Total += mCTO.Total
                    End If
                Next mCTO


                ' EX49 takes the 49 total, up to the computed limit.
                .Item("EX49").Total = Math.Min(.Item("49").Total, mLimitePrevisionSocial)


            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function

	'---------------------------------------Conceptos Manuales------------------------------------------
	Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Holds the worker's DiasVacaciones after conversion to Integer on assignment.
		Dim KK As Integer

		Try
			'OBTIENE DIAS DE VACACIONES CORRESPONDIENTES AL PERIODO
			With mTRABAJADOR
				With mCONCEPTOS
                    ' A captured DVAC with a nonzero Cap1 replaces Total. A captured zero leaves
                    ' Total as it was, so capturing 0 does not clear days counted by c_DVAC.
                    If .Item("DVAC").Capturado Then     'Conserva dias de vacaciones capturados
                        If .Item("DVAC").Cap1 <> 0.0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        ' Otherwise the worker's DiasVacaciones is used only when positive. Zero
                        ' or a negative value leaves DVAC.Total untouched, so 0 keeps a count of 3
                        ' from c_DVAC.
                        KK = mTRABAJADOR.DiasVacaciones
                        If KK > 0 Then
                            .Item("DVAC").Total = KK
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The error is shown and swallowed, leaving DVAC.Total at its last written value for
            ' c_DNOM.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
