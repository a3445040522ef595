' Declares how JSON text is turned into EVROVAN JsonObject values, either as one object or as a
' sequence of objects.
Imports System.Collections.Generic

Namespace Services.Interfaces.Rest
	Public Interface IJsonParser

		'--------------------------------------------------------------------------------------------------------------------------
		' Functions
		'--------------------------------------------------------------------------------------------------------------------------

		Function ParseIntoSingleObject(jsonString As String) As EVROVAN.Json.JsonObject
		''' <summary>
		''' The System.Collections.Generic import above is needed for this IEnumerable result type.
		''' </summary>
		Function ParseIntoArrayObjects(jsonString As String) As IEnumerable(Of EVROVAN.Json.JsonObject)
	End Interface
End Namespace
