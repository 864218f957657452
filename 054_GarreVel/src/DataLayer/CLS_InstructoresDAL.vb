Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation
Imports GarreVel.EntityObjects

Namespace DataLayer

   ''' <summary>
   ''' Data access for the instructors book, whose documents hold a header row plus detail rows.
   ''' </summary>
   Public Class CLS_InstructoresDAL

      Public Const BookName As String = "instructores"
      Public Const SubSetName As String = "SubSet-instructores"
      Public Const HeaderTableName As String = "dbENC35"
      Public Const DetailTableName As String = "dbDET35"

      ''' <summary>
      ''' Reads the header and all detail rows of one document. A missing header yields an empty
      ''' entity, not Nothing.
      ''' </summary>
      Public Function GetEntityObject(ByVal Id As Integer) As CLS_InstructoresInfo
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
            ' Resolved before either query runs, so the detail read below does not depend on the
            ' header being found.
            Dim td As String = eBOOK.DataLayer.Functions.GetDetailTableName(Me.BookName, [GLOBAL].CONFIG.SystemConnectionString)
            '
            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", ts, Id), [GLOBAL].CONFIG.SystemConnectionString)
            Dim CLS_InstructoresInfo As New EntityObjects.CLS_InstructoresInfo()

            ' Only the first header row is mapped.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

               ' The same IIf rule applies here: both branches are evaluated, so the raw column is
               ' always read.
               CLS_InstructoresInfo.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
               CLS_InstructoresInfo.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt45")), "", dt.Rows(0)("txt45"))
               CLS_InstructoresInfo.Direccion = IIf(IsDBNull(dt.Rows(0)("txt46")), "", dt.Rows(0)("txt46"))
               CLS_InstructoresInfo.Telefono = IIf(IsDBNull(dt.Rows(0)("txt47")), "", dt.Rows(0)("txt47"))
               CLS_InstructoresInfo.NivelAcademico = IIf(IsDBNull(dt.Rows(0)("txt48")), "", dt.Rows(0)("txt48"))
               CLS_InstructoresInfo.RegistroSTYPS = IIf(IsDBNull(dt.Rows(0)("txt49")), "", dt.Rows(0)("txt49"))
               CLS_InstructoresInfo.Tipo = IIf(IsDBNull(dt.Rows(0)("cve55")), "", dt.Rows(0)("cve55"))
               CLS_InstructoresInfo.Clave = IIf(IsDBNull(dt.Rows(0)("cve54")), "", dt.Rows(0)("cve54"))
               CLS_InstructoresInfo.Tarifa = IIf(IsDBNull(dt.Rows(0)("num46")), "", dt.Rows(0)("num46"))


            End If
            '===================================================================
            ' Si se requiere, se pueden leer asimismo los detalles documento
            ' en este caso leemos sus detalles
            '===================================================================
            dt = DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", td, Id), [GLOBAL].CONFIG.SystemConnectionString)
            ' The detail query runs even when no header row was found, so detail rows can come
            ' back attached to an otherwise empty entity. Because of the num_doc>0 condition, an
            ' Id of 0 or below always yields no detail rows.
            Dim ldetalle As New List(Of CLS_InstructoresDETInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
               ' -------------------------------------------
               '   Recorremos el datatable de detalles
               '   para generar la lista de detalles
               ' -------------------------------------------
               For Each dr As DataRow In dt.Rows
                  ' The Id of each detail row is the parent document number. Every entry in
                  ' Detalle therefore shares the same Id, and it cannot tell the rows apart.
                  Dim sd1 As New CLS_InstructoresDETInfo
                  '-------------------------campo id
                  sd1.Id = IIf(IsDBNull(dr("Num_Doc")), 0, dr("Num_Doc"))
                  'txt45,cve54,txt450,cve229
                  sd1.txt45 = IIf(IsDBNull(dr("txt45")), 0, dr("txt45"))
                  ' Null detail columns become 0, not the empty string used for header columns.
                  sd1.cve54 = IIf(IsDBNull(dr("cve54")), 0, dr("cve54"))
                  sd1.Descripcion = IIf(IsDBNull(dr("txt450")), 0, dr("txt450"))
                  sd1.Clave = IIf(IsDBNull(dr("cve229")), 0, dr("cve229"))
                  ' Rows go into the Detalle collection of the new entity. That collection must
                  ' already exist after construction, because this method never creates it.
                  CLS_InstructoresInfo.Detalle.Add(sd1)
               Next
            End If
            Return CLS_InstructoresInfo

         Catch ex As Exception
            Dim msg As String = String.Format("CLS_InstructoresDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

      ''' <summary>
      ''' Writes a new instructor document in one call to InsertinBook: the header, plus one field
      ''' list for each entry in Detalle.
      ''' </summary>
      Public Function Insert(ByVal EntityObject As EntityObjects.CLS_InstructoresInfo) As Integer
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
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt45", .Descripcion))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt46", .Direccion))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt47", .Telefono))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt48", .NivelAcademico))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt49", .RegistroSTYPS))
                  ' txt45 and cve54 are written both to the header and to every detail row. The
                  ' header takes them from Descripcion and Clave. Each detail row takes them from
                  ' its own txt45 and cve54.
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve54", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve55", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num46", CStr(.Tarifa), eBOOK.DataLayer.ModEnums.FieldType.tNumber))


               End With
               'se crea la lista de listas de detalle
               ' para el insert, siempre anexar, nunca actualizar
               'podría agruparlos todos o crear mas acá segun requerimientos
               Dim det_fvl As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
               ' Each detail row gets its own list, created fresh inside the loop, so no two rows
               ' share a list.
               Dim det_list_fvl As List(Of Common.DataLayer.CLS_FieldValues)
               ' An empty Detalle produces an empty outer list rather than Nothing, unlike the
               ' header-only book, which passes Nothing.
               For Each d As CLS_InstructoresDETInfo In EntityObject.Detalle
                  det_list_fvl = New List(Of Common.DataLayer.CLS_FieldValues)
                  With d
                     'Llena lista det_list_fvl basado en las propiedades e EntityObject.Detalle

                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt45", .txt45))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve54", .cve54, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt450", .Descripcion))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve229", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))


                  End With
                  det_fvl.Add(det_list_fvl)
               Next
               '-----------------------------------------
               ' Se manda a insertar en la base de datos
               '-----------------------------------------
               Return eBOOK.DataLayer.Functions.InsertinBook(Me.BookName, head_fvl, det_fvl, [GLOBAL].CONFIG.SystemConnectionString)
            Else
               ' This is thrown inside the Try, so the catch below wraps it again. The caller sees
               ' "CLS_InstructoresDAL.Insert: " before this text.
               Throw New Exception("No recibí parámetros validos para Instructores.")
            End If
         Catch ex As Exception
            Dim msg As String = String.Format("CLS_InstructoresDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

      ''' <summary>
      ''' Rewrites the header and detail of document tobj.Id. Both field lists mirror Insert and
      ''' must stay in step with it, column for column.
      ''' </summary>
      Public Function Update(ByVal EntityObject As EntityObjects.CLS_InstructoresInfo) As Integer
         Try
            If (EntityObject IsNot Nothing) Then
               '--------------------------------------------------------------------------------------
               ' Para guardar un documento completo del libro, se necesita guardar su encabezado y
               ' todos los renglones de sus detalles
               ' se requiere primero una lista de datos para el encabezado
               ' cada  campo registrado en la lista se inserta en la tabla del libro
               '--------------------------------------------------------------------------------------
               Dim tobj As CLS_InstructoresInfo = EntityObject
               ' tobj refers to the same object as EntityObject, not a copy. The document number
               ' passed to UpdateinBook is read from it.
               Dim head_fvl As New List(Of Common.DataLayer.CLS_FieldValues)

               With EntityObject
                  ' -------------------------------------------------------------
                  'se crea la lista con los campos del encabezado de este libro
                  ' -------------------------------------------------------------
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt45", .Descripcion))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt46", .Direccion))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt47", .Telefono))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt48", .NivelAcademico))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt49", .RegistroSTYPS))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve54", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve55", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  head_fvl.Add(New Common.DataLayer.CLS_FieldValues("num46", CStr(.Tarifa), eBOOK.DataLayer.ModEnums.FieldType.tNumber))

               End With
               'se crea la lista de listas de detalle
               ' para el insert, siempre anexar, nunca actualizar
               'podría agruparlos todos o crear mas acá segun requerimientos
               Dim det_fvl As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
               Dim det_list_fvl As List(Of Common.DataLayer.CLS_FieldValues)
               ' The whole Detalle collection is sent. UpdateinBook decides how these rows relate
               ' to the detail rows already stored.
               For Each d As CLS_InstructoresDETInfo In EntityObject.Detalle
                  det_list_fvl = New List(Of Common.DataLayer.CLS_FieldValues)
                  With d
                     'Llena lista det_list_fvl basado en las propiedades e EntityObject.Detalle
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt45", .txt45))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve54", .cve54, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("txt450", .Descripcion))
                     det_list_fvl.Add(New Common.DataLayer.CLS_FieldValues("cve229", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tKey))
                  End With
                  det_fvl.Add(det_list_fvl)
               Next
               '-----------------------------------------
               ' Se manda a actualizar en la base de datos
               '-----------------------------------------
               Return eBOOK.DataLayer.Functions.UpdateinBook(Me.BookName, head_fvl, det_fvl, tobj.Id, [GLOBAL].CONFIG.SystemConnectionString)
            Else
               ' This is thrown inside the Try, so the catch below wraps it again. The caller sees
               ' "CLS_InstructoresDAL.Update: " before this text.
               Throw New Exception("No recibí el parámetro de Instructores.")
            End If
         Catch ex As Exception
            Dim msg As String = String.Format("CLS_InstructoresDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

   End Class
End Namespace
