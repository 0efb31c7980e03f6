Imports System

Module Translations

    Public Lexicons As Hashtable

    Public Sub LoadTranslations(Language As String)
        ' Each call replaces the table with an empty one, and Language is not read.
        Lexicons = New Hashtable
    End Sub

    Public Function GetTranslation() As String

        ' Always returns an empty string, whatever was loaded.
        Return ""
    End Function

End Module
