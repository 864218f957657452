' Holds one calculation concept with ordering, type, procedure id and amount fields; FieldNames
' gives the table column for each property of the same name.
Imports CFDIUB = CFDLib.BusinessRules.Utilities
Namespace EntityObjects
	Public Class CLS_ConceptosCalculoInfo
		' Propiedades
		Public Class FieldNames			'Nombres reales de los campos en la tabla
			''' <summary>
			''' Column names here are plain words matching the properties, except Id and Gravado.
			''' </summary>
			Public Const Id As String = "num_doc"
			Public Const Clave As String = "Clave"
			Public Const Descripcion As String = "Descripcion"
			Public Const Orden As String = "Orden"
			Public Const TipoCalculo As String = "TipoCalculo"
			Public Const IdProcedimiento As String = "IdProcedimiento"
			Public Const Cap1 As String = "Cap1"
			Public Const Cap2 As String = "Cap2"
			Public Const Cap3 As String = "Cap3"
			Public Const Total As String = "Total"
			Public Const Exento As String = "Exento"
			''' <summary>
			''' Gravado maps to a column spelled Grabado, so look the column up through this
			''' constant rather than the property name.
			''' </summary>
			Public Const Gravado As String = "Grabado"
		End Class

		#Region "Properties"

		Public Property Id As Integer
		Public Property Clave As String
		Public Property Descripcion As String
		Public Property Orden As Double
		Public Property TipoCalculo As Double
		Public Property IdProcedimiento As Integer
		Public Property Cap1 As Double
		Public Property Cap2 As Double
		Public Property Cap3 As Double
		Public Property Total As Double
		Public Property Exento As Double
		Public Property Gravado As Double
#End Region

	End Class
End Namespace
