' Reads and updates rules in the ReglasConceptosVisor book through SqlHelper with the system
' connection string. FindBy and TruncateTable first get the physical header table for a book name
' through CLS_MAESTRA. GetALL and GetConceptos name the table directly. UpdateEn packs the
' entity's fields into CLS_FieldValues and hands them to Functions.UpdateinBook, keyed by the
' entity's Id.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_ConceptosVisor_DAL
    Public Const BookName As String = "ReglasConceptosVisor"

    ''' <summary>
    ''' Empties the header table of the book named by the argument, which shadows the BookName
    ''' constant, so any book's table can be truncated, not only this one.
    ''' </summary>
    Sub TruncateTable(BookName As String)
        Try
            Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}
            Dim sTabHeader As String = oMaestra.GetHeaderTableName(BookName)
            Dim sSQL As String = String.Format("Truncate table {0}", sTabHeader)
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetStructure:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns every row whose NUM_DOC is positive, reading ReglasConceptosVisor by name rather
    ''' than through the header-table lookup.
    ''' </summary>
    Public Function GetALL() As DataTable
        Dim sSQL As String = "SELECT * FROM ReglasConceptosVisor WHERE NUM_DOC > 0 "
        Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 999)
    End Function

    ''' <summary>
    ''' Builds a filter from whichever entity fields are set; string fields that are null or only
    ''' whitespace are skipped, and so is an Id of zero or less, so an empty entity keeps only the
    ''' NUM_DOC &gt; 0 filter.
    ''' </summary>
    Public Function FindBy(Entity As ReglasConceptosVisor_INFO) As DataTable
        Dim oMaestra As New CLS_MAESTRA With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}
        Dim sTabHeader As String = oMaestra.GetHeaderTableName(BookName)

        Dim o = New ReglasConceptosVisor_INFO
        Dim sSql As String = String.Format("SELECT * FROM {0} ", sTabHeader)
        ' NUM_DOC > 0 is always present so that each optional filter can begin with AND; single
        ' quotes in values are doubled, e.g. Clave A'B becomes 'A''B'.
        sSql += "WHERE "
        ' -- Filtros Abiertos
        sSql += "NUM_DOC > 0 "

        ' -- Filtros Especificos
        If Entity.Clave IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Clave) Then
            sSql += String.Format("AND {0} = '{1}' ", "Clave", Entity.Clave.Replace("'", "''"))
        End If

        If Entity.Concepto IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Concepto) Then
            sSql += String.Format("AND {0} = '{1}' ", "Concepto", Entity.Concepto.Replace("'", "''"))
        End If

        If Entity.Clase IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Entity.Clase) Then
            sSql += String.Format("AND {0} = '{1}' ", "Clase", Entity.Clase.Replace("'", "''"))
        End If

        ' The Id is compared as a quoted literal, e.g. Id 15 adds AND NUM_DOC = '15'.
        If Entity.Id > 0 Then
            sSql += String.Format("AND {0} = '{1}' ", "NUM_DOC", Entity.Id)
        End If
        Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
    End Function

    Public Function Save(Entity As ReglasConceptosVisor_INFO)
        Dim IdRec As Object
        Return IdRec
    End Function

    ''' <summary>
    ''' Sends every listed field as STRING to UpdateinBook with o.Id as the record key, and returns
    ''' UpdateinBook's integer result.
    ''' </summary>
    Public Function UpdateEn(
                      ByVal EntityObject As ReglasConceptosVisor_INFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim o = EntityObject
                Dim DatosGenerales As New System.Collections.Generic.List(Of CLS_FieldValues)

                With EntityObject
                    DatosGenerales.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Concepto", .Concepto, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Activo", .Activo, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Tipo", .Tipo, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Titulo", .Titulo, ModEnums.FieldType.STRING))
                    ' The Padre column is filled from the entity's Branch property.
                    DatosGenerales.Add(New CLS_FieldValues("Padre", .Branch, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("DEPENDENCIAIMPORTE", .DEPENDENCIAIMPORTE, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Clase", .Clase, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Importe", .Importe, ModEnums.FieldType.STRING))

                    DatosGenerales.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen, ModEnums.FieldType.STRING))
                    DatosGenerales.Add(New CLS_FieldValues("Condicion", .Condicion, ModEnums.FieldType.STRING))
                End With

                Return Functions.UpdateinBook(BookName, DatosGenerales, Nothing, o.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' A null entity throws here, and the Catch below wraps it like any other failure,
                ' writing the message to the console before rethrowing.
                Throw New Exception("No recibí el parámetro de Afore.")
            End If
        Catch ex As Exception
            Dim sMsgError As String = String.Format("CLS_AforeDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsgError)
            Throw New Exception(sMsgError)
        End Try
    End Function

    ''' <summary>
    ''' Returns key, condition and class only for rules whose Condicion is not NULL, and applies no
    ''' NUM_DOC filter here.
    ''' </summary>
    Public Function GetConceptos() As DataTable
        Dim sSQL As String = "SELECT CLAVE, Condicion, CLASE FROM ReglasConceptosVisor WHERE NOT Condicion IS NULL"
        Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 999)
    End Function
End Class
End Namespace
