' Holds one general configuration record: an integer key, a payroll version, an interface format,
' a Guardata project id, an automatic-sending flag and two print-order strings. The nested class
' pairs each property with the database column name it is read from and written to. The two enums
' fix the numbers that stand for each version and each format. None of the setters check their
' input, so values are kept exactly as given.
Namespace EntityLayer
Public Class CLS_GeneralConfigInfo

#Region "Constantes para Operar en la Base de Datos"

    Class DataBaseFieldName
        ''' <summary>
        ''' The Id property maps to the column "Num_Doc", not to a column named "Id", so the
        ''' property name cannot be used as the column name.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Version As String = "Version"
        Public Const TipoInterfaz As String = "TipoInterfaz"
        Public Const IdGuardataProject As String = "IdGuardataProject"
        Public Const IsAutomaticSending2Guardata As String = "IsAutomaticSending2Guardata"
        Public Const PrintOrderPrincipal As String = "PrintOrderPrincipal"
        ''' <summary>
        ''' The column text is spelled "Secundary" while the property is PrintOrderSecondary, so
        ''' column lookups must use this constant rather than the property name.
        ''' </summary>
        Public Const PrintOrderSecondary As String = "PrintOrderSecundary"
    End Class

#End Region

#Region "Enumeraciones"

    ''' <summary>
    ''' The only member has the value 1, so a new instance's Version field starts at 0, which
    ''' matches no named member until it is set.
    ''' </summary>
    Public Enum eVersion
        Nomina1_2 = 1
    End Enum

    ''' <summary>
    ''' The values are explicit (5, 6 and 7), so each format keeps its number even if members are
    ''' reordered; the field's default of 0 matches none of them.
    ''' </summary>
    Public Enum InterfaceType
        Xml_3_2 = 5
        Excel_1_2 = 6
        Texto_1_2 = 7
    End Enum

#End Region

    Private m_Id As Integer
    Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property

    Private _Version As eVersion

    Public Property Version As eVersion
        Get
            Return _Version
        End Get
        Set(ByVal value As eVersion)
            _Version = value
        End Set
    End Property

    Private _TipoInterfaz As InterfaceType

    Public Property TipoInterfaz As InterfaceType
        Get
            Return _TipoInterfaz
        End Get
        Set(ByVal value As InterfaceType)
            _TipoInterfaz = value
        End Set
    End Property

    Private m_IdGuardataProject As Integer
    Property IdGuardataProject() As Integer
        Get
            Return m_IdGuardataProject
        End Get
        Set(ByVal value As Integer)
            m_IdGuardataProject = value
        End Set
    End Property

    Private m_IsAutomaticSending2Guardata As Boolean
    Property IsAutomaticSending2Guardata() As Boolean
        Get
            Return m_IsAutomaticSending2Guardata
        End Get
        Set(ByVal value As Boolean)
            m_IsAutomaticSending2Guardata = value
        End Set
    End Property

    ''' <summary>
    ''' Both print-order strings are Nothing until they are assigned.
    ''' </summary>
    Private _PrintOrderPrincipal As String

    Public Property PrintOrderPrincipal As String
        Get
            Return _PrintOrderPrincipal
        End Get
        Set(ByVal value As String)
            _PrintOrderPrincipal = value
        End Set
    End Property

    Private _PrintOrderSecondary As String

    Public Property PrintOrderSecondary As String
        Get
            Return _PrintOrderSecondary
        End Get
        Set(ByVal value As String)
            _PrintOrderSecondary = value
        End Set
    End Property
End Class
End Namespace
