' The kinds that the formula classes compare with by name (payroll and period types, housing credit
' types and movements, tax regulations and projections), with the members their callers name and the
' values that the sibling classes compare with at the same place.

Public Enum ATRIBUTO_TRABAJADOR_INFONAVIT
    ''' <summary>
    ''' BAJA_ENTRE_CORTES is the only member, so Enum.IsDefined accepts just 1 for this type.
    ''' </summary>
    BAJA_ENTRE_CORTES = 1
End Enum

Public Enum ATRIBUTO_TRABAJADOR_TIPO_CREDITO
    PORCENTAJE_DE_SBC = 1
    CUOTA_FIJA_PESOS = 2
    CUOTA_FIJA_VSMG = 3
    VSMGDF = 4
End Enum

Public Enum clsCreditInfonavit
    Porcentaje_DescuentoInfo = 1
    Cuota_Fija = 2
    VSM = 3
    UMA = 4
End Enum

Public Enum CtesIspt
    PorTablasIspt = 1
    ProyectaIspt = 2
    ProyectaIsptSumaSubsiR8613Men = 3
    ProyectaIsptX30Dias = 4
    ISPTenPorcentaje = 5
End Enum

Public Enum eIncapacidadType
    Ninguna = 0
    Patron = 1
    IMSS = 2
End Enum

Public Enum enISPTx
    Normal = 1
    Proyectado = 2
    ProyectadoSubsidioMensual = 3
End Enum

Public Enum ENUM_REGLAMENTO
    ''' <summary>
    ''' These are the article numbers fnREGLAMENTO_IMPUESTOS matches on Reglamento: 80 adds Total
    ''' minus Exento to PGR1, 86 to PGR2 and 79 to PGR3, so a concept with Total 500 and Exento 200
    ''' under SUELDOS adds 300 to PGR1.
    ''' </summary>
    PROMOCION = 79
    SUELDOS = 80
    REGALIAS = 86
End Enum

Public Enum ENUM_REGLAMENTO_ISPT
    ''' <summary>
    ''' Same numbers as ENUM_REGLAMENTO, so a cast through Integer maps ART_79A to PROMOCION, ART_80
    ''' to SUELDOS and ART_86 to REGALIAS.
    ''' </summary>
    ART_79A = 79
    ART_80 = 80
    ART_86 = 86
End Enum

Public Enum enumReglamento
    Reglamento_80 = 80
    Reglamento_86 = 86
End Enum

Public Enum enumReglamentoCalculo
    enumSi86 = 86
End Enum

Public Enum enumReglamentoISPT
    Reglamento86 = 86
End Enum

Public Enum enumTipoCreditoInfonavit
    PorcentajeSBC = 1
    VSMensuales = 2
    VSCuotaFija = 3
    FactorDescuento = 4
End Enum

Public Enum enuTipoNomina
    TradionalC = 1
    CatorcenalV = 2
    ''' <summary>
    ''' Finiquito and Finiquitos are both 6 and compare equal; ToString and Enum.GetName give only
    ''' one name for 6, so code must not rely on which.
    ''' </summary>
    Finiquito = 6
    Finiquitos = 6
End Enum

Public Enum eTipoCredito
    SMDF = 1
    FactorVSM = 2
    FactorSM = 3
    Udi = 4
End Enum

Public Enum eTipoCreditoFOVISSSTE
    VQNA = 2
End Enum

Public Enum eTipoCreditoINFONACOT
    VSM = 3
End Enum

Public Enum eTipoCreditoInfonavit
    VSM = 1
    PSS_VSMM = 4
End Enum

Public Enum eTIPODEPAGO
    ''' <summary>
    ''' Holds the same numbers 79, 80 and 86 as ENUM_REGLAMENTO, so an Integer compared with either
    ''' type matches by number alone.
    ''' </summary>
    INFO = 79
    IMSS = 80
    SAR = 86
End Enum

Public Enum eTipoMovInfonavit
    SuperaVidaTotal = 1
End Enum

Public Enum eTipoNomina
    ''' <summary>
    ''' All three members are 6, so no comparison can tell them apart.
    ''' </summary>
    ComisionesFondoPromocion = 6
    F = 6
    ViaticosNacionales = 6
End Enum

Public Enum eTipoPeriodo
    F_Finiquito = 6
    Finiquito = 6
End Enum

Public Enum gTipoCreditoInfonavit
    PorcentajeSueldoIntegrado = 1
    VsmPorSueldoIntegrado = 2
    DsPorSueldoIntegrado = 3
    PorcentajeSueldoIntegrado13 = 4
End Enum

Public Enum NOMINA_PROYECTAR_PERIODO
    ''' <summary>
    ''' Members run from 1 to 3, so a field of this type left at its default 0 matches none of them.
    ''' </summary>
    PERIODO_ANUALIZA = 1
    PERIODO_REAL = 2
    PERIODO_SUBSIDIO = 3
End Enum

Public Enum ProyectaPeriodo
    SI = 1
    NO = 2
    NOMasSaldoLANRANIASubsidio = 3
End Enum

Public Enum SolicitudINFONAVIT
    NoAplica = 1
End Enum

Public Enum TIPO_ACCION_INFONAVIT
    PERCIBE_MOVIMIENTO = 1
End Enum

Public Enum TIPO_CREDITO_INFONAVIT
    VSM_PORCENTAJE_MAS_4_BIMESTRES_ATRASO = 1
    CUOTA_FIJA_PESOS = 2
    VSM_MAS_MONTO_CREDITO_DECIMAL = 3
    VSM_MAS_MONTO_CREDITO_MAS_4_BIMESTRES_ATRASO = 4
End Enum

Public Enum TIPO_NOMINA
    nFINIQUITO = 6
End Enum

Public Enum TipoCredito
    Aportacion_VSM = 1
    Aportacion_Cuota_Fija = 2
    Aportacion_Pensionados = 3
    Aportacion_Porcentaje = 4
End Enum

Public Enum TipoCreditoInfonavit
    Monto_Fijo_Cuota = 1
    CuotaFija = 2
    PorcentajeDescuento = 3
    VSM = 4
End Enum

Public Enum TipoMovInfonavit
    Suspendido = 1
End Enum

Public Enum TipoReglamento
    civil1986 = 86
End Enum

Public Enum TIPOS_NOMINAS
    MAGISTERIO = 3
End Enum

Public Enum TIPOS_PERIODO
    Finiquito = 6
End Enum

Public Enum TiposdeNomina
    ''' <summary>
    ''' NA is 6, the same number as the finiquito members above, so it equals them after a cast to
    ''' Integer.
    ''' </summary>
    NA = 6
End Enum
