' Reads, inserts and updates one record of the "Conf. de Cal. ISPT" book, mapping entity
' properties to the book's generic cve, num and txt columns. GetEntityObject finds the physical
' header table at run time and selects the row whose num_doc matches the Id. Insert and Update
' each build a list of column, value and type triples and pass it to the eBOOK insert or update
' helper under BookName. The same nineteen column-to-property pairs appear in all three methods,
' so a column that is added or renamed must be changed in each of them. Every method writes any
' failure to the console and throws a new Exception whose message is prefixed with the class and
' method name.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace DataLayer
    Public Class CLS_ConfCalISPTDAL


#Region "CONSTANTES"
        ''' <summary>
        ''' Key passed to GetHeaderTableName, InsertinBook and UpdateinBook, so reads and writes
        ''' both reach the book through this name.
        ''' </summary>
        Public Const BookName As String = "Conf. de Cal. ISPT"
        Public Const SubSetName As String = "SubSet-Conf. de Cal. ISPT"
        ''' <summary>
        ''' The read path does not use this constant; it asks Functions.GetHeaderTableName for the
        ''' table by BookName.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC48"
        Public Const DetailTableName As String = "dbDET48"
#End Region

        ''' <summary>
        ''' Always returns a new entity object. When no row matches Id, the properties keep their
        ''' defaults instead of the method returning Nothing. Only the first returned row is mapped.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ConfCalISPTInfo
            Try
                ' The header table name is looked up from BookName through the system connection
                ' each time the method is called.
                Dim vsTableH As String = Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted text is digits only. For example, Id 15 gives
                ' "Select * from <table> where num_doc = 15".
                Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", vsTableH, Id)
                Dim dtProps As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim EntityObject = New EntityObjects.CLS_ConfCalISPTInfo

                ' A Nothing result or zero rows skips the whole mapping, leaving the entity at its
                ' defaults.
                If dtProps IsNot Nothing AndAlso dtProps.Rows.Count > 0 Then

                    ' IIf evaluates both of its arguments before choosing, so the column is read
                    ' even when it is DBNull. A DBNull column is assigned an empty string, and a
                    ' non-null column is assigned the value as stored.
                    EntityObject.Id = IIf(IsDBNull(dtProps.Rows(0)("Num_Doc")), "", dtProps.Rows(0)("Num_Doc"))

                    EntityObject.CalculoAnual = IIf(IsDBNull(dtProps.Rows(0)("cve81")), "", dtProps.Rows(0)("cve81"))

                    EntityObject.TipoDeCalculo = IIf(IsDBNull(dtProps.Rows(0)("cve82")), "", dtProps.Rows(0)("cve82"))

                    ' num52 and num53 are the two columns that Insert and Update send as
                    ' eftNumeric. Every other column in the list is sent as eftString or eftText.
                    EntityObject.DiasPProporcion = IIf(IsDBNull(dtProps.Rows(0)("num52")), "", dtProps.Rows(0)("num52"))

                    EntityObject.DiasMinAjAnual = IIf(IsDBNull(dtProps.Rows(0)("num53")), "", dtProps.Rows(0)("num53"))

                    EntityObject.ConfCalc113141 = IIf(IsDBNull(dtProps.Rows(0)("txt70")), "", dtProps.Rows(0)("txt70"))

                    EntityObject.ConfCalculo86 = IIf(IsDBNull(dtProps.Rows(0)("txt71")), "", dtProps.Rows(0)("txt71"))

                    EntityObject.ConfCalculo79 = IIf(IsDBNull(dtProps.Rows(0)("txt72")), "", dtProps.Rows(0)("txt72"))

                    EntityObject.SumarDiasAcum = IIf(IsDBNull(dtProps.Rows(0)("cve83")), "", dtProps.Rows(0)("cve83"))

                    EntityObject.AusentismoSGoce = IIf(IsDBNull(dtProps.Rows(0)("cve84")), "", dtProps.Rows(0)("cve84"))

                    EntityObject.ConcPerGrab86 = IIf(IsDBNull(dtProps.Rows(0)("cve85")), "", dtProps.Rows(0)("cve85"))

                    EntityObject.ConcAcumImp86 = IIf(IsDBNull(dtProps.Rows(0)("cve86")), "", dtProps.Rows(0)("cve86"))

                    EntityObject.ConcPerGrab79 = IIf(IsDBNull(dtProps.Rows(0)("cve87")), "", dtProps.Rows(0)("cve87"))

                    EntityObject.ConcAcumImp79 = IIf(IsDBNull(dtProps.Rows(0)("cve88")), "", dtProps.Rows(0)("cve88"))

                    ' txt173 through txt178 are read in the same order that Insert and Update list
                    ' them.
                    EntityObject.ISPT1erSemestre = IIf(IsDBNull(dtProps.Rows(0)("txt173")), "", dtProps.Rows(0)("txt173"))

                    EntityObject.ISPT2doSemestre = IIf(IsDBNull(dtProps.Rows(0)("txt174")), "", dtProps.Rows(0)("txt174"))

                    EntityObject.Cas1erSemestre = IIf(IsDBNull(dtProps.Rows(0)("txt175")), "", dtProps.Rows(0)("txt175"))

                    EntityObject.Cas2doSemestre = IIf(IsDBNull(dtProps.Rows(0)("txt176")), "", dtProps.Rows(0)("txt176"))

                    EntityObject.ISPTAnual = IIf(IsDBNull(dtProps.Rows(0)("txt177")), "", dtProps.Rows(0)("txt177"))

                    EntityObject.CasAnual = IIf(IsDBNull(dtProps.Rows(0)("txt178")), "", dtProps.Rows(0)("txt178"))

                End If
                ' The entity is returned here even if no row matched, with Id left at its default.
                Return EntityObject
            Catch ex As Exception
                ' Only the message of the caught exception is carried into the new one. For
                ' example, a failed query surfaces as "CLS_ConfCalISPTDAL.GetEntityObject: "
                ' followed by the original message.
                Dim sMessage As String = String.Format("CLS_ConfCalISPTDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns. Id is not included in the field list, so the
        ''' entity's Id plays no part in the insert.
        ''' </summary>
        Public Function Insert(EntityObject As EntityObjects.CLS_ConfCalISPTInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim oValuesList As New List(Of Common.DataLayer.CLS_FieldValues)
                        ' The dot members below bind to this inner With, which names the same
                        ' object as the outer one.
                        With EntityObject

                            ' Each entry pairs a column with a property and a field type that
                            ' tells the helper how to treat the value. The list matches the one in
                            ' Update entry for entry, and the columns are the same nineteen that
                            ' GetEntityObject reads.
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve81", .CalculoAnual, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve82", .TipoDeCalculo, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("num52", .DiasPProporcion, ModEnums.FieldType.eftNumeric))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("num53", .DiasMinAjAnual, ModEnums.FieldType.eftNumeric))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt70", .ConfCalc113141, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt71", .ConfCalculo86, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt72", .ConfCalculo79, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve83", .SumarDiasAcum, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve84", .AusentismoSGoce, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve85", .ConcPerGrab86, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve86", .ConcAcumImp86, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve87", .ConcPerGrab79, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve88", .ConcAcumImp79, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt173", .ISPT1erSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt174", .ISPT2doSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt175", .Cas1erSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt176", .Cas2doSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt177", .ISPTAnual, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt178", .CasAnual, ModEnums.FieldType.eftText))

                        End With

                        ' The third argument is Nothing here, as it is in Update, and the helper's
                        ' result is returned unchanged.
                        Return eBOOK.DataLayer.Functions.InsertinBook(
                            BookName,
                            oValuesList,
                            Nothing,
                            PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    End With
                Else
                    ' This exception is caught by the Catch below and rewrapped, so the caller
                    ' sees "CLS_ConfCalISPT DAL.Insert: " followed by this text.
                    Throw New Exception("No recibí un parámetro valido para insertar a ConfCalISPT.")
                End If
            Catch ex As Exception
                Dim sMessage As String = String.Format("CLS_ConfCalISPTDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function

        ''' <summary>
        ''' Writes the same nineteen fields as Insert to the record chosen by the entity's Id.
        ''' Because GetEntityObject fills Id from Num_Doc, an entity that is loaded, edited and
        ''' passed here updates the row it came from. Returns whatever UpdateinBook returns.
        ''' </summary>
        Public Function Update(EntityObject As EntityObjects.CLS_ConfCalISPTInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim oValuesList As New List(Of Common.DataLayer.CLS_FieldValues)
                        ' As in Insert, the dot members bind to this inner With on the same
                        ' object.
                        With EntityObject

                            ' Keep this list identical to the one in Insert, so that an inserted
                            ' record and an updated record carry the same columns and types.
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve81", .CalculoAnual, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve82", .TipoDeCalculo, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("num52", .DiasPProporcion, ModEnums.FieldType.eftNumeric))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("num53", .DiasMinAjAnual, ModEnums.FieldType.eftNumeric))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt70", .ConfCalc113141, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt71", .ConfCalculo86, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt72", .ConfCalculo79, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve83", .SumarDiasAcum, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve84", .AusentismoSGoce, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve85", .ConcPerGrab86, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve86", .ConcAcumImp86, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve87", .ConcPerGrab79, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("cve88", .ConcAcumImp79, ModEnums.FieldType.eftString))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt173", .ISPT1erSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt174", .ISPT2doSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt175", .Cas1erSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt176", .Cas2doSemestre, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt177", .ISPTAnual, ModEnums.FieldType.eftText))
                            oValuesList.Add(New Common.DataLayer.CLS_FieldValues("txt178", .CasAnual, ModEnums.FieldType.eftText))

                        End With

                        ' Id is passed separately from the field list, which does not contain it.
                        ' The record to change is picked by Id, and its own Id column is not
                        ' rewritten.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(
                            BookName,
                            oValuesList,
                            Nothing,
                            .Id,
                            PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                    End With
                Else
                    ' A Nothing entity reaches the Catch below, so the caller sees the message
                    ' prefixed with "CLS_ConfCalISPTDAL.Update: ".
                    Throw New Exception("No recibí un parámetro valido para actualizar ConfCalISPT.")
                End If
            Catch ex As Exception
                ' Any failure in building the list or in UpdateinBook is reported with the method
                ' name prefixed.
                Dim sMessage As String = String.Format("CLS_ConfCalISPTDAL.Update: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function

    End Class
End Namespace
