' Stateless helper routines shared by the program: trailing-slash normalisation for paths and
' URLs, readable byte and duration strings, assembly metadata for an about box, OS version lookup,
' command-line switch parsing and unique folder naming. Each function stands alone and reads only
' its arguments or the process environment, so calls may come in any order. basMain relies on
' BSlashed to build the application data folder and on GetCommandLineSwitch to detect the s, f and
' v switches.
Option Strict On

Imports System.Reflection
Imports System.Text
Imports System.IO
Module basProcs

    ''' <summary>
    ''' Trims the path, then appends one separator only if it is missing, e.g. "C:\Data " becomes
    ''' "C:\Data\" while "C:\Data\" is returned trimmed; bForWeb switches the separator to "/".
    ''' </summary>
    Public Function BSlashed(ByVal sPath As String, Optional ByVal bForWeb As Boolean = False) As String
        Dim cSlash As Char
        If bForWeb Then cSlash = "/"c Else cSlash = System.IO.Path.DirectorySeparatorChar
        If sPath.Trim.EndsWith(cSlash) = False Then Return sPath.Trim & cSlash Else Return sPath.Trim
    End Function
    ''' <summary>
    ''' Removes at most one trailing separator after trimming, so "C:\Data\\" becomes "C:\Data\".
    ''' </summary>
    Public Function UnBSlashed(ByVal sPath As String, Optional ByVal bForWeb As Boolean = False) As String
        Dim cSlash As Char
        If bForWeb Then cSlash = "/"c Else cSlash = System.IO.Path.DirectorySeparatorChar
        If sPath.Trim.EndsWith(cSlash) Then Return sPath.Trim.Substring(0, sPath.Trim.Length - 1) Else Return sPath.Trim
    End Function
    ''' <summary>
    ''' Maps zero to an empty string so zero counts show as blank cells or labels.
    ''' </summary>
    Public Function ToStringCorrectForZero(ByVal i As Integer) As String
        If i = 0 Then Return "" Else Return i.ToString
    End Function
    ''' <summary>
    ''' Thresholds are 1024, 1024^2 and 1024^3, so each unit is used until the value reaches the
    ''' next power; e.g. 1536 gives 1.5 kb. The quotient is not rounded, so 1000000 gives 976.5625
    ''' kb.
    ''' </summary>
    Public Function FormatBytes(ByVal lBytes As Long) As String

        Dim iDivisor As Int64 = 1024
        Dim d As Double

        Select Case lBytes
            Case Is < 1024
                Return lBytes.ToString & " bytes"
            Case Is < 1048576
                d = lBytes / iDivisor
                Return d.ToString & " kb"
            Case Is < 1073741824
                d = lBytes / iDivisor / iDivisor
                Return d.ToString & " mb"
            Case Else
                d = lBytes / iDivisor / iDivisor / iDivisor
                Return d.ToString & " gb"
        End Select

    End Function
    ''' <summary>
    ''' Values of zero or less return "0 Seconds"; otherwise only non-zero parts appear, separated
    ''' by single spaces.
    ''' </summary>
    Public Function FormatSeconds(ByVal iSeconds As Integer) As String

        Dim iHours As Integer
        Dim iMins As Integer
        Dim iSecs As Integer
        Dim sTemp As String
        Dim sReturn As String

        If iSeconds > 0 Then
            iSecs = iSeconds
            ' Worked case for 3725: minutes are Fix(3725/60)=62, then 62 Mod 60 = 2; hours are
            ' Fix(3725/3600)=1; seconds are 3725 Mod 60 = 5, giving "1 Hr(s) 2 Min(s) 5 Sec(s)".
            iMins = CInt(Fix(iSeconds / 60))
            iHours = CInt(Fix(iSeconds / 60 / 60))
            iMins = iMins Mod 60
            iSecs = iSecs Mod 60
            If iHours > 0 Then sReturn = Trim$(Str$(iHours)) & " Hr(s)"
            If iMins > 0 Then
                If iHours > 0 Then
                    sTemp = " " & Trim$(Str$(iMins)) & " Min(s)"
                Else
                    sTemp = Trim$(Str$(iMins)) & " Min(s)"
                End If
                sReturn = sReturn & sTemp
            End If
            If iSecs > 0 Then
                If iHours > 0 Or iMins > 0 Then
                    sTemp = " " & Trim$(Str$(iSecs)) & " Sec(s)"
                Else
                    sTemp = Trim$(Str$(iSecs)) & " Sec(s)"
                End If
                sReturn = sReturn & sTemp
            End If
            If sReturn.Trim.Length = 0 Then sReturn = "n/a"
            Return sReturn
        Else
            Return "0 Seconds"
        End If


    End Function
    ''' <summary>
    ''' Filled by GetAssemblyAttributes; any field whose attribute is absent from the assembly stays
    ''' Nothing.
    ''' </summary>
    Public Structure AssemblyAttributes
        Public Name As String
        Public Title As String
        Public Description As String
        Public Product As String
        Public Version As String
        Public Company As String
        Public Copyright As String
        Public Trademark As String
    End Structure
    Public Sub ShowAboutMessage(Optional ByVal sExtraInfo As String = "")

        Dim sb As New StringBuilder

        sb.Append(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & vbNewLine)
        sb.Append("Version: " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & vbNewLine)
        sb.Append(basProcs.GetAssemblyAttributes.Copyright)

        If sExtraInfo.Length > 0 Then
            sb.Append(vbNewLine & vbNewLine)
            sb.Append(sExtraInfo)
        End If

        MsgBox(sb.ToString)

    End Sub
    ''' <summary>
    ''' Name and Version are parsed from the assembly's full name. The other fields are matched by
    ''' the exact type name of each custom attribute. If anything throws, Name is reset to an empty
    ''' string, but fields already filled are kept.
    ''' </summary>
    Public Function GetAssemblyAttributes() As AssemblyAttributes

        Try

            Dim ci As Assembly = System.Reflection.Assembly.GetEntryAssembly
            Const SEPERATOR_CHAR As String = ","
            Const NAME_VERSION_SEPERATOR_CHAR As String = "="
            Dim sFullName(), sNameAndVersion(), sAttribType As String
            Dim oAttribs() As Object
            Dim i As Integer

            'Parse out the assembly name and version
            sFullName = ci.FullName.Split(SEPERATOR_CHAR.ToCharArray)
            With GetAssemblyAttributes
                .Name = sFullName(0)
                sNameAndVersion = sFullName(1).Split(NAME_VERSION_SEPERATOR_CHAR.ToCharArray)
                .Version = sNameAndVersion(1)
            End With

            'Grab the attributes array and parse it
            oAttribs = ci.GetCustomAttributes(False)
            For i = 0 To oAttribs.Length - 1
                sAttribType = oAttribs(i).GetType.ToString
                Select Case sAttribType
                    Case "System.Reflection.AssemblyCompanyAttribute"
                        Dim oCa As System.Reflection.AssemblyCompanyAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyCompanyAttribute)
                        GetAssemblyAttributes.Company = oCa.Company.ToString
                    Case "System.Reflection.AssemblyCopyrightAttribute"
                        Dim oCa As System.Reflection.AssemblyCopyrightAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyCopyrightAttribute)
                        GetAssemblyAttributes.Copyright = oCa.Copyright.ToString
                    Case "System.Reflection.AssemblyDescriptionAttribute"
                        Dim oCa As System.Reflection.AssemblyDescriptionAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyDescriptionAttribute)
                        GetAssemblyAttributes.Description = oCa.Description.ToString
                    Case "System.Reflection.AssemblyProductAttribute"
                        Dim oCa As System.Reflection.AssemblyProductAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyProductAttribute)
                        GetAssemblyAttributes.Product = oCa.Product.ToString
                    Case "System.Reflection.AssemblyTrademarkAttribute"
                        Dim oCa As System.Reflection.AssemblyTrademarkAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyTrademarkAttribute)
                        GetAssemblyAttributes.Trademark = oCa.Trademark.ToString
                    Case "System.Reflection.AssemblyTitleAttribute"
                        Dim oCa As System.Reflection.AssemblyTitleAttribute
                        oCa = CType(oAttribs(i), System.Reflection.AssemblyTitleAttribute)
                        GetAssemblyAttributes.Title = oCa.Title.ToString
                End Select
            Next

        Catch
            GetAssemblyAttributes.Name = ""
        End Try

    End Function
    ''' <summary>
    ''' Uses text comparison, which ignores case, and turns StrComp's zero-for-equal result into
    ''' True.
    ''' </summary>
    Public Function StrCmp(ByVal s1 As String, ByVal s2 As String) As Boolean
        Return (StrComp(s1, s2, CompareMethod.Text) = 0)
    End Function
    ''' <summary>
    ''' Both wrappers return the version number when the platform matches and 0 otherwise, so a
    ''' non-zero result can serve as a yes.
    ''' </summary>
    Function IsWinNT() As Double
        Return GetOSVersion(PlatformID.Win32NT)
    End Function
    Function IsWin9x() As Double
        Return GetOSVersion(PlatformID.Win32Windows)
    End Function
    Public Function GetOSVersion(ByVal iPlatform As PlatformID) As Double
        Dim osVersion As OperatingSystem = System.Environment.OSVersion
        If osVersion.Platform = iPlatform Then
            ' Combines the parts as Major + Minor/10, e.g. 6 and 1 give 6.1.
            Return (osVersion.Version.Major + osVersion.Version.Minor / 10)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Matches "/name" or "-name" without regard to case. With bNoValue it returns the switch name
    ''' itself; otherwise it returns the following argument with surrounding double quotes trimmed.
    ''' If the switch is absent, or comes last with no value, sReturn is never assigned and Nothing
    ''' is returned. Any exception yields "".
    ''' </summary>
    Public Function GetCommandLineSwitch(ByVal sSwitch As String, Optional ByVal bNoValue As Boolean = False) As String

        Try

            Dim sArgs() As String
            Dim sArg As String
            Dim bReturnNext As Boolean
            Dim sReturn As String

            ' GetCommandLineArgs includes the program path as its first element; it is scanned
            ' like any other argument.
            sArgs = System.Environment.GetCommandLineArgs
            For Each sArg In sArgs
                If bReturnNext Then
                    sReturn = sArg.Trim("""".ToCharArray)
                    Exit For
                Else
                    If StrCmp(sArg.Trim, "/" & sSwitch) OrElse StrCmp(sArg.Trim, "-" & sSwitch) Then
                        If bNoValue Then
                            sReturn = sSwitch
                            Exit For
                        Else
                            bReturnNext = True
                        End If
                    Else
                        'nothing
                    End If
                End If
            Next

            Return sReturn

        Catch
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Appends 2, 3, ... straight onto the name with no separator until the name is free, e.g. if
    ''' "C:\Out" and "C:\Out2" exist the result is "C:\Out3". A path that does not exist is returned
    ''' unchanged. Nothing is created, so the name can be taken by the time the caller uses it.
    ''' </summary>
    Public Function GetUniqueFolderName(ByVal sPath As String) As String

        Dim i As Integer = 2
        Dim sTmp As String

        If Directory.Exists(sPath) Then
            sTmp = sPath & i.ToString
            Do While Directory.Exists(sTmp)
                i += 1
                sTmp = sPath & i.ToString
            Loop
            Return sTmp
        Else
            Return sPath
        End If

    End Function
    ''' <summary>
    ''' Thin wrappers over the Visual Basic Right and Left string functions, which return the whole
    ''' string when length exceeds it.
    ''' </summary>
    Public Function VBRight(ByVal str As String, _
                            ByVal length As Integer) As String

        Return Right(str, length)

    End Function
    Public Function VBLeft(ByVal str As String, _
                           ByVal length As Integer) As String

        Return Left(str, length)

    End Function
    ''' <summary>
    ''' Folder of the entry assembly's file, or "" if it cannot be resolved.
    ''' </summary>
    Public Function AppPath() As String
        Try
            Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
        Catch
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Wraps the text in double quotes, e.g. for command-line arguments holding spaces; quotes
    ''' already inside s are left as they are.
    ''' </summary>
    Public Function Quote(ByVal s As String) As String
        Return """" & s & """"
    End Function

End Module
