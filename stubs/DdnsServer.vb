' Stand-in for the DDNS service, which the program reaches through its http_proxy setting.
' GET /sql/?user=NAME&pw=PASSWORD, with the name and password given at its start, is answered
' with the SQL stand-in's "host:port"; anything else gets an empty body.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class DdnsServer
    Private ReadOnly listener As TcpListener
    Private ReadOnly user As String
    Private ReadOnly password As String
    Private ReadOnly answer As String

    Public Sub New(ByVal port As Integer, ByVal user As String, ByVal password As String, ByVal answer As String)
        listener = New TcpListener(IPAddress.Loopback, port)
        Me.user = user
        Me.password = password
        Me.answer = answer
    End Sub

    Public Sub Start()
        listener.Start()
        Dim accept As New Thread(AddressOf AcceptLoop)
        accept.IsBackground = True
        accept.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Try
                Serve(client)
            Catch ex As Exception
            Finally
                client.Close()
            End Try
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine As String = reader.ReadLine()
        Dim header As String = reader.ReadLine()
        While header IsNot Nothing AndAlso header.Length > 0
            header = reader.ReadLine()
        End While
        ' A proxy gets the whole URL ("GET http://host/sql/?… HTTP/1.1"), a server only its path.
        Dim body As String = ""
        Dim parts As String() = If(requestLine, "").Split(" "c)
        If parts.Length = 3 AndAlso parts(0) = "GET" Then
            Dim url As New Uri(New Uri("http://localhost"), parts(1))
            Dim query As New Dictionary(Of String, String)
            For Each pair As String In url.Query.TrimStart("?"c).Split("&"c)
                Dim equals As Integer = pair.IndexOf("="c)
                If equals > 0 Then query(pair.Substring(0, equals)) = Uri.UnescapeDataString(pair.Substring(equals + 1))
            Next
            If url.AbsolutePath = "/sql/" AndAlso query.ContainsKey("user") AndAlso query.ContainsKey("pw") AndAlso query("user") = user AndAlso query("pw") = password Then
                body = answer
            End If
        End If
        Dim content As Byte() = Encoding.ASCII.GetBytes(body)
        Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(content, 0, content.Length)
    End Sub
End Class
