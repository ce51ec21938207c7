' Holds the layout of one named placeholder control, as plain integer fields for position and
' size. The Category and Description attributes group and caption these properties in a property
' grid. Nothing ties the fields together, so X2 and Y2 are not derived from X+W and Y+H. Any code
' that moves or resizes an instance must update them itself.
Option Strict On
Imports System.ComponentModel

Namespace News.Windows.Forms
'///ControlInfo///Begin
Friend Class ControlInfo
    <DescriptionAttribute("The constructor of the controlinfo class."), _
     CategoryAttribute("Layout")> _
    Public Sub New()
    End Sub
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The left location of the fake control.")> _
        Public Property X() As Integer
        Get
            Return P_X
        End Get
        Set(ByVal Value As Integer)
            P_X = Value
        End Set
    End Property
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The top location of the fake control.")> _
        Public Property Y() As Integer
        Get
            Return P_Y
        End Get
        Set(ByVal Value As Integer)
            P_Y = Value
        End Set
    End Property
    ''' <summary>
    ''' Y2 is stored, not computed. For example, with Y 10 and H 20 it stays 0 until it is set to
    ''' 30.
    ''' </summary>
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The top + height of the fake control.")> _
        Public Property Y2() As Integer
        Get
            Return P_Y2
        End Get
        Set(ByVal Value As Integer)
            P_Y2 = Value
        End Set
    End Property
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The height of the fake control.")> _
        Public Property H() As Integer
        Get
            Return P_H
        End Get
        Set(ByVal Value As Integer)
            P_H = Value
        End Set
    End Property
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The width of the fake control.")> _
        Public Property W() As Integer
        Get
            Return P_W
        End Get
        Set(ByVal Value As Integer)
            P_W = Value
        End Set
    End Property
    ''' <summary>
    ''' X2 is stored, not computed, and must be kept equal to X plus W by whoever changes either of
    ''' them.
    ''' </summary>
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The left + width of the fake control.")> _
        Public Property X2() As Integer
        Get
            Return P_X2
        End Get
        Set(ByVal Value As Integer)
            P_X2 = Value
        End Set
    End Property
    <CategoryAttribute("Layout"), _
     DescriptionAttribute("The name of the fake control.")> _
        Public Property Name() As String
        Get
            Return P_Name
        End Get
        Set(ByVal Value As String)
            P_Name = Value
        End Set
    End Property

#Region " ControlInfo Property Storage "

    ''' <summary>
    ''' Every field starts at zero and the name starts empty, so a new instance is a zero-size box
    ''' at the origin.
    ''' </summary>
    Private P_X As Integer = 0
    Private P_Y As Integer = 0
    Private P_H As Integer = 0
    Private P_W As Integer = 0
    Private P_Name As String = ""

    Private P_X2 As Integer = 0
    Private P_Y2 As Integer = 0


#End Region

End Class
End Namespace
'///ControlInfo///End
