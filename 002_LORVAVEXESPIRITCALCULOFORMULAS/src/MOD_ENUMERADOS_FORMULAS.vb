' Constantes y enumerados que nombran las clases de fórmulas.
' Cada clase los escribe con su propio nombre; el valor es el código que las demás fórmulas comparan
' como literal con el mismo dato:
' - gPARAMS02.ISPTProyectaPeriodo: 1 = ISR sin proyectar (d_51_ISPT_), 2 = proyecta (d_51_ISPT_Proyecta),
'   3 = proyecta y resta el subsidio (d_51_ISPT_ProyectaSUBSMen / _FIN), 4 = días fijos, 5 = proporción inversa.
' - CLS_CONCEPTO.Reglamento: 80 suma en PGR1, 86 en PGR2, 79 en PGR3 (Select Case mCONCEPTO.Reglamento).
' - CLS_TRABAJADOR.TipoCredito (INFONAVIT): 1 y 4 = porcentaje del salario integrado, 2 = cuota fija mensual,
'   3 = veces el salario mínimo (o UMA).
' - CLS_TRABAJADOR.Tipo_mov_infonavit: 1 deja el descuento en 0.
Public Module MOD_ENUMERADOS_FORMULAS

    Public Const Cero As Double = 0
    Public Const ZERO As Double = 0

    ' Reglamento del concepto como constantes (80 = "P"c, 86 = "V"c, 79 = "O"c): PGR1, PGR2, PGR3.
    Public Const asFijo As Integer = 80
    Public Const asAjustado As Integer = 86
    Public Const asVariable As Integer = 79

    ' --- Proyección del ISR (gPARAMS02.ISPTProyectaPeriodo)
    Public Enum eProyectaPeriodo
        ISPTSinProyeccion = 1
        ISPTProyectaPeriodo = 2
        ISPTProyectaPeriodoSobreMonto = 3
        ISPTProyectaDiasFijos = 4
        ISPTProporcionInversa = 5
    End Enum

    Public Enum enumProyectaPeriodo
        Tradicional = 1
        Proyecta = 2
        Proyecta_SUBS_2008_Menos = 3
        Proyecta_con_60Dias = 4
        ProporcionInversa = 5
    End Enum

    Public Enum CalculoISPTProyectado
        ISPT1613y1614_c_aguinaldoTrimestral = 1
        Proyectado_ISPT1613_SubsidioActual1614 = 2
        Proyectado_ISPT1613_SubsidioMensualActual1614 = 3
    End Enum

    Public Enum EnumTipoProyeccionISPT
        Siempre_a_53_semanas = 1
        Si_NO_completo_el_mes = 2
        Si_NO_completo_el_mes_y_SUBSIDIO = 3
    End Enum

    Public Enum eTipoProyeccionMensual
        Normal = 1
        Proyecta_30 = 2
        Proyecta_30_TEst_SubsidioMenor15 = 3
    End Enum

    Public Enum ISPTProyecta
        ISR_Proyecta = 1
        ISR_ProyectaSubsidio = 2
        ISR_ProyectaSubsidioMensual = 3
    End Enum

    Public Enum SINO
        NO = 1
        SI = 2
        SI_MenSubs = 3
    End Enum

    Public Enum RO9_CONFIGURACION
        RO9_ISPT_NORMAL = 1
        RO9_ISPT_PROYECTA = 2
        RO9_ISPT_PROYECTASUBSMen = 3
    End Enum

    Public Enum EnumISPTProyecta
        SubsidioAlEmpleoSubsidioMensual = 1
        ISPTProyectaValesDespensa = 2
        SubsidioAlEmpleoSubsidioMensualFIN = 3
    End Enum

    ' --- Reglamento del concepto (CLS_CONCEPTO.Reglamento)
    Public Enum enuREGLAMENTO
        R_ANUAL = 80
        R_QUINCENAL = 86
        R_SUBSIDIO = 79
    End Enum

    Public Enum enlReglamento
        Reglamento79 = 80
        Reglamento79_SALARIO_DIARIO_MINIMO = 86
        Formulario = 79
    End Enum

    Public Enum enumReglImpuestos
        Primero = 80
        Segundo = 86
        Tercero = 79
    End Enum

    Public Enum enREGLAMENTO_IMPUESTOS
        Prestaciones = 80
        Salario = 86
        Ninguno = 79
    End Enum

    Public Enum enumReglamentoImpuesto
        enumMenosCTCOTIZADO = 80
        enumMasPTU = 86
        enumNoHaceNada = 79
    End Enum

    Public Enum clsReglamentoImpuestos
        Impuesto = 80
        granSeguro = 86
        sinImpuestos = 79
    End Enum

    Public Enum edFORMULAS
        edGRAVADA = 80
        edEXENTA = 86
        edDEDUCIBLE = 79
    End Enum

    Public Enum RegImpuestos
        UnDecimoTercer = 80
        BonoHonorarios = 86
        Pri_Vac = 79
    End Enum

    Public Enum TipoPrevision
        VACACIONES_EN_DINERO = 80
        PTU = 86
        PREVISION_SOCIAL = 79
    End Enum

    Public Enum cReglamento
        Art111 = 80
        CCTits = 86
        Normal = 79
    End Enum

    Public Enum enum_ISPTBases
        UMA80 = 80
        UMA47 = 86
        UMA3 = 79
    End Enum

    Public Enum TR_AY_ST
        R80_QNAL = 80
        R86_bimestral = 86
    End Enum

    Public Enum TipoRegimen
        Proced80 = 80
        Proced86 = 86
    End Enum

    Public Enum Tipo_Reglamento
        REGLAMENTO_86 = 86
    End Enum

    Public Enum EnumTipoCalculoISPT
        Reglamento = 86
    End Enum

    ' Reglamento del concepto como TipoReglamento / reglamento / ISR_REGLAMENTO, fuera de CLS_CONCEPTO
    ' (allí "reglamento" ya es su propiedad Reglamento).
    Public Enum TipoReglamento
        Reglamento1 = 80
        Reglamento2 = 86
        Reglamento3 = 79
    End Enum

    Public Enum reglamento
        BONOS = 80
        DESPENSA = 86
        OTROS = 79
    End Enum

    Public Enum ISR_REGLAMENTO
        PGR1 = 80
        NOGR1 = 86
        PGR1NG = 79
    End Enum

    ' Reglamento 80/86/79 sumados en PGR1/PGR2/PGR3 (c_PGR1_PERCEPCION_GRAVADA_).
    Public Enum enumTiposReglamento
        redoSindical = 80
        redoFonacot = 86
        redoFonacon = 79
    End Enum

    ' Posiciones del arreglo que devuelven SUB_HORAS_EXTRAS_DOBLES_P_ / _TRIPLES_01_ (las demás fórmulas
    ' las escriben como literales): 0 = importe, 1 = exento, 2 = gravado, 3 = exento acumulado.
    Public Enum RETHRDobles
        pTotalP = 0
        pExentEF = 1
        pGravadoP = 2
        pFaltanP = 3
    End Enum

    Public Enum RETHRTriples
        pTotalE = 0
        pTotalP = 2
    End Enum

    ' --- Tipo de crédito INFONAVIT (CLS_TRABAJADOR.TipoCredito)
    Public Enum enumTiposCreditoInfonavit
        InfonavitPCS = 1
        InfonavitAVSM = 2
        InfonavitPSM = 3
        InfonavitPDSM = 4
    End Enum

    Public Enum FN_TIPO_CREDITO
        CREDITO_POR_VSM = 1
        CREDITO_POR_IMP_FIJO = 2
        CREDITO_POR_FONACOT = 3
        CREDITO_POR_VSM_RETIRO = 4
    End Enum

    ' TipoCreditoInfonavit y TipoCreditoINFONAVIT son el mismo nombre en VB.
    Public Enum TipoCreditoInfonavit
        VSM = 1
        CUOTAFIJA = 2
        VSMDF = 3
        PORCENTAJE = 4
        DESCUENTO_POR_PORCENTAJE_DE_SALARIO_MINIMO = 1
        CUOTA_FIJA = 2
        VSM_AL_2_BIMESTRE_DE_1997_A_MESES = 3
        UMAS_A_PORCENTAJE_SBC = 4
    End Enum

    Public Enum TipoCredDescInfonavit
        Porcentaje = 1
        Peso = 2
        porcDeduccion = 3
        Propor = 4
    End Enum

    Public Enum TipoInfonavit
        Porcentaje = 1
        CuotaFija_VSM = 2
        Factor_de_descuento = 3
        UMI = 4
    End Enum

    Public Enum eTipoCreditoInf
        TasaAnualUDIS = 1
        CapConst_UDIS = 2
        FactorDesc = 3
        DescVSM = 4
    End Enum

    ' --- Subsidio por incapacidad (gPARAMS02.Subsidio_Incap): 0 no aplica, 1 gravado, 2 exento.
    Public Enum SUBSIDIOINCAPACIDAD
        NO_APLICA = 0
        GRAVADO_PERC = 1
        EXCENTO = 2
    End Enum

    ' --- Movimiento INFONAVIT (CLS_TRABAJADOR.Tipo_mov_infonavit)
    Public Enum ENUM_MovimientosAltaBaja
        Baja = 1
    End Enum

    Public Enum FN_TIPO_MOVIMIENTO_INFONAVIT
        MOVIMIENTO_PAUSA_CREDITO_INFONAVIT = 1
    End Enum

    Public Enum TipoDeMovimiento_INFONAVIT
        MovimientoConsulta = 1
    End Enum

    Public Enum eTipoMovInfonavit
        Suspension = 1
    End Enum

    ' --- Tipo de nómina del periodo (CLS_PERIODO.TipoNomina, la CLAVE_NOMINA). Las demás fórmulas lo comparan
    '     como literal: 1 semanal y 2 quincenal (faltas: If TipoNomina = 1 Then -1, = 2 Then -2; el día 31 de
    '     confianza con TipoNomina = 2 And IsMesFin), y 6 el tipo en que p_42_FondoAhorro / d_54_FONDO_AHORRO_
    '     dejan 42/EX42 y 54/54A en 0 (51 y 45 clases escriben ahí "TipoNomina = 6"). Cada clase lo nombra a su modo.
    Public Enum TiposNomina
        Semanal = 1
        Quincenal = 2
    End Enum

    Public Enum eTipoNomina
        SemanaInglesa = 2
    End Enum

    Public Enum TIPO_NOMINA
        EXTRAORDINARIA = 6
        COMISION = 6
        CHEQUE = 6
    End Enum

    Public Enum TiposdeNomina
        NominaLote_6 = 6
    End Enum

    Public Enum eTipoPeriodoNomina
        AGUINALDO = 6
    End Enum

    Public Enum enuTipoNomina
        FINIQUITO = 6
    End Enum

    Public Enum gTipoNomina
        SPre = 6
    End Enum

    Public Enum ENUM_TIPOSNOMINA
        Extraordinarias = 6
    End Enum

    Public Enum ENM_TIPO_NOMINA
        AGUINALDO = 6
    End Enum

    Public Enum enumTipoNomina
        quincena_Complementaria = 6
    End Enum

    ' CLS_ZENRANOR (vales del 45): ninguna otra fórmula compara un tipo "finiquitos" en esa regla; 6 es el tipo
    ' que CLS_CRYSTAL_DRANORO_027 llama FINIQUITO.
    Public Enum TipoNomina
        Finiquitos = 6
    End Enum

    ' --- Captura del 51D (Cap3): 1 toma el Cap1 del 51D como ISR de la parte del 30 (CLS_DISENOS, CLS_CRYSTAL, ...).
    Public Enum EnumTipoAjusteAnual
        DiferenciaPerceps = 1
    End Enum

    ' CLS_BRISAVAN: 1 y 4 porcentaje del SDI (tabla de descuentos), 2 cuota fija mensual, 3 veces el salario mínimo.
    Public Enum enumTipoCreditoi
        VSMrealPagoFijo = 1
        CantidadFijaPeriodoActual = 2
        CantidadFijaBimestreActual = 3
        VSMPeriodoActual = 4
    End Enum

