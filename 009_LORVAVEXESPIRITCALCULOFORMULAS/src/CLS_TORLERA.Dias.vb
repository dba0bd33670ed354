Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Odino la cantidad de dias por Incapacidad por Enfermedad general
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Incapacidad por Enfermedad general</returns>
    ''' <remarks>
    ''' modalidad: No
    ''' Fecha: 02/06/2010
    ''' Monto: Cantidad de dias por Incapacidad por Enfermedad general
    ''' Rutina: VB_DIASINCAPACIDADTI
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            ' A value captured by hand is copied from Cap1 to Total without reading any rows, so a
            ' captured 8 stays 8 whatever the incapacity table holds.
            If Conceptos("DINCAP").Capturado = True Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
            Else
                ' For any value other than exactly "NO", DINCAP is not touched and keeps whatever
                ' Cap1 and Total already held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        ' When TipoCorteIncapacidades is "A", days are counted between the cut-off
                        ' dates. Any other value, empty included, uses the period's own start and
                        ' end. Both bounds are inclusive.
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        ' A last movement inside the window moves the start to that date, so
                        ' earlier rows drop out. Example: the window is days 1 to 7, the last
                        ' movement is on day 4, and rows exist for days 2, 5 and 6, giving 2. A
                        ' last movement before or after the window leaves it unchanged.
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las INCAPACIDADES
                    StrFiltro = "(CLAVE_TRABAJADOR='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='I')" &
                                " and (clasificacion = 'E')"


                    ' Quotes in the worker key are doubled so the Select filter expression stays
                    ' well formed. Each matching row counts as one day, so two rows with the same
                    ' date give 2, and no rows give 0. Incapacity counts have no six-day cap for
                    ' any payroll type.
                    Total = MOD_TABLAS.gdtINCAPACIDADES.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DINCAP").Cap1 = Total
                    ' Cap1 also receives the count, so any routine that reads Cap1 sees this
                    ' calculated value and not an earlier one.
                    Conceptos("DINCAP").Total = Total
                End If


            End If
        Catch ex As Exception
            ' Any failure, such as a missing concept key or filter column, is shown in a modal box
            ' and swallowed. The calculation then goes on, and values already written before the
            ' failure stay as they are.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Odino la cantidad de dias por Incapacidad por Maternidad
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Incapacidad por Maternidad</returns>
    ''' <remarks>
    ''' modalidad: No
    ''' Fecha: 02/06/2010
    ''' Monto: Cantidad de dias por Incapacidad por Maternidad
    ''' Rutina: VB_DIASINCAPACIDADTI
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps and rules as c_DINCAP_DiasIncapacidadEG, for concept DIASM and
        ' incapacity class M. Only the concept key and class letter differ, so a change to one of
        ' the three incapacity routines likely belongs in all three.
        Try


            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASM").Capturado = True Then
                Conceptos("DIASM").Total = Conceptos("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las INCAPACIDADES
                    StrFiltro = "(CLAVE_TRABAJADOR='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='I')" &
                                " and (clasificacion = 'M')"

                    ' Counts one day per class M row in the window, with no weekly cap.
                    Total = MOD_TABLAS.gdtINCAPACIDADES.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DIASM").Cap1 = Total
                    Conceptos("DIASM").Total = Total
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Odino la cantidad de dias por Incapacidad por Riesgo de Trabajo
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Incapacidad por Riesgo de Trabajo</returns>
    ''' <remarks>
    ''' modalidad: No
    ''' Fecha: 02/06/2010
    ''' Monto: Cantidad de dias por Incapacidad por Riesgo de Trabajo
    ''' Rutina: VB_DIASINCAPACIDADTI
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DINCAP_DiasIncapacidadEG, for concept DIAST and incapacity
        ' class T.
        Try


            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIAST").Capturado = True Then
                Conceptos("DIAST").Total = Conceptos("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las INCAPACIDADES
                    StrFiltro = "(CLAVE_TRABAJADOR='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='I')" &
                                " and (clasificacion = 'T')"

                    ' Counts one day per class T row in the window, with no weekly cap.
                    Total = MOD_TABLAS.gdtINCAPACIDADES.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DIAST").Cap1 = Total
                    Conceptos("DIAST").Total = Total
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias Por Permiso Solidario
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Permiso Solidario</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' This is an absence routine. It counts rows of gdtFALTAS with type O, and its result goes
        ' to concept DIASO. Its window comes from TipoCorteAusentismo, not TipoCorteIncapacidades,
        ' so absences and incapacities can be counted over different dates in the same period.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            ' A captured value is copied as is and also skips the six-day cap below, so a captured
            ' 7 on payroll type "1" stays 7.
            If Conceptos("DIASO").Capturado = True Then
                Conceptos("DIASO").Total = Conceptos("DIASO").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ' TipoCorteAusentismo "A" selects the cut-off dates. Any other value
                        ' selects the period dates. Both bounds are inclusive.
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        ' As in the incapacity routines, a last movement inside the window moves
                        ' the start forward, so absence rows dated before it are not counted.
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='O')"

                    ' cve146 is matched with the trimmed worker key and fha194 with the window
                    ' bounds. Each matching row counts as one day.
                    Total = MOD_TABLAS.gdtFALTAS.Select(StrFiltro).Length


                    ' For payroll type "1" the count is capped at 6 after counting, so 8 rows give
                    ' 6. Other payroll types keep the full count. The key is trimmed, so a padded
                    ' " 1" also gets the cap.
                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If

                    'Devolver el valor neto del concepto
                    Conceptos("DIASO").Cap1 = Total
                    ' Cap1 gets the capped value too, and that is the value
                    ' c_DAUS_DiasDeAusentismos adds into DAUS.
                    Conceptos("DIASO").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias Por Permiso Sin Sueldo
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Permiso Sin Sueldo</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DIASO_DiasPermisoSolidario, for concept DIASP and gdtFALTAS
        ' rows with type P, including the cap of 6 for payroll type "1".
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASP").Capturado = True Then
                Conceptos("DIASP").Total = Conceptos("DIASP").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='P')"

                    ' Each type P row in the window counts as one day before the cap is applied.
                    Total = MOD_TABLAS.gdtFALTAS.Select(StrFiltro).Length

                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If

                    'Devolver el valor neto del concepto
                    Conceptos("DIASP").Cap1 = Total
                    Conceptos("DIASP").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias Por Permiso Retardo
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias por Permiso Retardo</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Follows the same capture and PagoVigencia rules as c_DIASO_DiasPermisoSolidario, for
        ' concept DIASR and gdtFALTAS rows with type R.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASR").Capturado = True Then
                Conceptos("DIASR").Total = Conceptos("DIASR").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='R')"

                    Dim dr() As DataRow = MOD_TABLAS.gdtFALTAS.Select(StrFiltro)
                    Total = dr.Length

                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If
                    'Devolver el valor neto del concepto
                    Conceptos("DIASR").Cap1 = Total
                    Conceptos("DIASR").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias Suspendido
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias Suspendido</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DIASO_DiasPermisoSolidario, for concept DIASS and gdtFALTAS
        ' rows with type S, including the cap of 6 for payroll type "1".
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASS").Capturado = True Then
                Conceptos("DIASS").Total = Conceptos("DIASS").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='S')"

                    ' Each type S row in the window counts as one day before the cap is applied.
                    Total = MOD_TABLAS.gdtFALTAS.Select(StrFiltro).Length


                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If
                    'Devolver el valor neto del concepto
                    Conceptos("DIASS").Cap1 = Total
                    Conceptos("DIASS").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias De vacaciones por Matrimonio
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias De vacaciones por Matrimonio</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DMAT_DiasMatrimonio(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Reads gdtAUSENTISMOSc, not gdtFALTAS, but filters on the same column names cve146 and
        ' fha194. That table must have both columns, or Select throws and the message box below is
        ' shown with DMAT left as it was. The result goes to concept DMAT from rows with type K.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DMAT").Capturado = True Then
                Conceptos("DMAT").Total = Conceptos("DMAT").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='K')"

                    ' Each type K row counts as one day, and the cap of 6 for payroll type "1" is
                    ' applied next.
                    Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(StrFiltro).Length

                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If
                    'Devolver el valor neto del concepto
                    Conceptos("DMAT").Cap1 = Total
                    Conceptos("DMAT").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa La Cantidad de Dias Defunsion
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de dias Defunsion</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DDEF_DiasDefunsion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DMAT_DiasMatrimonio, on gdtAUSENTISMOSc, for concept DDEF and
        ' rows with type Z, including the cap of 6 for payroll type "1".
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            'Si el Concepto ya Fue Capturado
            If Conceptos("DDEF").Capturado = True Then
                Conceptos("DDEF").Total = Conceptos("DDEF").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='Z')"

                    ' Each type Z row in the window counts as one day before the cap is applied.
                    Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(StrFiltro).Length

                    If c_FJ.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                        Total = 6
                    End If


                    'Devolver el valor neto del concepto
                    Conceptos("DDEF").Cap1 = Total
                    Conceptos("DDEF").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula Los dias De Ausentismos
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa La Cantidad de dias De ausentismos</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' DAUS has no Capturado check, so whenever PagoVigencia is "NO" it is always recomputed
        ' and overwrites any captured value. It only adds up other concepts, so it must run after
        ' DIASF, DIASO, DIASP, DIASR and DIASS in the same calculation. Otherwise it sums values
        ' left over from earlier.
        Try
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO

            'Si no existe pago de Vigencia
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date

                'Inicializa las fechas
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = c_Periodo.FechaCorteInicial
                    FechaFinal = c_Periodo.FechaCorteFinal
                Else
                    FechaInicial = c_Periodo.FechaInicial
                    FechaFinal = c_Periodo.FechaFinal
                End If

                'Verifica si el Ultimo Mov es mayor a la FechaInici y Menor o Igual a la FechaFinal
                'para ver si abarca una porcion de a vigencia
                If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = c_FJ.FechaUltimoMov
                End If

                'Acumular Ausentimso
                Conceptos("DAUS").Cap1 = Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1
                ' Cap1 and Total are summed separately. A captured part therefore adds its
                ' captured value to both, and a calculated part adds its count to both. The sum
                ' has no cap: on payroll type "1", DIASO 4 and DIASS 3 give 7, although each part
                ' is at most 6. DIASC, DMAT and DDEF are not part of this sum.
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa la cantidad de Dias por Permiso con Sueldo
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa el concepto de dias por Permiso con Sueldo</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts gdtAUSENTISMOSc rows with type C for concept DIASC. Unlike the absence routines
        ' above, it applies no six-day cap, and on the calculated path it writes only Total, so
        ' Cap1 keeps whatever it held before.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASC").Capturado = True Then
                Conceptos("DIASC").Total = Conceptos("DIASC").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='C')"

                    ' Each type C row in the window counts as one day, with no weekly cap.
                    Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DIASC").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Regresa la cantidad de Dias De Descanso
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de Dias De Descanso</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DIASC_DiasPermisoConSueldo, for concept DDESC and
        ' gdtAUSENTISMOSc rows with type D: no cap, and only Total is written when calculated.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DDESC").Capturado = True Then
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='D')"

                    ' Each type D row in the window counts as one day.
                    Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DDESC").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Regresa la cantidad de Días De Descanso X Vacaciones
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador a realizar el calculo del concepto</param>
    ''' <param name="mPERIODO">Periodo en el que se va a pagar el concepto</param>
    ''' <param name="mCONCEPTOS">Coleccion de localizaciones Internas de Conceptos del Calculo</param>
    ''' <returns>Regresa la cantidad de Días De Descanso X Vacaciones</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same steps as c_DIASC_DiasPermisoConSueldo, for concept DIASX and
        ' gdtAUSENTISMOSc rows with type X: no cap, and only Total is written when calculated.
        Try

            'Sumar las faltas de Acumulables (asistencia)
            Dim c_FJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_Periodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0

            If Conceptos("DIASX").Capturado = True Then
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            Else
                'Si no existe pago de Vigencia
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim StrFiltro As String
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    'Inicializa las fechas
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = c_Periodo.FechaCorteInicial
                        FechaFinal = c_Periodo.FechaCorteFinal
                    Else
                        FechaInicial = c_Periodo.FechaInicial
                        FechaFinal = c_Periodo.FechaFinal
                    End If

                    'Verifica si el Ultimo Mov es mayor a la FechaInicial y Menor o Igual a la FechaFinal
                    'para ver si abarca una porcion de a vigencia
                    If c_FJ.FechaUltimoMov >= FechaInicial And c_FJ.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = c_FJ.FechaUltimoMov
                    End If

                    'Consulta las Faltas 
                    StrFiltro = "(cve146='" & c_FJ.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='X')"

                    ' Each type X row in the window counts as one day. Two rows on the same date
                    ' count as 2.
                    Total = MOD_TABLAS.gdtAUSENTISMOSc.Select(StrFiltro).Length

                    'Devolver el valor neto del concepto
                    Conceptos("DIASX").Total = Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
End Class
