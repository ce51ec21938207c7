Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Groups the Win32 constants, structure layouts and P/Invoke declarations that Cache and Mutex use
''' to create named mutexes and page-file-backed named mappings. It also has a helper that turns a
''' Win32 error code into text.
''' </summary>
Friend Class ApiHelper
    ''' <summary>
    ''' Page protection passed to CreateFileMapping so that Assign can write the mapping and
    ''' Contents can read it.
    ''' </summary>
    Friend Const PAGE_READWRITE As Integer = &H4&
    Friend Const SECURITY_WORLD_RID As Integer = &H0
    Friend Const ACL_REVISION As Byte = 2
    Friend Const WRITE_DAC As Integer = &H40000
    Friend Const WRITE_OWNER As Integer = &H80000
    Friend Const GENERIC_ALL As Integer = &H10000000
    ''' <summary>
    ''' Matches the literal revision 1 that Cache and Mutex pass to InitializeSecurityDescriptor.
    ''' </summary>
    Friend Const SECURITY_DESCRIPTOR_REVISION As Integer = (1)
    Friend Const SYNCHRONIZE As Integer = &H100000
    Friend Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Friend Const MUTANT_QUERY_STATE As Integer = &H1
    ''' <summary>
    ''' Evaluates to &amp;H1F0001, that is &amp;HF0000 Or &amp;H100000 Or &amp;H1.
    ''' </summary>
    Friend Const MUTEX_ALL_ACCESS As Integer = (STANDARD_RIGHTS_REQUIRED Or SYNCHRONIZE Or MUTANT_QUERY_STATE)
    Friend Const MUTEX_MODIFY_STATE As Integer = &H1
    ''' <summary>
    ''' Return codes of WaitForSingleObject. The aliases below let Mutex.Wait test WAIT_OBJECT_0
    ''' (0), WAIT_TIMEOUT (&amp;H102) and WAIT_ABANDONED (&amp;H80).
    ''' </summary>
    Friend Const STATUS_ABANDONED_WAIT_0 As Integer = &H80
    Friend Const STATUS_WAIT_0 As Integer = &H0
    Friend Const WAIT_TIMEOUT As Integer = &H102
    Friend Const WAIT_ABANDONED As Integer = STATUS_ABANDONED_WAIT_0
    Friend Const WAIT_OBJECT_0 As Integer = STATUS_WAIT_0
    ''' <summary>
    ''' As a signed Integer, -1 has the same bits as the unsigned DWORD 0xFFFFFFFF, which
    ''' WaitForSingleObject treats as wait forever.
    ''' </summary>
    Friend Const INFINITE As Integer = -1
    ''' <summary>
    ''' Tells FormatMessage to look the message id up in the system message table; 4096 is
    ''' &amp;H1000.
    ''' </summary>
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = 4096

    ''' <summary>
    ''' Filled in place by InitializeSecurityDescriptor and SetSecurityDescriptorDacl, which both
    ''' take it ByRef so the native code writes into this caller-owned value.
    ''' </summary>
    Friend Structure SECURITY_DESCRIPTOR
        Friend Revision As Byte
        Friend Sbz1 As Byte
        Friend Control As Integer
        Friend Owner As Integer
        Friend Group As Integer
        Friend Sacl As ACL
        Friend Dacl As ACL
    End Structure

    Friend Structure ACL

        Friend AclRevision As Byte

        Friend Sbz1 As Byte

        Friend AclSize As Short

        Friend AceCount As Short

        Friend Sbz2 As Short

    End Structure

    Friend Structure SID_IDENTIFIER_AUTHORITY

        ''' <summary>
        ''' SizeConst fixes the inline marshalled size of this array at six bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=6, arraysubtype:=UnmanagedType.U1)> Friend Value() As Byte

    End Structure

    Friend Structure ACE_HEADER

        Friend AceStructure As Byte

        Friend AceFlags As Byte

        Friend AceSize As Short

    End Structure

    Friend Structure ACCESS_ALLOWED_ACE

        Friend Header As ACE_HEADER

        Friend Mask As Integer

        Friend SidStart As Integer

    End Structure

    Friend Structure ACCESS_DENIED_ACE

        Friend Header As ACE_HEADER

        Friend Mask As Integer

        Friend SidStart As Integer

    End Structure

    ''' <summary>
    ''' Passed ByRef to CreateMutex and CreateFileMapping. Callers set nLength from Marshal.SizeOf,
    ''' set bInheritHandle to 0 so child processes do not inherit the handle, and leave
    ''' lpSecurityDescriptor zero to get default security.
    ''' </summary>
    Friend Structure SECURITY_ATTRIBUTES

        Friend nLength As Integer

        Friend lpSecurityDescriptor As IntPtr

        Friend bInheritHandle As Integer

    End Structure

    ''' <summary>
    ''' SetLastError:=True on these declarations is what lets callers read the failure code with
    ''' Marshal.GetLastWin32Error right after a zero return.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="InitializeSecurityDescriptor", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function InitializeSecurityDescriptor(ByRef pSecurityDescriptor As SECURITY_DESCRIPTOR, _
                                                        ByVal dwRevision As Integer) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="SetSecurityDescriptorDacl", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function SetSecurityDescriptorDacl(ByRef pSecurityDescriptor As SECURITY_DESCRIPTOR, _
                                                     ByVal bDaclPresent As Integer, _
                                                     ByVal pDacl As IntPtr, _
                                                     ByVal bDaclDefaulted As Integer) As Integer

    End Function

    ''' <summary>
    ''' On success lpPSid receives a SID allocated by the system, which is released with FreeSid.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="AllocateAndInitializeSid", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function AllocateAndInitializeSid(ByRef pIdentifierAuthority As SID_IDENTIFIER_AUTHORITY, _
                                                    ByVal nSubAuthorityCount As Byte, _
                                                    ByVal nSubAuthority0 As Integer, _
                                                    ByVal nSubAuthority1 As Integer, _
                                                    ByVal nSubAuthority2 As Integer, _
                                                    ByVal nSubAuthority3 As Integer, _
                                                    ByVal nSubAuthority4 As Integer, _
                                                    ByVal nSubAuthority5 As Integer, _
                                                    ByVal nSubAuthority6 As Integer, _
                                                    ByVal nSubAuthority7 As Integer, _
                                                    ByRef lpPSid As IntPtr) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="GetLengthSid", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function GetLengthSid(ByVal pSid As IntPtr) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="IsValidSid", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function IsValidSid(ByVal pSid As IntPtr) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="InitializeAcl", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function InitializeAcl(ByRef pAcl As Byte, _
                                         ByVal nAclLength As Integer, _
                                         ByVal dwAclRevision As Integer) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="AddAccessDeniedAce", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function AddAccessDeniedAce(ByRef pAcl As Byte, _
                                              ByVal dwAceRevision As Integer, _
                                              ByVal AccessMask As Integer, _
                                              ByVal pSid As IntPtr) As Integer

    End Function

    <DllImport("advapi32.dll", EntryPoint:="AddAccessAllowedAce", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function AddAccessAllowedAce(ByRef pAcl As Byte, _
                                               ByVal dwAceRevision As Integer, _
                                               ByVal AccessMask As Integer, _
                                               ByVal pSid As IntPtr) As Integer

    End Function

    ''' <summary>
    ''' The ANSI entry point is bound by exact name, and VBByRefStr marshals the Visual Basic name
    ''' string as an ANSI buffer passed by reference. A zero return handle means failure, which
    ''' Mutex.Create checks.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="CreateMutexA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function CreateMutex(ByRef lpMutexAttributes As SECURITY_ATTRIBUTES, _
                                         ByVal bInitialOwner As Integer, _
                                         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpName As String) As IntPtr

    End Function

    <DllImport("advapi32.dll", EntryPoint:="FreeSid", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Sub FreeSid(ByVal pSid As IntPtr)

    End Sub
    <DllImport("advapi32.dll", EntryPoint:="GetSidIdentifierAuthority", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function GetSidIdentifierAuthority(ByVal pSid As IntPtr) As IntPtr

    End Function


    ''' <summary>
    ''' Returns 0 unless the calling thread owns the mutex; Mutex.Release turns that result into an
    ''' exception.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="ReleaseMutex", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function ReleaseMutex(ByVal hMutex As IntPtr) As Integer

    End Function

    <DllImport("kernel32", EntryPoint:="OpenMutexA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function OpenMutex(ByVal dwDesiredAccess As Integer, _
                                       ByVal bInheritHandle As Integer, _
                                       <MarshalAs(UnmanagedType.VBByRefStr)> _
                                       ByRef lpName As String) As Integer
    End Function

    ''' <summary>
    ''' Mutex.Wait calls this with INFINITE, so the call blocks until the mutex is signalled or
    ''' abandoned.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="WaitForSingleObject", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Shared Function WaitForSingleObject(ByVal hHandle As IntPtr, ByVal dwMilliseconds As Integer) As Integer
    End Function


    ''' <summary>
    ''' Cache.Assign passes -1 as hFile, which backs the mapping with the paging file rather than a
    ''' disk file. The size is split into high and low 32-bit halves, and Assign always passes 0 for
    ''' the high half. If a mapping with lpName already exists, that object is opened instead of a
    ''' new one being created.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="CreateFileMappingA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
  Public Shared Function CreateFileMapping(ByVal hFile As IntPtr, _
                                             ByRef lpFileMappigAttributes As SECURITY_ATTRIBUTES, _
                                             ByVal flProtect As Integer, _
                                             ByVal dwMaximumSizeHigh As Integer, _
                                             ByVal dwMaximumSizeLow As Integer, _
                                             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpName As String) As IntPtr

    End Function

    ''' <summary>
    ''' Returns a zero handle when no mapping with that name exists; Cache.Contents treats any
    ''' non-positive value as that failure.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="OpenFileMappingA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function OpenFileMapping(ByVal dwDesiredAccess As Integer, _
                                            ByVal bInheritHandle As Integer, _
                                            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Maps dwNumberOfBytesToMap bytes starting at the offset built from the high and low halves;
    ''' Cache always maps from offset 0. A zero return means failure.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function MapViewOfFile(ByVal hFileMappingObject As IntPtr, _
                                           ByVal dwDesiredAccess As Integer, _
                                           ByVal dwFileOffsetHigh As Integer, _
                                           ByVal dwFileOffsetLow As Integer, _
                                           ByVal dwNumberOfBytesToMap As Integer) As IntPtr

    End Function

    ''' <summary>
    ''' Releases only a view returned by MapViewOfFile; the mapping object stays open until its
    ''' handle is closed.
    ''' </summary>
    <DllImport("kernel32")> _
    Friend Shared Function UnmapViewOfFile(ByVal lpBaseAddress As IntPtr) As Boolean

    End Function


    ''' <summary>
    ''' Closes both mutex and mapping handles. A named page-file-backed mapping lives only while
    ''' some process still holds a handle to it.
    ''' </summary>
    <DllImport("kernel32", setlasterror:=True)> _
    Friend Shared Function CloseHandle(ByVal hFile As IntPtr) As Boolean

    End Function


    Friend Shared Function VarPtr(ByVal o) As IntPtr
        Dim h As GCHandle
        Dim i As IntPtr
        h = GCHandle.Alloc(o, GCHandleType.Pinned)
        i = h.AddrOfPinnedObject()
        h.Free()
        Return i
    End Function


    ''' <summary>
    ''' Returns the system text for a Win32 error code. When FormatMessage finds no message it
    ''' returns 0 characters, so the result is an empty string, because ToString is cut to the
    ''' dwChars characters actually written.
    ''' </summary>
    Friend Shared Function GetWin32ErrorMessage(ByVal lcError As Integer) As String
        Dim lcErrorMessage As New System.Text.StringBuilder(1024)
        Dim dwChars As Integer
        ' Language id 0 lets the system pick the language. nSize 1024 matches the StringBuilder
        ' capacity, so the text cannot run past the buffer.
        dwChars = ApiHelper.FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, IntPtr.Zero, lcError, 0, lcErrorMessage, 1024, IntPtr.Zero)
        Return lcErrorMessage.ToString(0, dwChars)
    End Function

    ''' <summary>
    ''' Private because callers go through GetWin32ErrorMessage. lpBuffer is a StringBuilder, so the
    ''' native code writes the text into its buffer.
    ''' </summary>
    <DllImport("kernel32")> _
        Private Shared Function FormatMessage(ByVal dwFlags As Integer, _
                                            ByVal lpSource As IntPtr, _
                                            ByVal dwMessageId As Integer, _
                                            ByVal dwLanguageId As Integer, _
                                            ByVal lpBuffer As StringBuilder, _
                                            ByVal nSize As Integer, _
                                            ByVal Arguments As IntPtr) As Integer
    End Function


End Class