End Module

' Los mismos códigos de proyección del ISR, nombrados con un módulo delante.
Public Module MOD_COMUNES
    Public Enum TiposProyeccion
        TRADICIONAL = 1
        PROYECTA = 2
        PROYECTARCONSUBSIDIOMENO = 3
        PROYECTARDIASFIJOS = 4
        PROPORCIONINVERSA = 5
    End Enum
End Module

Public Module ParamsSistema
    Public Enum PeridoCalculoIspt
        CalculoNormal = 1
        Proyeccion = 2
        MesCompletoSubemp = 3
    End Enum
End Module

Public Module modCALCULO
    Public Enum mdlTipodeCalculosNomina
        SUELDOYESPECIAL = 1
        ESPECIAL_PROYECTANDO_SUELDO = 2
        SUELDO_MAS_SUBSIDIO = 3
    End Enum
End Module

Public Module MOD_PARAMS2
    Public Enum ISPTProyectaPeriodo
        Normal = 1
        Proyeccion_Sin_AjusAnual = 2
        LditSueldoE_Normal_Proyeccion_Sin_AjusAnual = 3
    End Enum
End Module

' El reglamento del concepto con una clase delante (CRegla.enumRegla).
Public Class CRegla
    Public Enum enumRegla
        Regla7981 = 80
        Regla90C = 86
        Regla95C = 79
    End Enum
End Class

' Los mismos códigos de proyección del ISR escritos con el nombre completo LORVAVEX.ESPIRIT.MOD_ENUMERADO.
' ISPT_SINPROYECTA no calcula ningún d_51 (su Case está vacío): no es ninguno de los códigos 1 a 5.
Namespace Global.LORVAVEX.ESPIRIT
    Public Module MOD_ENUMERADO
        Public Enum enumISPTProyectaPeriodo
            ISPT_SINPROYECTA = 0
            ISPT_TOTAL = 1
            ISPT_PROYECTA = 2
            ISPT_PROYECTASUBSIDIOMENSUAL = 3
        End Enum
    End Module
End Namespace
