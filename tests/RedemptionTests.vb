Imports CategoryManager

''' <summary>Issue 3: the master list read and written through Redemption on the stand-in's mailbox.</summary>
Public Class RedemptionTests

    <Fact>
    Public Sub MasterlistReadsTheHiddenListMessageAndWritesChangesThatOutlookShows()
        Using host As New AddinHost()
            Dim ml As New Masterlist()
            Dim list As CategoryList = ml.Load()
            Assert.Equal(3, list.Count)
            Assert.Equal(7, list.Item("Blue").Color)

            Dim sc As New SyncLists()
            Dim purple As New CategoryListItem()
            purple.Name = "Purple"
            purple.Color = 8
            sc.AddedCategories.Append(purple)
            sc.DeletedCategories.Append(list.Item("Green"))
            ml.Save(sc)

            Dim names = host.Outlook.Session.Categories.Cast(Of Microsoft.Office.Interop.Outlook.Category)().Select(Function(c) c.Name).ToList()
            Assert.Contains("Purple", names)
            Assert.DoesNotContain("Green", names)
            Assert.Contains("Red", names)
        End Using
    End Sub

End Class
