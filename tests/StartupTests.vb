Imports CategoryManager

Public Class StartupTests

    <Fact>
    Public Sub LoadingShowsTheRibbonReadsTheMasterListAndQuittingWritesTheSettings()
        Using host As New AddinHost()
            For Each label In {"label='Categories'", "label='Manage Categories'", "label='Category Groups'", "label='Sidebar'", "label='Settings'", "label='About'", "label='License Management'", "label='Support'", "label='Help'"}
                Assert.Contains(label, host.RibbonXml)
            Next
            Dim names = Enumerable.Range(1, ThisApp.Application.Categories.Count).Select(Function(i) ThisApp.Application.Categories.Item(i, True).Name).ToList()
            Assert.Contains("Red", names)
            Assert.Contains("Blue", names)
            Assert.Contains("Green", names)
            host.Quit()
            Assert.True(File.Exists(Path.Combine(host.UserData, "settings.ini")))
        End Using
    End Sub

End Class
