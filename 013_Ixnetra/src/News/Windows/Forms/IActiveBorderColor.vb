Namespace News.Windows.Forms
''' <summary>
''' A control whose frame colours follow the nearest container that has them (see ActiveBorder).
''' </summary>
Public Interface IActiveBorderColor
    Property ActiveBorderColor() As Color
    Property ActiveBorderColorLight() As Color
End Interface
End Namespace
