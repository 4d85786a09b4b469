' Wraps an S3 client that the constructor builds once from an access key pair, fixed to the US
' East 1 region, and holds for the object's lifetime. DownloadFile fetches one object by bucket
' and key and writes it to a local file while showing a wait cursor. It returns False on any
' failure. Close disposes the client, so it should be the last call.
Imports Amazon
Imports Amazon.S3
Imports Amazon.S3.Model
Public Class AWScloud
   '*************************************************************************************************************************************
    '                                               Set up AWS client private object
    Private m_AWSclient As AmazonS3Client
    '*************************************************************************************************************************************
    '                                               Initialize AWS client during Sub New procedure
    Public Sub New(ByVal sAccessKey As String, ByVal sSecretKey As String)
        m_AWSclient = New AmazonS3Client(sAccessKey, sSecretKey, RegionEndpoint.USEast1)
    End Sub
    '*************************************************************************************************************************************
    '                                               Verify AWS client instance was created
    Function Connected() As Boolean
        ' Only checks whether the field holds a client object; no request is made to S3.
        If m_AWSclient IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function
    Sub Close()
        If m_AWSclient IsNot Nothing Then m_AWSclient.Dispose()
    End Sub
    ''' <summary>
    ''' True only after the whole object is written to sDestFile; both catch branches fall through
    ''' to Return False.
    ''' </summary>
    Function DownloadFile(ByVal sBucketName As String, ByVal sFileName As String, _
                          ByVal sDestFile As String) As Boolean
        Dim sMsg As String
        ' The saved cursor is restored in Finally on every path, including the early Return True.
        Dim CurCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim request As New GetObjectRequest
            With request
                .BucketName = sBucketName
                .Key = sFileName
            End With
            ' Process response.
            Using response As GetObjectResponse = m_AWSclient.GetObject(request)
                response.WriteResponseStreamToFile(sDestFile)
            End Using
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            Return True
        Catch Ex1 As Amazon.S3.AmazonS3Exception
            ' For example, a bad key gives "Access license is invalid"; codes not listed keep the
            ' service message, and these reach only WriteToDebugLog.
            Select Case Ex1.ErrorCode
                Case "InvalidAccessKeyId", "SignatureDoesNotMatch"
                    sMsg = "Access license is invalid"
                Case "NoSuchBucket"
                    sMsg = "Destination does not exist"
                Case Else
                    sMsg = Ex1.Message
            End Select
            WriteToDebugLog("Unable to Download " + sFileName + _
                            vbNewLine + "Due to Error " + sMsg)
        Catch Ex As Exception
            ' Any non-S3 exception goes to MsgBoxWithLog with Err.Description instead of the debug
            ' log.
            MsgBoxWithLog("Unable to Download " + sFileName + _
                       vbNewLine + "Due to Error " + Err.Description)
        Finally
            Cursor.Current = CurCursor
        End Try
        Return False
    End Function
End Class
