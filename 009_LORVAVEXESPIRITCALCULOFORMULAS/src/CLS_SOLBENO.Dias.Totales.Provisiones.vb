' Works out a worker's payroll day counts, exempt totals and employer provisions (IMSS, INFONAVIT,
' SAR, aguinaldo, vacations and vacation bonus) for one period. Every function reads and writes
' the Total and Cap1 fields of the concept collection, keyed by concept code, and also draws on
' gPARAMS02 and the tables in MOD_TABLAS. Call order matters because later functions read earlier
' results. DVIG, DNOM and SEPD come first. DNOM and SEPD each read the other's current Total. "49"
' feeds EXEN, which feeds EXDED/EXNDE. DNOM, SEPD, DAUS and DINCAP feed the provisions. Where a
' concept is flagged Capturado, its captured Cap1 replaces the computed value. Each function
' catches its own errors and shows them in a message box, so any Totals written before the failure
' stay in place.
Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "CAPTURA_MENSUAL"


    ''' <summary>
    ''' Computes the worker's in-force days (DVIG) as days worked minus vacation-type days (DVAC,
    ''' DIASC, DPXP). For example, 15 days worked with DVAC 3 and DPXP 1 gives 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mConceptosC As CLS_COLLECTION_CONCEPTOS
        Dim mDiasVacaciones As Double = 0
        Dim mDiasFaltasVIG As Double = 0
        Try
            mTRABAJADORc = mTRABAJADOR
            mPeriodoC = mPERIODO
            mConceptosC = mCONCEPTOS
            ' A captured DVIG wins: its Cap1 becomes the Total and the rest of the calculation is
            ' skipped.
            If mConceptosC.Item("DVIG").Capturado = True Then
                mConceptosC.Item("DVIG").Total = mConceptosC.Item("DVIG").Cap1
                Exit Try
            End If
            mDiasVacaciones = mConceptosC.Item("DVAC").Total + mConceptosC.Item("DIASC").Total + mConceptosC.Item("DPXP").Total
            ' Absence days are only used to test the 15-day rule below; they are not subtracted
            ' from DVIG here.
            mDiasFaltasVIG = mConceptosC.Item("DIASF").Total + mConceptosC.Item("DIASO").Total + mConceptosC.Item("DIASP").Total + mConceptosC.Item("DIASR").Total + mConceptosC.Item("DIASS").Total
            mConceptosC.Item("DVIG").Total = mTRABAJADORc.DiasTrabajados - mDiasVacaciones
            ' Applies to categories whose first letter is Q when PagoVigencia is "NO". If absences
            ' add up to 15 or more (for example DIASF 10 plus DIASO 5), DVIG is set to exactly 15
            ' whatever the subtraction gave.
            If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(mPeriodoC.Categoria, 1, 1) = "Q" And mDiasFaltasVIG >= 15) Then
                mConceptosC.Item("DVIG").Total = 15
            End If
            ' Keeps DVIG from going below zero when vacation days exceed days worked.
            If mConceptosC.Item("DVIG").Total < 0 Then mConceptosC.Item("DVIG").Total = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days (DNOM), following the first branch that applies: captured DNOM,
    ''' captured DVIG, PagoVigencia "SI", or the full absence-based calculation. It reads
    ''' SEPD.Total, which c_SEPD_SeptimoDia itself derives from DNOM, so the result depends on which
    ''' of the two ran first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mConceptosc As CLS_COLLECTION_CONCEPTOS
        Dim mDiasVacaciones As Double = 0
        Dim mDiasFaltasVIG As Double = 0
        Dim mdiasNomina As Double = 0
        Try
            mTRABAJADORc = mTRABAJADOR
            mConceptosc = mCONCEPTOS
            If mConceptosc.Item("DNOM").Capturado = True Then
                ' A captured DNOM also overwrites DVIG's Total, keeping both day counts equal.
                mConceptosc.Item("DNOM").Total = mConceptosc.Item("DNOM").Cap1
                mConceptosc.Item("DVIG").Total = mConceptosc.Item("DNOM").Cap1
            ElseIf mConceptosc.Item("DVIG").Capturado = True Then
                ' Copies DVIG's Total, which is the captured value only if c_DVIG_DiasTrabajados
                ' has already run for this worker.
                mConceptosc.Item("DNOM").Total = mConceptosc.Item("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                mConceptosc.Item("DNOM").Total = (mTRABAJADORc.DiasTrabajados - mConceptosc.Item("DVAC").Total)
                mdiasNomina = mConceptosc.Item("DNOM").Total
                ' The two locals are still 0 in this branch, so the result is days worked minus
                ' DVAC plus SEPD. For example, 15 − 1 + 2.5 gives 16.5.
                mConceptosc.Item("DNOM").Total = mdiasNomina - (mDiasVacaciones + mDiasFaltasVIG) + mConceptosc.Item("SEPD").Total
            Else
                ' Seventh-day pay is added to days worked before vacation days are taken out.
                mdiasNomina = mTRABAJADORc.DiasTrabajados + mConceptosc.Item("SEPD").Total
                mDiasVacaciones = mConceptosc.Item("DVAC").Total + mConceptosc.Item("DIASC").Total
                mDiasFaltasVIG = mConceptosc.Item("DIASF").Total + mConceptosc.Item("DINCAP").Total + mConceptosc.Item("DIASM").Total + mConceptosc.Item("DIAST").Total + mConceptosc.Item("DIASO").Total + mConceptosc.Item("DIASP").Total + mConceptosc.Item("DIASR").Total + mConceptosc.Item("DIASS").Total
                mConceptosc.Item("DNOM").Total = mdiasNomina - mDiasVacaciones
                ' First clamp, applied before the absence days are subtracted.
                If mConceptosc.Item("DNOM").Total < 0 Then mConceptosc.Item("DNOM").Total = 0

                ' Each absence concept's computed Total is mirrored into Cap1, so both fields hold
                ' the same value after this branch.
                mConceptosc.Item("DIASF").Cap1 = mConceptosc.Item("DIASF").Total
                mConceptosc.Item("DINCAP").Cap1 = mConceptosc.Item("DINCAP").Total
                mConceptosc.Item("DIASM").Cap1 = mConceptosc.Item("DIASM").Total
                mConceptosc.Item("DIAST").Cap1 = mConceptosc.Item("DIAST").Total
                mConceptosc.Item("DIASO").Cap1 = mConceptosc.Item("DIASO").Total
                mConceptosc.Item("DIASP").Cap1 = mConceptosc.Item("DIASP").Total
                mConceptosc.Item("DIASR").Cap1 = mConceptosc.Item("DIASR").Total
                mConceptosc.Item("DIASS").Cap1 = mConceptosc.Item("DIASS").Total

                ' DAUS Cap1 and Total collect the same eight absence concepts.
                mConceptosc.Item("DAUS").Cap1 = mConceptosc.Item("DINCAP").Cap1 + mConceptosc.Item("DIASM").Cap1 + mConceptosc.Item("DIAST").Cap1 + mConceptosc.Item("DIASF").Cap1 + mConceptosc.Item("DIASO").Cap1 + mConceptosc.Item("DIASP").Cap1 + mConceptosc.Item("DIASR").Cap1 + mConceptosc.Item("DIASS").Cap1
                mConceptosc.Item("DAUS").Total = mConceptosc.Item("DINCAP").Total + mConceptosc.Item("DIASM").Total + mConceptosc.Item("DIAST").Total + mConceptosc.Item("DIASF").Total + mConceptosc.Item("DIASO").Total + mConceptosc.Item("DIASP").Total + mConceptosc.Item("DIASR").Total + mConceptosc.Item("DIASS").Total

                mConceptosc.Item("DAUS").Total = mConceptosc.Item("DIASF").Total + mConceptosc.Item("DINCAP").Total + mConceptosc.Item("DIASM").Total + mConceptosc.Item("DIAST").Total + mConceptosc.Item("DIASO").Total + mConceptosc.Item("DIASP").Total + mConceptosc.Item("DIASR").Total + mConceptosc.Item("DIASS").Total
                ' Worked example: 15 days worked plus SEPD 2.5, minus DVAC 2, gives 15.5; absences
                ' DIASF 1 and DINCAP 2 make DAUS 3, leaving DNOM at 12.5.
                mConceptosc.Item("DNOM").Total = mConceptosc.Item("DNOM").Total - mConceptosc.Item("DAUS").Total

            End If
            ' Final clamp covering every branch, including captured values.
            If mConceptosc.Item("DNOM").Total < 0 Then mConceptosc.Item("DNOM").Total = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day rest (SEPD) as one sixth of DNOM when PagoVigencia is "NO",
    ''' otherwise one sixth of DVIG. For example, DNOM 12 gives 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Try
            mTRABAJADORc = mTRABAJADOR
            Dim mPeriodoC As CLS_PERIODO = mPERIODO
            Dim mConceptosC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured SEPD takes its Cap1 as the Total, skipping the division.
            If mConceptosC.Item("SEPD").Capturado = True Then
                mConceptosC.Item("SEPD").Total = mConceptosC.Item("SEPD").Cap1
            Else
                Dim SeptimoDia As Object
                If gPARAMS02.PagoVigencia = "NO" Then
                    SeptimoDia = mConceptosC.Item("DNOM").Total / 6
                Else
                    SeptimoDia = mConceptosC.Item("DVIG").Total / 6
                End If
                mConceptosC.Item("SEPD").Cap1 = SeptimoDia
                mConceptosC.Item("SEPD").Total = SeptimoDia
                ' Periods of exactly 7 days get no proportional seventh day; both Cap1 and Total
                ' are zeroed.
                If mPeriodoC.Dias = 7 Then
                    mConceptosC.Item("SEPD").Cap1 = 0
                    mConceptosC.Item("SEPD").Total = 0
                End If
            End If
            ' When PagoVigencia is "NO", DAUS is rebuilt from the eight absence concepts even if
            ' SEPD was captured. This means later provisions read a fresh DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then mConceptosC.Item("DAUS").Total = mConceptosC.Item("DIASF").Total + mConceptosC.Item("DINCAP").Total + mConceptosC.Item("DIASM").Total + mConceptosC.Item("DIAST").Total + mConceptosC.Item("DIASO").Total + mConceptosC.Item("DIASP").Total + mConceptosC.Item("DIASR").Total + mConceptosC.Item("DIASS").Total
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '4.9
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosC As CLS_COLLECTION_CONCEPTOS
        Dim FiltroConceptos As String
        Try
            mConceptosC = mCONCEPTOS
            ' Iterates the whole collection, so the result covers every concept loaded for the
            ' worker.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                FiltroConceptos = mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the configured list and both sides are wrapped in
                ' commas, so only whole codes match. With the list "P01,P02,", the code "P01"
                ' finds ",P01," but "P0" does not. Only perception-type ("P") concepts count.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & FiltroConceptos) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Adds onto whatever "49" already holds rather than starting from zero, so the
                    ' result depends on its Total before the call.
                    mConceptosC.Item("49").Total += mCONCEPTO.Total
                End If
            Next
            mConceptosC.Item("EX49").Total = mConceptosC.Item("49").Total
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    'EXEN
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mExtNomina As Double
        Try
            ' Reset on every call, so EXEN reflects only this pass.
            mExtNomina = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mExtNomina = mExtNomina + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mExtNomina
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN using FactorSubcidio as a percentage. With a factor of 40 and EXEN 1000, EXDED
    ''' is 400 and EXNDE is 600.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptosC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With a factor of 0, EXDED and EXNDE are left with whatever they held before.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mPorcentaje As Double = gPARAMS02.FactorSubcidio / 100
                Dim mEXDED As Double = mConceptosC.Item("EXEN").Total * mPorcentaje
                Dim mEXNDE As Double = mConceptosC.Item("EXEN").Total - mEXDED
                mConceptosC.Item("EXDED").Total = mEXDED
                mConceptosC.Item("EXNDE").Total = mEXNDE
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the taxable-perception calculation to MOD_FUNCIONES and only adds the local error
    ''' message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    'PIMSP
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the employer IMSS provision (PIMSP) from several contribution branches. Each
        ' branch multiplies a daily base by a day count and a percentage rate, and the function
        ' also stores two of the branches in PROIV and PROCV.
        Dim dr As DataRow()
        Try
            Dim ur As DataRow
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The daily reference is the UMA when PIMSP's AplicaUma is "SI", otherwise the minimum
            ' wage. Twenty-five times this value is the contribution ceiling, and three times it
            ' is the surplus threshold.
            Dim mSalarioMinimoDIF As Double = IIf(mCONCEPTOSC.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mMinimoCuotasIMSS As Double = mSalarioMinimoDIF * 25
            Dim mTresSalarios As Double = mSalarioMinimoDIF * 3
            ' Categories starting with S add one day to every day count below.
            Dim mDaPenalizaSabado As Integer = IIf(Mid(mPERIODOC.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
            Dim mTestadoIngreso As Integer = 0
            Dim mSaleDespuesCorte As Integer 'Acumulado Fecha baja= 1;
            'Calcular porcentajes IMSS
            Dim mCCF As Double '  //Cuota fija
            Dim mCEM As Double '  //Cuota patronal excedente
            Dim mCEO As Double '  // Cuota patronal producto en dinero y especie
            Dim mCRT As Double '  //Cuota patronal Pensionados y beneficiarios
            Dim mRT As Double ' //Seguro de riesgo de trabajo
            Dim mIV As Double '   //Invalidez y vida
            Dim mGUARD As Double '   //Guarderia
            Dim mIVST As Double '   //Invalidez y vida SALARIO TOPE M 25
            Dim mRetiro As Double = 0
            Dim mCVP As Double   '//Cesantia y vejez Patronal
            Dim mAPINF As Double  '//Aportacion infonavit
            '// Calcular Aporracion patronal IMSS
            dr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODOC.FechaFinal & "'", "FECHA DESC")
            If dr.Length > 0 Then
                ur = dr(0)
                mCCF = ur("cfp")
                mCEM = ur("cpp")
                mCEO = ur("pdp")
                mCRT = ur("crpp")
                mIV = ur("ivp")
                mGUARD = ur("guard")
                mIVST = ur("ivst")
                ' These three columns may be null in the table and fall back to 0. The other
                ' columns are read directly.
                mRetiro = IIf(Not IsDBNull(ur("retiro")), ur("retiro"), 0)
                mCVP = IIf(Not IsDBNull(ur("cvp")), ur("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(ur("APINF")), ur("APINF"), 0)
            End If
            ' Absence days other than disability. Assigning to Integer rounds fractional totals.
            mSaleDespuesCorte = mCONCEPTOSC.Item("DAUS").Total - mCONCEPTOSC.Item("DINCAP").Total
            Dim mDiasNominaImss As Integer = mCONCEPTOSC.Item("DINCAP").Total
            ' Quotes in the worker key are doubled for the DataTable filter. A worker with no row
            ' gets a risk rate of 0.
            dr = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If dr.Length > 0 Then
                ur = dr(0)
                mRT = ur("RIESGO_TRABAJO")
            Else
                mRT = 0
            End If
            '//ProvisionCuotaFija renglon02009
            Dim ProvisionCuotaFija As Double = (mSalarioMinimoDIF * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - mDiasNominaImss)) * (mCCF / 100)
            '//ProvisionCuotaExedente1101
            Dim ProvisionCuotaExedente As Double = 0
            ' Only the part of the integrated salary above three references pays the surplus rate.
            ' With a reference of 100 and a salary of 450, 150 per day is charged.
            If mTRABAJADOR.SueldoIntegrado > mTresSalarios Then
                ProvisionCuotaExedente = ((mTRABAJADOR.SueldoIntegrado - mTresSalarios) * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - mDiasNominaImss)) * (mCEM / 100)
            Else
                ProvisionCuotaExedente = 0
            End If
            '//ProvisionCuotaEspecie renglon11102
            Dim ProvisionCuotaEspecie As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - mDiasNominaImss)) * (mCEO / 100)
            '//ProvisionRenta Pensionado renglon11203
            Dim ProvisionRentaPensionado As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - mDiasNominaImss)) * (mCRT / 100)
            '//ProvisionInvalidezVida renglon11302
            Dim ProvisionInvalidezVida As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - (mDiasNominaImss + mSaleDespuesCorte))) * (mRT / 100)

            Dim ProvisionCyV As Double = 0
            ' At or above 25 references, the daily base becomes the reference times the ivst rate
            ' column, not the worker's salary.
            If mTRABAJADOR.SueldoIntegrado >= mMinimoCuotasIMSS Then
                ProvisionCyV = (mSalarioMinimoDIF * mIVST) * (mPERIODOC.Dias + mDaPenalizaSabado - (mDiasNominaImss + mSaleDespuesCorte)) * (mIV / 100) 'es igual formula
            Else
                ProvisionCyV = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - (mDiasNominaImss + mSaleDespuesCorte))) * (mIV / 100)
            End If

            '//ProvisionGuarderia renglon10804 "GUAR"
            Dim ProvisionGuarderia As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - (mDiasNominaImss + mSaleDespuesCorte))) * (mGUARD / 100)
            Dim ProvisionCyVP As Double
            ' Same ceiling test as above, applied to the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= mMinimoCuotasIMSS Then
                ProvisionCyVP = ((mSalarioMinimoDIF * mIVST) * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - (mDiasNominaImss + mSaleDespuesCorte))) * (mCVP / 100)
                Dim DiasNomina As Long = mCONCEPTOSC.Item("DNOM").Total
                Dim DiasSEPD As Long = mCONCEPTOSC.Item("SEPD").Total
                Dim DiasPEND As Long = mCONCEPTOSC.Item("DPEND").Total
                Dim PorCOI As Double = mAPINF / 100
            Else
                ProvisionCyVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + mTestadoIngreso - (mDiasNominaImss + mSaleDespuesCorte))) * (mCVP / 100)
                Dim SueldoIntegrado As Double = mTRABAJADOR.SueldoIntegrado
                Dim DiasNomina As Long = mCONCEPTOSC.Item("DNOM").Total
                Dim DiasSEPD As Long = mCONCEPTOSC.Item("SEPD").Total
                Dim DiasPEND As Long = mCONCEPTOSC.Item("DPEND").Total
                Dim PorCOI As Double = mAPINF / 100
            End If
            ' PROIV and PROCV keep their parts separately; PIMSP adds up all eight branches.
            mCONCEPTOSC.Item("PROIV").Total = ProvisionCyV
            mCONCEPTOSC.Item("PROCV").Total = ProvisionCyVP
            mCONCEPTOSC.Item("PIMSP").Total = ProvisionCuotaFija + ProvisionCuotaExedente + ProvisionCuotaEspecie + ProvisionRentaPensionado + ProvisionInvalidezVida + ProvisionCyV + ProvisionGuarderia + ProvisionCyVP

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    'PINFP
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mDiasAusencia As Integer
            Dim mDaPenalizaSabado As Integer = IIf(Mid(mPERIODOC.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
            Dim InsertaDiaDeMas As Integer = 0
            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' category starts with Q, the period closes the month, the worker type starts with C,
            ' and PagoConfianza is on. The same test appears in the aguinaldo, vacation and SAR
            ' provisions.
            If mDiasMes = 31 And Mid(mPERIODOC.Categoria, 1, 1) = "Q" And mPERIODOC.IsMesFin = True And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then InsertaDiaDeMas = 1
            ' DAUS is truncated to a whole number of days by the Integer assignment, and is
            ' expected to be current from the day-count functions.
            mDiasAusencia = mCONCEPTOSC.Item("DAUS").Total
            mCONCEPTOSC.Item("PINFP").Total = mTRABAJADORc.SueldoIntegrado * (mPERIODOC.Dias + mDaPenalizaSabado + InsertaDiaDeMas - mDiasAusencia) * 0.05
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'AGUI = DNOM + SEPD + DPEND + InsertaDiaDeMas * dias de aguinaldo / 365 * sueldo diario
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mDaPenalizaSabado As Integer = IIf(Mid(mPERIODOC.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
            Dim InsertaDiaDeMas As Integer = 0
            If mDiasMes = 31 And Mid(mPERIODOC.Categoria, 1, 1) = "Q" And mPERIODOC.IsMesFin = True And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then InsertaDiaDeMas = 1
            ' Only full years completed count: a hire in December and a period ending the next
            ' January give 0 + 1 = 1.
            Dim AniosAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The antiguedad column is compared as a string value built from the integer year.
            Dim drIntData As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & AniosAntiguedad & "'")
            Dim mAguiNormal As Double
            ' For example, dias_aguinaldo 15 with DNOM 12, SEPD 2 and an extra day of 1, at a
            ' daily salary of 365, gives 15/365 × 15 × 365 = 225.
            If drIntData.Length > 0 Then mAguiNormal = CInt(drIntData(0).Item("dias_aguinaldo")) / 365 * (mCONCEPTOSC.Item("DNOM").Total + mCONCEPTOSC.Item("SEPD").Total + mCONCEPTOSC.Item("DPEND").Total + InsertaDiaDeMas) * mTRABAJADOR.SueldoDiario
            mCONCEPTOSC.Item("AGUI").Total = mAguiNormal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    'PVAC
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mDaPenalizaSabado As Integer = IIf(Mid(mPERIODOC.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
            Dim InsertaDiaDeMas As Integer = 0
            If mDiasMes = 31 And Mid(mPERIODOC.Categoria, 1, 1) = "Q" And mPERIODOC.IsMesFin = True And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then InsertaDiaDeMas = 1

            ' The seniority year is computed as in the aguinaldo provision, so both read the same
            ' row of the integration table.
            Dim AniosAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim drIntData As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & AniosAntiguedad & "'")
            Dim mVacaNormal As Double
            ' For example, dias_vacaciones 12 with 14 payable days at 365 per day gives 168. If no
            ' row matches, PVAC becomes 0.
            If drIntData.Length > 0 Then mVacaNormal = CInt(drIntData(0).Item("dias_vacaciones")) / 365 * (mCONCEPTOSC.Item("DNOM").Total + mCONCEPTOSC.Item("SEPD").Total + mCONCEPTOSC.Item("DPEND").Total + InsertaDiaDeMas) * mTRABAJADOR.SueldoDiario
            mCONCEPTOSC.Item("PVAC").Total = mVacaNormal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the SAR provision as 2% of the integrated salary over period days plus the
    ''' month-end extra day, minus DAUS, with no Saturday day. A salary of 200 with 15 days and DAUS
    ''' 1 gives 56.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODOC.FechaInicial), Month(mPERIODOC.FechaInicial))
            Dim InsertaDiaDeMas As Integer = 0
            If mDiasMes = 31 And Mid(mPERIODOC.Categoria, 1, 1) = "Q" And mPERIODOC.IsMesFin = True And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then InsertaDiaDeMas = 1
            ' Despite its name, this variable holds the absence days (DAUS), truncated to an
            ' integer.
            Dim DiasNomina As Integer = mCONCEPTOSC.Item("DAUS").Total
            Dim mSar As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODOC.Dias + InsertaDiaDeMas - DiasNomina) * 0.02
            mCONCEPTOSC.Item("SAR").Total = mSar
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation-bonus provision (PROPV): proportional vacation days over DNOM + SEPD +
    ''' DPEND, times the daily salary, times the table's porcentaje_prima. Unlike PVAC, no extra
    ''' month-end day is added.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDaPenalizaSabado As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim AniosAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim drIntData As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & AniosAntiguedad & "'")
            Dim mPrimaVacacionalNormal As Double
            If drIntData.Length > 0 Then
                Dim diasVacaciones As Integer = drIntData(0).Item("dias_vacaciones")
                Dim porcVacaciones As Double = drIntData(0).Item("porcentaje_prima")
                ' For example, 12 vacation days, 14 payable days, a daily salary of 365 and a 25%
                ' bonus give 12/365 × 14 × 365 × 0.25 = 42.
                mPrimaVacacionalNormal = (diasVacaciones / 365) * (mCONCEPTOSC.Item("DNOM").Total + mCONCEPTOSC.Item("SEPD").Total + mCONCEPTOSC.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcVacaciones / 100)
            End If
            ' Written even when no seniority row was found, in which case PROPV is set to 0.
            mCONCEPTOSC.Item("PROPV").Total = mPrimaVacacionalNormal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
