Option Strict On
Option Explicit On

' Stand-in for the third-party library Edanmo.OleStorage (OLE structured storage, a wrapper of the Windows
' compound-file API), which is not to be had here. It has only the members that 016 Excel8 calls to save a
' workbook (ExcelWorkbook.Save): open or create a compound file, create a stream in its root, write the
' stream, close. The compound file itself is read and written by the NuGet package OpenMcdf.

Namespace Edanmo.OleStorage

    ''' <summary>
    ''' A compound file on disk: the one at the path is opened, or a new one is created there.
    ''' </summary>
    Public Class Storage

        ''' <summary>
        ''' STGM flags of the Windows API; Create replaces a stream of the same name.
        ''' </summary>
        <Flags()> Public Enum Modes
            Read = &H0
            Write = &H1
            ReadWrite = &H2
            ShareDenyNone = &H40
            ShareDenyRead = &H30
            ShareDenyWrite = &H20
            ShareExclusive = &H10
            Create = &H1000
        End Enum

        Private m_root As OpenMcdf.RootStorage

        Public Sub New(ByVal filename As String)
            If System.IO.File.Exists(filename) Then
                m_root = OpenMcdf.RootStorage.Open(filename, System.IO.FileMode.Open, OpenMcdf.StorageModeFlags.None)
            Else
                m_root = OpenMcdf.RootStorage.Create(filename, OpenMcdf.Version.V3, OpenMcdf.StorageModeFlags.None)
            End If
        End Sub

        Public Function CreateStream(ByVal name As String, ByVal mode As Modes) As Stream
            If (mode And Modes.Create) <> 0 AndAlso m_root.ContainsEntry(name) Then m_root.Delete(name)
            Return New Stream(m_root.CreateStream(name))
        End Function

        ''' <summary>
        ''' Writes everything to the file and closes it.
        ''' </summary>
        Public Sub Close()
            m_root.Dispose()
        End Sub

    End Class

    ''' <summary>
    ''' A stream of a compound file, written from its current position.
    ''' </summary>
    Public Class Stream

        Private m_stream As OpenMcdf.CfbStream

        Friend Sub New(ByVal stream As OpenMcdf.CfbStream)
            m_stream = stream
        End Sub

        Public Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            m_stream.Write(buffer, offset, count)
            m_stream.Flush()
        End Sub

    End Class

End Namespace
