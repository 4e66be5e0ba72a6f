Option Strict On

Imports System.IO
Imports System.Collections.Specialized

''' <summary>
''' Reads and writes an INI-style settings file: a [section] line, then its key=value lines.
''' Section and key names are matched without case; values keep the order they were added in.
''' </summary>
Public Class CSettingsFileReader

    Private m_sFilename As String
    Private m_sOutputFilename As String
    'Section name -> (key -> value)
    Private m_oSections As New OrderedDictionary(StringComparer.OrdinalIgnoreCase)
    'The settings as last read or saved; IsDirty compares against it
    Private m_sSavedText As String = ""

    ''' <summary>
    ''' Reads sFile when it exists. Otherwise bCreate True creates it empty, and False leaves it
    ''' to the first Save.
    ''' </summary>
    Public Sub New(ByVal sFile As String, Optional ByVal bCreate As Boolean = True)

        m_sFilename = sFile
        If File.Exists(sFile) Then
            Dim oSection As OrderedDictionary = Nothing
            For Each sLine As String In File.ReadAllLines(sFile)
                sLine = sLine.Trim
                If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                    oSection = GetSection(sLine.Substring(1, sLine.Length - 2), True)
                ElseIf Not oSection Is Nothing AndAlso Not sLine.StartsWith(";") AndAlso sLine.IndexOf("="c) > 0 Then
                    oSection(sLine.Substring(0, sLine.IndexOf("="c)).Trim) = sLine.Substring(sLine.IndexOf("="c) + 1)
                End If
            Next
            m_sSavedText = ToText()
        ElseIf bCreate Then
            File.WriteAllText(sFile, "")
        End If

    End Sub

    Public ReadOnly Property Filename() As String
        Get
            Return m_sFilename
        End Get
    End Property

    ''' <summary>
    ''' Where Save writes.
    ''' </summary>
    Public Property OutputFilename() As String
        Get
            Return m_sOutputFilename
        End Get
        Set(ByVal Value As String)
            m_sOutputFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' True when a value changed since the file was read or saved.
    ''' </summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return ToText() <> m_sSavedText
        End Get
    End Property

    Public Function GetValue(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String

        Dim oSection As OrderedDictionary = GetSection(sSection, False)
        If oSection Is Nothing OrElse Not oSection.Contains(sKey) Then Return sDefault
        Return CStr(oSection(sKey))

    End Function

    ''' <summary>
    ''' A key of Nothing empties the section.
    ''' </summary>
    Public Sub SetValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)

        If sKey Is Nothing Then
            If Not GetSection(sSection, False) Is Nothing Then GetSection(sSection, False).Clear()
        Else
            GetSection(sSection, True)(sKey) = sValue
        End If

    End Sub

    ''' <summary>
    ''' The section's values in file order; empty when the section holds none.
    ''' </summary>
    Public Function AllValuesInSection(ByVal sSection As String) As StringCollection

        Dim colValues As New StringCollection
        Dim oSection As OrderedDictionary = GetSection(sSection, False)
        If Not oSection Is Nothing Then
            For Each sValue As String In oSection.Values
                colValues.Add(sValue)
            Next
        End If
        Return colValues

    End Function

    Public Sub Save()

        If m_sOutputFilename Is Nothing OrElse m_sOutputFilename.Length = 0 Then
            Throw New SettingsFileReaderNotInitializedException
        End If
        Dim sText As String = ToText()
        File.WriteAllText(m_sOutputFilename, sText)
        m_sSavedText = sText

    End Sub

    Private Function GetSection(ByVal sSection As String, ByVal bCreate As Boolean) As OrderedDictionary

        If bCreate AndAlso Not m_oSections.Contains(sSection) Then
            m_oSections.Add(sSection, New OrderedDictionary(StringComparer.OrdinalIgnoreCase))
        End If
        Return CType(m_oSections(sSection), OrderedDictionary)

    End Function

    ''' <summary>
    ''' The file's text; an empty section is left out.
    ''' </summary>
    Private Function ToText() As String

        Dim sb As New System.Text.StringBuilder
        For Each oSection As DictionaryEntry In m_oSections
            Dim oValues As OrderedDictionary = CType(oSection.Value, OrderedDictionary)
            If oValues.Count > 0 Then
                sb.AppendLine("[" & CStr(oSection.Key) & "]")
                For Each oValue As DictionaryEntry In oValues
                    sb.AppendLine(CStr(oValue.Key) & "=" & CStr(oValue.Value))
                Next
                sb.AppendLine()
            End If
        Next
        Return sb.ToString

    End Function

End Class
