' Stand-in for the vendor's web server (and the S3 storage it points to), which cannot be
' reached here. HTTP on 127.0.0.1, serving a data folder laid out by host name and path:
' - a proxy request (GET http://host/path) is served from <data>\host\path;
' - CONNECT host:port is answered with TLS as that host, and the request inside it is served as
'   https://host/path. The host's certificate is made on its first request with Debian's openssl
'   and signed by the stand-in's own authority, which Start adds to the user's Mono trust store
'   with cert-sync; both are kept in ~/.config/armstub-tls;
' - a plain request (GET /bucket/key, S3 path style through AWS_ENDPOINT_URL_S3) is served from
'   <data>\s3\bucket\key, the bucket name URL-decoded (it may hold a "/");
' - a file that is missing but named in <data>\catalogue.ini is answered with the stand-in
'   installer <data>\installer.exe.
' Credentials sent with a request are not checked. Usage: WebServer.exe <data folder> <port>;
' it runs until it is stopped (Stop, or the process is ended).
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Public Module WebServer
    Private m_Listener As TcpListener
    Private m_Root As String
    Private ReadOnly m_Tls As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "armstub-tls")

    Sub Main(ByVal args() As String)
        Start(args(0), CInt(args(1)))
        Console.WriteLine("Serving " & args(0) & " on 127.0.0.1:" & args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal sRoot As String, ByVal iPort As Integer)
        m_Root = sRoot
        Directory.CreateDirectory(m_Tls)
        If Not File.Exists(Path.Combine(m_Tls, "ca.pem")) Then
            Tool("openssl", "req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.pem -days 3650 -subj /CN=ARM-stand-in-authority")
        End If
        Tool("cert-sync", "--quiet --user ca.pem")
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
                Dim sParts() As String = ReadHead(stream).Split(" "c)
                If sParts.Length < 2 Then Exit Sub
                If sParts(0) <> "CONNECT" Then
                    Serve(stream, sParts(0), sParts(1))
                    Exit Sub
                End If
                Dim sHost As String = sParts(1).Split(":"c)(0)
                Dim yHead() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                stream.Write(yHead, 0, yHead.Length)
                Using tls As New SslStream(stream)
                    tls.AuthenticateAsServer(CertificateFor(sHost), False, SslProtocols.Tls12, False)
                    sParts = ReadHead(tls).Split(" "c)
                    If sParts.Length >= 2 Then Serve(tls, sParts(0), "https://" & sHost & sParts(1))
                End Using
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub Serve(ByVal stream As Stream, ByVal sMethod As String, ByVal sTarget As String)
        Dim sFile As String = LocalFileFor(sTarget)
        If sFile Is Nothing Then
            Reply(stream, "404 Not Found", Nothing, False)
        Else
            Reply(stream, "200 OK", File.ReadAllBytes(sFile), sMethod = "HEAD")
        End If
    End Sub

    ''' <summary>The certificate for a host, made on its first request and signed by the stand-in's authority.</summary>
    Private Function CertificateFor(ByVal sHost As String) As X509Certificate2
        SyncLock m_Tls
            If Not File.Exists(Path.Combine(m_Tls, sHost & ".pfx")) Then
                File.WriteAllText(Path.Combine(m_Tls, sHost & ".ext"), "subjectAltName=DNS:" & sHost)
                Tool("openssl", "req -new -newkey rsa:2048 -nodes -keyout " & sHost & ".key -out " & sHost & ".csr -subj /CN=" & sHost)
                Tool("openssl", "x509 -req -in " & sHost & ".csr -CA ca.pem -CAkey ca.key -CAcreateserial -days 3650 -extfile " & sHost & ".ext -out " & sHost & ".pem")
                Tool("openssl", "pkcs12 -export -in " & sHost & ".pem -inkey " & sHost & ".key -out " & sHost & ".pfx -passout pass: -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg SHA1")
            End If
        End SyncLock
        Return New X509Certificate2(Path.Combine(m_Tls, sHost & ".pfx"), "")
    End Function

    ''' <summary>Runs a Debian tool in the certificate folder and waits for it.</summary>
    Private Sub Tool(ByVal sExe As String, ByVal sArgs As String)
        Dim psi As New ProcessStartInfo(sExe, sArgs)
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        psi.WorkingDirectory = m_Tls
        Using p As Process = Process.Start(psi)
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>Reads the request line and headers; returns the request line.</summary>
    Private Function ReadHead(ByVal stream As Stream) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Exit Do
            sb.Append(ChrW(b))
            If sb.Length >= 4 AndAlso sb.ToString(sb.Length - 4, 4) = vbCrLf & vbCrLf Then Exit Do
        Loop
        Return sb.ToString().Split(ControlChars.Cr)(0)
    End Function

    Private Sub Reply(ByVal stream As Stream, ByVal sStatus As String, ByVal yBody() As Byte, ByVal bHeadOnly As Boolean)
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
