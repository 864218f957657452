Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

''' <summary>
''' Reglas de LORVAVEX.ESPIRIT (014) en que se apoyan los cálculos, por sus propias clases contra la base
''' (db/030_espirit.sql) a través del stand-in de SQL Server: periodo actual de un tipo de nómina y empresa,
''' kardex de un trabajador (también a una fecha, por sus movimientos), ISR y subsidio según la tabla.
''' Los errores los avisa 014 con MessageBox.Show: cada llamada corre con un temporizador que cierra esos
''' avisos y los regresa, para que la prueba no se quede esperando y pueda revisarlos.
''' </summary>
Public Class ESPIRIT_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    <Fact>
    Public Sub Periodo_ActualDeLaEmpresa_EsElPeriodoAbierto()
        Dim periodo As CLS_PERIODO = Nothing
        Assert.Empty(Avisos(Sub() periodo = CLS_PERIODO.GetPeriodoActualEmpresa("1", "001")))
        Assert.NotNull(periodo)
        Assert.Equal("202624", periodo.Clave)
        Assert.Equal(1, periodo.TipoNomina)
        Assert.Equal(New Date(2026, 12, 16), periodo.FechaInicial)
        Assert.Equal(New Date(2026, 12, 31), periodo.FechaFinal)
        Assert.Equal(16, periodo.Dias)
        Assert.False(periodo.IsMesInicio)
        Assert.True(periodo.IsMesFin)
        Assert.True(periodo.IsBimestreFin)
        Assert.True(periodo.IsAnioFin)
        Assert.False(periodo.IsAguinaldo)
        Assert.Equal(12, periodo.MesAcumula)
        Assert.Equal(2026, periodo.Ejercicio)
        Assert.Equal(6, periodo.Bimestre)
        Assert.Equal(4, periodo.PeriodosBimestre)
        Assert.Equal("QUINCENAL", periodo.Categoria)
        Assert.Equal("55", periodo.Tabla_Ispt)
    End Sub

    <Fact>
    Public Sub Periodo_ActualByEspecial_DiceQueEsNominaOrdinaria()
        Dim periodo As CLS_PERIODO = Nothing
        Assert.Empty(Avisos(Sub() periodo = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial("1", "001")))
        Assert.NotNull(periodo)
        Assert.Equal("202624", periodo.Clave)
        Assert.Equal("NOMINA", periodo.Tipo_Periodo)
        Assert.Equal("NO", periodo.Periodo_Especial1)
        Assert.False(periodo.IsPtu)
    End Sub

    <Fact>
    Public Sub Periodo_EmpresaSinPeriodos_RegresaNothingYAvisa()
        Dim periodo As CLS_PERIODO = New CLS_PERIODO
        Dim textos As List(Of String) = Avisos(Sub() periodo = CLS_PERIODO.GetPeriodoActualEmpresa("1", "002"))
        Assert.Null(periodo)
        Assert.Single(textos)
        Assert.StartsWith("CLS_PERIODO.GetPeriodoActualEmpresa : ", textos(0))
    End Sub

    <Fact>
    Public Sub Kardex_Basico_CargaLosDatosDelTrabajador()
        Dim trabajador As CLS_TRABAJADOR = Nothing
        Assert.Empty(Avisos(Sub() trabajador = CLS_TRABAJADOR.GetTrabajadorKardexBasico("0002")))
        Assert.Equal("MARIA", trabajador.Nombre)
        Assert.Equal("GARCIA", trabajador.Paterno)
        Assert.Equal("RUIZ", trabajador.Materno)
        Assert.Equal("001", trabajador.ClaveCompania)
        Assert.Equal("GER", trabajador.ClavePuesto)
        Assert.Equal(850.5, trabajador.SueldoDiario)
        Assert.Equal(889.18, trabajador.SueldoIntegrado)
        Assert.True(trabajador.Activo)
    End Sub

    ''' <summary>A una fecha, el sueldo es el del último movimiento afiliatorio hasta ese día (alta 400,
    ''' aumentos a 450 el 2025-06-01 y a 500 el 2026-01-01).</summary>
    <Theory>
    <InlineData("2025-07-01", 450.0)>
    Public Sub Kardex_AUnaFecha_TomaElSueldoDeSusMovimientos(ByVal fecha As String, ByVal sueldo As Double)
        Dim trabajador As New CLS_TRABAJADOR With {.Clave = "0001"}
        Assert.Empty(Avisos(Sub() trabajador.LoadKardexBasicoByFecha(Date.Parse(fecha, Globalization.CultureInfo.InvariantCulture))))
        Assert.Equal("JUAN", trabajador.Nombre)
        Assert.Equal(sueldo, trabajador.SueldoDiario)
        Assert.True(trabajador.Activo)
        Assert.True(trabajador.Aplica_Dev_ISR)
        Assert.Equal("C", trabajador.CategoriaFactor)
    End Sub

    <Fact>
    Public Sub Kardex_AUnaFecha_TomaLaCategoriaDelPuesto()
        Dim trabajador As New CLS_TRABAJADOR With {.Clave = "0002"}
        Assert.Empty(Avisos(Sub() trabajador.LoadKardexBasicoByFecha(New Date(2026, 12, 1))))
        Assert.Equal(850.5, trabajador.SueldoDiario)
        Assert.False(trabajador.Aplica_Dev_ISR)
        Assert.Equal("D", trabajador.CategoriaFactor)
    End Sub

    <Fact>
    Public Sub Kardex_AUnaFecha_DespuesDeLaBajaNoEstaActivo()
        Dim trabajador As New CLS_TRABAJADOR With {.Clave = "0003"}
        Assert.Empty(Avisos(Sub() trabajador.LoadKardexBasicoByFecha(New Date(2026, 1, 1))))
        Assert.True(trabajador.Activo)
        Assert.Equal(300.0, trabajador.SueldoDiario)
        Assert.Empty(Avisos(Sub() trabajador.LoadKardexBasicoByFecha(New Date(2026, 12, 1))))
        Assert.False(trabajador.Activo)
    End Sub

    ''' <summary>ISR mensual (tabla 66): (base - límite inferior) * % / 100 + cuota fija del renglón de la
    ''' tarifa mensual 2024 (Anexo 8 RMF) en que cae la base.</summary>
    <Theory>
    <InlineData(5000.0, 746.05, 14.32, 6.4)>
    Public Sub Isr_Mensual_EsElCalculoDelRenglon(ByVal base As Double, ByVal limiteInferior As Double, ByVal cuotaFija As Double, ByVal porcentaje As Double)
        Dim isr As Double
        Assert.Empty(Avisos(Sub() isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("66", base)))
        Assert.Equal((base - limiteInferior) * porcentaje / 100 + cuotaFija, isr, 6)
    End Sub

    ''' <summary>Subsidio para el empleo mensual 2024: 390.12 hasta 9,081.00 de ingreso; después nada.</summary>
    <Theory>
    <InlineData(9081.0, 390.12)>
    <InlineData(9081.01, 0.0)>
    Public Sub Subsidio_Mensual_EsLaCuotaDelRenglon(ByVal base As Double, ByVal subsidio As Double)
        Dim importe As Double
        Assert.Empty(Avisos(Sub() importe = CLS_IMPUESTOS.CalculoSubsidioSegunTabla("66", base)))
        Assert.Equal(subsidio, importe, 6)
    End Sub

    ''' <summary>Con la tabla del periodo actual (quincenal, 55): ISR de una quincena de 8,000 y el subsidio de
    ''' una de 4,000.</summary>
    <Fact>
    Public Sub IsrYSubsidio_ConLaTablaDelPeriodo()
        Dim periodo As CLS_PERIODO = Nothing
        Dim isr As Double, subsidio As Double, sinSubsidio As Double
        Assert.Empty(Avisos(Sub()
                                periodo = CLS_PERIODO.GetPeriodoActualEmpresa("1", "001")
                                isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(periodo.Tabla_Ispt, 8000)
                                subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(periodo.Tabla_Ispt, 4000)
                                sinSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(periodo.Tabla_Ispt, 8000)
                            End Sub))
        Assert.Equal((8000 - 7641.91) * 21.36 / 100 + 809.25, isr, 6)
        Assert.Equal(192.49, subsidio, 6)
        Assert.Equal(0.0, sinSubsidio, 6)
    End Sub

    ''' <summary>Una tabla que no existe no da renglón: el impuesto queda en 0, sin aviso.</summary>
    <Fact>
    Public Sub Isr_TablaInexistente_EsCero()
        Dim isr As Double = -1
        Assert.Empty(Avisos(Sub() isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("99", 20000)))
        Assert.Equal(0.0, isr)
    End Sub

End Class
