' Groups string constants for one record kind under the nested FieldNames.Header class. The outer
' class has no fields, properties or methods, so callers use it only as a path to reach values.
' For example, CLS_ComplementoNomina_INFO.FieldNames.Header.Curp gives the text "Curp".
Namespace EntityObjects
Public Class CLS_ComplementoNomina_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    ''' <summary>
    ''' The two nested levels qualify each constant by record and section. Because the values are
    ''' Const, they are inlined wherever they are referenced, so changing one takes effect only
    ''' after every referencing project is rebuilt.
    ''' </summary>
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            ''' <summary>
            ''' Here and for IdRecibo, the constant's name and its text differ: Header.Id gives
            ''' "NUM_DOC" and Header.IdRecibo gives "IdReciboNomina". Every other constant's text
            ''' equals its name.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdRecibo As String = "IdReciboNomina"
            Public Const Version As String = "Version"
            Public Const TipoNomina As String = "TipoNomina"
            Public Const FechaPago As String = "FechaPago"
            Public Const FechaInicialPago As String = "FechaInicialPago"
            Public Const FechaFinalPago As String = "FechaFinalPago"
            Public Const NumDiasPagados As String = "NumDiasPagados"
            Public Const TotalPercepciones As String = "TotalPercepciones"
            Public Const TotalDeducciones As String = "TotalDeducciones"
            Public Const TotalOtrosPagos As String = "TotalOtrosPagos"
            Public Const Curp As String = "Curp"
            Public Const NumSeguridadSocial As String = "NumSeguridadSocial"
            Public Const FechaInicioRelLaboral As String = "FechaInicioRelLaboral"
            Public Const Antiguedad As String = "Antiguedad"
            Public Const TipoContrato As String = "TipoContrato"
            Public Const Sindicalizado As String = "Sindicalizado"
            Public Const TipoJornada As String = "TipoJornada"
            Public Const TipoRegimen As String = "TipoRegimen"
            Public Const NumEmpleado As String = "NumEmpleado"
            Public Const Departamento As String = "Departamento"
            Public Const Puesto As String = "Puesto"
            Public Const PeriodicidadPago As String = "PeriodicidadPago"
            Public Const RiesgoPuesto As String = "RiesgoPuesto"
            Public Const SalarioBaseCotApor As String = "SalarioBaseCotApor"
            Public Const SalarioDiarioIntegrado As String = "SalarioDiarioIntegrado"
            Public Const RegistroPatronal As String = "RegistroPatronal"
            Public Const ClaveEntFed As String = "ClaveEntFed"
            Public Const Banco As String = "Banco"
            Public Const CuentaBancaria As String = "CuentaBancaria"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
