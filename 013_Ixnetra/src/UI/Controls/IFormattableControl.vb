Namespace UI.Controls
''' <summary>
''' A control the format dialog can format: it tells which items it offers with their current
''' format, applies a format to some of them and removes traffic-light rules.
''' </summary>
Public Interface IFormattableControl
    Function WhatToFormat(<System.Runtime.InteropServices.Out()> ByRef f As Format) As FormattableItemsEnum
    Sub ApplyFormat(ByVal f As Format, ByVal fie As FormattableItemsEnum)
    Sub DeleteTraffic(ByVal fie As FormattableItemsEnum)
End Interface
End Namespace
