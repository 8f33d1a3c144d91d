Imports System
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions
Imports SysaLix.Common.Logger


' A quick command line parsing class which handles the following formats:
'
' /file filename
' --file filename
' /file=filename
' /file:filename
' -file filename
'

Public Class CommandLine
    Inherits StringDictionary

    ''' <summary>
    ''' Last switch seen; an argument that is not a switch becomes its value, replacing any
    ''' earlier one.
    ''' </summary>
    Private lastName As String = Nothing
    Private trimChars As Char() = New Char(1) {""""c, "'"c}

    ''' <summary>
    ''' Prefix /, - or --, a word name, then an optional : or = and a value. With "/out a.txt"
    ''' the first part matches with an empty value, and "a.txt" then fills it.
    ''' </summary>
    Public nameValueRegex As New Regex("^([/-]|--){1}(?<name>\w+)([:=])?(?<value>.+)?$", RegexOptions.Compiled)

    Public errors As String = ""

    Public Sub New(ByVal args As String())
        If Not args Is Nothing Then
            ' Nothing or an empty array leaves the dictionary empty and errors as "".
            If args.Length = 0 Then Return

            ' parse each parameter into a name/value pair

            Try
                Dim p As String
                Dim m As Match
                ' A non-switch argument before any switch is ignored.
                For Each p In args
                    m = nameValueRegex.Match(p)
                    If m.Success Then
                        lastName = m.Groups("name").Value
                        ' StringDictionary keys are case-insensitive and Add throws on a
                        ' repeat, so "/File" after "/file" stops parsing, the message lands in
                        ' errors, and later arguments are skipped. Quotes are trimmed from
                        ' both ends of the value.
                        Me.Add(lastName, m.Groups("value").Value.Trim(trimChars))
                    ElseIf Not lastName Is Nothing Then
                        ' string hasn't matched a name value pattern
                        ' check to see if last name was empty -
                        ' assume parameter is part of last name
                        Me(lastName) = p.Trim(trimChars)
                    End If
                Next
            Catch ex As Exception
                errors = FixIt.ErrorDetails(ex)
            End Try
        End If
    End Sub
End Class
