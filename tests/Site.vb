Imports System.Diagnostics
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Xml

''' <summary>
''' One site for the whole run, started through start.sh. The data files that the tests change
''' are put back as they were when it stops.
''' </summary>
Public Class Site
    Implements IDisposable

    Public Const TestUser As String = "tester"
    Public Const TestPassword As String = "s3cret"
    ''' <summary>
    ''' Set when the type is first used, by walking up from the build output to the folder holding
    ''' start.sh.
    ''' </summary>
    Public Shared ReadOnly Folder As String = FindFolder()

    ''' <summary>
    ''' The bytes of each data file before the run, which Dispose writes back.
    ''' </summary>
    Private ReadOnly saved As New Dictionary(Of String, Byte())
    Private ReadOnly server As Process
    Private ReadOnly output As New Text.StringBuilder

    Public Sub New()
        ' Files are saved before AddUser runs, so restoring them also removes the test user.
        For Each name In {"users.xml", "log.xml", "databases/Website.mdb"}
            saved(name) = File.ReadAllBytes(Path.Combine(Folder, name))
        Next
        AddUser(TestUser, TestPassword)

        ' Runs start.sh from the folder above src, where FindFolder found it.
        Dim info As New ProcessStartInfo("bash", "start.sh") With {
            .WorkingDirectory = Path.GetDirectoryName(Folder),
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        server = Process.Start(info)
        ' Handlers are attached before BeginOutputReadLine, and events only fire after that call,
        ' so no line is missed.
        AddHandler server.OutputDataReceived, AddressOf Collect
        AddHandler server.ErrorDataReceived, AddressOf Collect
        server.BeginOutputReadLine()
        server.BeginErrorReadLine()

        Using client As New HttpClient()
            ' Polls every 500 ms for up to 4 minutes. A refused connection surfaces as an
            ' AggregateException from Result and is swallowed, so the next round retries. A
            ' non-success status also retries.
            Dim deadline = DateTime.Now.AddMinutes(4)
            Do
                If server.HasExited OrElse DateTime.Now > deadline Then
                    ' Stops the process if it still runs and restores the saved files, including
                    ' users.xml with the test user added.
                    Dispose()
                    Throw New InvalidOperationException("The site did not start:" & vbLf & output.ToString())
                End If
                Try
                    If client.GetAsync(Browser.Address & "Login1.aspx").Result.IsSuccessStatusCode Then Exit Do
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(500)
            Loop
        End Using
    End Sub

    Private Sub Collect(sender As Object, e As DataReceivedEventArgs)
        ' Output and error lines may arrive on separate threads.
        SyncLock output
            ' At the end of a stream e.Data is Nothing, which appends an empty line.
            output.AppendLine(e.Data)
        End SyncLock
    End Sub

    ''' <summary>Writes a user into users.xml as the site stores one: its SHA1 hash in upper-case hex.</summary>
    Private Shared Sub AddUser(name As String, password As String)
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(Folder, "users.xml"))
        ' CreateElement throws for a name that is no valid XML name, before anything is saved.
        doc.DocumentElement.AppendChild(doc.CreateElement(name)).InnerText = PasswordHash(password)
        doc.Save(Path.Combine(Folder, "users.xml"))
    End Sub

    Public Shared Function PasswordHash(password As String) As String
        ' Convert.ToHexString gives upper-case hex, 40 characters for the 20-byte SHA1 hash.
        Return Convert.ToHexString(SHA1.HashData(Text.Encoding.UTF8.GetBytes(password)))
    End Function

    ''' <summary>Runs SQL on the site's database with the sqlite3 command.</summary>
    Public Shared Function Sql(query As String) As String
        ' The query is passed as one argument with no shell, so it needs no quoting. The trimmed
        ' output of a one-value SELECT comes back as text, for example 8.
        Dim info As New ProcessStartInfo("sqlite3", {Path.Combine(Folder, "databases/Website.mdb"), query}) With {
            .RedirectStandardOutput = True}
        Using run = Process.Start(info)
            Dim result = run.StandardOutput.ReadToEnd().Trim()
            ' The output is read to its end before waiting, so a full pipe cannot stall the child.
            run.WaitForExit()
            Return result
        End Using
    End Function

    Private Shared Function FindFolder() As String
        Dim dir = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "start.sh"))
            ' The trailing slash is trimmed first, since GetDirectoryName of /x/bin/ gives /x/bin.
            ' For example, /x/bin/Debug/ becomes /x/bin.
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(dir, "src")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If server IsNot Nothing AndAlso Not server.HasExited Then
            ' Kill(True) ends the whole process tree, including what start.sh started.
            server.Kill(True)
            server.WaitForExit()
        End If
        ' Files are written back only after the server has stopped, so it cannot change them
        ' again.
        For Each pair In saved
            File.WriteAllBytes(Path.Combine(Folder, pair.Key), pair.Value)
        Next
    End Sub
End Class

''' <summary>
''' Every class marked Collection("Site") shares this one Site instance, and xUnit runs the tests of
''' one collection one after another.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
