' Reads, inserts and updates one human-resources data record kept in a book header table through
' the shared book helpers. GetEntityObject looks up the physical header table from BookName at run
' time. It selects the row whose num_doc equals the id and copies each column into a
' CLS_DatosRecHumanosInfo. Insert and Update build the same ordered list of column and value pairs
' and pass it to InsertinBook or UpdateinBook. Every method catches any exception, writes a
' message prefixed with the class and method to the console, and throws a new exception carrying
' that text.
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.BaseClasses
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA

Namespace DataLayer

	Public Class CLS_DatosRecHumanosDAL
		''' <summary>
		''' BookName is the single key every method hands to Functions, both to find the header
		''' table and to insert or update records.
		''' </summary>
		Public Const BookName As String = "Datos de Rec Humanos"
		Public Const SubSetName As String = "SubSet-Datos de Rec Humanos"
		Public Const HeaderTableName As String = "dbENC76"
		Public Const DetailTableName As String = "dbDET76"

		''' <summary>
		''' When no row matches, or the query returns Nothing, this returns a new object with no
		''' properties set rather than Nothing, so callers must inspect the result to detect a
		''' missing record.
		''' </summary>
		Public Function GetEntityObject(ByVal Id As Integer) As CLS_DatosRecHumanosInfo
			Try
				' The table name is resolved on each call, so a change in the book's configuration
				' takes effect without changing this class.
				Dim TableName As String = Functions.GetHeaderTableName(BookName, GLOBAL.CONFIG.SystemConnectionString)
				' Id is an Integer, so it is formatted in as a plain number; for example, Id 42
				' gives "where num_doc = 42". Only the first returned row is read below.
				Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), GLOBAL.CONFIG.SystemConnectionString)

				Dim obj As New CLS_DatosRecHumanosInfo
				If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

					' Every field follows the same pattern: a DBNull column becomes "", and any
					' other value is assigned as read, leaving any conversion to the property's
					' type.
					obj.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))

					obj.Calle = IIf(IsDBNull(dt.Rows(0).Item("txt134")), "", dt.Rows(0).Item("txt134"))

					obj.Numero = IIf(IsDBNull(dt.Rows(0).Item("txt135")), "", dt.Rows(0).Item("txt135"))

					obj.Colonia = IIf(IsDBNull(dt.Rows(0).Item("txt136")), "", dt.Rows(0).Item("txt136"))

					obj.MunicipiooDel = IIf(IsDBNull(dt.Rows(0).Item("txt137")), "", dt.Rows(0).Item("txt137"))

					obj.Estado = IIf(IsDBNull(dt.Rows(0).Item("txt138")), "", dt.Rows(0).Item("txt138"))

					obj.Telefono1 = IIf(IsDBNull(dt.Rows(0).Item("txt139")), "", dt.Rows(0).Item("txt139"))

					obj.Telefono2 = IIf(IsDBNull(dt.Rows(0).Item("txt140")), "", dt.Rows(0).Item("txt140"))

					obj.Telefono3 = IIf(IsDBNull(dt.Rows(0).Item("txt141")), "", dt.Rows(0).Item("txt141"))

					obj.Direccion = IIf(IsDBNull(dt.Rows(0).Item("txt142")), "", dt.Rows(0).Item("txt142"))

					obj.Sexo = IIf(IsDBNull(dt.Rows(0).Item("txt143")), "", dt.Rows(0).Item("txt143"))

					obj.EstadoCivil = IIf(IsDBNull(dt.Rows(0).Item("txt144")), "", dt.Rows(0).Item("txt144"))

					obj.Escolaridad = IIf(IsDBNull(dt.Rows(0).Item("txt145")), "", dt.Rows(0).Item("txt145"))

					' The date column fha146 and the numeric columns num81 and estadonivel fall
					' back to "" just like the text columns.
					obj.FechaNacimiento = IIf(IsDBNull(dt.Rows(0).Item("fha146")), "", dt.Rows(0).Item("fha146"))

					obj.LugarNacimiento = IIf(IsDBNull(dt.Rows(0).Item("txt147")), "", dt.Rows(0).Item("txt147"))

					obj.NombrePadre = IIf(IsDBNull(dt.Rows(0).Item("txt148")), "", dt.Rows(0).Item("txt148"))

					obj.NombreMadre = IIf(IsDBNull(dt.Rows(0).Item("txt149")), "", dt.Rows(0).Item("txt149"))

					obj.Nota = IIf(IsDBNull(dt.Rows(0).Item("txt152")), "", dt.Rows(0).Item("txt152"))

                    obj.CP = IIf(IsDBNull(dt.Rows(0).Item("num81")), "", dt.Rows(0).Item("num81"))

					obj.Nacionalidad = IIf(IsDBNull(dt.Rows(0).Item("txt488")), "", dt.Rows(0).Item("txt488"))

					' cve271 and cve_instituto are written as foreign keys by Insert and Update,
					' but here they are read back as their raw stored values.
					obj.EntidadFederativa = IIf(IsDBNull(dt.Rows(0).Item("cve271")), "", dt.Rows(0).Item("cve271"))

					obj.Carrera = IIf(IsDBNull(dt.Rows(0).Item("txt586")), "", dt.Rows(0).Item("txt586"))

					obj.Localidad = IIf(IsDBNull(dt.Rows(0).Item("localidad")), "", dt.Rows(0).Item("localidad"))

					obj.ClaveInstituto = IIf(IsDBNull(dt.Rows(0).Item("cve_instituto")), "", dt.Rows(0).Item("cve_instituto"))

					obj.EstadoNivel = IIf(IsDBNull(dt.Rows(0).Item("estadonivel")), "", dt.Rows(0).Item("estadonivel"))

				End If
				Return obj
			Catch ex As Exception
				' The original exception is not attached as an inner exception, so only its
				' message text reaches the caller.
				Dim ErrMessage As String
				ErrMessage = String.Format("CLS_DatosRecHumanosDAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(ErrMessage)
				Throw New Exception(ErrMessage)
			End Try
		End Function

		''' <summary>
		''' The column codes listed here must stay identical to the ones Update writes and
		''' GetEntityObject reads, or a field saved under one code would come back empty under
		''' another.
		''' </summary>
		Public Function Insert(ByVal EntityObject As CLS_DatosRecHumanosInfo) As Integer
			Try
				If Not EntityObject Is Nothing Then
					Dim FieldValues As New List(Of CLS_FieldValues)
					With EntityObject
						' Columns without a type argument use the CLS_FieldValues constructor's
						' default; only the date, numeric and foreign-key columns pass an explicit
						' FieldType.
						FieldValues.Add(New CLS_FieldValues("txt134", .Calle))
						FieldValues.Add(New CLS_FieldValues("txt135", .Numero))
						FieldValues.Add(New CLS_FieldValues("txt136", .Colonia))
						FieldValues.Add(New CLS_FieldValues("txt137", .MunicipiooDel))
						FieldValues.Add(New CLS_FieldValues("txt138", .Estado))
						FieldValues.Add(New CLS_FieldValues("txt139", .Telefono1))
						FieldValues.Add(New CLS_FieldValues("txt140", .Telefono2))
						FieldValues.Add(New CLS_FieldValues("txt141", .Telefono3))
						FieldValues.Add(New CLS_FieldValues("txt142", .Direccion))
						FieldValues.Add(New CLS_FieldValues("txt143", .Sexo))
						FieldValues.Add(New CLS_FieldValues("txt144", .EstadoCivil))
						FieldValues.Add(New CLS_FieldValues("txt145", .Escolaridad))
						' TypeDate marks fha146 for the book helper, so FechaNacimiento is handled
						' as a date, not as text.
						FieldValues.Add(New CLS_FieldValues("fha146", .FechaNacimiento, ModEnums.FieldType.TypeDate))
						FieldValues.Add(New CLS_FieldValues("txt147", .LugarNacimiento))
						FieldValues.Add(New CLS_FieldValues("txt148", .NombrePadre))
						FieldValues.Add(New CLS_FieldValues("txt149", .NombreMadre))
						FieldValues.Add(New CLS_FieldValues("txt152", .Nota))
                        ' num81 and estadonivel are the two columns flagged TypeNumeric.
                        FieldValues.Add(New CLS_FieldValues("num81", .CP, ModEnums.FieldType.TypeNumeric))
						FieldValues.Add(New CLS_FieldValues("txt488", .Nacionalidad))
						FieldValues.Add(New CLS_FieldValues("cve271", .EntidadFederativa, ModEnums.FieldType.TypeForeignKey))
						FieldValues.Add(New CLS_FieldValues("txt586", .Carrera))
						FieldValues.Add(New CLS_FieldValues("localidad", .Localidad))
						FieldValues.Add(New CLS_FieldValues("cve_instituto", .ClaveInstituto, ModEnums.FieldType.TypeForeignKey))
						FieldValues.Add(New CLS_FieldValues("estadonivel", .EstadoNivel, ModEnums.FieldType.TypeNumeric))
					End With

					' The integer from InsertinBook is returned unchanged to the caller.
					Return Functions.InsertinBook(BookName, FieldValues, Nothing, GLOBAL.CONFIG.SystemConnectionString)
				Else
					' This exception is raised inside the Try, so it passes through the Catch
					' below and reaches the caller with the method prefix added.
					Throw New Exception("No recibí el parámetro de DatosRecHumanos.")
				End If
			Catch ex As Exception
				Dim ErrMessage As String
				ErrMessage = String.Format("CLS_DatosRecHumanosDAL.Insert: {0}", ex.Message)
				Console.WriteLine(ErrMessage)
				Throw New Exception(ErrMessage)
			End Try
		End Function

		''' <summary>
		''' Builds the same column list as Insert and writes it through UpdateinBook to the existing
		''' record chosen by EntityObject.Id.
		''' </summary>
		Public Function Update(ByVal EntityObject As CLS_DatosRecHumanosInfo) As Integer
			Try
				' A Nothing entity is rejected the same way as in Insert, so no update is
				' attempted.
				If Not EntityObject Is Nothing Then
					Dim FieldValues As New List(Of CLS_FieldValues)
					With EntityObject
						' This list repeats the one in Insert, column for column, including the
						' FieldType markers.
						FieldValues.Add(New CLS_FieldValues("txt134", .Calle))
						FieldValues.Add(New CLS_FieldValues("txt135", .Numero))
						FieldValues.Add(New CLS_FieldValues("txt136", .Colonia))
						FieldValues.Add(New CLS_FieldValues("txt137", .MunicipiooDel))
						FieldValues.Add(New CLS_FieldValues("txt138", .Estado))
						FieldValues.Add(New CLS_FieldValues("txt139", .Telefono1))
						FieldValues.Add(New CLS_FieldValues("txt140", .Telefono2))
						FieldValues.Add(New CLS_FieldValues("txt141", .Telefono3))
						FieldValues.Add(New CLS_FieldValues("txt142", .Direccion))
						FieldValues.Add(New CLS_FieldValues("txt143", .Sexo))
						FieldValues.Add(New CLS_FieldValues("txt144", .EstadoCivil))
						FieldValues.Add(New CLS_FieldValues("txt145", .Escolaridad))
						FieldValues.Add(New CLS_FieldValues("fha146", .FechaNacimiento, ModEnums.FieldType.TypeDate))
						FieldValues.Add(New CLS_FieldValues("txt147", .LugarNacimiento))
						FieldValues.Add(New CLS_FieldValues("txt148", .NombrePadre))
						FieldValues.Add(New CLS_FieldValues("txt149", .NombreMadre))
						FieldValues.Add(New CLS_FieldValues("txt152", .Nota))
                        FieldValues.Add(New CLS_FieldValues("num81", .CP, ModEnums.FieldType.TypeNumeric))
						FieldValues.Add(New CLS_FieldValues("txt488", .Nacionalidad))
						FieldValues.Add(New CLS_FieldValues("cve271", .EntidadFederativa, ModEnums.FieldType.TypeForeignKey))
						FieldValues.Add(New CLS_FieldValues("txt586", .Carrera))
						FieldValues.Add(New CLS_FieldValues("localidad", .Localidad))
						FieldValues.Add(New CLS_FieldValues("cve_instituto", .ClaveInstituto, ModEnums.FieldType.TypeForeignKey))
						FieldValues.Add(New CLS_FieldValues("estadonivel", .EstadoNivel, ModEnums.FieldType.TypeNumeric))
					End With

					' EntityObject.Id chooses the record to overwrite, and every listed column is
					' written, so properties left unset still replace the stored values.
					Return Functions.UpdateinBook(BookName, FieldValues, Nothing, EntityObject.Id, GLOBAL.CONFIG.SystemConnectionString)
				Else
					Throw New Exception("No recibí el parámetro de DatosRecHumanos.")
				End If
			Catch ex As Exception
				Dim ErrMessage As String
				ErrMessage = String.Format("CLS_DatosRecHumanosDAL.Insert: {0}", ex.Message)
				Console.WriteLine(ErrMessage)
				Throw New Exception(ErrMessage)
			End Try
		End Function
	End Class
End Namespace
