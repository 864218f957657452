Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation
Imports GarreVel.EntityObjects

Namespace DataLayer

   ''' <summary>
   ''' Data access for the inflation index and surcharge book. This book has header fields only, so
   ''' every write passes Nothing as its detail list.
   ''' </summary>
   Public Class CLS_INPCRecargosDAL

      Public Const BookName As String = "INPC y Recargos"
      Public Const SubSetName As String = "SubSet-INPC y Recargos"
      Public Const HeaderTableName As String = "dbENC116"
      Public Const DetailTableName As String = "dbDET116"

      ''' <summary>
      ''' Reads one document by its number. When no row matches, an empty entity with default
      ''' property values comes back rather than Nothing, so a null check cannot detect a missing
      ''' document.
      ''' </summary>
      Public Function GetEntityObject(ByVal Id As Integer) As CLS_INPCRecargosInfo
         Try
            '--------------------------------------------------------------------------------------
            ' Cuando se requiere tener acceso a los datos de un documento que se esta editando 
            ' se interactua con los datos de las tablas, que contienen un renglon por documento,
            ' pero sin los elementos del detalle
            ' Un caso tipico de acceso es en la construccion de reportes.
            ' Si la aplicacion que se desarrollo en su origen, utilizaba una relacion rigida que
            ' podia ser Uno a Uno o Uno a muchos, rara vez Muchos a Muchos
            ' con este metodo de lectura de encabezado, se facilita la extraccion de informacion
            ' para ciertos casos de reportes.
            '
            ' Cuando existe una relacion Muchos a Muchos es recomendable no usar este metodo
            ' y buscar como alternativa el uso de la Vista Logica que encapsule ambas tablas
            '--------------------------------------------------------------------------------------
            Dim ts As String = eBOOK.DataLayer.Functions.GetHeaderTableName(Me.BookName, [GLOBAL].CONFIG.SystemConnectionString)
            '
            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", ts, Id), [GLOBAL].CONFIG.SystemConnectionString)
            ' Created before the result is checked, so the no-rows case still returns an object.
            Dim CLS_INPCRecargosInfo As New EntityObjects.CLS_INPCRecargosInfo()

            ' Only the first row is mapped. Any further rows with the same number are ignored.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

               ' IIf evaluates both branches, so the column is read even when it holds DBNull.
               ' Reading DBNull does not throw, and the value is discarded.
               CLS_INPCRecargosInfo.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
               CLS_INPCRecargosInfo.Clave = IIf(IsDBNull(dt.Rows(0)("cve160")), "", dt.Rows(0)("cve160"))
               CLS_INPCRecargosInfo.Ano = IIf(IsDBNull(dt.Rows(0)("num118")), "", dt.Rows(0)("num118"))
               CLS_INPCRecargosInfo.Mes = IIf(IsDBNull(dt.Rows(0)("num115")), "", dt.Rows(0)("num115"))
               CLS_INPCRecargosInfo.Indice = IIf(IsDBNull(dt.Rows(0)("num116")), "", dt.Rows(0)("num116"))
               CLS_INPCRecargosInfo.Recargos = IIf(IsDBNull(dt.Rows(0)("num117")), "", dt.Rows(0)("num117"))

            End If
            Return CLS_INPCRecargosInfo

         Catch ex As Exception
            ' Every failure, including the query and the property conversions, reaches callers as
            ' a new Exception whose message starts with the class and method name. For example:
            ' "CLS_INPCRecargosDAL.GetEntityObject: " followed by the original message.
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

      ''' <summary>
      ''' Writes a new document with the five header fields. The integer returned is whatever
      ''' InsertinBook returns.
      ''' </summary>
      Public Function Insert(ByVal EntityObject As EntityObjects.CLS_INPCRecargosInfo) As Integer
         Try
            If (EntityObject IsNot Nothing) Then
               '--------------------------------------------------------------------------------------
               ' Para guardar un documento completo del libro, se necesita guardar su encabezado y
               ' todos los renglones de sus detalles
               ' se requiere primero una lista de datos para el encabezado
               ' cada  campo registrado en la lista se inserta en la tabla del libro
               '--------------------------------------------------------------------------------------
               Dim head_fvl As New List(Of Common.DataLayer.CLS_FieldValues)
               With EntityObject
                  ' -------------------------------------------------------------
                  'se crea la lista con los campos del encabezado de este libro
                  ' -------------------------------------------------------------
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve160", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  ' CStr formats with the current thread culture. Under a culture that uses a
                  ' comma as the decimal separator, an index of 1.5 is sent as "1,5".
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num118", CStr(.Ano), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num115", CStr(.Mes), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num116", CStr(.Indice), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num117", CStr(.Recargos), eBOOK.DataLayer.ModEnums.FieldType.tNumber))

               End With
               '-----------------------------------------
               ' Se manda a insertar en la base de datos
               '-----------------------------------------
               Return eBOOK.DataLayer.Functions.InsertinBook(Me.BookName, head_fvl, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
            Else
               ' This is thrown inside the Try, so the catch below wraps it again. The caller sees
               ' "CLS_INPCRecargosDAL.Insert: " before this text.
               Throw New Exception("No recibí el parámetro de INPC Recargos.")
            End If
         Catch ex As Exception
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

      ''' <summary>
      ''' Rewrites the header of the document whose number is EntityObject.Id. The field list
      ''' matches Insert field for field, so a field added to one list has to be added to the other.
      ''' </summary>
      Public Function Update(ByVal EntityObject As EntityObjects.CLS_INPCRecargosInfo) As Integer
         Try
            If (EntityObject IsNot Nothing) Then
               '--------------------------------------------------------------------------------------
               ' Para guardar un documento completo del libro, se necesita guardar su encabezado y
               ' todos los renglones de sus detalles
               ' se requiere primero una lista de datos para el encabezado
               ' cada  campo registrado en la lista se inserta en la tabla del libro
               '--------------------------------------------------------------------------------------
               Dim head_fvl As New List(Of Common.DataLayer.CLS_FieldValues)
               With EntityObject
                  ' -------------------------------------------------------------
                  'se crea la lista con los campos del encabezado de este libro
                  ' -------------------------------------------------------------
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve160", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num118", CStr(.Ano), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num115", CStr(.Mes), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num116", CStr(.Indice), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num117", CStr(.Recargos), eBOOK.DataLayer.ModEnums.FieldType.tNumber))
               End With
               '-----------------------------------------
               ' Se manda a actualizar en la base de datos
               '-----------------------------------------
               Return eBOOK.DataLayer.Functions.UpdateinBook(Me.BookName, head_fvl, Nothing, EntityObject.Id, [GLOBAL].CONFIG.SystemConnectionString)
            Else
               Throw New Exception("No recibí el parámetro de INPC Recargos.")
            End If
         Catch ex As Exception
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

   End Class
End Namespace
