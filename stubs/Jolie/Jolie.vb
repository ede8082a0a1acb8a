' Stand-in for the Jolie helper service (not to be had here). Usage: Jolie.exe PORT COLLECTION.xml
' Listens on 127.0.0.1:PORT and answers one HTTP GET per connection:
'   ?cmd="version"                                  the service version
'   ?cmd="xml"&pid="ID"                             the DVD element of that profile
'   ?cmd="setdata"&pid="ID"&field="overview"&file="F" sets the overview from file F (UTF-8) and
'                                                   writes the collection back
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Jolie

    Private Const ServiceVersion As String = "1.23.0"
    Private m_CollectionFile As String

    Sub Main(args As String())
        m_CollectionFile = args(1)
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        Listener.Start()
        Console.WriteLine($"Jolie stand-in listening on 127.0.0.1:{args(0)}")
        Do
            Using Client = Listener.AcceptTcpClient()
                Dim Stream = Client.GetStream()
                Dim RequestLine = New StreamReader(Stream, Encoding.UTF8).ReadLine()
                Dim Status As String = "200 OK"
                Dim Body As String
                Try
                    Body = Answer(ParseQuery(RequestLine))
                Catch ex As Exception
                    Status = "400 " & ex.Message
                    Body = String.Empty
                End Try
                Dim Reply = Encoding.UTF8.GetBytes($"HTTP/1.0 {Status}{vbCrLf}Content-Type: text/plain; charset=utf-8{vbCrLf}{vbCrLf}{Body}")
                Stream.Write(Reply, 0, Reply.Length)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' "GET /?cmd="xml"&amp;pid="1" HTTP/1.0" gives cmd → xml, pid → 1.
    ''' </summary>
    Private Function ParseQuery(RequestLine As String) As Dictionary(Of String, String)
        Dim Query = RequestLine.Split(" "c)(1)
        Query = Query.Substring(Query.IndexOf("?"c) + 1)
        Dim Values As New Dictionary(Of String, String)
        For Each Pair In Query.Split("&"c)
            Dim Parts = Uri.UnescapeDataString(Pair).Split({"="c}, 2)
            If Parts.Length = 2 Then Values(Parts(0)) = Parts(1).Trim(""""c)
        Next
        Return Values
    End Function

    Private Function Answer(Query As Dictionary(Of String, String)) As String
        Select Case Query("cmd")
            Case "version"
                Return ServiceVersion
            Case "xml"
                Return FindProfile(XDocument.Load(m_CollectionFile), Query("pid")).ToString
            Case "setdata"
                If Query("field") <> "overview" Then Throw New ArgumentException("Unknown field")
                Dim Collection = XDocument.Load(m_CollectionFile, LoadOptions.PreserveWhitespace)
                Dim Overview = FindProfile(Collection, Query("pid")).Element("Overview")
                Overview.Value = File.ReadAllText(Query("file"), Encoding.UTF8).TrimEnd(vbCr, vbLf)
                Collection.Save(m_CollectionFile, SaveOptions.DisableFormatting)
                Return "OK"
            Case Else
                Throw New ArgumentException("Unknown command")
        End Select
    End Function

    Private Function FindProfile(Collection As XDocument, ID As String) As XElement
        Dim Profile = Collection.Root.Elements("DVD").FirstOrDefault(Function(D) CStr(D.Element("ID")) = ID)
        If Profile Is Nothing Then Throw New ArgumentException("Unknown profile")
        Return Profile
    End Function

End Module
