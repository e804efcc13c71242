Imports Microsoft.Data.Sqlite

''' <summary>
''' Starts the site through start.sh on a fresh data file, and drives it as a browser would.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Four directories above the test output folder, where start.sh is looked for.
    ''' </summary>
    Public Shared ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../.."))

    ''' <summary>
    ''' WEB_PORT overrides the port; when it is not set, 8080 is used.
    ''' </summary>
    Public Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080")

    Public Shared ReadOnly Url As String = "http://127.0.0.1:" & Port & "/admin/"

    ''' <summary>
    ''' A GUID in N format makes a new data file name for each fixture instance, so runs never share
    ''' data.
    ''' </summary>
    Public ReadOnly DataFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "travel-test-" & Guid.NewGuid().ToString("N") & ".db")

    ''' <summary>
    ''' Keyed only by port, so the stop run in Dispose reaches the same folder the start run used.
    ''' </summary>
    Private ReadOnly RunDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "travel-test-run-" & Port)

    ''' <summary>
    ''' Blocks until start.sh exits; the tests then expect the site to answer at Url.
    ''' </summary>
    Public Sub New()
        RunScript("")
    End Sub

    Private Sub RunScript(ByVal arg As String)
        ' The argument is appended after the script path; the start call passes an empty one.
        Dim psi As New ProcessStartInfo("bash", IO.Path.Combine(Root, "start.sh") & " " & arg)
        psi.Environment("DATA_FILE") = DataFile
        psi.Environment("RUN_DIR") = RunDir
        Process.Start(psi).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RunScript("stop")
    End Sub

    ' A browser with its own cookies, logged in unless user is Nothing
    Public Function Browser(Optional ByVal user As String = "admin") As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        client.BaseAddress = New Uri(Url)
        client.Timeout = TimeSpan.FromMinutes(3)
        ' Logs in with the password equal to the user name, and the session cookie stays in this
        ' client's container.
        If user IsNot Nothing Then Post(client, "login.aspx", "username", user, "password", user)
        Return client
    End Function

    Public Shared Function [Get](ByVal client As HttpClient, ByVal path As String) As HttpResponseMessage
        ' Blocks on the task, so each test runs as plain sequential steps.
        Return client.GetAsync(path).Result
    End Function

    ' Posts name/value pairs as a form
    Public Shared Function Post(ByVal client As HttpClient, ByVal path As String, ParamArray ByVal pairs As String()) As HttpResponseMessage
        Dim fields As New List(Of KeyValuePair(Of String, String))
        ' Takes items two at a time; with an odd count the last item is dropped, and repeated
        ' names such as key_m are all sent.
        For i As Integer = 0 To pairs.Length - 2 Step 2
            fields.Add(New KeyValuePair(Of String, String)(pairs(i), pairs(i + 1)))
        Next
        Return client.PostAsync(path, New FormUrlEncodedContent(fields)).Result
    End Function

    Public Shared Function Text(ByVal response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' The page the browser ended on
    Public Shared Function Page(ByVal response As HttpResponseMessage) As String
        ' Uses the final request after redirects, keeping only what follows the last slash with no
        ' query, so /admin/login.aspx gives login.aspx.
        Return response.RequestMessage.RequestUri.AbsolutePath.Substring(response.RequestMessage.RequestUri.AbsolutePath.LastIndexOf("/") + 1)
    End Function

    ' A value from the data file
    Public Function Scalar(ByVal sql As String) As Object
        ' Opens a new connection on each call, so reads see whatever the site has already written
        ' to the file.
        Using conn As New SqliteConnection("Data Source=" & DataFile)
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Execute(ByVal sql As String)
        ' Reuses Scalar and ignores its result.
        Scalar(sql)
    End Sub
End Class

''' <summary>
''' Every class marked Collection("Site") shares one Site, which is started once and disposed after
''' all of those tests, and xUnit runs them one after another.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
