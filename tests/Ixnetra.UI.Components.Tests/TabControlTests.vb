Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Ixnetra.News.Windows.Forms
Imports Xunit

Public Class TabControlTests

    Private Shared Sub CollectButtons(ByVal parent As Control, ByVal found As List(Of nTabButton))
        For Each c As Control In parent.Controls
            If TypeOf c Is nTabButton Then found.Add(CType(c, nTabButton))
            CollectButtons(c, found)
        Next
    End Sub

    ''' <summary>
    ''' Header buttons stand for pages by position, so a page without text still gets one and the
    ''' pages after it keep theirs.
    ''' </summary>
    <Fact()> _
    Public Sub APageWithoutTextKeepsTheHeadersOfThePagesAfterIt()
        Using host As New Form(), tabs As New nTabControl()
            ' The header is a sibling of the control, added to its parent.
            host.Controls.Add(tabs)
            tabs.TabPages.Add("A")
            tabs.TabPages.Add("")
            tabs.TabPages.Add("C")

            tabs.RefreshTabPageHeaders()

            Dim buttons As New List(Of nTabButton)
            CollectButtons(host, buttons)
            buttons.Sort(Function(x, y) x.Left.CompareTo(y.Left))
            Assert.Equal({"A", "", "C"}, buttons.ConvertAll(Function(b) b.Tag.ToString()).ToArray())
        End Using
    End Sub
End Class
