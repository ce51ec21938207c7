' Loads bitmaps and icons embedded in the assembly that holds ResourceLoader, building each
' resource name from a fixed prefix, the given name and an extension.
Imports System.Drawing

Namespace News.UI.Components
Friend Class ResourceLoader

    Public Shared Function LoadBitmap(ByVal ImageName As String) As Image
        Return New Bitmap(GetType(ResourceLoader), "Ixnetra.News.Windows.Forms.Resources." & ImageName & ".bmp")
    End Function

    Public Shared Function LoadIcon(ByVal ImageName As String) As Icon
        Return New Icon(GetType(ResourceLoader), "Ixnetra.News.Windows.Forms.Resources.Icons." & ImageName & ".ico")
    End Function

End Class
End Namespace
