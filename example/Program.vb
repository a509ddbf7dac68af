' A caller's part: the first argument names a job of Module1, the rest are its input.
Module Program

    Sub Main(args As String())
        ' The first argument only picks the job, so it is dropped and everything after it is the
        ' job's input.
        Dim input As String() = args.Skip(1).ToArray()
        Select Case args(0)
            Case "html"
                ' The arguments are joined with CRLF, so wordByLine gets one line for each
                ' argument.
                Console.WriteLine(wordByLine(String.Join(vbCrLf, input)))
            Case "level"
                Dim node As System.Windows.Forms.TreeNode = Nothing
                ' Each name becomes a child of the one before it, so node ends up as the deepest
                ' node, and three names give a chain three deep.
                For Each name As String In input
                    Dim child As New System.Windows.Forms.TreeNode(name)
                    If node IsNot Nothing Then node.Nodes.Add(child)
                    node = child
                Next
                Console.WriteLine(NodeLevel(node))
            Case "read"
                Console.WriteLine(ReadWebCode(input(0)))
            Case "exists"
                Console.WriteLine(ResourceExists(input(0)))
            Case "download"
                Console.WriteLine(DownloadFile(input(0), input(1)))
            Case "categories"
                ' The first input is the query, and a fresh Collection is passed along with it.
                For Each item As String In dataQuest(input(0), New Collection)
                    Console.WriteLine(item)
                Next
        End Select
    End Sub

End Module
