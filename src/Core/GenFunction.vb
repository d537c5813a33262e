Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' General functions of the hospital system that the page calls: HTTP requests and the log file.
    ''' </summary>
    Public Class GenFunction
        Private Shared ReadOnly LogLock As New Object

        ''' <summary>
        ''' Sends body to url with the method and headers given, puts the reply's text into response
        ''' and returns whether the server answered with success.
        ''' </summary>
        Public Function SendRequest(ByVal url As String, ByVal body As String, ByVal method As String, ByRef response As String, ByVal headers As Dictionary(Of String, String)) As Boolean
            Try
                Dim request As HttpWebRequest = WebRequest.Create(url)
                request.Method = method
                For Each header As KeyValuePair(Of String, String) In headers
                    If header.Key = "Content-Type" Then
                        request.ContentType = header.Value
                    Else
                        request.Headers.Add(header.Key, header.Value)
                    End If
                Next
                Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                Using stream As Stream = request.GetRequestStream()
                    stream.Write(bytes, 0, bytes.Length)
                End Using
                Using reply As WebResponse = request.GetResponse(), reader As New StreamReader(reply.GetResponseStream())
                    response = reader.ReadToEnd()
                End Using
                Return True
            Catch ex As Exception
                If TypeOf ex Is WebException AndAlso CType(ex, WebException).Response IsNot Nothing Then
                    Using reader As New StreamReader(CType(ex, WebException).Response.GetResponseStream())
                        response = reader.ReadToEnd()
                    End Using
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Appends a dated entry with the message and the exception to the day's log file, in the
        ''' folder that the LogFolder setting names (relative to the site's root unless rooted).
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal pageName As String, ByVal methodName As String)
            Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings("LogFolder"))
            SyncLock LogLock
                Directory.CreateDirectory(folder)
                File.AppendAllText(Path.Combine(folder, "Log_" & Now.ToString("yyyyMMdd") & ".txt"),
                    Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & pageName & " " & methodName & " " & message & Environment.NewLine & ex.ToString() & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

End Namespace
