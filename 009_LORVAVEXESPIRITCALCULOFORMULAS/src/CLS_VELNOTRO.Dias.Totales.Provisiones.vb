' Computes one worker's day counts and provision amounts for a payroll period, and writes each
' result as the Total (and sometimes Cap1) of a concept in the shared concept collection, keyed by
' codes such as "DVAC", "DNOM" or "PIMSP". The functions return nothing, so they talk to each
' other only through that collection, and the order of calls matters: DNOM reads DVAC and SEPD,
' SEPD reads DVIG and DVAC, and the provision functions read DNOM, DAUS, DINCAP and DPEND. When a
' concept is flagged Capturado, its manually captured Cap1 usually replaces the calculation.
' Settings in gPARAMS02 choose between branches, global DataTables supply rates and rows through
' Select filters, and every function catches its own exceptions and shows a message box, leaving
' the totals it had not yet written unchanged.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports System.Data
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VELNOTRO
  Implements I_FORMULARIO
  ''' <summary>
  ''' Sets DVAC either to its captured Cap1 or to the number of vacation rows (absence key 'V') in
  ''' gdtVACACIONES for this worker inside a date window. TipoCorteVacaciones "A" takes the window
  ''' from the period's cut dates, and any other value takes it from the period's own dates.
  ''' </summary>
  Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim T As CLS_TRABAJADORc = mTRABAJADOR
      Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim P As CLS_PERIODO = mPERIODO
      Dim DiasVac As Integer = 0
      If C.Item("DVAC").Capturado Then
        C.Item("DVAC").Total = C.Item("DVAC").Cap1
      Else
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        If gPARAMS02.TipoCorteVacaciones = "A" Then
          FechaInicial = P.FechaCorteInicial
          FechaFinal = P.FechaCorteFinal
        Else
          FechaInicial = P.FechaInicial
          FechaFinal = P.FechaFinal
        End If
        ' A last movement that falls inside the window moves its start forward. For example, a
        ' window of days 1 to 15 with FechaUltimoMov on day 10 counts only days 10 to 15.
        If T.FechaUltimoMov >= FechaInicial And T.FechaUltimoMov <= FechaFinal Then
          FechaInicial = T.FechaUltimoMov
        End If
        ' Dates go into the filter as dd/MM/yyyy text, and the result is the count of matching
        ' rows, not the sum of any column.
        Dim mSQL As String = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
        DiasVac = gdtVACACIONES.Select(mSQL).Length
        C.Item("DVAC").Total = DiasVac
      End If
    Catch ex As Exception
      MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' DNOM is chosen in this order: a captured DNOM sets both DNOM and DVIG to its Cap1; otherwise a
  ''' captured DVIG is copied into DNOM, which needs c_DVIG_DiasTrabajados to have run first;
  ''' otherwise DNOM is computed from the other concepts.
  ''' </summary>
  Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim T As CLS_TRABAJADORc
    Dim P As CLS_PERIODO
    Dim C As CLS_COLLECTION_CONCEPTOS
    Dim I As Double = 0
    Dim A As Double = 0
    Dim L As Double = 0
    Try
      T = mTRABAJADOR
      P = mPERIODO
      C = mCONCEPTOS
      If C.Item("DNOM").Capturado Then
        C.Item("DNOM").Total = C.Item("DNOM").Cap1
        C.Item("DVIG").Total = C.Item("DNOM").Cap1
      ElseIf C.Item("DVIG").Capturado Then
        C.Item("DNOM").Total = C.Item("DVIG").Total
      Else
        If gPARAMS02.PagoVigencia = "SI" Then
          C.Item("DNOM").Total = T.DiasTrabajados - C.Item("DVAC").Total
          L = C.Item("DNOM").Total
          C.Item("DNOM").Total = L - (I + A) + C.Item("SEPD").Total
        Else
          ' Starts from the days worked plus SEPD, then takes off DVAC and DIASC.
          L = T.DiasTrabajados + C.Item("SEPD").Total
          I = C.Item("DVAC").Total + C.Item("DIASC").Total
          A = C.Item("DIASF").Total + C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
          C.Item("DNOM").Total = L - I
          ' The cap of 6 for categories starting with "S" and the clamp at zero both apply before
          ' absences are subtracted.
          If Mid(P.Categoria, 1, 1) = "S" And C.Item("DNOM").Total > 6 Then
            C.Item("DNOM").Total = 6
          End If
          If C.Item("DNOM").Total < 0 Then
            C.Item("DNOM").Total = 0
          End If
          ' Copies each absence Total into its Cap1 and sets DAUS Cap1 to their sum. A nonzero
          ' DAUS Cap1 then makes c_DAUS_DiasAusentismos keep that sum instead of the worker's
          ' DiasAusentismo if it runs later.
          C.Item("DIASF").Cap1 = C.Item("DIASF").Total
          C.Item("DINCAP").Cap1 = C.Item("DINCAP").Total
          C.Item("DIASM").Cap1 = C.Item("DIASM").Total
          C.Item("DIAST").Cap1 = C.Item("DIAST").Total
          C.Item("DIASO").Cap1 = C.Item("DIASO").Total
          C.Item("DIASP").Cap1 = C.Item("DIASP").Total
          C.Item("DIASR").Cap1 = C.Item("DIASR").Total
          C.Item("DIASS").Cap1 = C.Item("DIASS").Total
          C.Item("DAUS").Cap1 = C.Item("DINCAP").Cap1 + C.Item("DIASM").Cap1 + C.Item("DIAST").Cap1 + C.Item("DIASF").Cap1 + C.Item("DIASO").Cap1 + C.Item("DIASP").Cap1 + C.Item("DIASR").Cap1 + C.Item("DIASS").Cap1
          C.Item("DAUS").Total = C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASF").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
          C.Item("DAUS").Total = C.Item("DIASF").Total + C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
          ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 0 give 13; DIASF 1 and DINCAP 2
          ' make DAUS 3, so DNOM ends at 10.
          C.Item("DNOM").Total = C.Item("DNOM").Total - C.Item("DAUS").Total
        End If
      End If
      ' This final clamp covers all three branches, captured values included.
      If C.Item("DNOM").Total < 0 Then C.Item("DNOM").Total = 0
    Catch ex As Exception
      MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Adds to the existing Total of concept 49 the Total of every concept whose type is "P" and
  ''' whose key appears in the ConceptosPrevisionSocial list, then mirrors the result into EX49. The
  ''' addition builds on whatever Total 49 already holds, so a second call adds again.
  ''' </summary>
  Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim DiasPS As Integer = c.Item("DNOM").Total + c.Item("DPEND").Total
      Dim vTopePS As Double = CType(Fix(CDec(CDbl(IIf(c.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasPS)), Double)
      For Each cptoTMP As CLS_CONCEPTO In mCONCEPTOS
        ' Each key is looked up with a trailing comma, so every entry in the parameter list,
        ' including the last, must end in a comma to match.
        Dim ConceptoId As String = cptoTMP.Clave.Trim & ","
        If InStr(gPARAMS02.ConceptosPrevisionSocial, ConceptoId) And cptoTMP.TipoConcepto.Trim = "P" Then
          c.Item("49").Total += cptoTMP.Total
        End If
      Next
      c.Item("EX49").Total = c.Item("49").Total
    Catch ex As Exception
      MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Also writes DVAC, so whichever of this function and c_DVAC_DiasDeVacaciones runs later decides
  ''' the value. A captured zero and a non-positive DiasVacaciones both leave the current Total
  ''' untouched.
  ''' </summary>
  Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Try
      Dim T As CLS_TRABAJADORc = mTRABAJADOR
      Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim DiasVac As Integer
      If C.Item("DVAC").Capturado Then
        If C.Item("DVAC").Cap1 <> 0 Then C.Item("DVAC").Total = C.Item("DVAC").Cap1
      Else
        DiasVac = T.DiasVacaciones
        If DiasVac > 0 Then
          C.Item("DVAC").Total = DiasVac
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' DVIG is the days worked minus DVAC, DIASC, DPXP, DMAT and DDEF, or the captured Cap1 when DVIG
  ''' is flagged.
  ''' </summary>
  Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim T As CLS_TRABAJADORc
    Dim P As CLS_PERIODO
    Dim C As CLS_COLLECTION_CONCEPTOS
    Dim TotAux As Double = 0
    Dim DiasAus As Double = 0

    Try
      T = mTRABAJADOR
      P = mPERIODO
      C = mCONCEPTOS

      If C.Item("DVIG").Capturado Then
        C.Item("DVIG").Total = C.Item("DVIG").Cap1
      Else
        ' TotAux holds the days taken off DVIG, and DiasAus is used only by the 15-day rule below.
        TotAux = C.Item("DVAC").Total + C.Item("DIASC").Total + C.Item("DPXP").Total + C.Item("DMAT").Total + C.Item("DDEF").Total
        DiasAus = C.Item("DIASF").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
        C.Item("DVIG").Total = T.DiasTrabajados - TotAux
        If Mid(P.Categoria, 1, 1) = "S" And C.Item("DVIG").Total > 6 Then
          C.Item("DVIG").Total = 6
        End If
        ' For "Q" categories with PagoVigencia "NO", 15 or more days of DIASF, DIASO, DIASP, DIASR
        ' and DIASS force DVIG to 15, whatever the subtraction gave. For example, 15 worked and 5
        ' vacation days would give 10, but with 15 such absences the result is 15.
        If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(P.Categoria, 1, 1) = "Q" And DiasAus >= 15) Then
          C.Item("DVIG").Total = 15
        End If
        If C.Item("DVIG").Total < 0 Then
          C.Item("DVIG").Total = 0
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' SEPD is one sixth of DVIG + DPXP + DMAT + DDEF + DVAC, whatever PagoVigencia holds, and is
  ''' often fractional: 12 gives 2, while 10 gives about 1.67. It is stored in both Cap1 and Total.
  ''' </summary>
  Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim T As CLS_TRABAJADORc

    Try
      T = mTRABAJADOR
      With mCONCEPTOS
        Dim SPD As Object

        If gPARAMS02.PagoVigencia = "NO" Then
          SPD = (.Item("DVIG").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total + .Item("DVAC").Total) / 6
        Else
          SPD = (.Item("DVIG").Total + .Item("DPXP").Total + .Item("DMAT").Total + .Item("DDEF").Total + .Item("DVAC").Total) / 6
        End If
        .Item("SEPD").Cap1 = SPD
        .Item("SEPD").Total = SPD
        ' With PagoVigencia "NO", each listed absence Total of at least 1 is multiplied in place
        ' by FACTOR_SD, and anything below 1 becomes 0. For example, DIASF 2 with a factor of 1.5
        ' becomes 3, and calling the function twice scales it twice.
        If gPARAMS02.PagoVigencia = "NO" Then
          .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * T.FACTOR_SD, 0)
          .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * T.FACTOR_SD, 0)
          .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * T.FACTOR_SD, 0)
          .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * T.FACTOR_SD, 0)
          .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * T.FACTOR_SD, 0)
          .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * T.FACTOR_SD, 0)
          ' DAUS is rebuilt from the scaled totals. DIASC and DIASX are scaled but are not part of
          ' this sum.
          .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

        End If
      End With
    Catch ex As Exception
      MessageBox.Show("c_SEPD_SeptimoDia (" & T.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' A nonzero Cap1 counts as a capture even when the Capturado flag is off; otherwise the worker's
  ''' DiasAusentismo is used.
  ''' </summary>
  Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim T As CLS_TRABAJADORc = mTRABAJADOR
      Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      If C.Item("DAUS").Cap1 <> 0 Or C.Item("DAUS").Capturado Then
        C.Item("DAUS").Total = C.Item("DAUS").Cap1
      Else
        C.Item("DAUS").Total = T.DiasAusentismo
      End If
    Catch ex As Exception
      MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Counts the worker's absence rows with type 'PE' dated within the period. The filter uses
  ''' #MM/dd/yyyy# date literals, as DataTable expressions require.
  ''' </summary>
  Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim T As CLS_TRABAJADORc = mTRABAJADOR
      Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim P As CLS_PERIODO = mPERIODO
      Dim DT As DataTable = T.GetAusentismos
      Dim DR As DataRow
      Dim sFiltro As String
      Dim DiasTot As Integer
      ' When the worker has no absence table, DiasTot stays 0 and DPE is still overwritten with 0.
      If Not (DT Is Nothing) Then
        sFiltro = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
        DiasTot = DT.Select(sFiltro).Length
      End If
      C.Item("DPE").Total = DiasTot

    Catch ex As Exception
      MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Copies DiasDescanso into DDESC with no capture check, so a captured DDESC value is replaced.
  ''' </summary>
  Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

    Catch ex As Exception
      MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
    End Try
  End Function
  '--------------------------------------------------------------------------
  Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    ' DINCAP follows the same capture rule as DAUS: a nonzero Cap1 or the Capturado flag wins,
    ' otherwise the worker's DiasIncapacidad is used.
    Try

      With mCONCEPTOS
        If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
          .Item("DINCAP").Total = .Item("DINCAP").Cap1
        Else
          .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
        End If
      End With

    Catch ex As Exception
      MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
    End Try


  End Function

  Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    'Calcula el Imss para un Periodo Determinado
    'Version.. 2
    Dim T As CLS_TRABAJADORc
    Dim P As CLS_PERIODO
    Dim C As CLS_COLLECTION_CONCEPTOS

    Dim ValorDeLaUMA As Double
    Dim DiasLimite As Double

    Dim RiesgoTrabajo As Double
    Dim EnfermedadesMaternidadFija As Double
    Dim EnfermedadesMaternidadExcedente As Double
    Dim EnfermedadesMaternidadGastosMedicos As Double
    Dim InvalidezVida As Double
    Dim GuarderiasPrestacionesSociales As Double
    Dim RetiroCesantia As Double
    Dim CesantiaVejez As Double
    Dim CesantiaVejezCuotaObrera As Double
    Dim TablaMensual As Boolean
    Dim Cesantia1, Cesantia2 As Double
    Dim Factor As Double
    Dim IMSS_SDI As Double
    Dim IMSS_SD As Double
    Dim DAUSIM As Integer
    Dim DItrabajador As Integer
    Dim DT As DataRow()
    Dim DR As DataRow
    Dim ImssPat As Double
    Dim ImssPatCofidavit As Double
    Dim ImssPatSarINFONAVIT As Double
    Dim DiasMesTrabajador As Integer

    Dim Tope As Double
    Dim SMDF As Double
    Dim UMAPatron As Double

    Dim SueldoIntegrado As Double
    Dim STMX As Integer

    Dim SedMax As Double
    Dim Anos As Integer

    'Valores para el IMSS
    Try
      T = mTRABAJADOR
      P = mPERIODO
      C = mCONCEPTOS
      ' The base value is the UMA or the minimum wage, chosen by the concept's AplicaUma. Tope is
      ' 25 times it and SMDF is 3 times it; a base of 100 gives 2500 and 300.
      ValorDeLaUMA = IIf(C.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Tope = ValorDeLaUMA * 25
      SMDF = ValorDeLaUMA * 3

      ' Categories starting with "S" add one day to every day count below, while STMX stays 0
      ' throughout.
      DItrabajador = IIf(Mid(P.Categoria, 1, 1) = "S", 1, 0)
      DiasMesTrabajador = System.DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
      STMX = 0
      Dim _365 As Integer = 0

      ' Takes the rate row with the latest FECHA on or before the period end. With no such row
      ' every rate stays 0, but RiesgoTrabajo comes from another table, so SN can still be
      ' nonzero.
      DT = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
      If DT.Length > 0 Then
        DR = DT(0)
        IMSS_SDI = DR("cfp")
        IMSS_SD = DR("cpp")
        EnfermedadesMaternidadFija = DR("pdp")
        EnfermedadesMaternidadExcedente = DR("crpp")
        EnfermedadesMaternidadGastosMedicos = 0
        InvalidezVida = DR("ivp")
        GuarderiasPrestacionesSociales = DR("guard")
        RetiroCesantia = 0
        CesantiaVejezCuotaObrera = DR("ivst")
        SedMax = 0
        Cesantia2 = 0
        TablaMensual = 0

        RetiroCesantia = IIf(Not IsDBNull(DR("retiro")), DR("retiro"), 0)
        CesantiaVejez = IIf(Not IsDBNull(DR("cvp")), DR("cvp"), 0)
        ImssPatSarINFONAVIT = IIf(Not IsDBNull(DR("APINF")), DR("APINF"), 0)
      End If
      ' Both values are rounded to whole days on assignment. Incapacity days reduce every
      ' component, while the other absences (DAUSEX) reduce only SN, PROIV, COGP and CEL.
      Dim DAUSEX As Integer = C.Item("DAUS").Total - C.Item("DINCAP").Total
      Dim DINCAP As Integer = C.Item("DINCAP").Total
      ' Uses the first employer-register row for the worker, or a risk rate of 0 when there is
      ' none.
      DT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
      If DT.Length > 0 Then
        DR = DT(0)
        RiesgoTrabajo = DR("RIESGO_TRABAJO")
      Else
        RiesgoTrabajo = 0
      End If

      '---------------------------------
      ' IMSS ENFERMEDAD Y MATERNIDAD CUOTA FIJA
      '---------------------------------
      Dim CFP As Double
      ' The day count is P.Dias + DItrabajador + STMX - DINCAP, and the rates are percentages
      ' divided by 100. For example, 15 days with 2 of incapacity and no "S" give 13, so a base of
      ' 100 at a rate of 20 gives 100 × 13 × 0.20 = 260.
      CFP = ValorDeLaUMA * (P.Dias + DItrabajador + STMX - DINCAP) * (IMSS_SDI / 100)
      '---------------------------------
      ' IMSS APORTACION PATRONAL EXCEDENTE (3 UMAS)
      '---------------------------------
      Dim CPP As Double
      ' Only the part of SueldoIntegrado above SMDF is charged. For example, 400 against 300 over
      ' 13 days at a rate of 1 gives 100 × 13 × 0.01 = 13.
      If mTRABAJADOR.SueldoIntegrado > SMDF Then
        CPP = (mTRABAJADOR.SueldoIntegrado - SMDF) * (P.Dias + DItrabajador + STMX - DINCAP) * (IMSS_SD / 100)
      Else
        CPP = 0
      End If
      '---------------------------------
      ' IMSS ENFERMEDADES PRESTACIONES EN ESPECIE
      '---------------------------------
      Dim PDP As Double
      PDP = (mTRABAJADOR.SueldoIntegrado) * (P.Dias + DItrabajador + STMX - DINCAP) * (EnfermedadesMaternidadFija / 100)
      '---------------------------------
      ' IMSS SUELDO CUOTA PATRONAL
      '---------------------------------
      Dim CRPP As Double
      CRPP = mTRABAJADOR.SueldoIntegrado * (P.Dias + DItrabajador + STMX - DINCAP) * (EnfermedadesMaternidadExcedente / 100)
      '---------------------------------
      ' IMSS RIESGOS DE TRABAJO
      '---------------------------------
      Dim SN As Double
      SN = mTRABAJADOR.SueldoIntegrado * (P.Dias + DItrabajador + STMX - (DINCAP + DAUSEX)) * (RiesgoTrabajo / 100)
      '---------------------------------
      ' IMSS INVALIDEZ Y VIDA
      '---------------------------------
      Dim PROIV As Double
      ' At or above Tope, the base becomes ValorDeLaUMA times the row's ivst value instead of the
      ' salary, and STMX is left out of the days.
      If mTRABAJADOR.SueldoIntegrado >= Tope Then
        PROIV = ValorDeLaUMA * CesantiaVejezCuotaObrera * (P.Dias + DItrabajador - (DINCAP + DAUSEX)) * (InvalidezVida / 100)
      Else
        PROIV = (mTRABAJADOR.SueldoIntegrado) * (P.Dias + DItrabajador + STMX - (DINCAP + DAUSEX)) * (InvalidezVida / 100)
      End If
      '---------------------------------
      ' IMSS GUARDERIAS Y PRESTACIONES SOCIALES
      '---------------------------------
      Dim COGP As Double
      COGP = mTRABAJADOR.SueldoIntegrado * (P.Dias + DItrabajador + STMX - (DINCAP + DAUSEX)) * (GuarderiasPrestacionesSociales / 100)
      '------------------------------------------------------------
      ' IMSS CESANTIA Y VEJEZ EMPRESA
      '------------------------------------------------------------
      Dim CEL As Double
      ' CEL uses the same switch at Tope between the UMA-based base and the salary.
      If mTRABAJADOR.SueldoIntegrado >= Tope Then
        CEL = ValorDeLaUMA * CesantiaVejezCuotaObrera * (P.Dias + DItrabajador + STMX - (DINCAP + DAUSEX)) * (CesantiaVejez / 100)
        Dim LetraNom As Double = C.Item("DNOM").Total
        Dim LetraSep As Double = C.Item("SEPD").Total
        Dim LetraPend As Double = C.Item("DPEND").Total
        ImssPatCofidavit = LetraNom * (ImssPatSarINFONAVIT / 100)
      Else
        CEL = mTRABAJADOR.SueldoIntegrado * (P.Dias + DItrabajador + STMX - (DINCAP + DAUSEX)) * (CesantiaVejez / 100)
        Dim LetraIntegrado As Double = mTRABAJADOR.SueldoIntegrado
        Dim LetraNom As Double = C.Item("DNOM").Total
        Dim LetraSep As Double = C.Item("SEPD").Total
        Dim LetraPend As Double = C.Item("DPEND").Total
        ImssPatCofidavit = LetraNom * (ImssPatSarINFONAVIT / 100)
      End If

      ' PROIV and PROCV keep their own totals, and PIMSP is the sum of all eight components.
      C.Item("PROIV").Total = PROIV
      C.Item("PROCV").Total = CEL
      C.Item("PIMSP").Total = CFP + CPP + PDP + CRPP + SN + PROIV + COGP + CEL

    Catch ex As Exception
      MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' PINFP is SueldoIntegrado × days × 0.05, where the days are P.Dias, plus 1 for "S" categories,
  ''' plus 1 under the conditions below, minus DAUS rounded to whole days.
  ''' </summary>
  Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim T As CLS_TRABAJADORc = mTRABAJADOR
      Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim P As CLS_PERIODO = mPERIODO

      Dim DAUSIM As Integer
      Dim DItrabajador As Integer = IIf(Mid(P.Categoria, 1, 1) = "S", 1, 0)
      Dim DiasMesTrabajador As Integer = System.DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))
      Dim IsDias_365 As Integer = 0
      ' The extra day applies only when all five conditions hold: a 31-day starting month, a "Q"
      ' category, IsMesFin, a worker type starting with "C", and PagoConfianza. Then
      ' SueldoIntegrado 400, Dias 15 and DAUS 1 give 400 × 15 × 0.05 = 300.
      If DiasMesTrabajador = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
        IsDias_365 = 1
      End If

      DAUSIM = C.Item("DAUS").Total
      C.Item("PINFP").Total = T.SueldoIntegrado * (P.Dias + DItrabajador + IsDias_365 - DAUSIM) * 0.05
    Catch ex As Exception
      MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
    End Try
  End Function

  Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim C As CLS_COLLECTION_CONCEPTOS
    Dim DT As DataTable
    Dim DR As DataRow
    Dim Integr As Double
    Dim DiasAguinaldo As Double
    Dim I, Annos As Integer

    Try
      C = mCONCEPTOS

      ' DateDiff by year counts calendar-year boundaries crossed, not full years, so a start late
      ' in one year and a period end early in the next gives 1 + 1 = 2.
      Annos = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
      Dim Dt2 As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Annos & "'")

      ' With no row for the worker type and this seniority, DiasAguinaldo stays 0 and PROAG is set
      ' to 0.
      If Dt2.Length > 0 Then
        ' The yearly aguinaldo days are spread over 365 and applied to DNOM + DPEND days at the
        ' daily salary. For example, 15 / 365 × 15 × 400 ≈ 246.58.
        DiasAguinaldo = CType(Dt2(0).Item("dias_aguinaldo"), Integer) / 365 * (C.Item("DNOM").Total + C.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
      End If
      C.Item("PROAG").Total = DiasAguinaldo
    Catch ex As Exception
      MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
    End Try
  End Function
End Class
End Namespace
