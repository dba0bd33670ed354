' Copies one period's dates into the shared gPARAMS02 instance, giving absences, vacations and
' disabilities each their own date window. For each of the three, a cut-type flag of "A" selects
' the period's cut dates, and any other value selects its ordinary start and end dates.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO


Namespace Global.LORVAVEX.ESPIRIT
    Public Module MOD_GLOBAL
        Public g_PERIODO_ACTUAL As String
        ''' <summary>The parameters of the worker in calculation (LoadParametrosByTrabajador) and their date ranges.</summary>
        Public gPARAMS02 As New CLS_PARAMS02

        ''' <summary>
        ''' The three TipoCorte flags must already be set in gPARAMS02, since they are only read
        ''' here; each call overwrites all six dates.
        ''' </summary>
        Public Sub SetVariablesDeEntorno(Periodo As CLS_PERIODO)
            Try
                With Periodo
                    ' With "A", absences span FechaCorteInicial to FechaCorteFinal; with "B", an
                    ' empty string or Nothing, they span FechaInicial to FechaFinal.
                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        gPARAMS02.FechaFaltaInicial = .FechaCorteInicial
                        gPARAMS02.FechaFaltaFinal = .FechaCorteFinal
                    Else
                        gPARAMS02.FechaFaltaInicial = .FechaInicial
                        gPARAMS02.FechaFaltaFinal = .FechaFinal
                    End If

                    If (gPARAMS02.TipoCorteVacaciones = "A") Then
                        gPARAMS02.FechaVacacionesInicial = .FechaCorteInicial
                        gPARAMS02.FechaVacacionesFinal = .FechaCorteFinal
                    Else
                        gPARAMS02.FechaVacacionesInicial = .FechaInicial
                        gPARAMS02.FechaVacacionesFinal = .FechaFinal
                    End If

                    If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                        gPARAMS02.FechaIncapacidadInicial = .FechaCorteInicial
                        gPARAMS02.FechaIncapacidadFinal = .FechaCorteFinal
                    Else
                        gPARAMS02.FechaIncapacidadInicial = .FechaInicial
                        gPARAMS02.FechaIncapacidadFinal = .FechaFinal
                    End If
                End With

            Catch ex As Exception
                ' Errors, such as a Nothing Periodo, are shown rather than rethrown, so the caller
                ' continues with any dates assigned before the failure.
                MessageBox.Show("MOD_GLOBAL.SetVariablesDeEntorno : " & ex.Message)
            End Try
        End Sub
    End Module
End Namespace
