''' <summary>
''' Keeps the translations shared by the application: English text to its translation, the shape
''' SetHelpText takes.
''' </summary>
Public Class TranslationHelper

    Public Shared ReadOnly Translations As New Dictionary(Of String, String)

    ''' <summary>
    ''' Empties the translations; LoadStaticData calls it each time the static data is loaded.
    ''' </summary>
    Public Shared Sub ClearTranslations()
        Translations.Clear()
    End Sub

End Class
