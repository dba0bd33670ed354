' Works out the day counts behind one worker's payroll for a period: rest days, vacation and
' vacation-rest days, payroll days (DNOM), worked days (DVIG), seventh day, absences, special
' leave and disability days. It also splits the social welfare concept 49 into exempt and taxable
' amounts. Every function reads and writes Total and Cap1 on named entries of the shared concept
' collection, so one function's output feeds the others: DVAC, DIASC, DDESC, DPXP and the
' suspension concepts are subtracted in DVIG and DNOM, SEPD reads DNOM and DVIG, DNOM adds SEPD,
' and 49 reads DNOM. The order of calls is chosen by the caller and decides which values each
' function sees. gPARAMS02 switches between the PagoVigencia "SI" and "NO" rules and picks the
' date window.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS
Imports LORVAVEX.ESPIRIT.MOD_OUTLOOK
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.CALCULO.Extensibilidad
Imports LORVAVEX.CALCULO.GEN
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


#Region "**** DIAS,AUSENTISMOS ***"
    ''' <summary>
    ''' Uses DDESC.Cap1 when the concept was captured. Otherwise, and only in PagoVigencia "NO"
    ''' mode, it counts this worker's rows of type 'D' in the global absence table. When
    ''' PagoVigencia is anything else and nothing was captured, DDESC.Total keeps its earlier value.
    ''' The result goes into the collection; the function's own return value is never set.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*** INFORMACION GENERAL DEL TRABAJADOR 
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DVAC As Integer = 0
                    If (mCONCEPTOS("DDESC").Capturado = True) Then
                        mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                    Else
                        If (gPARAMS02.PagoVigencia = "NO") Then
                            Dim mDESDE As Date
                            Dim mHASTA As Date

                            Dim mEXPRESION As String

                            ' "A" takes the period's cut-off dates; any other value of
                            ' TipoCorteAusentismo takes the period's own start and end dates.
                            If (gPARAMS02.TipoCorteAusentismo = "A") Then
                                mDESDE = mPERIODO.FechaCorteInicial
                                mHASTA = mPERIODO.FechaCorteFinal
                            Else
                                mDESDE = mPERIODO.FechaInicial
                                mHASTA = mPERIODO.FechaFinal
                            End If

                            '*** Si fue dado de alta o baja durante el periodo
                            If (mTRABAJADOR.FechaUltimoMov >= mDESDE And mTRABAJADOR.FechaUltimoMov <= mHASTA) Then
                                ' Moves the window's start to the last movement date when that
                                ' date falls inside the window. Example: window 01/03 to 15/03
                                ' with a movement on 10/03 counts only rows from 10/03 to 15/03.
                                mDESDE = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The worker key is trimmed before it is embedded, and both bounds are
                            ' written as dd/MM/yyyy text for comparison against fha194.
                            mEXPRESION = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " &
                                         "and (fha194>='" & Format(mDESDE, "dd/MM/yyyy") & "' and fha194<='" & Format(mHASTA, "dd/MM/yyyy") & "') " &
                                         "and (tipo ='D')"

                            ' Each matching row counts as one day, so the total is a row count
                            ' rather than a sum of a column.
                            DVAC = gdtAUSENTISMOSc.Select(mEXPRESION).Length
                            mCONCEPTOS("DDESC").Total = DVAC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is shown but not rethrown, so DDESC keeps whatever value it held when the
            ' failure happened.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as c_DDESC_DiasDeDescanso, including the capture check, the "NO"
    ''' guard and the window rules, but counts rows of type 'X' into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*** INFORMACION GENERAL DEL TRABAJADOR 
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DVAC As Integer = 0
                    If (mCONCEPTOS("DIASX").Capturado = True) Then
                        mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1
                    Else
                        If (gPARAMS02.PagoVigencia = "NO") Then
                            Dim mDESDE As Date
                            Dim mHASTA As Date

                            Dim mEXPRESION As String

                            If (gPARAMS02.TipoCorteAusentismo = "A") Then
                                mDESDE = mPERIODO.FechaCorteInicial
                                mHASTA = mPERIODO.FechaCorteFinal
                            Else
                                mDESDE = mPERIODO.FechaInicial
                                mHASTA = mPERIODO.FechaFinal
                            End If

                            '*** Si fue dado de alta o baja durante el periodo
                            If (mTRABAJADOR.FechaUltimoMov >= mDESDE And mTRABAJADOR.FechaUltimoMov <= mHASTA) Then
                                mDESDE = mTRABAJADOR.FechaUltimoMov
                            End If

                            mEXPRESION = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " &
                                         "and (fha194>='" & Format(mDESDE, "dd/MM/yyyy") & "' and fha194<='" & Format(mHASTA, "dd/MM/yyyy") & "') " &
                                         "and (tipo ='X')"

                            DVAC = gdtAUSENTISMOSc.Select(mEXPRESION).Length
                            mCONCEPTOS("DIASX").Total = DVAC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has no capture check and no PagoVigencia guard, and always overwrites DVAC.Total, with 0
    ''' when nothing matches. If it runs after c_DIAS_DiasVacaciones, its count replaces that value.
    ''' The window comes from TipoCorteVacaciones rather than TipoCorteAusentismo, and the rows
    ''' counted are of type 'V'.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*** INFORMACION GENERAL DEL TRABAJADOR 
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DVAC As Integer = 0
                    Dim mDESDE As Date
                    Dim mHASTA As Date

                    Dim mEXPRESION As String

                    If (gPARAMS02.TipoCorteVacaciones = "A") Then
                        mDESDE = mPERIODO.FechaCorteInicial
                        mHASTA = mPERIODO.FechaCorteFinal
                    Else
                        mDESDE = mPERIODO.FechaInicial
                        mHASTA = mPERIODO.FechaFinal
                    End If

                    '*** Si fue dado de alta o baja durante el periodo
                    If (mTRABAJADOR.FechaUltimoMov >= mDESDE And mTRABAJADOR.FechaUltimoMov <= mHASTA) Then
                        mDESDE = mTRABAJADOR.FechaUltimoMov
                    End If

                    mEXPRESION = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " &
                                 "and (fha194>='" & Format(mDESDE, "dd/MM/yyyy") & "' and fha194<='" & Format(mHASTA, "dd/MM/yyyy") & "') " &
                                 "and (tipo ='V')"

                    DVAC = gdtAUSENTISMOSc.Select(mEXPRESION).Length
                    mCONCEPTOS("DVAC").Total = DVAC
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decides DNOM in priority order: a captured DNOM sets both DNOM and DVIG from DNOM.Cap1;
    ''' otherwise a captured DVIG is copied into DNOM; otherwise DNOM is computed under the
    ''' PagoVigencia rule. SEPD, DVAC and, in "NO" mode, DVIG must already hold this period's values
    ''' when this runs.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*** VARIABLES 
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVACAC = 0.0
        Dim DSUSP = 0.0
        Dim DNOM = 0.0

        Try
            '*** INICIO 
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            With oCONCEPTOS
                If (oCONCEPTOS("DNOM").Capturado = True) Then
                    '*** se el colocaron el concepto capturado 
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                    oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1
                ElseIf (oCONCEPTOS("DVIG").Capturado = True) Then
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DVIG").Total
                Else
                    '*** Dias de nomina  
                    If (gPARAMS02.PagoVigencia = "SI") Then
                        ' In "SI" mode DVACAC and DSUSP are still zero at this point, so the
                        ' result is DiasTrabajados - DVAC + SEPD. Example: 7 worked days, 2
                        ' vacation days and SEPD 1 give 6.
                        oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS("DVAC").Total
                        DNOM = oCONCEPTOS("DNOM").Total
                        oCONCEPTOS("DNOM").Total = DNOM - (DVACAC + DSUSP) + oCONCEPTOS("SEPD").Total
                    Else
                        ' For payroll type "1" outside year end, a DVIG above 6 makes the base 6
                        ' plus SEPD instead of the worker's days plus SEPD. Example: DVIG 7 and
                        ' SEPD 1 give a base of 7.
                        If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (oCONCEPTOS("DVIG").Total > 6) And (oPERIODO.IsAnioFin = False) Then
                            DNOM = 6 + oCONCEPTOS("SEPD").Total
                        Else
                            DNOM = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total
                        End If
                        '*** a los dias del periodo
                        DVACAC = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
                        DSUSP = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                        ' Only vacation days (DVAC plus DIASC) are taken off here, and the type
                        ' "1" rule below then caps the result at 6. Example: a base of 7 with no
                        ' vacation becomes 7 and is then capped to 6.
                        oCONCEPTOS("DNOM").Total = (DNOM - DVACAC)
                        If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (oCONCEPTOS("DNOM").Total > 6) And (oPERIODO.IsAnioFin = False) Then
                            oCONCEPTOS("DNOM").Total = 6
                        End If
                        If (oCONCEPTOS("DNOM").Total < 0) Then oCONCEPTOS("DNOM").Total = 0
                        ' Copies each suspension Total into its Cap1 as a snapshot, so
                        ' c_SEPD_SeptimoDia can later rescale the Totals while Cap1 keeps these
                        ' values. c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos treat a
                        ' nonzero Cap1 as captured, so if they run after this they take these
                        ' snapshots as their totals.
                        oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                        oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                        oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                        oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                        oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                        oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                        oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                        oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total
                        ' DAUS.Cap1 sums five concepts (F, O, P, R, S), while the assignment two
                        ' lines below replaces DAUS.Total with the sum of all eight, including
                        ' DINCAP, DIASM and DIAST.
                        oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                        oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                        oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                    End If
                End If

                ' This floor applies to every branch, so a negative captured Cap1 is also stored
                ' as 0.
                If (oCONCEPTOS("DNOM").Total < 0) Then oCONCEPTOS("DNOM").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "@49"
    ''' <summary>
    ''' Sets the exempt limit at minimum wage times (DNOM + DPEND) days, with cents dropped. It sums
    ''' the concepts listed in ConceptosPrevisionSocial into 49, then exempts up to that limit.
    ''' Example: wage 100 and 7 days give a limit of 700; a sum of 850 gives EX49 700 and a taxable
    ''' 150.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEX49 As Double
            Dim DATO
            Dim mDSBM As Double

            With mTRABAJADOR
                ' If the totals carry fractions, the assignment to Integer rounds them, with
                ' halves going to the even number, so 6.5 days becomes 6.
                Dim mDIAS As Integer = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
                mDSBM = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * mDIAS

                ' Truncation drops the fractional part, so 701.75 becomes 701 before it is
                ' compared against concept 49.
                mDSBM = Decimal.Truncate(mDSBM)
                ' Each entry of ConceptosPrevisionSocial is used as a key into the collection. The
                ' sum is added onto whatever 49.Total already held, so a second call in the same
                ' run adds the concepts again.
                For Each DATO In gPARAMS02.ConceptosPrevisionSocial
                    mCONCEPTOS("49").Total += mCONCEPTOS.Item(DATO).Total
                Next
                mEX49 = IIf(mCONCEPTOS("49").Total <= mDSBM, mCONCEPTOS("49").Total, mDSBM)

                mCONCEPTOS("EX49").Total = mEX49
                ' EXEN and PGR1 are running totals shared with other calculations, so this adds to
                ' them rather than replacing them.
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("49").Total - mCONCEPTOS("EX49").Total

                mCONCEPTOS("49").Exento = mEX49
                mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "DIAS A PAGAR"
    ''' <summary>
    ''' A captured DVAC replaces Total only when Cap1 is nonzero, so a captured zero leaves Total as
    ''' it was. When DVAC was not captured, the worker's DiasVacaciones is used only if it is
    ''' positive; otherwise Total is left unchanged.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '******************************
        '*** DOCTOS.
        '*** FM_100
        '*** DIAS A PAGAR DE VACACIONES
        '******************************
        Try
            '*** VARIABLES 
            Dim mINTDVC As Integer
            '*** INICIO 
            With mTRABAJADOR
                With mCONCEPTOS
                    '*** INFORMACION GENERAL DEL TRABAJADOR 
                    '*** si los dias de vacaciones fueron capturadados 
                    '*** CALCULO PARA LAS VACACIONES GENERAL 
                    If (mCONCEPTOS("DVAC").Capturado = True) Then
                        If (mCONCEPTOS("DVAC").Cap1 <> 0) Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        End If
                    Else
                        mINTDVC = mTRABAJADOR.DiasVacaciones
                        '*** validando la asignacion de los dias de vacaciones 
                        If (mINTDVC > 0) Then
                            mCONCEPTOS("DVAC").Total = mINTDVC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Starts from the worker's days minus DVAC, DIASC, DDESC and DPXP, caps weekly ("S") periods
    ''' at 6 outside year end, and in "NO" mode then deducts the suspension days. A captured DVIG
    ''' skips all of this and uses Cap1 directly.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*** VARIABLES 
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DVACAC = 0.0
        Dim DSUSP = 0.0

        '************************************************
        Try
            '*** INICIO 
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            With oCONCEPTOS
                If (oCONCEPTOS("DVIG").Capturado = True) Then
                    'DIAS CAPTURADOS
                    oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
                Else
                    DVACAC = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DDESC").Total + oCONCEPTOS("DPXP").Total
                    '*** a los dias del periodo
                    DSUSP = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                    oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - DVACAC

                    ' Only the first character of Categoria is checked, so any category that
                    ' starts with "S" is treated as weekly.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And (oCONCEPTOS("DVIG").Total > 6) And (oPERIODO.IsAnioFin = False) Then oCONCEPTOS("DVIG").Total = 6

                    If (gPARAMS02.PagoVigencia = "NO") Then
                        ' A weekly period with 6 or more suspension days sets DVIG to 6, and a "Q"
                        ' period with 15 or more sets it to 15; any other case subtracts DSUSP.
                        ' Example: weekly, 7 worked, 1 vacation day and 2 suspension days give 7 -
                        ' 1 - 2 = 4.
                        If Mid(oPERIODO.Categoria, 1, 1) = "S" And (DSUSP >= 6) And (oPERIODO.IsAnioFin = False) Then
                            oCONCEPTOS("DVIG").Total = 6
                        ElseIf (Mid(oPERIODO.Categoria, 1, 1) = "Q" And DSUSP >= 15) Then
                            oCONCEPTOS("DVIG").Total = 15
                        Else
                            oCONCEPTOS("DVIG").Total -= DSUSP
                        End If

                        ' For "Q" periods of workers in company "003", branch "042" or "043",
                        ' whose daily salary equals SalarioMinimoZona, DVIG is reset to worked
                        ' days minus DVACAC. This undoes the suspension deduction.
                        If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.SueldoDiario = gPARAMS02.SalarioMinimoZona And oTRABAJADOR.ClaveCompania = "003" And (oTRABAJADOR.ClaveSucursal = "042" Or oTRABAJADOR.ClaveSucursal = "043") Then
                            oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - DVACAC
                        End If
                    End If
                    ' This floor at 0 covers only the computed branch; a captured Cap1 is stored
                    ' as it is.
                    If (oCONCEPTOS("DVIG").Total < 0) Then oCONCEPTOS("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*** INICIO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mSEPTIMO
                        mSEPTIMO = mCONCEPTOS("DNOM").Total / 6
                    Else
                        Dim mSEPTIMO
                        mSEPTIMO = mCONCEPTOS("DVIG").Total / 6
                    End If
                    ' Both SEPD values are worked out the same way whatever the mode: Cap1 =
                    ' DNOM/6 and Total = DVIG/6. Example: DVIG 6 gives SEPD 1, and DNOM 3 gives
                    ' Cap1 0.5.
                    mCONCEPTOS("SEPD").Cap1 = mCONCEPTOS("DNOM").Total / 6
                    mCONCEPTOS("SEPD").Total = mCONCEPTOS("DVIG").Total / 6

                    ' In "NO" mode with fewer than 7 absence days, each listed day concept of 1 or
                    ' more is multiplied by 1.1666, and values below 1 are set to 0. Example:
                    ' DIASF 3 becomes 3.4998. DINCAP is not scaled but still goes into the DAUS
                    ' sum, and a repeated call multiplies the totals again.
                    If gPARAMS02.PagoVigencia = "NO" And mCONCEPTOS("DAUS").Total < 7 Then

                        mCONCEPTOS("DIASF").Total = IIf((mCONCEPTOS("DIASF").Total >= 1), ((mCONCEPTOS("DIASF").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASM").Total = IIf((mCONCEPTOS("DIASM").Total >= 1), ((mCONCEPTOS("DIASM").Total) * 1.1666), 0)
                        mCONCEPTOS("DIAST").Total = IIf((mCONCEPTOS("DIAST").Total >= 1), ((mCONCEPTOS("DIAST").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASO").Total = IIf((mCONCEPTOS("DIASO").Total >= 1), ((mCONCEPTOS("DIASO").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASP").Total = IIf((mCONCEPTOS("DIASP").Total >= 1), ((mCONCEPTOS("DIASP").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASR").Total = IIf((mCONCEPTOS("DIASR").Total >= 1), ((mCONCEPTOS("DIASR").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASS").Total = IIf((mCONCEPTOS("DIASS").Total >= 1), ((mCONCEPTOS("DIASS").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASC").Total = IIf((mCONCEPTOS("DIASC").Total >= 1), ((mCONCEPTOS("DIASC").Total) * 1.1666), 0)
                        mCONCEPTOS("DDESC").Total = IIf((mCONCEPTOS("DDESC").Total >= 1), ((mCONCEPTOS("DDESC").Total) * 1.1666), 0)
                        mCONCEPTOS("DIASX").Total = IIf((mCONCEPTOS("DIASX").Total >= 1), ((mCONCEPTOS("DIASX").Total) * 1.1666), 0)
                        mCONCEPTOS("DVAC").Total = IIf((mCONCEPTOS("DVAC").Total >= 1), ((mCONCEPTOS("DVAC").Total) * 1.1666), 0)

                        '*** calculando los ausentismos 
                        mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total
                    Else
                        ' In "SI" mode, or when DAUS is already 7 or more, DAUS is forced to 7 and
                        ' the day concepts are left unscaled.
                        mCONCEPTOS("DAUS").Total = 7
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 when it is nonzero or when the captured flag is set; otherwise takes the worker's
    ''' DiasAusentismo. A snapshot written into DAUS.Cap1 by c_DNOM_DiasDeNomina therefore counts as
    ''' captured here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '******************************
        '*** DOCTOS.
        '*** FM_100
        '******************************
        Try
            '*** VARIABLES 
            With mTRABAJADOR
                With mCONCEPTOS
                    '*** validando si ya fue capturado los dias de ausentismo 
                    If (mCONCEPTOS("DAUS").Cap1 <> 0) Or (mCONCEPTOS("DAUS").Capturado = True) Then
                        mCONCEPTOS("DAUS").Total = mCONCEPTOS("DAUS").Cap1
                    Else
                        '*** DAUS es el total 
                        mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's own absence rows of type 'PE' between the period's start and end dates.
    ''' It ignores both the cut-off setting and the last movement date. The dates are written as
    ''' MM/dd/yyyy inside # delimiters so the filter reads them as date literals.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mAUSENTISMOS As DataTable
                    Dim mEXPRESION As String
                    Dim DPE As Integer

                    mAUSENTISMOS = mTRABAJADOR.GetAusentismos
                    If (mAUSENTISMOS IsNot Nothing) Then
                        mEXPRESION = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) " &
                                  "AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) " &
                                  "AND (tipo_ausentismo IN ('PE'))"

                        DPE = mAUSENTISMOS.Select(mEXPRESION).Length
                    End If
                    ' When the worker has no absence table, DPE is still 0 at this point, so
                    ' DPE.Total is set to 0.
                    mCONCEPTOS.Item("DPE").Total = DPE
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '================================
        '*** DIAS COMPLETOS DE DESCANSO
        '================================
        Try
            ' Overwrites DDESC.Total from the worker's DiasDescanso with no capture check. Because
            ' c_DDESC_DiasDeDescanso writes DDESC too, whichever of the two runs later decides the
            ' value.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '******************************
        '*** DIAS DE INCAPACIDAD
        '******************************
        Try
            '*** la incapacidad ya fue capturado
            With mCONCEPTOS
                ' Follows the same rule as c_DAUS_DiasAusentismos: a nonzero Cap1 or a set
                ' captured flag wins; otherwise the worker's DiasIncapacidad is used.
                If (mCONCEPTOS("DINCAP").Cap1 <> 0) Or (mCONCEPTOS("DINCAP").Capturado = True) Then
                    mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                Else
                    mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
