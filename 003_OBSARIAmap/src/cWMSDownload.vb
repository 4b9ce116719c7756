' Downloads one URL to a file on a background thread that starts as soon as the object is
' constructed, then raises WMSDownloadDone with itself as sender. Response data is copied in 128
' KB blocks. Any exception ends the copy and may leave the file partial or missing, and nothing
' reports it beyond the event.
Imports System.Net
Public Class cWMSDownload
    Private _outputfile As String
    Private _url As String
    Public Event WMSDownloadDone As EventHandler

    Public Property outputfile As String
        Get
            Return Me._outputfile
        End Get
        Set(value As String)
            Me._outputfile = value
        End Set
    End Property

    Public Sub New(ByVal url As String, ByVal outputfile As String)
        'variables
        Me._outputfile = outputfile
        Me._url = url

        'start background thread
        Dim thdDownload As Threading.Thread
        thdDownload = New Threading.Thread(AddressOf DownloadThread)
        ' A background thread does not keep the process alive if a download is still running.
        thdDownload.IsBackground = True
        thdDownload.Start()
    End Sub

    Public Sub DownloadThread()

        Dim blockSize As Long = 1024 * 128, readByteCount As Long
        Dim binBuffer(blockSize - 1) As Byte
        Dim objStream As IO.Stream = Nothing
        Dim objFileStream As IO.FileStream = Nothing

        Dim objResp As WebResponse = Nothing

        Try
            Dim objReq As HttpWebRequest = WebRequest.Create(Me._url)
            ' No proxy is used; the request goes straight to the server.
            objReq.Proxy = Nothing
            objResp = objReq.GetResponse
            objStream = objResp.GetResponseStream()
            If objStream IsNot Nothing Then
                ' FileMode.Create overwrites any existing file of that name.
                objFileStream = New IO.FileStream(Me._outputfile, IO.FileMode.Create)
                If objFileStream IsNot Nothing Then
                    While (True)
                        readByteCount = objStream.Read(binBuffer, 0, blockSize)
                        ' Read returns 0 only at end of stream; a shorter read is still written in
                        ' full by using readByteCount.
                        If readByteCount = 0 Then Exit While
                        objFileStream.Write(binBuffer, 0, readByteCount)
                    End While
                End If
            End If
        Catch ex As Exception

        Finally
            ' Each close has its own Try, so one failed close does not skip the others.
            If objStream IsNot Nothing Then
                Try
                    objStream.Close()
                Catch ex As Exception

                End Try
            End If
            If objFileStream IsNot Nothing Then
                Try
                    objFileStream.Close()
                Catch ex As Exception

                End Try
            End If
            If objResp IsNot Nothing Then
                Try
                    objResp.Close()
                Catch ex As Exception

                End Try
            End If
        End Try
        ' Raised on the download thread, so handlers that touch controls must marshal to the UI
        ' thread. It is also raised when the request or copy throws.
        Me.OnDownloadFinished()
    End Sub

    Private Sub OnDownloadFinished()
        RaiseEvent WMSDownloadDone(Me, Nothing)
    End Sub

End Class
