Imports System.Reflection
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports CategoryManager
Imports Microsoft.Office.Core
Imports Ol = Microsoft.Office.Interop.Outlook
Imports WinApp = System.Windows.Forms.Application

''' <summary>
''' Issue 6: Manage Categories, the main dialog (frmMain) and the dialogs it opens, driven from the
''' ribbon button and the dialog's own menus, with a timer answering each modal dialog.
''' </summary>
Public Class MainDialogTests

#Region "Jobs"

    <Fact>
    Public Sub OpeningShowsTheMasterListWithColoursThenTheOpenedFoldersCountsAndTheItemsOfACategory()
        Using s As New Session()
            s.Open()
            Assert.Equal({"(No category)", "Blue", "Green", "Red"}, s.CatNames())
            Assert.Equal(ThisApp.Globals.GetColorValue(7), s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 1))
            Assert.Equal("", s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 4))
            s.OpenFolders("Inbox")
            Assert.Equal("2", s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 4))
            Assert.Equal("1", s.Main.fgCat.TextMatrix(s.CatRow("Green"), 4))
            Assert.Equal("1", s.Main.fgCat.TextMatrix(s.CatRow("Red"), 4))
            Assert.Equal("1", s.Main.fgCat.TextMatrix(s.CatRow("(No category)"), 4))
            s.SelectCat("Blue")
            Assert.Equal({"First", "Second"}, s.ItemSubjects())
            s.SelectCat("Green")
            Assert.Equal({"Plan"}, s.ItemSubjects())
        End Using
    End Sub

    <Fact>
    Public Sub NewAndEditedCategoriesTakeNameColourAndListAndAreSavedToTheMailbox()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.Dialogs.Then(Sub(f)
                               Ctl(Of TextBox)(f, "txtNew").Text = "Yellow"
                               s.Dialogs.Then(Sub(p) ChooseColour(p, 3))
                               Ctl(Of Button)(f, "cmdColor").PerformClick()
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                           End Sub)
            s.Main.mnuNewCat.PerformClick()
            Assert.Contains("Yellow", s.CatNames())
            Assert.Equal(3, ThisApp.Application.Categories.Item("Yellow", True).Color)
            s.Rename("Red", "Crimson")
            Assert.Contains("Crimson", s.CatNames())
            Assert.DoesNotContain("Red", s.CatNames())
            s.Save()
            Dim xml As String = s.QuitAndRead()
            Assert.Contains("name=""Yellow"" color=""3""", xml)
            Assert.Contains("name=""Crimson""", xml)
            Assert.DoesNotContain("name=""Red""", xml)
            Assert.Contains("subject=""First"" categories=""Blue, Crimson""", xml)
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyNameIsRefused()
        Using s As New Session()
            s.Open()
            s.Dialogs.Then(Sub(f)
                               Ctl(Of TextBox)(f, "txtNew").Text = "  "
                               Assert.False(Ctl(Of Button)(f, "cmdOK").Enabled)
                               Ctl(Of Button)(f, "cmdCancel").PerformClick()
                           End Sub)
            s.Main.mnuNewCat.PerformClick()
            s.Rename("Red", " ; ")
            Assert.Equal({"(No category)", "Blue", "Green", "Red"}, s.CatNames())
            Dim cats As Categories = ThisApp.Application.Categories
            cats.LockEdit(True)
            Try
                Dim ex = Assert.ThrowsAny(Of Exception)(Sub() cats.RenameCategory(cats.Item("Red", True), "", True, False, 0))
                Assert.Equal(ThisApp.GetResource(4801), ex.Message)
            Finally
                cats.UnlockEdit()
            End Try
            ' The two frmCategory windows, and no message.
            Assert.Equal(2, s.Dialogs.Shown.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingFromItemsKeepsTheCategoryAndDeletingFromTheListAsksAboutTheItems()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.SelectCat("Red")
            s.Dialogs.Answer("Yes")
            s.Main.mnuDelFromItem.PerformClick()
            Assert.Contains("Red", s.CatNames())
            Assert.Equal("0", s.Main.fgCat.TextMatrix(s.CatRow("Red"), 4))
            ' Answer No: Blue leaves the master list but stays on its items.
            s.SelectCat("Blue")
            s.Dialogs.Answer("No")
            s.Main.mnuDelFromML.PerformClick()
            Assert.Contains(Words(ThisApp.GetResource(4023)), Words(s.Dialogs.Shown.Last()))
            Assert.False(ThisApp.Application.Categories.Item("Blue", True).InMasterlist)
            ' Answer Yes: Green goes from the list and from its item.
            s.SelectCat("Green")
            s.Dialogs.Answer("Yes")
            s.Main.mnuDelFromML.PerformClick()
            Assert.DoesNotContain("Green", s.CatNames())
            s.Save()
            Dim xml As String = s.QuitAndRead()
            Assert.DoesNotContain("name=""Blue""", xml)
            Assert.DoesNotContain("name=""Green""", xml)
            Assert.Contains("subject=""Second"" categories=""Blue""", xml)
            Assert.Contains("subject=""First"" categories=""Blue""", xml)
            Assert.Contains("subject=""Plan"" created", xml)
        End Using
    End Sub

    <Fact>
    Public Sub AssignAndUnassignChangeTheSelectedItemsThroughFrmAssign()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.SelectCat("Blue")
            s.SelectItems("First", "Second")
            s.Dialogs.Then(Sub(f)
                               Dim fg = Ctl(Of C1FlexGridClassic)(f, "fg")
                               ToggleCheck(f, fg, RowOfText(fg, 2, "Green"))
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                           End Sub)
            s.Main.mnuAssign.PerformClick()
            s.Save()
            Assert.Equal("Red, Blue, Green", s.InboxItem("First").Categories)
            Assert.Equal("Blue, Green", s.InboxItem("Second").Categories)
            Assert.Equal("3", s.Main.fgCat.TextMatrix(s.CatRow("Green"), 4))
            s.SelectCat("Blue")
            s.SelectItems("First", "Second")
            s.Dialogs.Then(Sub(f)
                               Dim fg = Ctl(Of C1FlexGridClassic)(f, "fg")
                               ToggleCheck(f, fg, RowOfText(fg, 2, "Blue"))
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                           End Sub)
            s.Main.mnuUnassign.PerformClick()
            s.Save()
            Assert.Equal("Red, Green", s.InboxItem("First").Categories)
            Assert.Equal("Green", s.InboxItem("Second").Categories)
        End Using
    End Sub

    <Fact>
    Public Sub DroppingItemsCopiesOrMovesTheCategoryAndOnNoCategoryClearsThem()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.SelectCat("Blue")
            s.SelectItems("First")
            s.Drop("Green", "ctxCopyItem")
            s.Save()
            Assert.Equal("Red, Blue, Green", s.InboxItem("First").Categories)
            s.SelectCat("Blue")
            s.SelectItems("Second")
            s.Drop("Red", "ctxMoveItem")
            s.Save()
            Assert.Equal("Red", s.InboxItem("Second").Categories)
            s.SelectCat("(No category)")
            s.SelectItems("Third")
            s.Drop("Green")
            s.Save()
            Assert.Equal("Green", s.InboxItem("Third").Categories)
            s.SelectCat("Red")
            s.SelectItems("First", "Second")
            s.Drop("(No category)")
            s.Save()
            Assert.Equal("", s.InboxItem("First").Categories)
            Assert.Equal("", s.InboxItem("Second").Categories)
            Assert.Equal("2", s.Main.fgCat.TextMatrix(s.CatRow("(No category)"), 4))
        End Using
    End Sub

    <Fact>
    Public Sub FindAndReplaceRenamesOneMatchOrAll()
        Using s As New Session(extraMasterlist:="<category name=""Zzz"" color=""1"" keyboardShortcut=""0"" guid=""{44444444-4444-4444-4444-444444444444}"" renameOnFirstUse=""0""/>")
            s.Open()
            s.Main.mnuFind.PerformClick()
            Dim fr As Form = WinApp.OpenForms.OfType(Of frmReplace)().Single()
            Ctl(Of ComboBox)(fr, "cboFind").Text = "e"
            Ctl(Of ComboBox)(fr, "cboReplace").Text = "a"
            Ctl(Of Button)(fr, "cmdReplace").PerformClick()
            Pump()
            Assert.Equal(1, s.CatNames().Count(Function(n) n.Contains("a")))
            s.Dialogs.Answer("OK")
            Ctl(Of Button)(fr, "cmdReplaceAll").PerformClick()
            Pump()
            Assert.Equal({"(No category)", "Zzz", "Blua", "Graan", "Rad"}, s.CatNames())
            Assert.Contains(Words(ThisApp.GetResource(4022).Split("{"c)(0)), Words(s.Dialogs.Shown.Last()))
            ' "zz" stands once in "Zzz" as Replace counts, not twice.
            Ctl(Of ComboBox)(fr, "cboFind").Text = "zz"
            Ctl(Of ComboBox)(fr, "cboReplace").Text = "z"
            s.Dialogs.Answer("OK")
            Ctl(Of Button)(fr, "cmdReplaceAll").PerformClick()
            Pump()
            Assert.Contains("zz", s.CatNames())
            Assert.Contains(String.Format(ThisApp.GetResource(4022), 1), s.Dialogs.Shown.Last())
            fr.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheFilterPanelNarrowsTheCategoriesByUseListCountAndItemType()
        Using s As New Session(extraMasterlist:="<category name=""Unused"" color=""1"" keyboardShortcut=""0"" guid=""{44444444-4444-4444-4444-444444444444}"" renameOnFirstUse=""0""/>")
            s.Open()
            s.OpenFolders("Inbox")
            s.InboxItem("Third").Categories = "Orphan"
            s.Main.mnuRefresh.PerformClick()
            Pump()
            s.Main.optInUse.PerformClick()
            Assert.Equal({"(No category)", "Blue", "Green", "Orphan", "Red"}, s.CatNames())
            s.Main.optNotInUse.PerformClick()
            Assert.Equal({"(No category)", "Unused"}, s.CatNames())
            s.Main.optInUseAll.PerformClick()
            s.Main.optNotInList.PerformClick()
            Assert.Equal({"(No category)", "Orphan"}, s.CatNames())
            s.Main.optInListAll.PerformClick()
            ' Items with two categories or more.
            s.Main.cboCompareCatCount.SelectedIndex = 3
            s.Main.udFilterCatCount.Value = 2
            Pump()
            Assert.Equal("1", s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 4))
            Assert.Equal("0", s.Main.fgCat.TextMatrix(s.CatRow("Green"), 4))
            s.Main.cboCompareCatCount.SelectedIndex = 0
            Pump()
            ' Entry 2 (mail) unchecked: no mail is counted any more.
            s.Main.lstItemFilter.SetItemChecked(2, False)
            Pump()
            Assert.Equal("0", s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 4))
            ' A category the filter hides still counts: a rename to its name is refused, an
            ' import sets its colour, and one saved while hidden gets its id.
            s.Main.optInList.PerformClick()
            s.SelectCat("Red")
            s.Dialogs.Then(Sub(f)
                               Ctl(Of TextBox)(f, "txtNew").Text = "Orphan"
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                               If f.Visible Then Ctl(Of Button)(f, "cmdCancel").PerformClick()
                           End Sub)
            s.Main.mnuEditCat.PerformClick()
            Assert.Contains("Red", s.CatNames())
            Dim cats As Categories = ThisApp.Application.Categories
            Dim csv As String = Path.Combine(s.Host.Root, "list.csv")
            IO.File.WriteAllText(csv, "Orphan;9;0;0")
            s.Import(csv)
            Assert.Equal(9, cats.Item("Orphan", True).Color)
            s.Dialogs.Then(Sub(f)
                               Ctl(Of TextBox)(f, "txtNew").Text = "Fresh"
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                           End Sub)
            s.Main.mnuNewCat.PerformClick()
            s.Main.optNotInList.PerformClick()
            s.Save()
            Assert.NotEqual("", cats.Item("Fresh", True).CategoryID)
            ' The filter stays on the list once the dialog is closed: new mail with a category of
            ' the list is still skipped.
            s.Main.Close()
            With ThisApp.Settings
                .DoAutoCat = True
                .DoNotAutoCatIf = True
                .DelayAutoCategorize = 0
                .AutoCatForUnknownAddress.Data = "Red"
            End With
            ThisApp.Application.AutoCategorizeTurnOn()
            Dim mail = SettingsTests.Deliver(s.Host, "stranger@nowhere.test", "Has Green", "Green")
            Pump(1200)
            Assert.Equal("Green", mail.Categories)
        End Using
    End Sub

    <Fact>
    Public Sub UndoAndRedoStepThroughTheChangesAndClosingAsksToSave()
        Using s As New Session()
            s.Open()
            s.SelectCat("Red")
            s.Dialogs.Answer("Yes")
            s.Main.mnuDelFromML.PerformClick()
            Assert.DoesNotContain("Red", s.CatNames())
            Assert.True(s.Main.mnuUndo.Enabled)
            s.Main.mnuUndo.PerformClick()
            Pump()
            Assert.Contains("Red", s.CatNames())
            Assert.True(s.Main.mnuRedo.Enabled)
            s.Main.mnuRedo.PerformClick()
            Pump()
            Assert.DoesNotContain("Red", s.CatNames())
            s.Dialogs.Answer("Yes")
            s.Main.mnuFileClose.PerformClick()
            Pump()
            Assert.Empty(WinApp.OpenForms.OfType(Of frmMain)())
            Assert.Contains(s.Dialogs.Shown, Function(t) t.Contains("?"))
            Dim xml As String = s.QuitAndRead()
            Assert.DoesNotContain("name=""Red""", xml)
        End Using
    End Sub

    <Fact>
    Public Sub UndoOfARenameOrADeleteOnItemsPutsTheCategoryBackOnThemAndRedoAgain()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.Rename("Blue", "Navy")
            Assert.Equal("2", s.Main.fgCat.TextMatrix(s.CatRow("Navy"), 4))
            s.Main.mnuUndo.PerformClick()
            Pump()
            Assert.DoesNotContain("Navy", s.CatNames())
            Assert.Equal("2", s.Main.fgCat.TextMatrix(s.CatRow("Blue"), 4))
            s.Main.mnuRedo.PerformClick()
            Pump()
            Assert.DoesNotContain("Blue", s.CatNames())
            Assert.Equal("2", s.Main.fgCat.TextMatrix(s.CatRow("Navy"), 4))
            s.SelectCat("Red")
            s.Dialogs.Answer("Yes")
            s.Main.mnuDelFromML.PerformClick()
            Assert.DoesNotContain("Red", s.CatNames())
            s.Main.mnuUndo.PerformClick()
            Pump()
            Assert.Equal("1", s.Main.fgCat.TextMatrix(s.CatRow("Red"), 4))
            s.Save()
            Assert.Contains("subject=""First"" categories=""Navy, Red""", s.QuitAndRead())
        End Using
    End Sub

    <Fact>
    Public Sub ExportedTxtAndCsvAreImportedAgainAndTheTrialImportsTen()
        ' The file dialogs of mnuExport and mnuImport are Mono's own windows; the test calls what
        ' they call with the chosen file, under the edit lock as the handlers take it.
        Using s As New Session()
            s.Open()
            Dim cats As Categories = ThisApp.Application.Categories
            Dim notImported As Integer
            cats.LockEdit(True)
            Try
                For Each ext As String In {".txt", ".csv"}
                    Dim file As String = Path.Combine(s.Host.Root, "list" & ext)
                    cats.ExportMasterlist(file)
                    Assert.Contains("Blue", IO.File.ReadAllText(file))
                    cats.Delete("Blue")
                    cats.ImportMasterlist(file, notImported)
                    Assert.Equal(0, notImported)
                    Assert.True(cats.Item("Blue", True).InMasterlist)
                    Assert.Equal(7, cats.Item("Blue", True).Color)
                Next
                Dim reg As String = Path.Combine(s.Host.Root, "list.reg")
                IO.File.WriteAllText(reg, "Windows Registry Editor Version 5.00" & vbCrLf & vbCrLf & "[HKEY_CURRENT_USER\Software\Microsoft\Office\Outlook\Categories]" & vbCrLf & """MasterList""=""Regged""" & vbCrLf)
                cats.ImportMasterlist(reg, notImported)
                Assert.NotNull(cats.Item("Regged", True))
                ' regedit writes a binary value as comma-separated hex bytes.
                Dim hex As String = String.Join(",", Text.Encoding.Unicode.GetBytes("Hexed;Binary").Select(Function(b) b.ToString("x2")))
                IO.File.WriteAllText(reg, "[HKEY_CURRENT_USER\Software\Microsoft\Office\Outlook\Categories]" & vbCrLf & """MasterList""=hex:" & hex & ",00,00" & vbCrLf)
                cats.ImportMasterlist(reg, notImported)
                Assert.NotNull(cats.Item("Hexed", True))
                Assert.NotNull(cats.Item("Binary", True))
                Dim many As String = Path.Combine(s.Host.Root, "many.txt")
                IO.File.WriteAllLines(many, Enumerable.Range(1, 12).Select(Function(i) "Imported " & i.ToString("00")))
                cats.ImportMasterlist(many, notImported)
                Assert.Equal(2, notImported)
                Assert.Equal(10, Enumerable.Range(1, cats.Count(True)).Count(Function(i) cats.Item(i, True).Name.StartsWith("Imported")))
            Finally
                cats.UnlockEdit()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnImportWithoutShortcutsKeepsTheShortcutsOfTheExistingCategories()
        Using s As New Session(extraMasterlist:="<category name=""Supplier"" color=""1"" keyboardShortcut=""3"" guid=""{44444444-4444-4444-4444-444444444444}"" renameOnFirstUse=""0""/><category name=""Important"" color=""2"" keyboardShortcut=""4"" guid=""{55555555-5555-5555-5555-555555555555}"" renameOnFirstUse=""0""/>")
            s.Open()
            Dim cats As Categories = ThisApp.Application.Categories
            Dim before As Integer() = {cats.Item("Supplier", True).ShortCut, cats.Item("Important", True).ShortCut}
            Assert.DoesNotContain(0, before)
            Dim reg As String = Path.Combine(s.Host.Root, "list.reg")
            IO.File.WriteAllText(reg, "[HKEY_CURRENT_USER\Software\Microsoft\Office\Outlook\Categories]" & vbCrLf & """MasterList""=""Zeta;Supplier;Important""" & vbCrLf)
            s.Import(reg)
            Assert.NotNull(cats.Item("Zeta", True))
            Assert.Equal(before, {cats.Item("Supplier", True).ShortCut, cats.Item("Important", True).ShortCut})
        End Using
    End Sub

    <Fact>
    Public Sub TheDialogsAreDisposedOnceClosedSoNoneIsLeftToTheFinalizer()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            Dim shown As New List(Of Form)
            s.Dialogs.Then(Sub(f)
                               shown.Add(f)
                               s.Dialogs.Then(Sub(p)
                                                  shown.Add(p)
                                                  ChooseColour(p, 3)
                                              End Sub)
                               Ctl(Of Button)(f, "cmdColor").PerformClick()
                               f.Close()
                           End Sub)
            s.Main.mnuNewCat.PerformClick()
            s.SelectCat("Blue")
            s.SelectItems("First")
            For Each menu As ToolStripMenuItem In {s.Main.mnuAssign, s.Main.mnuCatGroups}
                s.Dialogs.Then(Sub(f)
                                   shown.Add(f)
                                   f.Close()
                               End Sub)
                menu.PerformClick()
                Pump()
            Next
            Assert.Equal({"frmCategory", "ColorPickerDialog", "frmAssign", "frmCatGroups"}, shown.Select(Function(f) f.GetType().Name).ToArray())
            Assert.All(shown, Sub(f) Assert.True(f.IsDisposed, f.GetType().Name))
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Using
    End Sub

    <Fact>
    Public Sub ExtrasMenuOpensCopyListsAndMapFoldersAndPrintShowsThePreview()
        Using s As New Session()
            s.Open()
            Dim seen As New List(Of String)
            Dim dialogs As New List(Of Form)
            s.Dialogs.Then(Sub(f)
                               seen.Add(f.GetType().Name)
                               dialogs.Add(f)
                               f.Close()
                           End Sub)
            s.Main.mnuCopyList.PerformClick()
            s.Dialogs.Then(Sub(f)
                               seen.Add(f.GetType().Name)
                               dialogs.Add(f)
                               f.Close()
                           End Sub)
            s.Main.mnuMapFolders.PerformClick()
            s.Dialogs.Then(Sub(f)
                               seen.Add(f.GetType().Name)
                               dialogs.Add(f)
                               ' Mono says "No printers are installed." over the preview where no printer is set up.
                               For n As Integer = 1 To 2
                                   s.Dialogs.Then(Sub(p)
                                                      seen.Add(p.GetType().Name)
                                                      p.Close()
                                                  End Sub)
                               Next
                               Ctl(Of Button)(f, "cmdPreview").PerformClick()
                               If f.Visible Then f.Close()
                           End Sub)
            s.Main.mnuPrintCats.PerformClick()
            Assert.Equal({"frmCopyLists", "frmMapGalmevio", "frmPrint"}, seen.Take(3).ToArray())
            Assert.Contains("PrintPreviewDialog", seen)
            Assert.All(dialogs, Sub(f) Assert.True(f.IsDisposed, f.GetType().Name))
        End Using
    End Sub

    <Fact>
    Public Sub PrintingPutsTheHeadingTheColumnHeaderAndEachRowOnThePrinter()
        Using s As New Session()
            s.Open()
            s.OpenFolders("Inbox")
            s.SelectCat("Blue")
            Dim PrintAndRead = Function(choose As Action(Of Form)) As String
                                   Dim before As Date = Now
                                   s.Dialogs.Then(Sub(f)
                                                      choose(f)
                                                      s.Dialogs.Then(Sub(p) AllControls(p).OfType(Of Button)().First(Function(b) {"OK", "Print"}.Contains(b.Text.Replace("&", ""))).PerformClick())
                                                      Ctl(Of Button)(f, "cmdPrint").PerformClick()
                                                  End Sub)
                                   s.Main.mnuPrintCats.PerformClick()
                                   Dim pdf As String = Nothing
                                   Assert.True(WaitFor(Function()
                                                           pdf = Directory.GetFiles(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF"), "*.pdf").FirstOrDefault(Function(x) File.GetLastWriteTime(x) >= before.AddSeconds(-1))
                                                           Return pdf IsNot Nothing
                                                       End Function))
                                   Threading.Thread.Sleep(1000)
                                   Using text As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.RedirectStandardOutput = True, .UseShellExecute = False})
                                       Return Words(text.StandardOutput.ReadToEnd())
                                   End Using
                               End Function
            ' The preview of the items first: the category list printed next is still headed as one.
            Dim list As String = PrintAndRead(Sub(f)
                                                  Ctl(Of RadioButton)(f, "optCategoryItems").Checked = True
                                                  s.Dialogs.Then(Sub(p) p.Close())
                                                  Ctl(Of Button)(f, "cmdPreview").PerformClick()
                                                  Ctl(Of RadioButton)(f, "optCategories").Checked = True
                                                  Ctl(Of RadioButton)(f, "optAllItems").Checked = True
                                              End Sub)
            Assert.StartsWith("Category list Category Masterlist Private Use", list)
            Assert.Contains("Blue x x 2", list)
            Assert.Contains("Red x x 1", list)
            Dim items As String = PrintAndRead(Sub(f) Ctl(Of RadioButton)(f, "optCategoryItems").Checked = True)
            Assert.StartsWith("Category: Blue Subject", items)
            Assert.Contains("First", items)
            Assert.Contains("Second", items)
        End Using
    End Sub

    <Fact>
    Public Sub ARenamedCategoryIsRenamedInTheRulesWhenSaved()
        Using s As New Session()
            s.Open()
            s.Rename("Blue", "Navy")
            s.Save()
            Dim xml As String = s.QuitAndRead()
            Assert.Contains("<condition kind=""category"" values=""Navy"" />", xml)
            Assert.Contains("<action kind=""assignToCategory"" values=""Red"" />", xml)
        End Using
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub ACategoryAddedAndSavedIsFoundAgainWhenTakenOffTheMasterList()
        Using s As New Session()
            s.Open()
            s.Dialogs.Then(Sub(f)
                               Ctl(Of TextBox)(f, "txtNew").Text = "Fresh"
                               Ctl(Of Button)(f, "cmdOK").PerformClick()
                           End Sub)
            s.Main.mnuNewCat.PerformClick()
            s.Save()
            s.SelectCat("Fresh")
            s.Dialogs.Answer("Yes")
            s.Main.mnuDelFromML.PerformClick()
            s.Save()
            Assert.DoesNotContain("Fresh", s.CatNames())
            Dim xml As String = s.QuitAndRead()
            Assert.DoesNotContain("name=""Fresh""", xml)
        End Using
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' The add-in on a small mailbox (the sample one with a subfolder "Projects" under the Inbox
    ''' and a rule on Blue), the explorer shown and the ribbon loaded; a timer answers the dialogs.
    ''' </summary>
    Private NotInheritable Class Session
        Implements IDisposable

        Friend ReadOnly Host As AddinHost
        Friend ReadOnly Dialogs As New DialogAnswers()
        Friend Window As Form

        Friend Sub New(Optional extraMasterlist As String = "")
            Dim xml As String = AddinHost.SampleMailbox
            xml = xml.Replace("    <folder id=""00000000AA02""", "    <rule name=""Blue to Red"" order=""1"" enabled=""true""><condition kind=""category"" values=""Blue"" /><action kind=""assignToCategory"" values=""Red"" /></rule>" & vbLf & "    <folder id=""00000000AA02""")
            xml = xml.Replace("      </folder>" & vbLf & "      <folder id=""00000000AA04""", "        <folder id=""00000000AA07"" name=""Projects"" itemType=""olMailItem""><item type=""MailItem"" id=""00000000AA13"" messageClass=""IPM.Note"" subject=""Plan"" categories=""Green"" created=""2024-01-04T10:00:00"" modified=""2024-01-04T10:00:00"" received=""2024-01-04T10:00:00"" /></folder>" & vbLf & "      </folder>" & vbLf & "      <folder id=""00000000AA04""")
            xml = xml.Replace("</categories>", extraMasterlist & "</categories>")
            Host = New AddinHost(xml)
            Dim ribbon As RibbonUI = Host.Outlook.LoadRibbon(Host.AddIn, "Microsoft.Outlook.Explorer", Host.RibbonXml)
            CType(Host.AddIn, Connect).OnLoad(ribbon)
            Host.Explorer.Display()
            Pump()
            Window = WinApp.OpenForms.Cast(Of Form)().Last(Function(f) AllControls(f).OfType(Of ListView)().Any())
        End Sub

        ''' <summary>Ribbon "Manage Categories".</summary>
        Friend Sub Open()
            ClickRibbon(Window, "Manage Categories")
        End Sub

        Friend ReadOnly Property Main As frmMain
            Get
                Return WinApp.OpenForms.OfType(Of frmMain)().Single()
            End Get
        End Property

        ''' <summary>"Open Outlook folders": checks the named folders with subfolders in the picker.</summary>
        Friend Sub OpenFolders(ParamArray names As String())
            Dialogs.Then(Sub(f)
                             Dim fg = Ctl(Of C1FlexGridClassic)(f, "fg")
                             Ctl(Of CheckBox)(f, "chkSubfolder").Checked = True
                             For Each n As String In names
                                 Dim r As Integer = RowOfText(fg, 1, n)
                                 Do While r < 0
                                     ' Unfolds the tree until the folder shows.
                                     Dim closed = Enumerable.Range(0, fg.Rows).Select(Function(x) fg.GetNode(x)).FirstOrDefault(Function(x) x IsNot Nothing AndAlso x.Collapsed)
                                     If closed Is Nothing Then Exit Do
                                     closed.Collapsed = False
                                     r = RowOfText(fg, 1, n)
                                 Loop
                                 ToggleCheck(f, fg, r)
                             Next
                             Ctl(Of Button)(f, "cmdOK").PerformClick()
                         End Sub)
            Main.mnuSelectFolder.PerformClick()
            Pump()
        End Sub

        Friend Function CatRow(name As String) As Integer
            Return RowOfText(Main.fgCat, 0, name)
        End Function

        Friend Function CatNames() As String()
            Dim fg = Main.fgCat
            Return Enumerable.Range(fg.FixedRows, fg.Rows - fg.FixedRows).Where(Function(r) Not fg.RowHidden(r)).Select(Function(r) fg.TextMatrix(r, 0)).ToArray()
        End Function

        Friend Sub SelectCat(name As String)
            Main.fgCat.Select(CatRow(name), 0)
            Pump()
        End Sub

        ''' <summary>"Edit categories" on one category: the new name typed, OK.</summary>
        Friend Sub Rename(category As String, newName As String)
            SelectCat(category)
            Dialogs.Then(Sub(f)
                             Ctl(Of TextBox)(f, "txtNew").Text = newName
                             Ctl(Of Button)(f, "cmdOK").PerformClick()
                         End Sub)
            Main.mnuEditCat.PerformClick()
        End Sub

        ''' <summary>What Tools ▸ Category List ▸ Import does with the chosen file (the file dialog is Mono's own window).</summary>
        Friend Sub Import(file As String)
            Dim cats As Categories = ThisApp.Application.Categories
            cats.LockEdit(True)
            Try
                cats.ImportMasterlist(file, 0)
            Finally
                cats.UnlockEdit()
            End Try
        End Sub

        Friend Function ItemSubjects() As String()
            Dim fg = Main.fgItem
            Return Enumerable.Range(fg.FixedRows, fg.Rows - fg.FixedRows).Select(Function(r) fg.TextMatrix(r, 1)).OrderBy(Function(t) t).ToArray()
        End Function

        ''' <summary>Selects the listed items of these subjects, as clicks and Ctrl+clicks do.</summary>
        Friend Sub SelectItems(ParamArray subjects As String())
            Dim fg = Main.fgItem
            Dim rows = Enumerable.Range(fg.FixedRows, fg.Rows - fg.FixedRows).Where(Function(r) subjects.Contains(fg.TextMatrix(r, 1))).ToArray()
            fg.Select(rows(0), 1)
            For Each r In rows
                fg.IsSelected(r) = True
            Next
            Pump()
        End Sub

        ''' <summary>
        ''' Drags the selected items with the mouse (xdotool, as a user's hand) onto a category row:
        ''' with the left button, or with the right one and then the drop menu's entry.
        ''' </summary>
        Friend Sub Drop(category As String, Optional menuItem As String = Nothing)
            Dim fm = Main
            Dim rc As Drawing.Rectangle = fm.fgItem.GetCellRect(fm.fgItem.SelectedRow(0), 1)
            Dim start As Drawing.Point = fm.fgItem.PointToScreen(New Drawing.Point(rc.Left + 5, rc.Top + 5))
            Dim target As Drawing.Point = fm.fgCat.PointToScreen(RowPoint(fm.fgCat, CatRow(category)))
            Dim hand As Process = Process.Start("xdotool", String.Format("mousemove {0} {1} mousedown {4} sleep 0.3 mousemove {5} {1} sleep 0.3 mousemove {2} {6} sleep 0.2 mousemove {2} {3} sleep 0.2 mousemove {5} {3} sleep 0.3 mouseup {4}",
                                                                        start.X, start.Y, target.X, target.Y, If(menuItem Is Nothing, 1, 3), start.X + 20, target.Y + 4))
            WaitFor(Function() hand.HasExited)
            Pump(500)
            If menuItem Is Nothing Then Return
            Dim menu As ToolStripItem = fm.ctxDrop.Items.Cast(Of ToolStripItem)().First(Function(x) x.Name = menuItem)
            menu.PerformClick()
            fm.ctxDrop.Close()
            Pump()
        End Sub

        Friend ReadOnly Property InboxItem(subject As String) As Ol.OutlookItemBase
            Get
                Return Host.Mailbox.DefaultStore.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox).ItemList.First(Function(i) i.Subject = subject)
            End Get
        End Property

        Friend Sub Save()
            Main.mnuFileSave.PerformClick()
            Pump()
        End Sub

        ''' <summary>Quits Outlook and returns the mailbox file it wrote.</summary>
        Friend Function QuitAndRead() As String
            Dialogs.Answer("No")
            Host.Quit()
            Return File.ReadAllText(Path.Combine(Host.Root, "mailbox.xml"))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Host.Quit()
            Dialogs.Dispose()
            For Each f As Form In WinApp.OpenForms.Cast(Of Form)().ToArray()
                f.Dispose()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Handles the modal dialogs shown while it runs (a WinForms timer fires inside their message
    ''' loop): records each dialog's text, then runs the next queued step on it, or clicks the
    ''' named button, or closes it.
    ''' </summary>
    Private NotInheritable Class DialogAnswers
        Implements IDisposable

        Friend ReadOnly Shown As New List(Of String)
        Private ReadOnly _Steps As New Queue(Of Action(Of Form))
        Private ReadOnly _Timer As New Timer With {.Interval = 100}
        Private ReadOnly _Handled As New HashSet(Of Form)

        Friend Sub New()
            AddHandler _Timer.Tick, AddressOf Tick
            _Timer.Start()
        End Sub

        Friend Sub [Then](stepOnForm As Action(Of Form))
            _Steps.Enqueue(stepOnForm)
        End Sub

        Friend Sub Answer(button As String)
            [Then](Sub(f)
                       Dim b As Button = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(x) x.Visible AndAlso x.Text.Replace("&", "").Equals(button, StringComparison.OrdinalIgnoreCase))
                       If b IsNot Nothing Then b.PerformClick() Else f.Close()
                   End Sub)
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs)
            Dim dialog As Form = WinApp.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not _Handled.Contains(f))
            If dialog Is Nothing Then Return
            _Handled.Add(dialog)
            Shown.Add(TextOf(dialog))
            ' Run after this tick returns, so the timer goes on firing in dialogs the step opens.
            If _Steps.Count > 0 Then
                Dim stepOnForm As Action(Of Form) = _Steps.Dequeue()
                dialog.BeginInvoke(New MethodInvoker(Sub() stepOnForm(dialog)))
            Else
                dialog.BeginInvoke(New MethodInvoker(Sub()
                                                         Dim b As Button = AllControls(dialog).OfType(Of Button)().FirstOrDefault(Function(x) x.Visible AndAlso {"No", "Cancel", "Close"}.Contains(x.Text.Replace("&", "")))
                                                         If b IsNot Nothing Then b.PerformClick() Else dialog.Close()
                                                     End Sub))
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Stop()
            _Timer.Dispose()
        End Sub
    End Class

    Private Shared Function Words(text As String) As String
        Return String.Join(" ", text.Split({" "c, CChar(vbCr), CChar(vbLf)}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return AllControls(f).OfType(Of T)().First(Function(c) c.Name = name)
    End Function

    Private Shared Function RowOfText(fg As C1FlexGridClassic, col As Integer, text As String) As Integer
        For r As Integer = fg.FixedRows To fg.Rows - 1
            ' The folder picker adds the item count: "Inbox [3]".
            If fg.TextMatrix(r, col) = text OrElse fg.TextMatrix(r, col).StartsWith(text & " [") Then Return r
        Next
        Return -1
    End Function

    Private Shared Function RowPoint(fg As C1FlexGridClassic, row As Integer) As Drawing.Point
        Dim rc As Drawing.Rectangle = fg.GetCellRect(row, 0)
        Return New Drawing.Point(rc.Left + 3, rc.Top + 3)
    End Function

    ''' <summary>A click on the check box of a row: the grid's StartEdit, as the control raises it.</summary>
    Private Shared Sub ToggleCheck(f As Form, fg As C1FlexGridClassic, row As Integer)
        fg.Row = row
        fg.Col = 0
        Invoke(f, "fg_StartEdit", fg, New RowColEventArgs(row, 0))
    End Sub

    ''' <summary>Picks a colour of the ColorPickerDialog: its cell made current and Enter pressed.</summary>
    Private Shared Sub ChooseColour(f As Form, index As Integer)
        Dim fg = Ctl(Of C1FlexGridClassic)(f, "fg")
        fg.Row = index \ 5 + 1
        fg.Col = index Mod 5
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(fg, New Object() {New KeyEventArgs(Keys.Enter)})
    End Sub

    ''' <summary>Types the file name into the file dialog and presses its OK button.</summary>
    Private Shared Sub SaveAs(f As Form, file As String)
        Dim tb As Control = AllControls(f).OfType(Of ComboBox)().FirstOrDefault()
        If tb Is Nothing Then tb = AllControls(f).OfType(Of TextBox)().First()
        tb.Text = file
        Dim ok As Button = AllControls(f).OfType(Of Button)().First(Function(b) b.Visible AndAlso (b.Text.Replace("&", "") = "Save" OrElse b.Text.Replace("&", "") = "Open" OrElse b.Text.Replace("&", "") = "OK"))
        ok.PerformClick()
    End Sub

    Private Shared Sub Invoke(target As Object, method As String, ParamArray args As Object())
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Sub

#End Region

End Class
