' Builds the 20-byte BOF record: a 4-byte header with ID &H809 and size 16, then version, stream
' type, build and year as 16-bit values, followed by two 32-bit fields. Only the stream type
' varies. The constructor sets it to workbook, and DataType can switch it to worksheet before
' Serialize is called.
Option Strict Off
Option Explicit On
Imports Excel8Records.API
Imports MemoryManagement

'Formots the Record Data and stores excel info
<System.Runtime.InteropServices.ProgId("BOF_NET.BOF")> Public  Class BOF
    Private Const ID As Short = &H809

    Private Const field_1_version As Short = &H600

    Private field_2_type As eBOFTypes
    Private Const field_3_build As Short = &H27F3
    Private Const field_4_year As Short = &H7CD

    Private Const field_5_history As Integer = &H40C9

    Private Const field_6_rversion As Integer = &H106

    Function Serialize() As Byte()
        Dim Data(19) As Byte

        Dim lTemp As Integer
        Dim sTemp As Short

        VarPtr.CopyMemoryArr(Data, 0, &H809S, 2) 'ID

        ' 16 is the 20-byte buffer minus the 4-byte header, which matches RecordSize.
        Data(2) = &H10 'Size - NOT including first 4 bytes
        Data(3) = &H0

        ' The literals 1536, 10227 and 1997 below equal field_1_version, field_3_build and
        ' field_4_year (&H600, &H27F3 and &H7CD).
        sTemp = 1536
        VarPtr.CopyMemoryArr(Data, 4, sTemp, 2)

        ' The enum value is narrowed to Short, so workbook is written as bytes 05 00 and worksheet
        ' as 10 00.
        sTemp = field_2_type
        VarPtr.CopyMemoryArr(Data, 6, sTemp, 2)

        sTemp = 10227
        VarPtr.CopyMemoryArr(Data, 8, sTemp, 2)

        sTemp = 1997
        VarPtr.CopyMemoryArr(Data, 10, sTemp, 2)

        lTemp = &H40C9
        VarPtr.CopyMemoryArr(Data, 12, lTemp, 4)


        lTemp = &H106
        VarPtr.CopyMemoryArr(Data, 16, lTemp, 4)

        Serialize = Data
    End Function

    WriteOnly Property DataType() As eBOFTypes
        Set(ByVal Value As eBOFTypes)
            field_2_type = Value
        End Set
    End Property

    ReadOnly Property SID() As Short
        Get
            SID = ID
        End Get
    End Property

    ReadOnly Property RecordSize() As Short
        Get
            RecordSize = 20
        End Get
    End Property

    Private Sub Class_Initialize_Renamed()
        field_2_type = eBOFTypes.bofWorkbook
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Enum eBOFTypes
        bofWorkbook = &H5
        bofWorkSheet = &H10
    End Enum
End Class
