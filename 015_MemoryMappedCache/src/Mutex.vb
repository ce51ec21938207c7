Imports System.Threading
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps one named Win32 mutex. The handle is opened lazily on Wait and closed again on Release, so
''' each Wait/Release pair uses a fresh handle.
''' </summary>
Friend NotInheritable Class Mutex : Implements IDisposable
    ''' <summary>
    ''' Zero means no handle is open; Wait, Release and Dispose all test this.
    ''' </summary>
    Private mMutex As IntPtr = IntPtr.Zero
    Private mName As String = ""

    Public Sub New(ByVal lcName As String)
        MyBase.New()
        mName = lcName
    End Sub

    Private Sub Create()
        Dim lcSecurityAttributes As ApiHelper.SECURITY_ATTRIBUTES
        Dim lcSecurityDescriptor As New ApiHelper.SECURITY_DESCRIPTOR
        Dim dwResult As Integer
        Dim pNull As New IntPtr

        pNull = IntPtr.Zero

        dwResult = ApiHelper.InitializeSecurityDescriptor(lcSecurityDescriptor, 1)
        If dwResult = 0 Then
            Throw New Exception("InitializeSecurityDescriptor failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
        End If

        dwResult = ApiHelper.SetSecurityDescriptorDacl(lcSecurityDescriptor, 1, pNull, 0)
        If dwResult = 0 Then
            Throw New Exception("SetSecurityDescriptorDacl failed: " & ApiHelper.GetWin32ErrorMessage(Marshal.GetLastWin32Error))
        End If

        lcSecurityAttributes = Nothing
        With lcSecurityAttributes
            .nLength = Marshal.SizeOf(lcSecurityAttributes)
            .bInheritHandle = 0
            .lpSecurityDescriptor = IntPtr.Zero
        End With

        ' If the name already exists, CreateMutex opens the existing mutex, so every instance
        ' built with the same name shares one kernel object. bInitialOwner 0 leaves ownership to
        ' Wait.
        mMutex = ApiHelper.CreateMutex(lcSecurityAttributes, 0, mName)
        If mMutex = 0 Then
            Throw New Exception("CreateMutex failed: " & Marshal.GetLastWin32Error.ToString)
        End If
    End Sub

    Public Sub Wait()
        Dim dwResult As Integer
        If mMutex = 0 Then Create()
        dwResult = ApiHelper.WaitForSingleObject(mMutex, ApiHelper.INFINITE)
        ' Only WAIT_OBJECT_0 returns normally; every other result, including an abandoned mutex,
        ' raises an exception.
        Select Case dwResult
            Case ApiHelper.WAIT_OBJECT_0
            Case ApiHelper.WAIT_TIMEOUT
                Throw New Exception("Timed out waiting for mutex-ownership.")
            Case ApiHelper.WAIT_ABANDONED
                Throw New Exception("WAIT_ABANDONED returned by WaitForSingleObject")
            Case Else
                Throw New Exception("Unexpected result returned by WaitForSingleObject")
        End Select
    End Sub

    Public Sub Release()
        If mMutex = 0 Then Exit Sub
        ' Ownership is released before the handle is closed, and ReleaseMutex fails when the
        ' calling thread is not the owner.
        If ApiHelper.ReleaseMutex(mMutex) = 0 Then
            Throw New Exception("ReleaseMutex failed: " & Marshal.GetLastWin32Error.ToString)
        End If
        ApiHelper.CloseHandle(mMutex)
        mMutex = 0
    End Sub

    Private Sub Dispose(ByVal lcDisposing As Boolean)
        SyncLock Me
            ' Once Release has zeroed the handle, Close and Dispose do nothing.
            If mMutex = 0 Then Exit Sub
            ApiHelper.CloseHandle(mMutex)
            mMutex = 0
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Public Sub Close()
        Dispose()
    End Sub
End Class
