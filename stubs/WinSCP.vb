' Stand-in for WinSCP (its .NET assembly): a working replacement that hands on to System.Net.FtpWebRequest (FTP only, passive), with only the members DataImportUtility calls.
Imports System.IO
Imports System.Net

Namespace WinSCP
    Public Enum Protocol
        Sftp
        Scp
        Ftp
    End Enum
    Public Enum TransferMode
        Binary
        Ascii
        Automatic
    End Enum
    Public Enum TransferResumeSupportState
        [Default]
        [On]
        Off
        Smart
    End Enum

    Public Class SessionOptions
        Public Protocol As Protocol = Protocol.Sftp
        Public HostName, UserName, Password As String
        Public PortNumber As Integer
    End Class

    Public Class TransferResumeSupport
        Public State As TransferResumeSupportState
    End Class

    ' Only TransferMode is used (Ascii sends as text); the rest is accepted and ignored.
    Public Class TransferOptions
        Public TransferMode As TransferMode
        Public FilePermissions As Object
        Public PreserveTimestamp As Boolean
        Public ReadOnly ResumeSupport As New TransferResumeSupport
    End Class

    Public Class TransferOperationResult
        Public ReadOnly Failures As New List(Of Exception)
        Public ReadOnly Property IsSuccess As Boolean
            Get
                Return Failures.Count = 0
            End Get
        End Property
        Public Sub Check()
            If Failures.Count > 0 Then Throw Failures(0)
        End Sub
    End Class

    Public Class Session
        Implements IDisposable
        Private Opt As SessionOptions

        ' Checks the login by listing "/".
        Public Sub Open(options As SessionOptions)
            ' WinSCP itself also opens SFTP, SCP and other protocols; this stub accepts only FTP
            ' and throws NotSupportedException for everything else.
            If options.Protocol <> Protocol.Ftp Then Throw New NotSupportedException("Only FTP is supported here.")
            Opt = options
            Call Request("/", WebRequestMethods.Ftp.ListDirectory).GetResponse().Close()
        End Sub
        Public Sub CreateDirectory(path As String)
            Call Request(path, WebRequestMethods.Ftp.MakeDirectory).GetResponse().Close()
        End Sub
        Public Sub RemoveFiles(path As String)
            Call Request(path, WebRequestMethods.Ftp.DeleteFile).GetResponse().Close()
        End Sub
        ''' <summary>
        ''' Unlike WinSCP, which expands wildcards and whole directories in localPath, this stub
        ''' sends exactly one file to exactly one remote path.
        ''' </summary>
        Public Function PutFiles(localPath As String, remotePath As String, remove As Boolean, options As TransferOptions) As TransferOperationResult
            Dim res As New TransferOperationResult
            Try
                Dim rq = Request(remotePath, WebRequestMethods.Ftp.UploadFile, options)
                Using src = File.OpenRead(localPath), dst = rq.GetRequestStream()
                    src.CopyTo(dst)
                End Using
                rq.GetResponse().Close()
                If remove Then File.Delete(localPath)
            Catch ex As Exception
                res.Failures.Add(ex)
            End Try
            Return res
        End Function
        ' With remove, the remote file is deleted after a good download; a failed delete is ignored.
        Public Function GetFiles(remotePath As String, localPath As String, remove As Boolean, options As TransferOptions) As TransferOperationResult
            Dim res As New TransferOperationResult
            Try
                Using rs = Request(remotePath, WebRequestMethods.Ftp.DownloadFile, options).GetResponse(), src = rs.GetResponseStream(), dst = File.Create(localPath)
                    src.CopyTo(dst)
                End Using
            Catch ex As Exception
                res.Failures.Add(ex)
                Return res
            End Try
            If remove Then
                Try
                    RemoveFiles(remotePath)
                Catch
                End Try
            End If
            Return res
        End Function
        Private Function Request(path As String, method As String, Optional options As TransferOptions = Nothing) As FtpWebRequest
            If Opt Is Nothing Then Throw New InvalidOperationException("The session is not open.")
            Dim rq = CType(WebRequest.Create("ftp://" & Opt.HostName & ":" & If(Opt.PortNumber = 0, 21, Opt.PortNumber) & path), FtpWebRequest)
            rq.Method = method
            rq.Credentials = New NetworkCredential(Opt.UserName, Opt.Password)
            rq.UsePassive = True
            ' Automatic is sent as binary here, while WinSCP picks text mode for files that match
            ' its text file mask.
            rq.UseBinary = options Is Nothing OrElse options.TransferMode <> TransferMode.Ascii
            rq.KeepAlive = False
            Return rq
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            Opt = Nothing
        End Sub
    End Class
End Namespace
