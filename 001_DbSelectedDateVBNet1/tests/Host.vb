Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' A copy of the built site, with the test page Helper.aspx, served by host/start.sh.
''' </summary>
Public Class Host
    Implements IDisposable

    ''' <summary>
    ''' Repo is five directory levels above the test binaries' folder. The site source and
    ''' host/start.sh are both found from it, so it depends on how deep the test output sits.
    ''' </summary>
    Private Shared ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Private ReadOnly server As Process
    Private ReadOnly site As String
    Public ReadOnly Url As String

    Public Sub New()
        Dim source As String = Path.Combine(Repo, "001_DbSelectedDateVBNet1/src")
        ' Each Host copies the site into its own temp folder, named with a GUID in "N" format (32
        ' hex digits, no dashes), so two fixtures never write into the same folder.
        site = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            ' The source prefix and one separator are cut off, so "<source>/obj/x" becomes
            ' "obj/x". StartsWith("obj") skips that entry and any other top-level name beginning
            ' with "obj".
            Dim relative As String = file.Substring(source.Length + 1)
            If Not relative.StartsWith("obj") Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(site, relative)))
                IO.File.Copy(file, Path.Combine(site, relative))
            End If
        Next
        ' Helper.aspx is taken from the test output folder and placed at the site root, which is
        ' where Helper.aspx on the host's URL is served from.
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Helper.aspx"), Path.Combine(site, "Helper.aspx"))

        ' Binding to port 0 makes the OS choose a free loopback port. The listener is stopped
        ' straight away so that start.sh can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' start.sh receives the site folder and the port as two space-separated arguments.
        ' UseShellExecute must be False for EnvironmentVariables to apply to the child.
        Dim start As New ProcessStartInfo(Path.Combine(Repo, "host/start.sh"), site & " " & port) With {.UseShellExecute = False}
        start.EnvironmentVariables("LC_ALL") = "C"
        server = Process.Start(start)
        Url = "http://127.0.0.1:" & port & "/"
        ' The page is polled up to 120 times, 500 ms apart, about one minute. Any status except
        ' 502 BadGateway counts as ready. A refused connection arrives from .Result as an
        ' AggregateException and is swallowed, so the loop retries.
        For i As Integer = 1 To 120
            Try
                Using client As New HttpClient()
                    If client.GetAsync(Url & "WebForm1.aspx").Result.StatusCode <> HttpStatusCode.BadGateway Then Return
                End Using
            Catch ex As AggregateException
            End Try
            Thread.Sleep(500)
        Next
        Throw New TimeoutException("The host did not start at " & Url)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' kill sends SIGTERM and is waited on. The server then gets up to 10 s to exit before its
        ' temp copy is deleted recursively.
        Process.Start("kill", "-TERM " & server.Id).WaitForExit()
        server.WaitForExit(10000)
        Directory.Delete(site, True)
    End Sub
End Class

''' <summary>
''' A browser with its own session cookie, which posts a page's form back with every input's value.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' Each Browser has its own CookieContainer, so its session is separate from any other
    ''' Browser's.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private ReadOnly url As String
    Public Page As String

    Public Sub New(ByVal pageUrl As String)
        url = pageUrl
        ' Page always holds the last HTML received, and PostBack builds its form from it.
        Page = client.GetStringAsync(url).Result
    End Sub

    Public Function PostBack(ByVal changes As Dictionary(Of String, String)) As String
        Dim form As New Dictionary(Of String, String)
        ' Only input tags with a double-quoted name before a double-quoted value match. Names and
        ' values are HTML-decoded, and a repeated name keeps the later value.
        For Each input As Match In Regex.Matches(Page, "<input[^>]*name=""([^""]*)""[^>]*value=""([^""]*)""[^>]*>")
            form(WebUtility.HtmlDecode(input.Groups(1).Value)) = WebUtility.HtmlDecode(input.Groups(2).Value)
        Next
        ' The changes are applied after the page's inputs, so they replace those fields or add new
        ' ones.
        For Each change As KeyValuePair(Of String, String) In changes
            form(change.Key) = change.Value
        Next
        Page = client.PostAsync(url, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
        Return Page
    End Function
End Class
