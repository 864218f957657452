' Stores, lists and deletes the parameters of stored procedures kept in dbPROGRAM_PARAMETERS. Save
' is an upsert keyed on procedure Id plus trimmed name. GetEntityObjectsList returns a procedure's
' parameters in Id order; CLS_ProceduresDbBAL.UpdateBaseStoredProcedure reads it to build the
' argument list of the generated procedure. DeleteByProcedure is called by
' CLS_ProceduresDbBAL.Delete before the procedure row itself is removed.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Parámetros de los procedimientos guardados (dbPROGRAM_PARAMETERS).</summary>
    Public Class CLS_ProgramParametersBAL

        ''' <summary>
        ''' The trailing space is needed because callers append "WHERE …" directly to this text.
        ''' </summary>
        Private Const SQL_SELECT As String =
            "SELECT ID, PROCEDURE_ID, NAME, DESCRIPTION, FIELD_TYPE, COMPARATOR, DEFAULT_VALUE, PARAM_TYPE, ENVIRONMENT_VARIABLE, MANDATORY, READ_ONLY FROM dbPROGRAM_PARAMETERS "

        ''' <summary>
        ''' Guarda el parámetro (el del mismo procedimiento y nombre se reemplaza). Regresa el Id del
        ''' procedimiento al que pertenece, el que lee GetEntityObjectsList.
        ''' </summary>
        Public Function Save(ByVal Info As CLS_ProgramParametersInfo) As Integer
            ' The name is trimmed both here and when it is stored, so " @Fecha" and "@Fecha" count
            ' as the same parameter.
            Dim Previo As Object = CLS_Conexion.Escalar("SELECT ID FROM dbPROGRAM_PARAMETERS WHERE PROCEDURE_ID = @PROCEDURE_ID AND NAME = @NAME", "",
                                                        "@PROCEDURE_ID", Info.ProcedureId, "@NAME", If(Info.Name, "").Trim)
            Dim Nuevo As Boolean = Previo Is Nothing OrElse IsDBNull(Previo)
            ' A new parameter takes the current maximum Id plus 1; an existing one keeps its Id.
            Info.Id = If(Nuevo, CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbPROGRAM_PARAMETERS", "")), CInt(Previo))
            ' Booleans are stored as 1 or 0, and null strings as "".
            Dim Parametros As Object() = {"@ID", Info.Id, "@PROCEDURE_ID", Info.ProcedureId, "@NAME", If(Info.Name, "").Trim, "@DESCRIPTION", If(Info.Description, ""),
                                          "@FIELD_TYPE", If(Info.FieldType, ""), "@COMPARATOR", If(Info.Comparator, ""), "@DEFAULT_VALUE", If(Info.DefaultValue, ""),
                                          "@PARAM_TYPE", If(Info.Type, ""), "@ENVIRONMENT_VARIABLE", Info.EnvironmentVariable,
                                          "@MANDATORY", If(Info.Mandatory, 1, 0), "@READ_ONLY", If(Info.Read_Only, 1, 0)}
            If Nuevo Then
                CLS_Conexion.Ejecutar("INSERT INTO dbPROGRAM_PARAMETERS (ID, PROCEDURE_ID, NAME, DESCRIPTION, FIELD_TYPE, COMPARATOR, DEFAULT_VALUE, PARAM_TYPE, ENVIRONMENT_VARIABLE, MANDATORY, READ_ONLY) " &
                                      "VALUES (@ID, @PROCEDURE_ID, @NAME, @DESCRIPTION, @FIELD_TYPE, @COMPARATOR, @DEFAULT_VALUE, @PARAM_TYPE, @ENVIRONMENT_VARIABLE, @MANDATORY, @READ_ONLY)", "", Parametros)
            Else
                ' PROCEDURE_ID and NAME are left unchanged because they are the key that found
                ' this row.
                CLS_Conexion.Ejecutar("UPDATE dbPROGRAM_PARAMETERS SET DESCRIPTION = @DESCRIPTION, FIELD_TYPE = @FIELD_TYPE, COMPARATOR = @COMPARATOR, DEFAULT_VALUE = @DEFAULT_VALUE, " &
                                      "PARAM_TYPE = @PARAM_TYPE, ENVIRONMENT_VARIABLE = @ENVIRONMENT_VARIABLE, MANDATORY = @MANDATORY, READ_ONLY = @READ_ONLY WHERE ID = @ID", "", Parametros)
            End If
            ' Returns the owning procedure's Id, not the parameter's Id; the parameter's Id is
            ' still available in Info.Id.
            Return Info.ProcedureId
        End Function

        ''' <summary>Los parámetros del procedimiento, en el orden en que se dieron de alta.</summary>
        Public Function GetEntityObjectsList(ByVal ProcedureId As Integer) As List(Of CLS_ProgramParametersInfo)
            ' New Ids are always the maximum plus 1, so ordering by ID gives creation order. A
            ' replaced parameter keeps its Id and therefore its position, and this order becomes
            ' the argument order of the generated procedure.
            Dim dt As DataTable = CLS_Conexion.Tabla(SQL_SELECT & "WHERE PROCEDURE_ID = @PROCEDURE_ID ORDER BY ID", "", "@PROCEDURE_ID", ProcedureId)
            Dim Lista As New List(Of CLS_ProgramParametersInfo)
            For Each dr As DataRow In dt.Rows
                ' A DBNull ENVIRONMENT_VARIABLE becomes 0, and a DBNull MANDATORY or READ_ONLY
                ' becomes False.
                Lista.Add(New CLS_ProgramParametersInfo With {
                    .Id = CInt(dr("ID")), .ProcedureId = CInt(dr("PROCEDURE_ID")), .Name = CLS_Template.Texto(dr("NAME")), .Description = CLS_Template.Texto(dr("DESCRIPTION")),
                    .FieldType = CLS_Template.Texto(dr("FIELD_TYPE")), .Comparator = CLS_Template.Texto(dr("COMPARATOR")), .DefaultValue = CLS_Template.Texto(dr("DEFAULT_VALUE")),
                    .Type = CLS_Template.Texto(dr("PARAM_TYPE")), .EnvironmentVariable = If(IsDBNull(dr("ENVIRONMENT_VARIABLE")), 0, CInt(dr("ENVIRONMENT_VARIABLE"))),
                    .Mandatory = Not IsDBNull(dr("MANDATORY")) AndAlso CInt(dr("MANDATORY")) <> 0, .Read_Only = Not IsDBNull(dr("READ_ONLY")) AndAlso CInt(dr("READ_ONLY")) <> 0})
            Next
            Return Lista
        End Function

        ''' <summary>Borra los parámetros del procedimiento.</summary>
        Friend Function DeleteByProcedure(ByVal ProcedureId As Integer) As Integer
            ' Removes every parameter of the procedure at once and returns Ejecutar's result.
            Return CLS_Conexion.Ejecutar("DELETE FROM dbPROGRAM_PARAMETERS WHERE PROCEDURE_ID = @PROCEDURE_ID", "", "@PROCEDURE_ID", ProcedureId)
        End Function

    End Class

End Namespace
