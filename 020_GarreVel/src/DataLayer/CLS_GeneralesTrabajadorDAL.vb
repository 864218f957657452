' Reads and writes the single header row of the "Generales Trabajador" book, converting between
' its columns and CLS_GeneralesTrabajadorInfo. The row holds house, spouse name, a birth date and
' spouse age. GetEntityObject resolves the header table from BookName and copies the first
' matching row. Insert and Update package the four properties as CLS_FieldValues and call
' InsertinBook or UpdateinBook with no detail rows. The column names txt368, txt369, fha370 and
' txt371 tie the read and write paths together, so renaming one means changing it in both places.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Namespace DataLayer

Public Class CLS_GeneralesTrabajadorDAL

    Public Const BookName As String = "Generales Trabajador"
    Public Const SubSetName As String = "SubSet-Generales Trabajador"

    Public Const HeaderTableName As String = "dbENC157"
    Public Const DetailTableName As String = "dbDET157"

    'Cargar un objeto GeneralesTrabajador
    Function GetEntityObject(ByVal Id As Integer) As CLS_GeneralesTrabajadorInfo
        ' If the query finds nothing, the caller gets a new object with default property values
        ' rather than Nothing. Any null column is replaced by an empty string.
        Try
            Dim _table As String
            Dim _sql As String
            Dim _dt As DataTable
            Dim _GeneralesTrabajador As CLS_GeneralesTrabajadorInfo

            _table = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            _sql = String.Format("Select * from {0} where num_doc = {1}", _table, Id)
            _dt = SqlHelper.ExecuteDatatable(_sql, CONFIG.SystemConnectionString)

            _GeneralesTrabajador = New CLS_GeneralesTrabajadorInfo

            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                _GeneralesTrabajador.Id = IIf(IsDBNull(_dt.Rows(0)("Num_Doc")), "", _dt.Rows(0)("Num_Doc"))
                _GeneralesTrabajador.Casa = IIf(IsDBNull(_dt.Rows(0)("txt368")), "", _dt.Rows(0)("txt368"))
                _GeneralesTrabajador.NombredelConyuge = IIf(IsDBNull(_dt.Rows(0)("txt369")), "", _dt.Rows(0)("txt369"))
                ' A null date falls back to an empty string here, unlike the 0 used for detail
                ' birth dates in CLS_FamiliaresTrabDAL.
                _GeneralesTrabajador.FechaNacimiento = IIf(IsDBNull(_dt.Rows(0)("fha370")), "", _dt.Rows(0)("fha370"))
                ' EdadConyuge is stored in a txt column, so the age is read and written as text.
                _GeneralesTrabajador.EdadConyuge = IIf(IsDBNull(_dt.Rows(0)("txt371")), "", _dt.Rows(0)("txt371"))
            End If
            Return _GeneralesTrabajador

        Catch ex As Exception
            Dim _msg As String = "CLS_GeneralesTrabajadorDAL.GetEntityObject: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Insertar un nuevo GeneralesTrabajador
    Function Insert(ByVal EntityObject As CLS_GeneralesTrabajadorInfo) As Integer
        ' Insert and Update build identical field lists, and only Update adds .Id to target an
        ' existing document.
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("txt368", .Casa, ModEnums.FieldType.txt))
                        _HeaderTable.Add(New CLS_FieldValues("txt369", .NombredelConyuge, ModEnums.FieldType.txt))
                        ' The date is sent as its CStr text, tagged with the fha field type.
                        _HeaderTable.Add(New CLS_FieldValues("fha370", CStr(.FechaNacimiento), ModEnums.FieldType.fha))
                        _HeaderTable.Add(New CLS_FieldValues("txt371", .EdadConyuge, ModEnums.FieldType.txt))
                    End With

                    ' Passing Nothing for the details makes this a header-only write, and the
                    ' library's integer result is returned unchanged.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _HeaderTable, Nothing, CONFIG.SystemConnectionString)

                End With
            Else
                ' A null argument raises this message, which the Catch below prefixes with the
                ' method name before rethrowing.
                Throw New Exception("No recibí el parámetro de Generales Trabajador.")
            End If
        Catch ex As Exception
            Dim _msg As String = "CLS_GeneralesTrabajadorDAL.Insert: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Actualizar GeneralesTrabajador
    Function Update(ByVal EntityObject As CLS_GeneralesTrabajadorInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject

                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("txt368", .Casa, ModEnums.FieldType.txt))
                        _HeaderTable.Add(New CLS_FieldValues("txt369", .NombredelConyuge, ModEnums.FieldType.txt))
                        _HeaderTable.Add(New CLS_FieldValues("fha370", CStr(.FechaNacimiento), ModEnums.FieldType.fha))
                        _HeaderTable.Add(New CLS_FieldValues("txt371", .EdadConyuge, ModEnums.FieldType.txt))
                    End With

                    ' .Id selects which document the four header fields overwrite.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _HeaderTable, Nothing, .Id, CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí el parámetro de Generales Trabajador.")
            End If
        Catch ex As Exception
            ' As in the other methods, the message is logged to the console and only its text
            ' survives in the new Exception.
            Dim _msg As String = "CLS_GeneralesTrabajadorDAL.Update: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

End Class
End Namespace
