' Stand-in for the vendor's web server (and the S3 storage it points to), which cannot be
' reached here. HTTP on 127.0.0.1, serving a data folder laid out by host name and path:
' - a proxy request (GET http://host/path) is served from <data>\host\path;
' - CONNECT is refused, so the program falls back from https to http by itself;
' - a plain request (GET /bucket/key, S3 path style through AWS_ENDPOINT_URL_S3) is served from
'   <data>\s3\bucket\key, the bucket name URL-decoded (it may hold a "/");
' - a file that is missing but named in <data>\catalogue.ini is answered with the stand-in
'   installer <data>\installer.exe.
' Credentials sent with a request are not checked. Usage: WebServer.exe <data folder> <port>;
' it runs until it is stopped (Stop, or the process is ended).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module WebServer
    Private m_Listener As TcpListener
    Private m_Root As String

    Sub Main(ByVal args() As String)
        Start(args(0), CInt(args(1)))
        Console.WriteLine("Serving " & args(0) & " on 127.0.0.1:" & args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal sRoot As String, ByVal iPort As Integer)
        m_Root = sRoot
        m_Listener = New TcpListener(IPAddress.Loopback, iPort)
        m_Listener.Start()
        Dim t As New Thread(AddressOf AcceptLoop)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        m_Listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient
            Try
                client = m_Listener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            Dim t As New Thread(Sub() Answer(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>The local file for a request target, or Nothing when there is none.</summary>
    Public Function LocalFileFor(ByVal sTarget As String) As String
        Dim sRel As String
        If sTarget.StartsWith("/") Then
            sRel = "s3/" & Uri.UnescapeDataString(sTarget.Split("?"c)(0).TrimStart("/"c))
        Else
            Dim u As New Uri(sTarget)
            sRel = u.Host & Uri.UnescapeDataString(u.AbsolutePath)
        End If
        Dim sFile As String = Path.Combine(m_Root, sRel.Replace("\"c, "/"c))
        If File.Exists(sFile) Then Return sFile
        Dim sCatalogue As String = Path.Combine(m_Root, "catalogue.ini")
        If File.Exists(sCatalogue) Then
            For Each sLine As String In File.ReadAllLines(sCatalogue)
                If sLine.StartsWith(Path.GetFileName(sFile) & "=", StringComparison.OrdinalIgnoreCase) Then
                    Return Path.Combine(m_Root, "installer.exe")
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Sub Answer(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim sHead As String = ReadHead(stream)
                Dim sParts() As String = sHead.Split(" "c)
                If sParts.Length < 2 Then Exit Sub
                If sParts(0) = "CONNECT" Then
                    Reply(stream, "403 Forbidden", Nothing, False)
                    Exit Sub
                End If
                Dim sFile As String = LocalFileFor(sParts(1))
                If sFile Is Nothing Then
                    Reply(stream, "404 Not Found", Nothing, False)
                Else
                    Reply(stream, "200 OK", File.ReadAllBytes(sFile), sParts(0) = "HEAD")
                End If
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>Reads the request line and headers; returns the request line.</summary>
    Private Function ReadHead(ByVal stream As NetworkStream) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Exit Do
            sb.Append(ChrW(b))
            If sb.Length >= 4 AndAlso sb.ToString(sb.Length - 4, 4) = vbCrLf & vbCrLf Then Exit Do
        Loop
        Return sb.ToString().Split(ControlChars.Cr)(0)
    End Function

    Private Sub Reply(ByVal stream As NetworkStream, ByVal sStatus As String, ByVal yBody() As Byte, ByVal bHeadOnly As Boolean)
        If yBody Is Nothing Then yBody = Encoding.ASCII.GetBytes(sStatus)
        Dim sHead As String = "HTTP/1.1 " & sStatus & vbCrLf &
            "Content-Type: application/octet-stream" & vbCrLf &
            "Content-Length: " & yBody.Length & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf
        Dim yHead() As Byte = Encoding.ASCII.GetBytes(sHead)
        stream.Write(yHead, 0, yHead.Length)
        If Not bHeadOnly Then stream.Write(yBody, 0, yBody.Length)
        stream.Flush()
    End Sub
End Module
