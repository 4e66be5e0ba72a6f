Option Strict On

Imports System.IO

''' <summary>
''' Provides utilities for dealing with a log file
''' </summary>
''' <remarks></remarks>
Public Class CLog

    ''' <summary>
    ''' Each instance keeps the file open for appending from construction until Close.
    ''' </summary>
    Private _Path As String
    Private _Stream As StreamWriter
    ''' <summary>
    ''' Every entry starts with this marker so entries stand apart from the dashed start and close
    ''' lines.
    ''' </summary>
    Private _LINE_MARKER As String = "-->"

    Public Sub WriteLine(ByVal sText As String, _
                         Optional ByVal bTimeStamp As Boolean = True)

        If bTimeStamp Then
            Me._Stream.WriteLine(Me._LINE_MARKER & Now.ToString & " -- " & sText)
        Else
            Me._Stream.WriteLine(Me._LINE_MARKER & sText)
        End If

    End Sub
    Public Sub WriteError(ByVal ex As Exception, _
                          Optional ByVal sText As String = "")

        Me._Stream.WriteLine(Me._LINE_MARKER & "<ERROR> " & Now.ToString & " -- " & sText & " -- " & ex.ToString)

    End Sub
    Public Sub New(ByVal path As String)

        Me._Path = path
        ' Append mode keeps entries from earlier runs.
        Me._Stream = New StreamWriter(Me._Path, True)

        Me._Stream.WriteLine(New String("-"c, 40))
        Me._Stream.WriteLine("Log started: " & Now.ToString)

    End Sub
    Public Sub Flush()
        Me._Stream.Flush()
    End Sub
    Public Sub Close()

        ' Failures here are swallowed, so a second Close does not throw.
        Try

            Me._Stream.WriteLine("Log closed: " & Now.ToString)
            Me._Stream.WriteLine(New String("-"c, 40))
            Me._Stream.Close()

        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Keeps roughly the last lMaxSizeKb KB, e.g. a 600 KB file with a 512 KB limit is read from
    ''' byte 614401 - 524288 = 90113. The cut can fall in the middle of an entry.
    ''' </summary>
    Public Sub Compact(Optional ByVal lMaxSizeKb As Long = 512)

        Const KB As Integer = 1024
        Dim sBuffer As String

        'If the log is too large, compact it to the last [MAX_SIZE_KB]
        'worth of log entries
        If (FileSystem.FileLen(Me._Path) / KB) > lMaxSizeKb Then

            'Read the log into a buffer
            Dim sr As New StreamReader(Me._Path)

            'Grab only the log lines that represent up to the max size of the
            'log as stated by the constant
            sr.BaseStream.Seek(sr.BaseStream.Length + 1 - (lMaxSizeKb * KB), SeekOrigin.Begin)
            sBuffer = sr.ReadToEnd

            sr.Close()

            'Rewrite the log
            Dim sw As New StreamWriter(Me._Path)
            sw.Write(sBuffer)
            sw.Flush()

            sw.Close()

        End If

    End Sub
    Public Property AutoFlush() As Boolean
        Get
            ' When true, every write is flushed at once.
            Return Me._Stream.AutoFlush
        End Get
        Set(ByVal Value As Boolean)
            Me._Stream.AutoFlush = Value
        End Set
    End Property

End Class
