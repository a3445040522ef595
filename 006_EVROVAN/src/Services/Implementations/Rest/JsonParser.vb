' Reads JSON text into JsonObject dictionaries, or lists of them, by scanning characters and
' counting brackets and quotes. The public entry points trim the input and hand it to
' ExtractSingleJsonObject or ExtractArrayJsonObjects. Those two call each other recursively for
' nested values, and both use ExtractInnerString to find the span of the first top-level braces.
' Nested objects become JsonObject values and arrays become List(Of JsonObject). Quoted strings
' are unescaped, and every other literal, such as a number, true or null, is stored as its raw
' text.
Imports EVROVAN.Json
Imports EVROVAN.Services.Interfaces.Rest
Imports System.Diagnostics.Contracts

Namespace Services.Implementations.Rest
Friend Class JsonParser
    Implements IJsonParser

#Region "Implementation of IJsonParser"

    Public Function ParseIntoArrayObjects(ByVal jsonString As String) As IEnumerable(Of JsonObject) Implements IJsonParser.ParseIntoArrayObjects

        ' A Nothing or empty string violates the contract before any parsing starts.
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(jsonString), "jsonString must be not null")

        'removing white space
        jsonString = jsonString.Trim()

        ' pass this string to extractArrayJsonObjects which will further process it
        Return ExtractArrayJsonObjects(jsonString)

    End Function

    Public Function ParseIntoSingleObject(ByVal jsonString As String) As JsonObject Implements IJsonParser.ParseIntoSingleObject

        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(jsonString), "jsonString must be not null")

        'removing white space
        jsonString = jsonString.Trim()

        ' pass this string to extractSingleJsonObject which will further process it
        Return ExtractSingleJsonObject(jsonString)

    End Function

    ''' <summary>
    ''' The first non-blank character decides the result: "{" gives a JsonObject, "[" gives a
    ''' List(Of JsonObject), and anything else returns Nothing. This method is not part of
    ''' IJsonParser.
    ''' </summary>
    Public Function Parse(ByVal str As String) As Object
        Dim returnValue As Object = Nothing

        str = str.Trim()

        If str.StartsWith("{") Then
            returnValue = ExtractSingleJsonObject(str)
        ElseIf str.StartsWith("[") Then
            returnValue = ExtractArrayJsonObjects(str)
        End If

        Return returnValue
    End Function

#End Region

#Region "Object Extraction"

    ''' <summary>
    ''' Returns the text between the first "{" and its matching "}", and sets startIndex and
    ''' endIndex to those brace positions in outerString. For example, x{"a":1}y gives "a":1 with
    ''' startIndex 1 and endIndex 7. When no complete pair is found, the whole string comes back
    ''' with startIndex 0 and endIndex at its last character.
    ''' </summary>
    Private Function ExtractInnerString(ByVal outerString As String, _
                                        ByRef startIndex As Integer, _
                                        ByRef endIndex As Integer) As String

        startIndex = -1
        endIndex = -1
        Dim returnValue As String = Nothing

        Dim numOpenBraces As Integer = 0
        Dim numOpenSquareBrackets As Integer = 0

        For i As Integer = 0 To outerString.Length - 1
            Dim c As Char = outerString(i)
            If c = "["C Then
                numOpenSquareBrackets += 1
            ElseIf c = "]"C Then
                numOpenSquareBrackets -= 1
            ElseIf c = "{"C Then
                numOpenBraces += 1
                If numOpenBraces = 1 Then
                    startIndex = i
                End If
            ElseIf c = "}"C Then
                numOpenBraces -= 1
                ' A "}" ends the scan only while no "[" is open, so for [{"a":1}] no end is found
                ' and the fallback returns the whole string. ExtractArrayJsonObjects strips the
                ' outer brackets before calling here.
                If numOpenBraces = 0 And numOpenSquareBrackets = 0 Then
                    endIndex = i
                    Exit For
                End If
            End If

        Next

        If (startIndex <> -1) And (endIndex <> -1) And (startIndex < endIndex) Then
            returnValue = outerString.Substring(startIndex + 1, endIndex - startIndex - 1)
        Else
            returnValue = outerString
            startIndex = 0
            endIndex = outerString.Length - 1
        End If

        Return returnValue

    End Function

    Private Function ExtractSingleJsonObject(ByVal str As String) As JsonObject
        ' call extract inner string to potentially gets the text within the{}
        Dim result As New JsonObject()
        Dim startIndex As Integer = -1
        Dim endIndex As Integer = -1
        ' Strips the outer braces. From here on, startIndex marks where the current property name
        ' begins, which is 0 when the input starts with "{" or has no braces.
        str = ExtractInnerString(str, startIndex, endIndex)
        ' otherwise its just the current string
        Dim colonIndex As Integer = -1

        ' numOpenBraces counts braces and square brackets together, so separators inside nested
        ' values are not split at this level. numQuotes is 1 while inside a quoted string.
        Dim numOpenBraces As Integer = 0
        Dim numQuotes As Integer = 0
        Dim wasCommaJustHit As Boolean = False
        Dim isEscaped As Boolean = False

        ' lets get this property name/value pair
        For i As Integer = 0 To str.Length - 1
            Dim c As Char = str(i)
            ' This branch runs for the backslash and again for the character after it. That second
            ' character is consumed here and never reaches the quote or bracket branches.
            If isEscaped OrElse (c = "\"C AndAlso numQuotes = 1) Then
                ' A backslash in a string escapes the next character, so an escaped quote does
                ' not end the string.
                isEscaped = Not isEscaped
                wasCommaJustHit = i = str.Length - 1
            ElseIf c = ":"C Then
                ' Only the first top-level colon of a pair counts, so later colons stay inside the
                ' value.
                If (numOpenBraces = 0) And (colonIndex = -1) Then
                    colonIndex = i
                End If
            ElseIf (c = "{"C) OrElse (c = "["C) Then
                numOpenBraces += 1
            ElseIf (c = "}"C) OrElse (c = "]"C) Then
                numOpenBraces -= 1
                wasCommaJustHit = i = str.Length - 1
            ElseIf c = ","C Then
                If numQuotes = 0 Then
                    ' Despite its name, wasCommaJustHit means that a pair ends here. It is true at
                    ' a top-level comma outside quotes, and also at the last character so that a
                    ' final pair without a trailing comma is still emitted.
                    wasCommaJustHit = numOpenBraces = 0
                Else
                    wasCommaJustHit = i = str.Length - 1
                End If
            ElseIf c = """"c Then
                numQuotes = If(numQuotes = 0, 1, 0)
                wasCommaJustHit = i = str.Length - 1
            Else
                wasCommaJustHit = i = str.Length - 1
            End If

            ' For "a":1,"b":"x", the colon at 3 and the comma at 5 give the name a and the value
            ' 1. startIndex then moves to 6 for "b".
            If wasCommaJustHit AndAlso numOpenBraces = 0 AndAlso colonIndex <> -1 AndAlso colonIndex < i Then
                Dim propertyName As String = str.Substring(startIndex, colonIndex - startIndex)
                propertyName = propertyName.Replace("""", "").Trim()
                Dim propertyValue As String
                'select everything in between : and , or the end of the string
                If i = str.Length - 1 Then
                    ' At the end of the text the last character belongs to the value, so the
                    ' length is one longer than when a comma ends the pair.
                    propertyValue = str.Substring(colonIndex + 1, i - colonIndex)
                Else
                    propertyValue = str.Substring(colonIndex + 1, i - colonIndex - 1)
                End If
                propertyValue = propertyValue.Trim()
                startIndex = i + 1
                colonIndex = -1

                ' lets see if the property value is an object
                If propertyValue.StartsWith("{") Then
                    ' Nested values are passed with their brackets intact, because both extractors
                    ' strip the brackets themselves.
                    result.Add(propertyName, ExtractSingleJsonObject(propertyValue))
                ElseIf propertyValue.StartsWith("[") Then
                    result.Add(propertyName, ExtractArrayJsonObjects(propertyValue))
                ElseIf propertyValue.StartsWith("""") Then
                    ' The surrounding quotes are dropped, and Regex.Unescape turns sequences such
                    ' as \n or \" into characters.
                    result.Add(propertyName, System.Text.RegularExpressions.Regex.Unescape(propertyValue.Substring(1, propertyValue.Length - 2)))
                Else
                    'its just a literal so add it as a string
                    result.Add(propertyName, propertyValue)
                End If
                wasCommaJustHit = False
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Splits the text between "[" and "]" into its top-level "{...}" spans and parses each one
    ''' with ExtractSingleJsonObject.
    ''' </summary>
    Private Function ExtractArrayJsonObjects(ByVal propertyValue As String) As List(Of JsonObject)

        Dim jsonObjectList As New List(Of JsonObject)
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim hasMoreItems As Boolean

        'Trim Square braces [ ] from starting and ending of propertyValue
        If propertyValue.StartsWith("[") Then

            propertyValue = propertyValue.Substring(1)

        End If

        If propertyValue.EndsWith("]") Then

            propertyValue = propertyValue.Substring(0, propertyValue.Length - 1)

        End If

        ' Whitespace inside the brackets is no element.
        propertyValue = propertyValue.Trim()
        ' "[]" or "[ ]" gives an empty list.
        If Not String.IsNullOrEmpty(propertyValue) Then

            ' For {"a":1},{"b":2}, the first pass takes span 0..6 and continues with ,{"b":2}. The
            ' comma is passed over because ExtractInnerString looks for the next "{".
            Do
                'pass the array of strings to extractInnerString to get inner json inside {}
                Dim innerString As String = ExtractInnerString(propertyValue, startIndex, endIndex)

                ' A remainder with no braces, such as 1,2, comes back whole and yields a
                ' JsonObject with no entries, since it has no colon.
                If Not String.IsNullOrEmpty(innerString) Then

                    ' rather than reinvent the wheel, lets use parse to do it
                    jsonObjectList.Add(ExtractSingleJsonObject(propertyValue.Substring(startIndex, endIndex - startIndex + 1)))

                End If

                ' The loop stops when the last span ends at the final character, or when no
                ' further pair exists, because the fallback sets endIndex to the last index.
                hasMoreItems = endIndex < propertyValue.Length - 1
                If hasMoreItems Then
                    ' lets extract the substring from the last one
                    propertyValue = propertyValue.Substring(endIndex + 1)
                End If
                '  successive items
            Loop While hasMoreItems

        End If

        Return jsonObjectList

    End Function

#End Region

End Class
End Namespace
