' Second process of the cache tests: opens Cache(args(0)) and runs a command a line from standard input,
' "copy <from> <to>" (Assign of what Contents gives) or "remove <key>", answering "ok" or the error.
Module CacheHelper
    Sub Main(ByVal args() As String)
        Dim c As New MemoryMappedCache.Cache(args(0))
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim w() As String = line.Split(" "c)
            Try
                If w(0) = "copy" Then c.Assign(w(2), c.Contents(w(1))) Else c.Remove(w(1))
                Console.WriteLine("ok")
            Catch ex As Exception
                Console.WriteLine(ex.GetType().Name & ": " & ex.Message)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub
End Module
