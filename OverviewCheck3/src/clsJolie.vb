Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The answer of the Jolie helper service: the HTTP status code, its text and the body.
''' </summary>
Public Class TCPResult
    Public Property HTTPResult As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property RawData As String = String.Empty
End Class

''' <summary>
''' Talks to the Jolie helper service at clsSettings.IPAddress, port clsSettings.PortNum, with one
''' HTTP GET request per query.
''' </summary>
Public Class clsJolie

    ''' <summary>
    ''' The service's version, or 0.0 when it cannot be reached.
    ''' </summary>
    Public Shared Function Ping() As Version
        Dim Result = GetResult("?cmd=""version""")
        Dim Ver As Version = Nothing
        If Result.HTTPResult = "200" AndAlso Version.TryParse(Result.RawData.Trim, Ver) Then Return Ver
        Return New Version()
    End Function

    ''' <summary>
    ''' Sends a query such as ?cmd="xml"&amp;pid="…". A failed connection gives no status code and
    ''' the reason in Description.
    ''' </summary>
    Public Shared Function GetResult(Query As String) As TCPResult
        Dim Result As New TCPResult
        Try
            Using Client As New TcpClient()
                If Not Client.ConnectAsync(clsSettings.IPAddress, clsSettings.PortNum).Wait(3000) Then
                    Throw New TimeoutException("The Jolie service did not answer")
                End If
                Dim Stream = Client.GetStream()
                Dim Request = Encoding.UTF8.GetBytes($"GET /{Query.Replace(" ", "%20")} HTTP/1.0{vbCrLf}{vbCrLf}")
                Stream.Write(Request, 0, Request.Length)
                Dim Answer = New StreamReader(Stream, Encoding.UTF8).ReadToEnd
                ' "HTTP/1.0 200 OK", the headers, an empty line, then the body.
                Dim Status = Answer.Split({vbCrLf}, 2, StringSplitOptions.None)(0).Split({" "c}, 3)
                Result.HTTPResult = Status(1)
                Result.Description = If(Status.Length > 2, Status(2), String.Empty)
                Dim BodyStart = Answer.IndexOf(vbCrLf & vbCrLf)
                If BodyStart >= 0 Then Result.RawData = Answer.Substring(BodyStart + 4)
            End Using
        Catch ex As Exception
            Result.Description = If(ex.InnerException, ex).Message
        End Try
        Return Result
    End Function

End Class
