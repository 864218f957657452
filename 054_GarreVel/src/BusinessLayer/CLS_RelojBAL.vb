' Defines the "Reloj" book and single-record access to it. GetTemplateFieldCollection builds seven
' header-section fields from comma-separated descriptors. GetBookStructure wraps them, together
' with the dbENC80/dbDET80 table names and TemplateVersion, into a book structure. GetEntityObject
' and Save read and write single records through CLS_RelojDAL.
Imports GarreVel.DataAccessLayer
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects

Namespace BusinessLayer
	''' <summary>
	''' Objeto de acceso a datos BAL para la entidad CLS_Reloj.
	''' </summary>
	Public Class CLS_RelojBAL

#Region "Attributes"

		''' <summary>
		''' Nombre del libro.
		''' </summary>
		Public Const BookName As String = "Reloj"

		''' <summary>
		''' Nombre del subconjunto.
		''' </summary>
		Public Const SubSetName As String = "SubSet-Reloj"

		''' <summary>
		''' Created in the constructor and used only by Save.
		''' </summary>
		Private m_EntityObjectDAL As CLS_RelojDAL

		''' <summary>
		''' Copied into the template's Version by GetBookStructure.
		''' </summary>
		Public Const TemplateVersion As String = "4.4.7.1"

#End Region

#Region "Constructors"

		Public Sub New()
			m_EntityObjectDAL = New CLS_RelojDAL()
		End Sub


#End Region

#Region "Methods"

		''' <summary>
		''' Each descriptor is split on commas into name, caption, type, length, base field and
		''' section. All seven fields belong to section E. The first field is placed at Coord_Y 25
		''' with TabIndex 5; each later field is 20 lower and 5 further in tab order, so the seventh
		''' gets 145 and 35.
		''' </summary>
		Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
			Dim mlstTemplateFields As List(Of String) = New List(Of String)
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt161", "Jefe Del Trabajador", "Texto", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve122", "Permitir Checar", "Clave", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve123", "Requiere Checar", "Clave", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve124", "Pago Horas Extras", "Clave", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve125", "Horario Flexible", "Clave", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve126", "Prima Dominical", "Clave", "50", "0", "E"))
			mlstTemplateFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve127", "Festivos Trabajados", "Clave", "50", "0", "E"))
			Dim mCollTemplateFields As New CLS_Template_Field_Collection
			Dim x As Double = 5
			Dim y As Double = 20
			Dim z As Double = 0
			Dim t As Double = 5
			For Each itemTemplateField In mlstTemplateFields
				Dim mTemplateField As New CLS_Template_Fields
				Dim mAtributes() As String = itemTemplateField.Split(CChar(","))
				x = x + y
				z = z + t
				mTemplateField.Coord_X = 5
				mTemplateField.Coord_Y = CInt(x)
				mTemplateField.TabIndex = CInt(z)
				mTemplateField.Hide = False
				mTemplateField.isMandatory = False
				mTemplateField.FieldName = mAtributes(0)
				mTemplateField.Description = mAtributes(1)
				' A type word outside these cases leaves FieldType unset. Only "Numero" also
				' clears Letter.
				Select Case mAtributes(2)
					Case "Texto"
						mTemplateField.FieldType = "TEXTO"
					Case "Clave"
						mTemplateField.FieldType = "CLAVE"
					Case "Numero"
						mTemplateField.FieldType = "NUMERO"
						mTemplateField.Letter = ""
					Case "Fecha"
						mTemplateField.FieldType = "FECHA"
					Case "Archivo"
						mTemplateField.FieldType = "ARCHIVO"
					Case "SINO"
						mTemplateField.FieldType = "SINO"
				End Select
				' "0" means the length or base field is not set.
				If mAtributes(3) <> "0" Then
					mTemplateField.Length = CInt(mAtributes(3))
				End If
				If mAtributes(4) <> "0" Then
					mTemplateField.BaseField = CInt(mAtributes(4))
				End If
				mTemplateField.Width = 112
				mTemplateField.Read_Only = False
				mTemplateField.DefaultValue = ""
				If mAtributes(5) = "E" Then
					mTemplateField.SectionType = "E"
					mTemplateField.ActualizaChecka = True
				ElseIf mAtributes(5) = "D" Then
					mTemplateField.SectionType = "D"
					mTemplateField.ActualizaChecka = True

				End If

				mCollTemplateFields.Add(mTemplateField)
			Next
			Return mCollTemplateFields
		End Function

		''' <summary>
		''' Any failure is rethrown with the method name and the original exception as the inner
		''' one.
		''' </summary>
		Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
			Dim mTemplate As CLS_Template = Nothing
			Dim mBookStructure As CLS_BookStructure = Nothing
			Try
				Dim mBookInfo As New CLS_BookInfo
				mBookInfo.Description = BookName
				mBookInfo.HeaderTableName = "dbENC80"
				mBookInfo.DetailTableName = "dbDET80"
				mBookInfo.Name = BookName
				mBookInfo.IsForModule = True
				mBookInfo.ModuleName = AssemblyName

				mTemplate = New CLS_Template
				mTemplate.Description = BookName
                mTemplate.Fields = GetTemplateFieldCollection()
                mTemplate.Version = TemplateVersion
                mBookStructure = New CLS_BookStructure(AssemblyName, mBookInfo, "Book para el registro de Reloj", mTemplate)
			Catch ex As Exception
				Throw New Exception(String.Format("CLS_RelojBAL.GetBookStructure: {0}", ex.Message), ex)
			End Try
			Return mBookStructure
		End Function

		''' <summary>
		''' Uses a new CLS_RelojDAL. On failure it writes the message to the console and throws a
		''' new exception with only the message text.
		''' </summary>
		Public Function GetEntityObject(Id As Integer) As CLS_RelojInfo
			Try
				Dim mobjDAL As CLS_RelojDAL
				mobjDAL = New CLS_RelojDAL
				Return mobjDAL.GetEntityObject(Id)
			Catch ex As Exception
				Dim strError As String
				strError = String.Format("CLS_RelojBAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(strError)
				Throw New Exception(strError)
			End Try
		End Function

		''' <summary>
		''' An Id of 0 inserts the record and returns the new id. Any other Id updates the record
		''' and returns it unchanged. A Nothing argument ends up as an exception prefixed
		''' "CLS_RelojBAL.Save:".
		''' </summary>
		Public Function Save(EntityObject As CLS_RelojInfo) As Integer
			Dim mintID As Integer = 0
			Try
				If EntityObject IsNot Nothing Then
					Dim mobjInfo As CLS_RelojInfo = EntityObject
					If EntityObject.Id = 0 Then
						mintID = m_EntityObjectDAL.Insert(EntityObject)
					Else
						m_EntityObjectDAL.Update(EntityObject)
						mintID = mobjInfo.Id
					End If
					Return mintID
				Else
					Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
				End If
			Catch ex As Exception
				Dim strError As String
				strError = String.Format("CLS_RelojBAL.Save: {0}", ex.Message)
				Console.WriteLine(strError)
				Throw New Exception(strError)
			End Try
		End Function

#End Region

	End Class

End Namespace
