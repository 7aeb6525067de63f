''' <summary>
''' Keeps the translations shared by the application: English text to its translation, the shape
''' SetHelpText takes.
''' </summary>
Public Class TranslationHelper

    Public Shared ReadOnly Translations As New Dictionary(Of String, String)

    ''' <summary>
    ''' Empties the translations so they are read again for the static data just loaded.
    ''' </summary>
    Public Shared Sub ClearTranslations()
        Translations.Clear()
    End Sub

End Class
