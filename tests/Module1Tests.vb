Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Runs each Module1 function against a loopback HTTP server and a temporary data.mdb.
''' </summary>
Public Class Module1Tests

    ''' <summary>
    ''' Chinese text makes the gb2312 decoding matter, because the wrong encoding would give a
    ''' different string.
    ''' </summary>
    Private Shared ReadOnly Page As String = "<p>你好，世界</p>"
    ''' <summary>
    ''' The 5000 bytes cycle through 0 to 250 (byte 251 is 0 again), so a truncated or shifted copy
    ''' fails the comparison.
    ''' </summary>
    Private Shared ReadOnly Files As New Dictionary(Of String, Byte()) From {
        {"/page.html", Text.Encoding.GetEncoding("gb2312").GetBytes(Page)},
        {"/some.file", Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 251)).ToArray()}}

    ' Serves Files on 127.0.0.1 until disposed; any other path answers 404.
    Private Class Server
        Implements IDisposable
        Private ReadOnly listener As New HttpListener
        Public ReadOnly Url As String

        Public Sub New()
            ' Port 0 lets the OS choose a free port, and the probe is stopped so that HttpListener
            ' can bind that port.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
            probe.Stop()
            listener.Prefixes.Add(Url)
            listener.Start()
            ' Serve is an Async Sub, so it returns at its first Await and the constructor does not
            ' block.
            Serve()
        End Sub

        Private Async Sub Serve()
            ' Once Dispose closes the listener, GetContextAsync throws, and the loop ends quietly.
            Try
                Do
                    Dim context As HttpListenerContext = Await listener.GetContextAsync()
                    Dim body As Byte() = Nothing
                    ' The dictionary keys start with "/" to match AbsolutePath.
                    If Files.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                        context.Response.OutputStream.Write(body, 0, body.Length)
                    Else
                        context.Response.StatusCode = 404
                    End If
                    ' Closing the response sends it, with the default status 200 or the 404 set
                    ' above.
                    context.Response.Close()
                Loop
            Catch ex As Exception ' the listener was closed
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub WordByLinePutsEachLineInItsOwnParagraph()
        Dim html As String = wordByLine("first" & vbCrLf & "second")
        Assert.StartsWith("<html>", html)
        Assert.Contains("<p style=""line-height: 150%""> <font size=2>first </p><p> 　　", html)
        Assert.EndsWith("second </p>", html)
    End Sub

    <Fact>
    Public Sub NodeLevelCountsFromTheRoot()
        Dim root As New TreeNode("root"), grandchild As New TreeNode("grandchild")
        root.Nodes.Add("child").Nodes.Add(grandchild)
        Assert.Equal(1, NodeLevel(root))
        ' The root counts as level 1, so the grandchild two steps below it is level 3.
        Assert.Equal(3, NodeLevel(grandchild))
    End Sub

    <Fact>
    Public Sub ReadWebCodeDecodesGb2312AndGivesNothingWhereNoneListens()
        Dim url As String
        Using server As New Server
            url = server.Url & "page.html"
            Assert.Equal(Page, ReadWebCode(url))
        End Using
        ' After Using disposes the server, nothing listens on the port, and the test expects
        ' Nothing rather than an exception.
        Assert.Null(ReadWebCode(url))
    End Sub

    <Fact>
    Public Sub ResourceExistsOnlyForAServedPath()
        Using server As New Server
            Assert.True(ResourceExists(server.Url & "page.html"))
            Assert.False(ResourceExists(server.Url & "missing"))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadFileSavesTheSameBytes()
        Dim target As String = Path.GetTempFileName()
        Using server As New Server
            Assert.True(DownloadFile(server.Url & "some.file", target))
            Assert.Equal(Files("/some.file"), File.ReadAllBytes(target))
            ' For a 404 the test expects False.
            Assert.False(DownloadFile(server.Url & "missing", target))
        End Using
        File.Delete(target)
    End Sub

    <Fact>
    Public Sub DataQuestKeepsTheFirstIdOfEachNameAndRaisesAFailedQuery()
        ' The database is written as an SQLite file, which is what the OleDb stub opens under
        ' Mono.
        Dim mdb As String = Path.Combine(Application.StartupPath, "data.mdb")
        Using connection As New SqliteConnection("Data Source=" & mdb)
            connection.Open()
            Dim command As New SqliteCommand("CREATE TABLE category (name TEXT, id INTEGER)", connection)
            command.ExecuteNonQuery()
            command.CommandText = "INSERT INTO category VALUES (@name, @id)"
            ' "news" differs from "News" only in case, and Collection keys ignore case, so the
            ' assertions expect the later row to be dropped and News to keep id 3.
            For Each row In {("News", 3), ("Tech", 4), ("news", 7)}
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@name", row.Item1)
                command.Parameters.AddWithValue("@id", row.Item2)
                command.ExecuteNonQuery()
            Next
        End Using
        Try
            Dim categories As New Collection
            dataQuest("SELECT name, id FROM category", categories)
            Assert.Equal(2, categories.Count)
            Assert.Equal("NewsID:3", categories("News"))
            Assert.Equal("TechID:4", categories("Tech"))
            ' A query on a missing table must raise an exception out of dataQuest.
            Assert.ThrowsAny(Of Exception)(Function() dataQuest("SELECT name, id FROM missing", categories))
        Finally
            ' The file is deleted so that the next run's CREATE TABLE does not find the table
            ' already there.
            File.Delete(mdb)
        End Try
    End Sub

End Class
