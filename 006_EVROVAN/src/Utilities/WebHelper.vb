Imports System.Collections.Generic

Namespace Utilities
	''' <summary>
	''' A helper for doing web related tasks
	''' </summary>
	Friend NotInheritable Class WebHelper

		'--------------------------------------------------------------------------------------------------------------------------
		' Private variables
		'--------------------------------------------------------------------------------------------------------------------------

		Private Shared _Substitutes As Dictionary(Of String, String)

		'--------------------------------------------------------------------------------------------------------------------------
		' Constructors
		'--------------------------------------------------------------------------------------------------------------------------

		Shared Sub New()

			_Substitutes = New Dictionary(Of String, String)()

			' Order matters: the bare "\" removal must apply last, or it strips backslashes before
			' these two pairs can turn them back into quotes.
			_Substitutes.Add("=\", "=""")
			_Substitutes.Add("\ ", """ ")
			' Example: =\x\ y becomes ="x" y after the first two pairs, leaving no backslash for
			' this one.
			_Substitutes.Add("\", "")
		End Sub

		''' <summary>
		''' Private constructor to prevent unwanted instansiations
		''' </summary>
		Private Sub New()
		End Sub

		''' <summary>
		''' Clears the html (Specificly silverlight bug with \="a" becoming =\"a"
		''' </summary>
		Public Shared Function ClearHtml(html As String) As String
			' Nothing is returned unchanged rather than failing in Replace.
			If html Is Nothing Then Return html

			Dim substitute As String

			For Each substitute In _Substitutes.Keys
				' Each pass works on the previous pass's output, so replacements chain.
				html = html.Replace(substitute, _Substitutes(substitute))
			Next

			Return html
		End Function
	End Class
End Namespace
