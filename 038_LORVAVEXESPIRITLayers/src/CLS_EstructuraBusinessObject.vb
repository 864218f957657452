' Describes database tables in code and asks the data layer to create or update each one. Each
' Get...Structure builder fills a CLS_EstructuraInfo with a table name and an ordered list of
' column definitions. SetBaseStructure then appends five audit columns to that list.
' CheckNominaDataStructures and CheckRelojDataStructures hand each description to
' CheckDataEstructure, which first asks ExistDataStructure whether the table is present and then
' calls CreateStructure or UpdateStructure. The data object sits in the shared field
' m_EstructuraDAO, and each step replaces it with a new instance. Failures are rethrown with the
' failing method's name prefixed to the message.
Imports System.Data.SqlClient

Public Class CLS_EstructuraBusinessObject

    ''' <summary>
    ''' Holds the data object for the current check. CheckDataEstructure and ExistDataStructure each
    ''' replace it with a new instance before use, so nothing carries over from an earlier check.
    ''' </summary>
    Private m_EstructuraDAO As CLS_EstructuraDataObject

    ''' <summary>
    ''' Checks four tables in a fixed order: dbPERcDECUC, then dbTRABACUM2009, dbTRABACUM2010 and
    ''' dbTRABACUM2011. Each call overwrites returnInt, so the value returned is the one for
    ''' dbTRABACUM2011. A failure at any step throws and ends the sequence, so the tables after it
    ''' are not checked.
    ''' </summary>
    Public Function CheckNominaDataStructures() As Integer
        Try
            Dim EstructuraInfo As CLS_EstructuraInfo
            Dim returnInt = 0

            EstructuraInfo = GetTablePercDeducStructure()
            returnInt = CheckDataEstructure(EstructuraInfo)

            ' Each year yields its own table, e.g. 2009 becomes dbTRABACUM2009; another year needs
            ' another pair of lines here.
            EstructuraInfo = GetTableAcumuladosStructure(2009)
            returnInt = CheckDataEstructure(EstructuraInfo)

            EstructuraInfo = GetTableAcumuladosStructure(2010)
            returnInt = CheckDataEstructure(EstructuraInfo)

            EstructuraInfo = GetTableAcumuladosStructure(2011)
            returnInt = CheckDataEstructure(EstructuraInfo)

            Return returnInt

        Catch ex As System.Exception
            ' The inner message is joined to this method's name with no separator. A failure in
            ' the data object therefore arrives as "CheckNominaDataStructures" followed by
            ' "CheckDataEstructure" and then the original text, and only that message text is
            ' carried into the new exception.
            Throw New System.Exception("CheckNominaDataStructures" & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow as CheckNominaDataStructures for a single table, dbTBCHECADAS, returning the data
    ''' object's result for it.
    ''' </summary>
    Public Function CheckRelojDataStructures() As Integer
        Try
            Dim EstructuraInfo As CLS_EstructuraInfo
            Dim returnInt = 0

            EstructuraInfo = GetTableChecadasStructure()
            returnInt = CheckDataEstructure(EstructuraInfo)

            Return returnInt

        Catch ex As System.Exception
            ' Prefixes this method's name in the same way as the other entry point.
            Throw New System.Exception("CheckRelojDataStructures" & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Decides between creating and updating one table. The existence check runs first, then
    ''' exactly one of CreateStructure or UpdateStructure receives the full description, and its
    ''' integer result is returned unchanged.
    ''' </summary>
    Private Function CheckDataEstructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Integer
        Try
            m_EstructuraDAO = New CLS_EstructuraDataObject()
            Dim returnInt As Integer
            ' ExistDataStructure replaces m_EstructuraDAO with its own new instance, so the Create
            ' or Update call below runs on that instance rather than on the one created just
            ' above.
            If Not ExistDataStructure(EstructuraInfo) Then
                ' Reached only when GetDataStructureInfo returned Nothing for this table name.
                returnInt = m_EstructuraDAO.CreateStructure(EstructuraInfo)
            Else
                returnInt = m_EstructuraDAO.UpdateStructure(EstructuraInfo)
            End If

            Return returnInt

        Catch ex As System.Exception
            Throw New System.Exception("CheckDataEstructure" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reports a table as present when the data object returns any CLS_EstructuraInfo for its name.
    ''' Only TableName is passed, so columns are not compared here. It has no handler of its own, so
    ''' an exception reaches the catch in CheckDataEstructure and gets its prefix there.
    ''' </summary>
    Private Function ExistDataStructure(ByVal EstructuraInfo As CLS_EstructuraInfo) As Boolean

        Dim currentEstructura As CLS_EstructuraInfo

        m_EstructuraDAO = New CLS_EstructuraDataObject()
        currentEstructura = m_EstructuraDAO.GetDataStructureInfo(EstructuraInfo.TableName)

        If currentEstructura IsNot Nothing Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Builds the dbTBCHECADAS description: eight own columns in the order added, then the five
    ''' from SetBaseStructure, thirteen in all.
    ''' </summary>
    Private Function GetTableChecadasStructure() As CLS_EstructuraInfo
        Dim EstructuraInfo As New CLS_EstructuraInfo()
        EstructuraInfo.TableName = "dbTBCHECADAS"

        Dim Fieldinfo As New CLS_EstructuraInfo.CLS_FieldInfo()

        ' In every builder here, ID is the only column with IsNull False and IsIdentity True; all
        ' other columns allow nulls and are not identities.
        Fieldinfo.FieldName = "ID"
        Fieldinfo.FieldType = "numeric(18,0)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = False
        Fieldinfo.IsIdentity = True
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "CLAVE_TRABAJADOR"
        Fieldinfo.FieldType = "nvarchar(10)"
        ' Default values are written as SQL text: string literals keep their single quotes, while
        ' numbers and functions such as getdate() are written bare.
        Fieldinfo.DefaultValue = "''"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "fecha"
        Fieldinfo.FieldType = "datetime"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "fecha_entrada"
        Fieldinfo.FieldType = "datetime"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "fecha_salida"
        Fieldinfo.FieldType = "datetime"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        ' Entry and exit times are held as nvarchar(10) text, separate from the datetime columns
        ' above.
        Fieldinfo.FieldName = "hora_entrada"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = "''"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "hora_salida"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = "''"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "secuencia"
        Fieldinfo.FieldType = "numeric(18,0)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        'db_Fields
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function
    ''' <summary>
    ''' Builds the dbPERcDECUC description: seven own columns (ID, two nvarchar(10) keys, cap1 to
    ''' cap4) plus the five base columns, twelve in all. The result is typed Object, so the
    ''' assignment in CheckNominaDataStructures converts it back to CLS_EstructuraInfo at run time.
    ''' </summary>
    Private Function GetTablePercDeducStructure() As Object
        Dim EstructuraInfo As New CLS_EstructuraInfo()
        EstructuraInfo.TableName = "dbPERcDECUC"

        Dim Fieldinfo As New CLS_EstructuraInfo.CLS_FieldInfo()

        Fieldinfo.FieldName = "ID"
        Fieldinfo.FieldType = "numeric(18,0)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = False
        Fieldinfo.IsIdentity = True
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "CLAVE_TRABAJADOR"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "CLAVE_CONCEPTO"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "cap1"
        ' numeric(18,2) stores up to 18 digits, 2 of them after the decimal point, e.g. 1234.56.
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "cap2"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "cap3"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "cap4"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        'db_Fields
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function

    ''' <summary>
    ''' Builds one description per year: 25 own columns plus the five base columns, 30 in all. The
    ''' own columns are ID, anio, two keys, mes_1 to mes_12, bim_1 to bim_6, anual, finiquitos and
    ''' aguinaldo. Like the dbPERcDECUC builder, it is typed Object.
    ''' </summary>
    Private Function GetTableAcumuladosStructure(ByVal Anio As Integer) As Object
        Dim EstructuraInfo As New CLS_EstructuraInfo()
        ' Anio.ToString makes both operands strings, so + concatenates: 2011 gives
        ' "dbTRABACUM2011". The year only names the table; the anio column's default stays "0"
        ' whatever year is passed.
        EstructuraInfo.TableName = "dbTRABACUM" + Anio.ToString

        Dim Fieldinfo As New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "ID"
        Fieldinfo.FieldType = "numeric(18,0)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = False
        Fieldinfo.IsIdentity = True
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "anio"
        Fieldinfo.FieldType = "numeric(18,0)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "CLAVE_TRABAJADOR"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "CLAVE_CONCEPTO"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = ""
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_1"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_2"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_3"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_4"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_5"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_6"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_7"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_8"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_9"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_10"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_11"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "mes_12"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)


        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_1"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_2"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_3"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_4"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_5"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "bim_6"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "anual"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "finiquitos"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "aguinaldo"
        Fieldinfo.FieldType = "numeric(18,2)"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)


        ' Runs after the table's own columns, so the five audit columns come last in Fields, as in
        ' the other two builders.
        SetBaseStructure(EstructuraInfo)

        Return EstructuraInfo
    End Function

    ''' <summary>
    ''' Appends the same five columns to whatever description it receives, so every table built here
    ''' ends with db_DateCreate, db_UserCreate, db_DateModify, db_UserModify and db_Deleted. It does
    ''' not look at Fields first, so calling it twice on one description adds them twice.
    ''' </summary>
    Private Function SetBaseStructure(ByVal EstructuraInfo As CLS_EstructuraInfo)

        Dim Fieldinfo As New CLS_EstructuraInfo.CLS_FieldInfo()

        Fieldinfo.FieldName = "db_DateCreate"
        Fieldinfo.FieldType = "datetime"
        ' getdate() is the SQL Server function for the current date and time, evaluated by the
        ' server when the default applies.
        Fieldinfo.DefaultValue = "getdate()"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "db_UserCreate"
        Fieldinfo.FieldType = "nvarchar(10)"
        ' 'system' is six characters, within the ten allowed by nvarchar(10).
        Fieldinfo.DefaultValue = "'system'"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "db_DateModify"
        Fieldinfo.FieldType = "datetime"
        Fieldinfo.DefaultValue = "getdate()"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "db_UserModify"
        Fieldinfo.FieldType = "nvarchar(10)"
        Fieldinfo.DefaultValue = "'system'"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)

        Fieldinfo = New CLS_EstructuraInfo.CLS_FieldInfo()
        Fieldinfo.FieldName = "db_Deleted"
        Fieldinfo.FieldType = "bit"
        Fieldinfo.DefaultValue = "0"
        Fieldinfo.IsNull = True
        Fieldinfo.IsIdentity = False
        EstructuraInfo.Fields.Add(Fieldinfo)
    End Function


End Class
