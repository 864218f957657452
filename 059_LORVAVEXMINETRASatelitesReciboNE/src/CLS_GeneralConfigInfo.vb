' Holds one general configuration record (an Id, a version, an interface type code, a Guardata
' project id, an automatic-send flag and two print-order strings), with DataBaseFieldName giving
' the column name for each property.
Namespace EntityLayer
Public Class CLS_GeneralConfigInfo
    Private m_Id As Integer
    Private m_IdGuardataProject As Integer
    Private m_IsAutomaticSending2Guardata As Boolean
    Private _PrintOrderPrincipal As String
    Private _PrintOrderSecondary As String

    ''' <summary>
    ''' The numbers do not follow declaration order (Excel_1_2 is 6, Xml_3_2 is 5), and TipoInterfaz
    ''' stores them as a plain Integer, so each type is identified by its number rather than its
    ''' position.
    ''' </summary>
    Public Enum InterfaceType
        Excel_1_0 = 1
        Excel_1_1 = 2
        Excel_1_2 = 6
        Texto_1_0 = 3
        Texto_1_1 = 4
        Texto_1_2=7
        Xml_3_2 = 5
    End Enum

    Public Enum eVersion
        ''' <summary>
        ''' Zero makes Nomina1_1 the Version of any new instance until it is set.
        ''' </summary>
        Nomina1_1 = 0
        Nomina1_2 = 1
    End Enum

    Public Property Id As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property

    Public Property Version As eVersion

    ''' <summary>
    ''' Nothing ties this to InterfaceType, so any Integer is accepted.
    ''' </summary>
    Public Property TipoInterfaz As Integer

    Public Property IdGuardataProject As Integer
        Get
            Return m_IdGuardataProject
        End Get
        Set(ByVal value As Integer)
            m_IdGuardataProject = value
        End Set
    End Property

    Public Property IsAutomaticSending2Guardata As Boolean
        Get
            Return m_IsAutomaticSending2Guardata
        End Get
        Set(ByVal value As Boolean)
            m_IsAutomaticSending2Guardata = value
        End Set
    End Property

    Public Property PrintOrderPrincipal As String
        Get
            Return _PrintOrderPrincipal
        End Get
        Set(value As String)
            _PrintOrderPrincipal = value
        End Set
    End Property

    Public Property PrintOrderSecondary() As String
        Get
            Return _PrintOrderSecondary
        End Get
        Set(ByVal value As String)
            _PrintOrderSecondary = value
        End Set
    End Property


    Public Class DataBaseFieldName
        ''' <summary>
        ''' Id maps to the Num_Doc column, not to a column named Id.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Version As String = "Version"
        Public Const TipoInterfaz As String = "TipoInterfaz"
        Public Const IdGuardataProject As String = "IdGuardataProject"
        Public Const IsAutomaticSending2Guardata As String = "IsAutomaticSending2Guardata"
        Public Const PrintOrderPrincipal As String = "PrintOrderPrincipal"
        ''' <summary>
        ''' The constant's text is spelled Secundary, which differs from the property name
        ''' PrintOrderSecondary.
        ''' </summary>
        Public Const PrintOrderSecondary As String = "PrintOrderSecundary"
    End Class
End Class
End Namespace
