' Reads and maintains the rule rows of the ReglasConceptosVisor book. It offers filtered and
' unfiltered reads, a read of the rows that carry a Condicion, an update of one row by its
' document number, and emptying of a book's physical table. FindBy and TruncateTable resolve the
' physical table through CLS_MAESTRA.GetHeaderTableName. GetALL and GetConceptos query the
' ReglasConceptosVisor table by name directly. The full and filtered reads skip rows whose NUM_DOC
' is not positive.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_ConceptosVisor_DAL
    Public Const BookName As String = "ReglasConceptosVisor"
    ''' <summary>
    ''' The parameter shadows the BookName constant, so the header table of whichever book name is
    ''' passed is emptied; TRUNCATE removes every row and takes no WHERE clause.
    ''' </summary>
    Public Sub TruncateTable(ByVal BookName As String)
        Try
            Dim tablename As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
            SqlHelper.ExecuteNonQuery(String.Format("Truncate table {0}", tablename), CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetStructure:{0}", ex.Message))
        End Try
    End Sub
    Public Function GetALL() As DataTable
        Return SqlHelper.ExecuteDatatable(String.Concat("SELECT * FROM ", "ReglasConceptosVisor", " WHERE NUM_DOC > 0 "), CONFIG.SystemConnectionString, 999)
    End Function

    ' DESCRIPTION : Obtiene los datos de ReglasConceptosVisor basandose en los filtros
    ' PARAMETERS  : Entity
    ' RETURNS     : DataTable
    Public Function FindBy(Entity As ReglasConceptosVisor_INFO) As DataTable
        ' Resolves the book's physical header table name, since the book name itself is not used
        ' as the table in this query.
        Dim TableName As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}.GetHeaderTableName(BookName)
        Dim Entitye As New ReglasConceptosVisor_INFO
        Dim sbSelect As String = String.Format("SELECT * FROM {0} ", TableName)
        sbSelect += "WHERE "
        sbSelect += "NUM_DOC > 0 "

        ' Each text filter is added only when non-blank, and single quotes are doubled to keep the
        ' value inside its SQL literal; for example, a Clave of O'X becomes AND Clave = 'O''X'.
        If Entity.Clave IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Clave) Then
            sbSelect += String.Format("AND {0} = '{1}' ", "Clave", Entity.Clave.Replace("'", "''"))
        End If
        If Entity.Concepto IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Concepto) Then
            sbSelect += String.Format("AND {0} = '{1}' ", "Concepto", Entity.Concepto.Replace("'", "''"))
        End If
        If Entity.Clase IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Clase) Then
            sbSelect += String.Format("AND {0} = '{1}' ", "Clase", Entity.Clase.Replace("'", "''"))
        End If
        ' The Id filter applies only when positive, so an entity with Id 0 matches every row with
        ' NUM_DOC > 0 that the text filters allow.
        If Entity.Id > 0 Then
            sbSelect += String.Format("AND {0} = '{1}' ", "NUM_DOC", Entity.Id)
        End If

        Return SqlHelper.ExecuteDatatable(sbSelect, CONFIG.SystemConnectionString, 9999)
    End Function
    Public Function Save(Entity As ReglasConceptosVisor_INFO)
    End Function
    ''' <summary>
    ''' Builds column/value pairs from the entity and passes them to Functions.UpdateinBook keyed by
    ''' the entity's Id, returning that call's result. A Nothing entity reaches the throw below, and
    ''' any failure is written to the console and rethrown as a plain Exception with a prefixed
    ''' message.
    ''' </summary>
    Public Function UpdateEn(ByVal EntityObject As ReglasConceptosVisor_INFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim regimen As ReglasConceptosVisor_INFO = EntityObject
                Dim rfi_values As New List(Of CLS_FieldValues)
                With EntityObject
                    rfi_values.Add(New CLS_FieldValues("Clave", .Clave))
                    rfi_values.Add(New CLS_FieldValues("Concepto", .Concepto))
                    rfi_values.Add(New CLS_FieldValues("Activo", .Activo))
                    rfi_values.Add(New CLS_FieldValues("Tipo", .Tipo))
                    rfi_values.Add(New CLS_FieldValues("Titulo", .Titulo))
                    ' The entity's Branch value is stored in the Padre column.
                    rfi_values.Add(New CLS_FieldValues("Padre", .Branch))
                    rfi_values.Add(New CLS_FieldValues("DEPENDENCIAIMPORTE", .DEPENDENCIAIMPORTE))
                    rfi_values.Add(New CLS_FieldValues("Clase", .Clase))
                    rfi_values.Add(New CLS_FieldValues("Importe", .Importe))
                    rfi_values.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen))
                    rfi_values.Add(New CLS_FieldValues("Condicion", .Condicion))
                End With
                Return Functions.UpdateinBook(BookName, rfi_values, Nothing, regimen.Id, CONFIG.SystemConnectionString)
            End If
            Throw New Exception("No recibí el parámetro de Afore.")
        Catch ex As Exception
            Dim errorMessage As String = String.Format("CLS_AforeDAL.Insert: {0}", ex.Message)
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
    End Function
    ''' <summary>
    ''' Returns only CLAVE, Condicion and CLASE for rows with a non-null Condicion; no NUM_DOC
    ''' filter applies here.
    ''' </summary>
    Public Function GetConceptos() As DataTable
        Return SqlHelper.ExecuteDatatable("SELECT CLAVE, Condicion, CLASE FROM ReglasConceptosVisor WHERE NOT Condicion IS NULL", CONFIG.SystemConnectionString, 999)
    End Function
End Class
End Namespace
