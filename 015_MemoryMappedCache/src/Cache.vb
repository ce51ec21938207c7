Imports System.Threading
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices

''' <summary>
''' Stores serialized objects in named page-file-backed mappings, so another process that builds a
''' Cache with the same name can read them by key. Each key has its own named mutex, which
''' serializes Assign, Contents and Remove.
''' </summary>
Public NotInheritable Class Cache : Implements IDisposable
    ''' <summary>
    ''' Prefix for every mapping and mutex name; two Cache instances share data only if their names
    ''' match exactly.
    ''' </summary>
    Private m_strCacheName As String = ""

    ''' <summary>
    ''' Maps each full mapping name to the handle this instance created. Keeping that handle open is
    ''' what keeps the stored data alive, and Remove and Dispose close it.
    ''' </summary>
    Private m_objCache As New Hashtable

    Public Sub New(ByVal lcCacheName As String)
        MyBase.New()
        ' Debug.Assert runs only in debug builds. A release build therefore accepts an empty name,
        ' and keys then get the bare "mmf_" and "mutex_" prefixes.
        Debug.Assert(Not Equals(lcCacheName, Nothing), "lcCacheName is nothing.")
        Debug.Assert(lcCacheName.Length > 0, "lcCacheName is empty.")
        m_strCacheName = lcCacheName
    End Sub
    ''' <summary>
    ''' Rejects null or empty keys and keys longer than 100 characters after trimming. The trim
    ''' changes only the local copy, so callers still build names from the untrimmed key: a
    ''' 104-character key ending in four spaces passes and is used with the spaces.
    ''' </summary>
    Private Sub ValidateKey(ByVal lcKey As String)
        If Equals(lcKey, Nothing) OrElse lcKey.Length = 0 Then _
            Throw New ArgumentNullException("lcKey is null or empty.")
        lcKey = lcKey.Trim
        If lcKey.Length > 100 Then _
            Throw New ArgumentException("lcKey is too long.")
    End Sub

    ''' <summary>
    ''' Serializes lcData, then, under the key's mutex, replaces any mapping this instance holds for
    ''' the key with a new one of serialized length + 4 bytes. The layout is an Int32 length at
    ''' offset 0 followed by the payload, which Contents reads back.
    ''' </summary>
    Public Sub Assign(ByVal lcKey As String, ByVal lcData As Object)
        Dim iFd As Integer
        Dim pBase As IntPtr
        Dim sw As MemoryStream = Nothing
        Dim bf As BinaryFormatter = Nothing
        Dim mtx As Mutex = Nothing
        Dim mmf As IntPtr = IntPtr.Zero
        Dim lcSecurityDescriptor As ApiHelper.SECURITY_DESCRIPTOR

        ValidateKey(lcKey)

        If Equals(lcData, Nothing) Then
            Throw New ArgumentNullException("lcData is null.")
        End If

        Try

            'write contents to cache
            sw = New MemoryStream
            bf = New BinaryFormatter
            bf.Serialize(sw, lcData)
            ' Rewinds the stream so the copy loop below reads the serialized bytes from the start.
            sw.Seek(0, SeekOrigin.Begin)

            'acquire mutex
            mtx = New Mutex(GetMutexHandleName(lcKey))
            ' Because the wait is inside the Try, the Finally releases the mutex even if a later
            ' step throws.
            mtx.Wait()

            'check if cache with that name already exists
            Dim strFileMappingName As String = GetFileMappingName(lcKey)
            If m_objCache.ContainsKey(strFileMappingName) Then
                ' Remove waits on the same named mutex again. Win32 mutexes are recursive for the
                ' owning thread, so this does not block, and Remove's Release undoes only its own
                ' wait. Only handles created by this instance are found here.
                Remove(lcKey)
            End If

            'security descriptor
            Dim dwResult As Integer
            dwResult = ApiHelper.InitializeSecurityDescriptor(lcSecurityDescriptor, 1)
            If dwResult = 0 Then
                Throw New Exception("InitializeSecurityDescriptor failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
            End If
            Dim cntSid As Integer = 1
            Dim pNull As IntPtr = New IntPtr(0)
            dwResult = ApiHelper.SetSecurityDescriptorDacl(lcSecurityDescriptor, cntSid, pNull, 0)
            If dwResult = 0 Then
                Throw New Exception("SetSecurityDescriptorDacl failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
            End If

            'security attributes: no descriptor, so the mapping takes the default access of the creator's account
            Dim lcSecurityAttributes As ApiHelper.SECURITY_ATTRIBUTES
            lcSecurityAttributes = New ApiHelper.SECURITY_ATTRIBUTES
            With lcSecurityAttributes
                .nLength = Marshal.SizeOf(lcSecurityAttributes)
                .bInheritHandle = 0
                .lpSecurityDescriptor = IntPtr.Zero
            End With

            'create mapped file containing cache data
            pNull = New IntPtr(-1)
            ' Passing -1 as the file handle makes a page-file-backed mapping. CInt throws an
            ' OverflowException if the payload plus the 4-byte prefix exceeds Integer.MaxValue.
            mmf = ApiHelper.CreateFileMapping(pNull, _
                                        lcSecurityAttributes, _
                                        ApiHelper.PAGE_READWRITE, _
                                        0, _
                                        CInt(sw.Length + 4), _
                                        strFileMappingName)
            If mmf = 0 Then
                Throw New IOException("CreateFileMapping failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
            End If
            ' Recorded before the view is mapped, so if MapViewOfFile fails the handle is still
            ' closed later by Remove or Dispose.
            m_objCache.Item(strFileMappingName) = mmf
            pBase = ApiHelper.MapViewOfFile(mmf, _
                                            Win32FileMapAccess.FILE_MAP_ALL_ACCESS, _
                                            0, _
                                            0, _
                                            CInt(sw.Length) + 4)
            If Equals(pBase, IntPtr.Zero) Then
                Throw New IOException("MapViewOfFile failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
            End If

            'copy content to mapped file
            Marshal.WriteInt32(pBase, 0, CInt(sw.Length))
            iFd = 4
            Dim buffer() As Byte
            buffer = New Byte(1023) {}
            Dim iCount As Integer
            ' Copies in 1024-byte chunks starting at offset 4. For 1500 bytes, the first read
            ' writes 1024 bytes and moves iFd to 1028, and the second writes 476 bytes and ends at
            ' 1504; because 476 is a short read, the loop stops. An exact multiple such as 2048
            ' needs one more read returning 0 to stop.
            Do
                iCount = sw.Read(buffer, 0, buffer.Length)
                If iCount > 0 Then
                    Marshal.Copy(buffer, 0, New IntPtr(pBase.ToInt64() + iFd), iCount)
                    iFd += iCount
                End If
            Loop Until iCount <> buffer.Length

        Finally

            ' Only the view is released here; the mapping handle stays open in m_objCache so the
            ' data outlives this call.
            If Not Equals(pBase, IntPtr.Zero) Then
                'unmap view of mapped file
                ApiHelper.UnmapViewOfFile(pBase)
            End If

            If Not Equals(mtx, Nothing) Then
                ' Release gives up ownership and closes the handle, so the Close that follows has
                ' nothing left to do.
                mtx.Release()
                mtx.Close()
            End If

            If Not Equals(sw, Nothing) Then
                sw.Close()
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Reads the object stored under lcKey by any process using the same cache name, holding the
    ''' key's mutex throughout. Returns Nothing when the stored length is 0, and throws IOException
    ''' when no mapping of that name exists.
    ''' </summary>
    Public Function Contents(ByVal lcKey As String) As Object
        Dim pMap As IntPtr
        Dim hMap As IntPtr
        Dim iLength As Integer
        Dim mtx As Mutex = Nothing

        ValidateKey(lcKey)

        mtx = New Mutex(GetMutexHandleName(lcKey))
        Try

            mtx.Wait()

            'open mapped file containing length
            Dim strFileMappingName As String = GetFileMappingName(lcKey)
            ' Opening by name rather than through m_objCache is what lets a process that never
            ' called Assign read the data.
            hMap = ApiHelper.OpenFileMapping(Win32FileMapAccess.FILE_MAP_READ, 0, strFileMappingName)
            If hMap.ToInt64() <= 0 Then
                Throw New IOException(String.Concat("No cache named ", lcKey, " was found: ", ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error)))
            End If

            'read length
            Dim reader As BinaryReader = Nothing
            iLength = 0
            Try
                ' The first view covers only the 4-byte length prefix, since the total size is
                ' unknown until the prefix is read.
                pMap = ApiHelper.MapViewOfFile(hMap, _
                                                Win32FileMapAccess.FILE_MAP_READ, _
                                                0, _
                                                0, _
                                                4)
                If Equals(pMap, IntPtr.Zero) Then
                    Throw New IOException(String.Concat("MapViewOfFailed failed: ", ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error)))
                End If
                iLength = Marshal.ReadInt32(pMap)
            Finally
                If Not Equals(reader, Nothing) Then
                    reader.Close()
                End If

                If Not Equals(pMap, IntPtr.Zero) Then
                    'unmap view of mapped file
                    ApiHelper.UnmapViewOfFile(pMap)
                End If

                'close handle
                ApiHelper.CloseHandle(hMap)
            End Try

            ' A zero length returns early, and the outer Finally still releases the mutex.
            If iLength = 0 Then
                Return Nothing
            End If

            'open mapped file again to read the data after the length
            strFileMappingName = GetFileMappingName(lcKey)
            ' Reopened because the first handle was closed in the Finally above.
            hMap = ApiHelper.OpenFileMapping(Win32FileMapAccess.FILE_MAP_READ, _
                                       0, _
                                       strFileMappingName)
            If hMap.ToInt64() <= 0 Then
                Throw New IOException(String.Concat("OpenFileMapping failed: ", ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error)))
            End If

            Try

                Dim iLastError As Integer

                ' Maps the prefix plus the payload: a stored length of 1500 maps 1504 bytes.
                pMap = ApiHelper.MapViewOfFile(hMap, _
                                                Win32FileMapAccess.FILE_MAP_READ, _
                                                0, _
                                                0, _
                                                iLength + 4)
                If Equals(pMap, IntPtr.Zero) Then
                    iLastError = Marshal.GetLastWin32Error
                    Throw New IOException(iLastError.ToString)
                End If

                'get contents from mapped file
                Dim objBuffer() As Byte
                ReDim objBuffer(iLength)
                ' Skips the 4-byte prefix and copies iLength payload bytes, for example bytes 4 to
                ' 1503 for a length of 1500.
                Marshal.Copy(New IntPtr(pMap.ToInt64() + 4), objBuffer, 0, iLength)
                Dim ms As New MemoryStream(objBuffer)
                ms.Seek(0, SeekOrigin.Begin)
                Dim bf As New BinaryFormatter
                ' The Return still runs both Finally blocks, so the view is unmapped, the handle
                ' closed and the mutex released after deserializing.
                Return bf.Deserialize(ms)

            Finally

                If Not Equals(pMap, IntPtr.Zero) Then
                    'unmap view of mapped file
                    ApiHelper.UnmapViewOfFile(pMap)
                End If

                'close handle
                ApiHelper.CloseHandle(hMap)

            End Try

        Finally

            ' Runs for early returns and exceptions alike, since Wait was called inside this Try.
            mtx.Release()
            mtx.Close()

        End Try

    End Function

    ''' <summary>
    ''' Closes this instance's handle for the key and forgets it. The named mapping disappears once
    ''' no process holds a handle, after which Contents throws for that key. Keys this instance
    ''' never assigned are ignored.
    ''' </summary>
    Public Sub Remove(ByVal lcKey As String)
        Dim hMap As IntPtr
        Dim mtx As Mutex = Nothing

        mtx = New Mutex(GetMutexHandleName(lcKey))
        Try

            mtx.Wait()

            Dim strFileMappingName As String = GetFileMappingName(lcKey)
            If m_objCache.ContainsKey(strFileMappingName) Then
                hMap = CType(m_objCache.Item(strFileMappingName), IntPtr)
                ApiHelper.CloseHandle(hMap)
                m_objCache.Remove(strFileMappingName)
            End If

        Finally

            mtx.Release()
            mtx.Close()

        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Removes every key this instance still holds. Dispose calls this only with True, so the False
    ''' branch exits without touching any handle.
    ''' </summary>
    Private Sub Dispose(ByVal lcDisposing As Boolean)
        SyncLock Me
            If Not lcDisposing Then Exit Sub
            If m_objCache.Count = 0 Then Exit Sub
            ' Keys are copied first because Remove deletes entries from m_objCache, which cannot
            ' change while its Keys collection is being enumerated.
            Dim objKeys(m_objCache.Count - 1) As String
            m_objCache.Keys.CopyTo(objKeys, 0)
            Dim i As Integer
            For i = 0 To objKeys.GetUpperBound(0)
                ' Strips the cache name plus "mmf_" to recover the key. With cache name "app", the
                ' 7-character prefix "appmmf_" is removed from "appmmf_k1", giving "k1".
                Remove(objKeys(i).Substring(GetFileMappingName("").Length))
            Next i
        End SyncLock
    End Sub

    ''' <summary>
    ''' Mapping and mutex names differ only in the "mmf_" versus "mutex_" infix. Each key therefore
    ''' gets one of each, and the two named kernel objects never clash over the same name.
    ''' </summary>
    Private Function GetFileMappingName(ByVal lcKey As String) As String
        Return m_strCacheName & "mmf_" & lcKey
    End Function

    Private Function GetMutexHandleName(ByVal lcKey As String) As String
        Return m_strCacheName & "mutex_" & lcKey
    End Function

End Class
