' Describes a table by name and an ordered list of column descriptions, each a nested
' CLS_FieldInfo with a name, a type string, a default value string and three flags. The list is
' created once per instance and handed out by reference. Callers therefore add, remove or edit
' columns directly on what Fields returns.
Imports System.Collections.Generic

Public Class CLS_EstructuraInfo

    Private m_tableName As String = ""
    ''' <summary>
    ''' Every instance starts with its own empty list, so Fields is never Nothing unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private m_FIELDS As New List(Of CLS_FieldInfo)

    Public Class CLS_FieldInfo

        Private m_ID As Integer = 0
        Private m_fieldName As String = ""
        Private m_fieldType As String = ""
        Private m_default As String = ""
        ''' <summary>
        ''' Nullability is stored here but exposed through the property IsNull; a new field starts
        ''' as nullable.
        ''' </summary>
        Private m_allowNull As Boolean = True
        Private m_isIdentity As Boolean = False
        ''' <summary>
        ''' IsNuevo starts True for every newly created field, and nothing in this class clears it.
        ''' </summary>
        Private m_isNew As Boolean = True
        Public Property FieldName() As String
            Get
                Return m_fieldName
            End Get
            Set(ByVal Value As String)
                m_fieldName = Value
            End Set
        End Property
        Public Property FieldType() As String
            Get
                Return m_fieldType
            End Get
            Set(ByVal Value As String)
                m_fieldType = Value
            End Set
        End Property
        Public Property DefaultValue() As String
            Get
                Return m_default
            End Get
            Set(ByVal Value As String)
                m_default = Value
            End Set
        End Property
        Public Property IsNull() As Boolean
            Get
                Return m_allowNull
            End Get
            Set(ByVal Value As Boolean)
                m_allowNull = Value
            End Set
        End Property
        Public Property IsIdentity() As Boolean
            Get
                Return m_isIdentity
            End Get
            Set(ByVal Value As Boolean)
                m_isIdentity = Value
            End Set
        End Property
        Public Property IsNuevo() As Boolean
            Get
                Return m_isNew
            End Get
            Set(ByVal Value As Boolean)
                m_isNew = Value
            End Set
        End Property
    End Class


    Public Property TableName() As String
        Get
            Return m_tableName
        End Get
        Set(ByVal Value As String)
            m_tableName = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the live list, not a copy. The setter replaces the reference, so other
    ''' holders of the old list no longer see the structure's changes.
    ''' </summary>
    Public Property Fields() As List(Of CLS_FieldInfo)
        Get
            Return m_FIELDS
        End Get
        Set(ByVal Value As List(Of CLS_FieldInfo))
            m_FIELDS = Value
        End Set
    End Property

End Class
