Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' Income tax and employment credit of one pay, by the tables of the period's length (Tabla_Ispt:
''' 22 weekly, 33 ten days, 44 fortnight of 14, 55 fortnight, 66 month).
''' </summary>
Public Class CLS_IMPUESTOS

    ''' <summary>The results of the last CalculoReglamento113 on this instance: the tax, the employment credit, and ISPT, the tax less the credit.</summary>
    Public Property ImpuestoCausado As Double
    Public Property CreditoAlSalario As Double
    Public Property ISPT As Double

    ''' <summary>The monthly tax on the base (table 113) less the employment credit (table 115).</summary>
    Public Sub CalculoReglamento113_(ByVal Base As Double)
        CalculoReglamento113SinSubsEmp_(Base)
        CreditoAlSalario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base).CuotaFija
        ISPT = ImpuestoCausado - CreditoAlSalario
    End Sub

    ''' <summary>The monthly tax on the base (table 113), with no employment credit.</summary>
    Public Sub CalculoReglamento113SinSubsEmp_(ByVal Base As Double)
        Dim TI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
        ImpuestoCausado = (Base - TI.LimiteInferior) * TI.Excedente / 100 + TI.CuotaFija
        CreditoAlSalario = 0
        ISPT = ImpuestoCausado
    End Sub

    ''' <summary>The same monthly tax and credit, kept apart in ImpuestoCausado and CreditoAlSalario.</summary>
    Public Sub CalculoReglamento113_ESPECIAL_(ByVal Base As Double)
        CalculoReglamento113_(Base)
    End Sub

    ''' <summary>(base − lower limit) × rate + fixed fee, by the period's income tax table.</summary>
    Public Shared Function CalculoImpuestoSegunTabla(ByVal Tabla As String, ByVal Base As Double) As Double
        Dim TI As CLS_TABLAS_IMPUESTOS = CalculoImpuestoSegunTabla2(Tabla, Base)
        Return (Base - TI.LimiteInferior) * TI.Excedente / 100 + TI.CuotaFija
    End Function

    ''' <summary>The employment credit of the period's credit table for the base.</summary>
    Public Shared Function CalculoSubsidioSegunTabla(ByVal Tabla As String, ByVal Base As Double) As Double
        Return CalculoSubsidioSegunTabla2(Tabla, Base).CuotaFija
    End Function

    ''' <summary>The bracket of the period's income tax table that holds the base.</summary>
    Public Shared Function CalculoImpuestoSegunTabla2(ByVal Tabla As String, ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return CLS_TABLAS_IMPUESTOS.GetRenglon("113-" & Tabla.Trim, Base)
    End Function

    ''' <summary>The bracket of the period's employment credit table that holds the base.</summary>
    Public Shared Function CalculoSubsidioSegunTabla2(ByVal Tabla As String, ByVal Base As Double) As CLS_TABLAS_IMPUESTOS
        Return CLS_TABLAS_IMPUESTOS.GetRenglon("115-" & Tabla.Trim, Base)
    End Function

End Class
End Namespace
