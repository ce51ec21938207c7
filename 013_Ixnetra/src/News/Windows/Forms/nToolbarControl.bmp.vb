' Second part of nToolbarButton, holding its shared image pairs. Each array gets an up bitmap and
' a down bitmap, loaded through ResourceLoader when the type is initialized. The Pushed setter
' indexes them with 0 for up and 1 for down.
Imports System.Drawing
Imports System.Windows.Forms


Namespace  News.Windows.Forms
Partial Public Class nToolbarButton

    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Because the arrays are Shared, every button uses the same Image objects. If a resource
    ''' lookup fails, it throws during type initialization, before any button can be created.
    ''' </summary>
    Friend Shared ImagesA1() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpA1"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownA1")}
    Friend Shared ImagesA2() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpA2"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownA2")}
    Friend Shared ImagesA3() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpA3"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownA3")}
    Friend Shared ImagesB1() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpB1"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownB1")}
    Friend Shared ImagesB3() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpB3"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownB3")}
    Friend Shared ImagesC1() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpC1"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownC1")}
    Friend Shared ImagesC2() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpC2"), Ixnetra.News.UI.Components. _
		ResourceLoader.LoadBitmap("ButtonDownC2")}
    Friend Shared ImagesC3() As Image = {Ixnetra.News.UI. _
		Components.ResourceLoader.LoadBitmap("ButtonUpC3"), Ixnetra.News.UI.Components. _
    ResourceLoader.LoadBitmap("ButtonDownC3")}

End Class
End Namespace
