Imports System.IO
Imports Xunit

Public Class CacheTests
    ''' <summary>
    ''' Adding the process id keeps concurrent test processes apart in the shared mapping names.
    ''' </summary>
    Private ReadOnly mName As String = "ixtest" & Process.GetCurrentProcess().Id

    ' Values of several types go to a second process and back; a key lives while the process that assigned it holds it.
    <Fact>
    Public Sub ValuesRoundTripBetweenTwoProcesses()
        Dim values() As Object = {42, "text ü", #2/29/2024 1:02:03 PM#, 12.5D, New Double() {1.5, -2}, True}
        Using cache As New MemoryMappedCache.Cache(mName)
            For i = 0 To values.Length - 1 : cache.Assign("in" & i, values(i)) : Next
            ' The helper runs under mono with the same cache name and answers each command on
            ' stdin with one line on stdout.
            Dim helper As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CacheHelper.exe") & """ " & mName) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            Try
                For i = 0 To values.Length - 1
                    helper.StandardInput.WriteLine("copy in" & i & " out" & i)
                    Assert.Equal("ok", helper.StandardOutput.ReadLine())
                    ' The helper assigned outN itself, so this shows a value written by another
                    ' process arriving here intact.
                    Assert.Equal(values(i), cache.Contents("out" & i))
                Next
                helper.StandardInput.WriteLine("remove out0")
                Assert.Equal("ok", helper.StandardOutput.ReadLine())
                ' A removal in the helper is seen here: reading out0 now throws IOException.
                Assert.Throws(Of IOException)(Function() cache.Contents("out0"))
                cache.Remove("in1")
                helper.StandardInput.WriteLine("copy in1 x")
                ' In the other direction, the helper can no longer find in1 after this process
                ' removes it.
                Assert.StartsWith("IOException: No cache named in1 was found", helper.StandardOutput.ReadLine())
            Finally
                ' Closing stdin ends the helper's read loop, and waiting makes sure it has exited
                ' before the last check.
                helper.StandardInput.Close()
                helper.WaitForExit()
            End Try
            ' out2 was assigned only by the helper, so the key is gone once that process has
            ' exited.
            Assert.Throws(Of IOException)(Function() cache.Contents("out2"))
        End Using
    End Sub

    <Fact>
    Public Sub AssignAgainReplacesTheValue()
        Using cache As New MemoryMappedCache.Cache(mName)
            cache.Assign("k", "a longer first value")
            cache.Assign("k", 7)
            ' A shorter value of another type replaces the first, and reading returns only the new
            ' one.
            Assert.Equal(7, cache.Contents("k"))
            ' the mapping takes the creator's default access: other accounts can neither read nor write it
            Dim stat As Process = Process.Start(New ProcessStartInfo("stat", "-c %a /dev/shm/ixwin32.map." & mName & "mmf_k") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal("600", stat.StandardOutput.ReadLine())
        End Using
    End Sub

    <Fact>
    Public Sub KeysAndDataAreChecked()
        Using cache As New MemoryMappedCache.Cache(mName)
            ' An empty key raises ArgumentNullException rather than plain ArgumentException.
            Assert.Throws(Of ArgumentNullException)(Sub() cache.Assign("", 1))
            ' A key of 101 characters is rejected as too long.
            Assert.Throws(Of ArgumentException)(Sub() cache.Assign(New String("k"c, 101), 1))
            ' A Nothing value is rejected just as an empty key is.
            Assert.Throws(Of ArgumentNullException)(Sub() cache.Assign("k", Nothing))
        End Using
    End Sub
End Class
