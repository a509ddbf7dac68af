' Helpers for a Windows Forms program: they wrap a text block in an HTML page with indented
' paragraphs, read name/ID rows from a local Access database into a Collection, measure TreeView
' node depth, and fetch, probe or save web resources. The functions share no state and need no
' call order; each one opens and releases its own connection, client or control.
Imports System.Net
Imports System.IO
Imports System.Data.OleDb

Module Module1

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '添加首行缩进符
    Public Function wordByLine(ByVal myWord As String) As String

        Dim EveryWord() As String = myWord.Split(vbCrLf)
        ' Stays Nothing unless the text splits into at least one piece.
        wordByLine = Nothing

        If EveryWord.Length > 0 Then
            ' The RichTextBox serves only as a string buffer; its Text is read before the control
            ' is disposed.
            Dim myRichTextBox As New RichTextBox
            myRichTextBox.AppendText("<html>")
            myRichTextBox.AppendText("<head>")
            myRichTextBox.AppendText("<meta http-equiv=""Content-Language"" content=""zh-cn"">")
            myRichTextBox.AppendText("<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">")
            myRichTextBox.AppendText("<title>无标题页 4</title>")
            myRichTextBox.AppendText("</head>")
            myRichTextBox.AppendText("<body>")
            myRichTextBox.AppendText("<p style=""line-height: 150%""> <font size=2>")
            ' The first line gets no indent and opens the line-height paragraph and the size-2
            ' font.
            myRichTextBox.AppendText(EveryWord(0) & " </p>")

            For i As Integer = 1 To EveryWord.Length - 1
                myRichTextBox.AppendText("<p> " & "　　" & EveryWord(i) & " </p>")
            Next

            wordByLine = myRichTextBox.Text
            myRichTextBox.Clear()
            myRichTextBox.Dispose()

        End If

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '以列表方式添加数据库所有分类目录
    Public Function dataQuest(ByVal mySql As String, ByRef myCollection As Collection) As Collection
        '--------------------------------
        'ADO.NET MSACCESS 必要 重要对象
        Dim myConnection As New OleDbConnection
        Dim myAdapter As New OleDbDataAdapter
        Dim myCommand As New OleDbCommand
        Dim myDataSet As New DataSet
        '--------------------------------

        myConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password = <database-password>;Data Source= " + Application.StartupPath + "\data.mdb"

        ' The caller's SQL must return a string name in column 0 and an ID in column 1.
        myCommand.CommandText = mySql
        myCommand.Connection = myConnection

        Try
            ' Closing an already closed connection does nothing, so this is harmless before Open.
            myConnection.Close()
            myConnection.Open()

            Dim myReader As OleDbDataReader
            Dim cateID As String

            myReader = myCommand.ExecuteReader()
            While myReader.Read()
                Dim cateName As String = myReader.GetString(0)
                cateID = CStr(myReader(1))

                ' Names are the keys, so a repeated name keeps its first entry; a row ("News", 3)
                ' stores "NewsID:3" under the key "News".
                If myCollection.Contains(cateName) = False Then myCollection.Add(cateName + "ID:" + cateID.ToString, cateName)
            End While

        Catch ex As Exception
            ' Rethrows to the caller; Finally still closes the connection first.
            Throw
        Finally
            myConnection.Close()
        End Try

        ' Returns the caller's own collection, so entries build up across calls.
        Return myCollection

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'treeview中某个节点的深度(根节点深度1)
    Public Function NodeLevel(ByVal n As TreeNode) As Byte

        NodeLevel = 1 '初始化
        ' Climbs one parent per loop: a root gives 1 and its child gives 2; a depth over 255
        ' overflows Byte.
        While Not n.Parent Is Nothing
            n = n.Parent
            NodeLevel += 1
        End While

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '从网页中读取html
    Friend Function ReadWebCode(ByVal myUrl As String) As String
        Try
            '----------------
            '下载
            Using myWebClient As New WebClient
                Using myStream As Stream = myWebClient.OpenRead(myUrl)
                    ' Reads that stall for 6000 ms fail and land in the Catch.
                    myStream.ReadTimeout = 6000

                    ' Decodes the page as gb2312 whatever the server declares.
                    Dim remoteHTML As New StreamReader(myStream, System.Text.Encoding.GetEncoding("gb2312"))
                    Dim html As String = remoteHTML.ReadToEnd()
                    remoteHTML.Dispose()
                    '----------------

                    ReadWebCode = html
                End Using
            End Using


        Catch ex As Exception
            ' Any failure, from a bad URL to a timeout, yields Nothing, not an exception.
            ReadWebCode = Nothing
            Exit Function
        End Try

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    '检查有无该文件
    Public Function ResourceExists(ByVal URL As String) As Boolean

        Dim myResponse As WebResponse
        Dim myRequest As WebRequest = WebRequest.Create(URL)

        myRequest.Timeout = 6000 '以免小文件超时

        Try
            ' Any error response, such as 404, or a timeout throws here and gives False.
            myResponse = myRequest.GetResponse
            myResponse.Close()
            ResourceExists = True
        Catch ex As Exception
            ResourceExists = False
        End Try

    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '下载文件
    Public Function DownloadFile(ByVal Url As String, ByVal SaveFile As String) As Boolean
        Try
            Dim myWebClient As New WebClient
            ' Overwrites SaveFile if it exists; any failure returns False.
            myWebClient.DownloadFile(Url, SaveFile)
            DownloadFile = True
        Catch ex As Exception
            DownloadFile = False
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

End Module
