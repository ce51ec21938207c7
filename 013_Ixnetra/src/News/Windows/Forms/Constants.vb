' Holds a shared icon that is loaded from resources once, when the class is first used.
Namespace News.Windows.Forms
Public Class Constants

    Public Shared NewsIcon As Icon = Ixnetra.News.UI.Components.ResourceLoader.LoadIcon("News_16x16")

End Class
End Namespace
