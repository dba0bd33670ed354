Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.REPRH
Imports Xunit

''' <summary>
''' Part 009, the payroll engine: the period and the parameters it reads through the database
''' stand-in, and the rules it applies with them.
''' </summary>
<Collection("SqlServer")>
Public Class Part009Tests

    Private Shared Function Conceptos(ByVal ParamArray Valores() As Object) As CLS_COLLECTION_CONCEPTOS
        Dim C As New CLS_COLLECTION_CONCEPTOS
        For Each clave As String In {"DNOM", "SEPD", "DAUS", "DINCAP", "PGR1", "PSGR", "IMP1", "CRED", "51", "51A"}
            C.Add(New CLS_CONCEPTO With {.Clave = clave, .IsVigente = True})
        Next
        For i As Integer = 0 To Valores.Length - 1 Step 2
            C.Item(CStr(Valores(i))).Total = CDbl(Valores(i + 1))
        Next
        Return C
    End Function

    ''' <summary>
    ''' The fortnight's tax comes from the period's own table (QUINCENAL: 55): a tax above the
    ''' credit goes to 51; a credit above the tax is prorated to the days paid and goes to 51A.
    ''' </summary>
    <Fact>
    Public Sub IncomeTaxFollowsThePeriodTable()
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        Assert.Equal("55", P.Tabla_Ispt)
        Assert.Equal(2024, P.Ejercicio)

        Dim C As CLS_COLLECTION_CONCEPTOS = Conceptos("DNOM", 15, "PGR1", 6000)
        CalculaISRNominaSegunTabla(New CLS_TRABAJADORc With {.Clave = "1001"}, P, C)
        ' (6000 - 5490.76) x 16% + 441.00, no credit above 3642.60; totals keep two decimals.
        Assert.Equal(522.48, C.Item("51").Total, 4)
        Assert.Equal(0.0, C.Item("51A").Total)

        C = Conceptos("DNOM", 10, "PGR1", 1000)
        CalculaISRNominaSegunTabla(New CLS_TRABAJADORc With {.Clave = "1001"}, P, C)
        ' Tax (1000 - 368.11) x 6.4% + 7.05 = 47.49 and credit 200.70, both x 10 / 15 days.
        Assert.Equal(31.66, C.Item("IMP1").Total, 4)
        Assert.Equal(133.8, C.Item("CRED").Total, 4)
        Assert.Equal(-102.14, C.Item("51A").Total, 4)
        Assert.Equal(0.0, C.Item("51").Total)
    End Sub

    ''' <summary>
    ''' The worker's company parameters name the formulario; with cut-off type "A" the absence
    ''' range is the period's cut-off dates, with any other the period's own dates.
    ''' </summary>
    <Fact>
    Public Sub ParametersAndTheAbsenceRange()
        gPARAMS02.LoadParametrosByTrabajador("1001", "01")
        Assert.Equal("PAL", gPARAMS02.ClaveFormulario)

        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave("202402")
        P.FechaCorteInicial = #1/11/2024#
        P.FechaCorteFinal = #1/25/2024#
        SetVariablesDeEntorno(P)
        Assert.Equal(#1/16/2024#, gPARAMS02.FechaFaltaInicial)
        Assert.Equal(#1/31/2024#, gPARAMS02.FechaFaltaFinal)

        gPARAMS02.TipoCorteAusentismo = "A"
        SetVariablesDeEntorno(P)
        Assert.Equal(#1/11/2024#, gPARAMS02.FechaFaltaInicial)
        Assert.Equal(#1/25/2024#, gPARAMS02.FechaFaltaFinal)
    End Sub

End Class
