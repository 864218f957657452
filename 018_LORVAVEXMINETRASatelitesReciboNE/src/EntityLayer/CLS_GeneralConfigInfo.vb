' Holds one general configuration record as plain properties, and DataBaseFieldName gives the
' database column string for each one.
Namespace EntityLayer
Public Class CLS_GeneralConfigInfo
    Private m_Id As Integer
    Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(Value As Integer)
            m_Id = Value
        End Set
    End Property
    ''' <summary>
    ''' The constant's name matches the property and its value is the column, so Id maps to Num_Doc.
    ''' </summary>
    Public Class DataBaseFieldName
        Public Const Id = "Num_Doc"
        Public Const Version = "Version"
        Public Const TipoInterfaz = "TipoInterfaz"
        Public Const IdGuardataProject = "IdGuardataProject"
        Public Const IsAutomaticSending2Guardata = "IsAutomaticSending2Guardata"
        Public Const PrintOrderPrincipal = "PrintOrderPrincipal"
        ''' <summary>
        ''' The column is spelled PrintOrderSecundary, unlike the property, so use this constant for
        ''' lookups.
        ''' </summary>
        Public Const PrintOrderSecondary = "PrintOrderSecundary"
    End Class
    Enum eVersion
        Nomina1_2 = 1
    End Enum
    ''' <summary>
    ''' Members are numbered 5 to 7, so stored values are these numbers, not positions.
    ''' </summary>
    Enum InterfaceType
        Xml_3_2 = 5
        Excel_1_2 = 6
        Texto_1_2 = 7
    End Enum
    ''' <summary>
    ''' Until set, Version and TipoInterfaz hold 0, which names no enum member.
    ''' </summary>
    Public Property Version As eVersion

    Public Property TipoInterfaz As InterfaceType

    Dim m_IdGuardataProject As Integer
    Property IdGuardataProject() As Integer
        Get
            Return m_IdGuardataProject
        End Get
        Set(Value As Integer)
            m_IdGuardataProject = Value
        End Set
    End Property
    Dim m_IsAutomaticSending2Guardata As Boolean
    Property IsAutomaticSending2Guardata() As Boolean
        Get
            Return m_IsAutomaticSending2Guardata
        End Get
        Set(Value As Boolean)
            m_IsAutomaticSending2Guardata = Value
        End Set
    End Property

    Public Property PrintOrderPrincipal As String

    Public Property PrintOrderSecondary As String

End Class
End Namespace
