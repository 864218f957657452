' Wraps a project info object so that converting the wrapper to text yields that project's
' configuration name.
Imports VeltaRix.VeltaRixObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects


Namespace Forms
Public Class ProjectClass
	Public _Project As CLS_ProjectInfo
	Public _lastName As String
	Sub New(Project As CLS_ProjectInfo)
		Me._Project = Project
	End Sub
	''' <summary>
	''' Reads _Project without a check, so _Project must be set before any text conversion.
	''' </summary>
	Public Overrides Function ToString() As String
		Return _Project.ConfigurationName
	End Function
End Class
End Namespace
