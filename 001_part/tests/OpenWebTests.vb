''' <summary>
''' Runs the example site behind nginx on local ports, posts back a named button and checks the HTML
''' that comes back. The field initializer starts both servers whenever an instance is created, and
''' Dispose kills them. xUnit creates an instance for each test, so each test gets fresh servers on
''' the same ports.
''' </summary>
Public Class OpenWebTests
    Implements IDisposable

    Const Url As String = "http://127.0.0.1:8090/Default.aspx"
    ReadOnly Servers() As Process = {Start("fastcgi-mono-server4", "/applications=/:. /socket=tcp:127.0.0.1:9090"), Start("nginx", "-p . -c nginx.conf")}

    Shared Function Start(ByVal program As String, ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo(program, arguments)
        info.UseShellExecute = False
        ' The path is resolved from the test output directory, so relative paths in the arguments
        ' and nginx.conf point into the example folder.
        info.WorkingDirectory = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example")
        Return Process.Start(info)
    End Function

    ' Gets the page (the first request waits for the servers and the page's compilation), then
    ' posts back the named button with the page's hidden fields.
    Function PostBack(ByVal button As String) As String
        Dim client As New WebClient()
        Dim page As String = Nothing
        ' Retries for up to about a minute. If every try fails, page stays Nothing.
        For tries As Integer = 1 To 60
            Try
                page = client.DownloadString(Url)
                Exit For
            Catch ex As WebException
                Threading.Thread.Sleep(1000)
            End Try
        Next
        Dim fields As New Specialized.NameValueCollection()
        ' Copies every hidden field whose name starts with two underscores, such as the view
        ' state, so the server accepts the postback.
        For Each field As Match In Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            fields.Add(field.Groups(1).Value, field.Groups(2).Value)
        Next
        ' The submitted button's name tells the page which button was clicked.
        fields.Add(button, "x")
        Return Text.Encoding.UTF8.GetString(client.UploadValues(Url, fields))
    End Function

    <Fact>
    Public Sub ClickOpensNavigateUrlInSizedWindow()
        Dim response As String = PostBack("OpenWeb1")
        Assert.Contains("<input type=""submit"" name=""OpenWeb1"" value=""Open""", response)
        Assert.Contains("window.open('Default.aspx','','height=200,width=300,left=150,top=120');", response)
    End Sub

    <Fact>
    Public Sub ClickWithoutNavigateUrlWritesNoScript()
        Dim response As String = PostBack("OpenWeb2")
        Assert.Contains("<input type=""submit"" name=""OpenWeb2"" value=""No URL""", response)
        Assert.DoesNotContain("window.open", response)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each server As Process In Servers
            server.Kill()
            ' The test waits for each process to exit so its ports are free before the next test
            ' starts new servers.
            server.WaitForExit()
        Next
    End Sub
End Class
