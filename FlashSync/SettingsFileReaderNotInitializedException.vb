''' <summary>
''' Exception type that takes no arguments and overrides Message so it always returns one fixed text
''' about an uninitialized SettingsFileReader.
''' </summary>
Public Class SettingsFileReaderNotInitializedException
    Inherits System.ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "The SettingsFileReader instance has not been properly initialized."
        End Get
    End Property

End Class
