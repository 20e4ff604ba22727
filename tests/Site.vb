Imports System.IO
Imports System.Net.Http
Imports Xunit

' Starts the whole site with run.sh on a fresh database file, and stops it after the tests.
Public Class Site
    Implements IDisposable

    Private ReadOnly server As Process
    ''' <summary>
    ''' A new file for each run gives every run a fresh database; run.sh receives its path in
    ''' AHORRO_DB.
    ''' </summary>
    Private ReadOnly database As String = Path.Combine(Path.GetTempPath(), "ahorro-" & Guid.NewGuid().ToString("N") & ".db")

    Public Sub New()
        Dim root = AppContext.BaseDirectory
        While Not File.Exists(Path.Combine(root, "run.sh"))
            root = Path.GetDirectoryName(root)
        End While
        ' Checked first so the tests never run against a site that was already up.
        If Answers() Then Throw New InvalidOperationException("Port 8080 is already in use; stop the running site first.")
        Dim start As New ProcessStartInfo("bash", Path.Combine(root, "run.sh"))
        start.Environment("AHORRO_DB") = database
        server = Process.Start(start)
        Dim deadline = DateTime.Now.AddMinutes(5)
        ' Polls every half second for up to five minutes and stops early if the server process has
        ' ended.
        While Not Answers()
            If server.HasExited OrElse DateTime.Now > deadline Then Throw New InvalidOperationException("The site did not start.")
            Threading.Thread.Sleep(500)
        End While
    End Sub

    Private Shared Function Answers() As Boolean
        Try
            Using client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(2)}
                Return client.GetAsync("http://127.0.0.1:8080/Nombres.aspx").Result.IsSuccessStatusCode
            End Using
        Catch ex As AggregateException
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends the whole process tree, including what bash started, before the file is
        ' deleted.
        server.Kill(True)
        server.WaitForExit()
        File.Delete(database)
    End Sub
End Class

''' <summary>
''' Every class marked Collection("Sitio") shares one Site, which starts before its first test and
''' is disposed after its last.
''' </summary>
<CollectionDefinition("Sitio")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
