<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("WindowsApplication1.Tests.CloseLast", "WindowsApplication1.Tests")>

''' <summary>
''' Each test opens its own main window through LoadMainpage and reads the values the start-up load
''' put into its list views.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_fills_user_detail_and_receive_dates()
        Using page As mainpage = LoadMainpage()
            ' The user details sit in the fourth row of ListView3, with the hospital fields in
            ' columns 2 to 6.
            Dim user As ListViewItem.ListViewSubItemCollection = page.ListView3.Items(3).SubItems
            Assert.Equal("u1", page.ListView3.Items(0).SubItems(1).Text)
            Assert.Equal("L1", user(1).Text)
            Assert.Equal({"Test Hospital", "043-111222", "1 Main Road", "Nai Mueang", "Khon Kaen"}, {user(2).Text, user(3).Text, user(4).Text, user(5).Text, user(6).Text})
            ' Assert.Equal compares the two sequences item by item, so the receive dates must
            ' appear newest first, in this exact order.
            Assert.Equal({"15-Jul-56", "03-Jun-56", "08-May-56"}, page.ListView2.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        End Using
    End Sub
End Class

''' <summary>Runs last: Application.Exit, which closing calls, leaves Mono's WebBrowser unable to start again.</summary>
Public Class CloseTests
    <Fact>
    Public Sub Closing_the_main_window_ends_it()
        ' No Using block here, because Close is expected to dispose the form itself, which the
        ' next assertion checks.
        Dim page As mainpage = LoadMainpage()
        page.Close()
        Assert.True(page.IsDisposed)
    End Sub
End Class

Public Class CloseLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        ' OrderBy on a Boolean key sorts False before True and keeps ties in their original order,
        ' so only collections whose names contain CloseTests move to the end.
        Return collections.OrderBy(Function(c) c.DisplayName.Contains(NameOf(CloseTests)))
    End Function
End Class
