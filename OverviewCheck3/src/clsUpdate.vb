' Checks a remote plain-text version list for a newer release of a named program. Each CheckUpdate
' overload reduces its input to a name and a major.minor.build string and passes them to the
' two-argument form. That form downloads the list into m_dict, looks up the name and returns the
' listed version only when it is numerically higher. Every other outcome returns an empty string.
' m_dict is shared state rebuilt on each check, and NewExists reads it, so NewExists must only run
' after BuildDictionary.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Windows
Imports System.Reflection

Public Class clsUpdate

    ''' <summary>
    ''' Maps program name to version string, from lines of the form "name version".
    ''' </summary>
    Private Shared m_dict As Dictionary(Of String, String)

    'Set these values manually; the VersionFile setting points elsewhere
    Friend Const VersionFile As String = "http://updates.example/Versions.txt"

    ''' <summary>
    ''' Returns the newer version string, or an empty string for no network, no list, an unknown
    ''' name, no newer version or an error.
    ''' </summary>
    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String


        Try

            'Check for connection
            If Not NetworkInterface.GetIsNetworkAvailable Then Return String.Empty

            If Not BuildDictionary() Then Return String.Empty

            'Check for prog
            If Not m_dict.ContainsKey(ProgName) Then Return String.Empty

            'check for dubplicate versions
            If m_dict(ProgName) = CurrentVersion Then Return String.Empty

            'check for newer versions
            Dim newVersion = m_dict(ProgName)
            ' The equality test above is textual, so the numeric order decides here. For example,
            ' current 1.4.0 against listed 1.10.0 compares minor 4 < 10 and returns the new
            ' version.
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty

            Return newVersion

        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try


    End Function

    Public Shared Function CheckUpdate(assembly As Reflection.Assembly) As String

        Dim splitted = assembly.FullName.Split(",")
        Dim ProgName = splitted(0)
        Dim version = splitted(1).Split("=")(1).Split(".")
        Dim currentVersion = String.Join(".", {version(0), version(1), version(2)})

        Return CheckUpdate(ProgName, currentVersion)

    End Function

    Public Shared Function CheckUpdate() As String

        'Use this for application updates

        Dim currentVersion = My.Application.Info.Version
        ' The revision is left out to match the three-part versions in the list.
        Dim currentVersionstring = $"{currentVersion.Major}.{currentVersion.Minor}.{currentVersion.Build}"
        Return CheckUpdate(My.Application.Info.ProductName, currentVersionstring)

    End Function

    Private Shared Function BuildDictionary() As Boolean

        Dim success As Boolean = False

        Try
            ' Rebuilt on each call, so entries from an earlier check do not linger.
            m_dict = New Dictionary(Of String, String)
            Dim myClient = New WebClient()
            Dim myStream As Stream
            Try
                myClient.Headers.Add("User-Agent: Other")
                myStream = myClient.OpenRead(clsSettings.VersionFile)
            Catch ex As Exception
                ' Failing to open the list returns False without an error dialog.
                Return False
            End Try
            Dim sr = New StreamReader(myStream)
            Dim splitted As String()
            While sr.Peek >= 0
                ' Split with no arguments splits on whitespace. Only lines with exactly two
                ' tokens, such as "MyProg 1.4.0", are kept. A repeated name makes Add throw; that
                ' is reported below, and the entries read before it stay.
                splitted = sr.ReadLine.Split
                If splitted.Count = 2 Then
                    m_dict.Add(splitted(0), splitted(1))
                    ' True once at least one valid line has been added.
                    success = True
                End If
            End While
            sr.Close()
            myClient.Dispose()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Compares major, then minor, then build as integers. Equal versions fall through to False.
    ''' Fewer than three parts or a non-numeric part throws, which is reported, and the result is
    ''' False.
    ''' </summary>
    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean

        Try

            Dim currentV = CurrentVersion.Split(".".ToCharArray)
            Dim newV = m_dict(ProgName).Split(".".ToCharArray)

            'Major version
            If CInt(currentV(0)) > CInt(newV(0)) Then
                Return False
            ElseIf CInt(currentV(0)) < CInt(newV(0)) Then
                Return True
            End If

            'minor version
            If CInt(currentV(1)) > CInt(newV(1)) Then
                Return False
            ElseIf CInt(currentV(1)) < CInt(newV(1)) Then
                Return True

            End If
            'built version
            If CInt(currentV(2)) > CInt(newV(2)) Then
                Return False
            ElseIf CInt(currentV(2)) < CInt(newV(2)) Then
                Return True
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return False

    End Function

End Class
