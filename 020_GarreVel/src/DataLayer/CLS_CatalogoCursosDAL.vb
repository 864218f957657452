' Reads, inserts and updates a course catalog record made of one header row and any number of
' detail rows, mapping between CLS_CatalogoCursosInfo and the generic book tables. GetEntityObject
' reads the header by document number, then reads the detail rows into the entity's Detalle list.
' Insert and Update flatten the entity into field/value lists and hand them to the Functions book
' routines. All three methods use the same column codes, so a column that is added or renamed must
' be changed in all three places. Every failure is rethrown as a plain Exception whose message
' starts with the class and method name.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer

    Public Class CLS_CatalogoCursosDAL

        ''' <summary>
        ''' Book name passed to the Functions helpers. The header and detail table names are looked
        ''' up from it on each call, so reads and writes go to whichever tables that lookup returns
        ''' for this name.
        ''' </summary>
        Public Const BookName As String = "Catalogo Cursos"
        Public Const SubSetName As String = "SubSet-Catalogo Cursos"
        Public Const HeaderTableName As String = "dbENC171"
        Public Const DetailTableName As String = "dbDET171"


        ''' <summary>
        ''' Returns a new entity even when no header row matches Id. In that case its properties
        ''' keep their defaults, and the detail query still runs and fills Detalle from any matching
        ''' rows.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_CatalogoCursosInfo
            Try
                Dim HeadTable = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim DetTable = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so formatting it straight into the SQL can only insert a
                ' number. The table name comes from the lookup above.
                Dim str = String.Format("Select * from {0} where num_doc = {1}", HeadTable, Id)
                Dim record As DataTable = SqlHelper.ExecuteDatatable(str, CONFIG.SystemConnectionString)

                Dim rVal As New CLS_CatalogoCursosInfo
                ' Only the first row is read if the query returns several. IIf evaluates both of
                ' its branches, so each column is indexed even when it is null. A null column
                ' becomes an empty string, which the property's type then has to accept.
                If (Not record Is Nothing AndAlso record.Rows.Count > 0) Then
                    rVal.Id = IIf(IsDBNull(record.Rows(0)("Num_Doc")), "", record.Rows(0)("Num_Doc"))
                    rVal.ClaveCurso = IIf(IsDBNull(record.Rows(0)("cve222")), "", record.Rows(0)("cve222"))
                    rVal.Descripcion = IIf(IsDBNull(record.Rows(0)("txt427")), "", record.Rows(0)("txt427"))
                    rVal.TipoCurso = IIf(IsDBNull(record.Rows(0)("txt428")), "", record.Rows(0)("txt428"))
                    rVal.Obligatorio = IIf(IsDBNull(record.Rows(0)("txt429")), "", record.Rows(0)("txt429"))
                    rVal.Puesto = IIf(IsDBNull(record.Rows(0)("cve223")), "", record.Rows(0)("cve223"))
                    rVal.Requisitos = IIf(IsDBNull(record.Rows(0)("txt430")), "", record.Rows(0)("txt430"))
                    rVal.ValorCurricular = IIf(IsDBNull(record.Rows(0)("txt431")), "", record.Rows(0)("txt431"))
                    ' The num columns also map null to an empty string, not to zero.
                    rVal.CupoMinimo = IIf(IsDBNull(record.Rows(0)("num223")), "", record.Rows(0)("num223"))
                    rVal.CupoMaximo = IIf(IsDBNull(record.Rows(0)("num224")), "", record.Rows(0)("num224"))
                    rVal.Objetivo = IIf(IsDBNull(record.Rows(0)("txt432")), "", record.Rows(0)("txt432"))
                    rVal.Dirigidoa = IIf(IsDBNull(record.Rows(0)("txt433")), "", record.Rows(0)("txt433"))
                    rVal.Temario = IIf(IsDBNull(record.Rows(0)("txt434")), "", record.Rows(0)("txt434"))
                    rVal.RecursosNecesarios = IIf(IsDBNull(record.Rows(0)("num241")), "", record.Rows(0)("num241"))
                    rVal.Conocimientos = IIf(IsDBNull(record.Rows(0)("num233")), "", record.Rows(0)("num233"))

                End If

                ' The num_doc>0 test means an Id of zero or below returns no details. For Id = 0
                ' the header query still runs with num_doc = 0, but Detalle stays empty.
                str = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetTable, Id)
                record = SqlHelper.ExecuteDatatable(str, CONFIG.SystemConnectionString)
                Dim recordListDet As New List(Of CLS_CatalogoCursosDETInfo)
                If (Not record Is Nothing AndAlso record.Rows.Count > 0) Then
                    For Each rowD As DataRow In record.Rows
                        Dim detail As New CLS_CatalogoCursosDETInfo
                        ' Unlike in the header, null detail columns become 0 rather than an empty
                        ' string.
                        detail.Departamento = IIf(IsDBNull(rowD("cve224")), 0, rowD("cve224"))
                        detail.Requerido = IIf(IsDBNull(rowD("txt435")), 0, rowD("txt435"))

                        ' Rows are added to rVal.Detalle in the order the query returns them.
                        rVal.Detalle.Add(detail)
                    Next
                End If

                Return rVal
            Catch ex As Exception
                ' The new exception keeps only the message, so the original exception type and
                ' stack trace do not reach the caller. The text is also written to the console.
                Dim msg As String = String.Format("CLS_CatalogoCursosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds one header field list and one list per detail item, then lets
        ''' Functions.InsertinBook write them and returns its integer result.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_CatalogoCursosInfo) As Integer
            Try
                If (Not EntityObject Is Nothing) Then
                    Dim Entity = EntityObject

                    'Creamos los campos del encabezado
                    Dim CamposEnc As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Column codes and FieldType tags here must match Update and the reads in
                        ' GetEntityObject. cve columns are sent as STR, txt columns as TXT and num
                        ' columns as NUM.
                        CamposEnc.Add(New CLS_FieldValues("cve222", .ClaveCurso, FieldType.STR))
                        CamposEnc.Add(New CLS_FieldValues("txt427", .Descripcion, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt428", .TipoCurso, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt429", .Obligatorio, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("cve223", .Puesto, FieldType.STR))
                        CamposEnc.Add(New CLS_FieldValues("txt430", .Requisitos, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt431", .ValorCurricular, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("num223", .CupoMinimo, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("num224", .CupoMaximo, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("txt432", .Objetivo, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt433", .Dirigidoa, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt434", .Temario, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("num241", .RecursosNecesarios, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("num233", .Conocimientos, FieldType.NUM))

                    End With

                    Dim CamposDet As New List(Of List(Of CLS_FieldValues))

                    ' Each detail becomes its own inner list, keeping the Detalle order. An empty
                    ' Detalle sends an empty outer list.
                    For Each Detalle In EntityObject.Detalle
                        Dim ListCampos As New List(Of CLS_FieldValues)
                        With Detalle
                            ListCampos.Add(New CLS_FieldValues("cve224", .Departamento, FieldType.STR))
                            ListCampos.Add(New CLS_FieldValues("txt435", .Requerido, FieldType.TXT))

                        End With
                        CamposDet.Add(ListCampos)
                    Next

                    Return Functions.InsertinBook(BookName, CamposEnc, CamposDet, CONFIG.SystemConnectionString)
                Else
                    ' This is thrown inside the Try, so the caller receives it re-wrapped as
                    ' "CLS_CatalogoCursosDAL.Insert: " followed by this message.
                    Throw New Exception("No recibí un parámetro valido para CatalogoCursos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoCursosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same field lists as Insert, but the target document is chosen by Entity.Id. How
        ''' existing detail rows are treated is left to Functions.UpdateinBook.
        ''' </summary>
        Public Function Update(EntityObject As CLS_CatalogoCursosInfo) As Integer
            Try
                If (Not EntityObject Is Nothing) Then
                    Dim Entity = EntityObject

                    'Creamos los campos del encabezado
                    Dim CamposEnc As New List(Of CLS_FieldValues)
                    With EntityObject
                        CamposEnc.Add(New CLS_FieldValues("cve222", .ClaveCurso, FieldType.STR))
                        CamposEnc.Add(New CLS_FieldValues("txt427", .Descripcion, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt428", .TipoCurso, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt429", .Obligatorio, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("cve223", .Puesto, FieldType.STR))
                        CamposEnc.Add(New CLS_FieldValues("txt430", .Requisitos, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt431", .ValorCurricular, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("num223", .CupoMinimo, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("num224", .CupoMaximo, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("txt432", .Objetivo, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt433", .Dirigidoa, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("txt434", .Temario, FieldType.TXT))
                        CamposEnc.Add(New CLS_FieldValues("num241", .RecursosNecesarios, FieldType.NUM))
                        CamposEnc.Add(New CLS_FieldValues("num233", .Conocimientos, FieldType.NUM))
                    End With

                    Dim CamposDet As New List(Of List(Of CLS_FieldValues))

                    For Each Detalle In EntityObject.Detalle
                        Dim ListCampos As New List(Of CLS_FieldValues)
                        With Detalle
                            ListCampos.Add(New CLS_FieldValues("cve224", .Departamento, FieldType.STR))
                            ListCampos.Add(New CLS_FieldValues("txt435", .Requerido, FieldType.TXT))
                        End With
                        CamposDet.Add(ListCampos)
                    Next

                    ' Entity.Id must name the existing document, since it is the only key passed.
                    ' The integer result is returned unchanged.
                    Return Functions.UpdateinBook(BookName, CamposEnc, CamposDet, Entity.Id, CONFIG.SystemConnectionString)
                Else
                    ' As in Insert, a Nothing entity is reported through the catch, here with the
                    ' Update prefix.
                    Throw New Exception("No recibí un parámetro valido para CatalogoCursos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoCursosDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


    End Class

End Namespace
