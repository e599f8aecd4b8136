<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub Start_fills_user_detail_and_receive_dates()
        Using page As mainpage = LoadMainpage()
            Dim user As ListViewItem.ListViewSubItemCollection = page.ListView3.Items(3).SubItems
            Assert.Equal("u1", page.ListView3.Items(0).SubItems(1).Text)
            Assert.Equal("L1", user(1).Text)
            Assert.Equal({"Test Hospital", "043-111222", "1 Main Road", "Nai Mueang", "Khon Kaen"}, {user(2).Text, user(3).Text, user(4).Text, user(5).Text, user(6).Text})
            Assert.Equal({"15-Jul-56", "03-Jun-56", "08-May-56"}, page.ListView2.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        End Using
    End Sub
End Class
