' Stands in for the VirusTotalNet client together with the VirusTotal service behind it. Uploaded
' files are kept in a store folder (VIRUSTOTAL_STORE, default %TEMP%\VirusTotalStore) under their
' MD5 with an HTML report beside them, whose file URL is the permalink. Like the public API quota it
' allows VIRUSTOTAL_REQUESTS_PER_MINUTE requests (default 4) per sliding minute in a process. Any
' API key is taken.
Namespace VirusTotalNet

    Public Class VirusTotal
        Private Shared ReadOnly s_requests As New Queue(Of DateTime)

        Public Sub New(apiKey As String)
        End Sub

        ''' <summary>Chooses HTTPS in the real client; the store is reached as a folder either way.</summary>
        Public Property UseTLS As Boolean

        Public Async Function GetFileReportAsync(resource As String) As Task(Of Results.FileReport)
            CountRequest()
            Return Await Task.Run(
                Function()
                    ' Reports are looked up only under a lowercase MD5 file name, so a SHA-1 or
                    ' SHA-256 resource, which the VirusTotal service also accepts, comes back
                    ' NotPresent in this stub even for a file already stored.
                    Dim report = ReportPath(resource.ToLowerInvariant())
                    If Not File.Exists(report) Then Return New Results.FileReport With {.ResponseCode = ResponseCodes.FileReportResponseCode.NotPresent}
                    Return New Results.FileReport With {.ResponseCode = ResponseCodes.FileReportResponseCode.Present, .Permalink = New Uri(report).AbsoluteUri}
                End Function)
        End Function

        Public Async Function ScanFileAsync(file As FileInfo) As Task(Of Results.ScanResult)
            CountRequest()
            Return Await Task.Run(
                Function()
                    If Not file.Exists Then Return New Results.ScanResult With {.ResponseCode = ResponseCodes.ScanFileResponseCode.Error}
                    Dim bytes = IO.File.ReadAllBytes(file.FullName)
                    Dim md5 = Hex(Security.Cryptography.MD5.Create().ComputeHash(bytes))
                    Dim stored = Path.Combine(Store(), md5)
                    If Not IO.File.Exists(stored) Then IO.File.WriteAllBytes(stored, bytes)
                    Dim report = ReportPath(md5)
                    IO.File.WriteAllText(report, String.Format(
                        "<html><head><meta charset=""utf-8""><title>{0}</title></head><body><h1>{0}</h1><table>" &
                        "<tr><td>Size</td><td>{1} bytes</td></tr><tr><td>MD5</td><td>{2}</td></tr><tr><td>SHA-256</td><td>{3}</td></tr>" &
                        "<tr><td>Uploaded</td><td>{4:yyyy-MM-dd HH:mm:ss}</td></tr><tr><td>Report</td><td>{5:yyyy-MM-dd HH:mm:ss}</td></tr></table></body></html>",
                        Net.WebUtility.HtmlEncode(file.Name), bytes.Length, md5, Hex(SHA256.Create().ComputeHash(bytes)),
                        IO.File.GetLastWriteTime(stored), DateTime.Now))
                    ' The report is written before Queued is returned, so a GetFileReportAsync for
                    ' the same MD5 right afterwards already answers Present, whereas the service
                    ' keeps a new upload's report queued until its scan finishes.
                    Return New Results.ScanResult With {.ResponseCode = ResponseCodes.ScanFileResponseCode.Queued, .Permalink = New Uri(report).AbsoluteUri}
                End Function)
        End Function

        Private Shared Sub CountRequest()
            Dim limit As Integer
            If Not Integer.TryParse(Environment.GetEnvironmentVariable("VIRUSTOTAL_REQUESTS_PER_MINUTE"), limit) Then limit = 4
            SyncLock s_requests
                While s_requests.Count > 0 AndAlso DateTime.Now - s_requests.Peek() >= TimeSpan.FromMinutes(1)
                    s_requests.Dequeue()
                End While
                If s_requests.Count >= limit Then Throw New Exceptions.RateLimitException("You have reached the " & limit & " requests pr. min. limit of VirusTotal")
                s_requests.Enqueue(DateTime.Now)
            End SyncLock
        End Sub

        Private Shared Function Store() As String
            Dim folder = Environment.GetEnvironmentVariable("VIRUSTOTAL_STORE")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "VirusTotalStore")
            Directory.CreateDirectory(folder)
            Return folder
        End Function

        Private Shared Function ReportPath(md5 As String) As String
            Return Path.Combine(Store(), md5 & ".html")
        End Function

        Private Shared Function Hex(hash As Byte()) As String
            Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
        End Function
    End Class

End Namespace

Namespace VirusTotalNet.Results
    Public Class FileReport
        Public Property ResponseCode As ResponseCodes.FileReportResponseCode
        Public Property Permalink As String
    End Class

    Public Class ScanResult
        Public Property ResponseCode As ResponseCodes.ScanFileResponseCode
        Public Property Permalink As String
    End Class
End Namespace

Namespace VirusTotalNet.ResponseCodes
    Public Enum FileReportResponseCode
        Queued = -2
        NotPresent = 0
        Present = 1
    End Enum

    Public Enum ScanFileResponseCode
        [Error] = 0
        Queued = 1
    End Enum
End Namespace

Namespace VirusTotalNet.Exceptions
    Public Class RateLimitException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
