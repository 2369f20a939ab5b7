Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements PrideTor.IControlResource
    Implements PrideTor.IFormSize


    ''' <summary>
    ''' Returns the display text for a control's numeric tag in the current language. The tag names
    ''' the text and PrideTor.Language.Offset picks the language. The German texts sit at 2000-3702
    ''' and the English ones at the same numbers plus 10000. So with an offset of 0, tag 2010 gives
    ''' "Kategorie", and with an offset of 10000 it gives 12010, "Category". Any new text needs a
    ''' Case in both ranges, or one language shows an empty caption.
    ''' </summary>
    Public Function GetResource(ByVal Tag As Integer) As String Implements PrideTor.IControlResource.GetResource

        ' Starts at 0 so a Tag of 0 never reaches the Select Case.
        Dim lToken As Integer = 0
        ' Starting with an empty string means a token with no Case returns "" and never Nothing.
        ' Callers can assign the result to a Text property without a null check.
        Dim sResource As String = ""

        ' A Tag of 0 skips the lookup and returns an empty string. The offset is not added, so 0
        ' cannot land on a real text in either language.
        If Tag <> 0 Then

            ' The language is chosen only through this sum. If the result falls between the
            ' ranges, such as 2016 or 5000, it matches no Case and the caller gets an empty
            ' string.
            lToken = Tag + PrideTor.Language.Offset

            ' Case values must stay unique. In Select Case only the first matching branch runs, so
            ' a repeated number would hide the later text.
            Select Case lToken
                ' 2000 and 2001 return an empty string on purpose, the same result as an unknown
                ' number.
                Case 2000 'Form text PrideTor Category Manager
                    sResource = ""
                Case 2001 'frmPanel text color:
                    sResource = ""
                Case 2002 'Form text Explorer frmMain
                    ' The title starts with a space and is the same in both languages. Change it
                    ' at 12002 too, or the title differs by language.
                    sResource = " PrideTor Category-Manager"
                Case 2010 'Listview caption Category
                    sResource = "Kategorie"
                Case 2011 'Listview caption Color
                    sResource = "Farbe"
                Case 2012 'Listview caption Use
                    sResource = "Verwendung"
                Case 2013 'Listview caption Master
                    sResource = "Masterlist"
                Case 2014 'Listview caption Private
                    sResource = "Privat"
                Case 2015 'Listview caption ColorValue
                    sResource = "ColorValue"
                Case 2017 'Listview caption Subject
                    sResource = "Betreff"
                Case 2018 'Listview caption Date
                    sResource = "Datum"
                Case 2019 'Listview caption Categories
                    sResource = "Kategorien"
                Case 2020 'Listview caption Folder
                    sResource = "Ordner"
                Case 2021 'Global label filter for categories
                    sResource = "Kategorienfilter"
                Case 2022 'Menuctrl text All
                    sResource = "&Alle"
                Case 2023 'Menuctrl text In use
                    sResource = "&In Verwendung"
                Case 2024 'Menuctrl text Not in use
                    sResource = "&Nicht in Verwendung"
                Case 2025 'Menuctrl text All
                    sResource = "A&lle"
                Case 2026 'Menuctrl text In use
                    sResource = "In Kategorien&liste"
                Case 2027 'Menuctrl text Not in use
                    sResource = "Nich&t in Kategorienliste"
                Case 2028 'Global label filter for items
                    sResource = "Element&filter"
                Case 2030 'Menu Itemname Task
                    sResource = "Aufgabe"
                Case 2031 'Menu Itemname Email
                    sResource = "Email"
                Case 2032 'Menu Itemname Journal
                    sResource = "Journal"
                Case 2033 'Menu Itemname Contact
                    sResource = "Kontakt"
                Case 2034 'Menu Itemname Note
                    sResource = "Notiz"
                Case 2035 'Menu Itemname Message
                    sResource = "Nachricht"
                Case 2036 'Menu Itemname Appointment
                    sResource = "Termin"
                Case 2037 'Menu Itemname Distribution List
                    sResource = "Verteiler"
                Case 2038 'Menu Itemname Nummer of categories
                    ' The English text at 12038 uses u as its access key rather than z. Access
                    ' keys are chosen per language and do not have to match across the ranges.
                    sResource = "An&zahl Kategorien"
                Case 2044 'Message status categories
                    ' {0} marks where a count or state is put into the text. German and English
                    ' keep exactly one slot at the same place, so the same argument fills either
                    ' language. For example, filling in 12 gives "Kategorien: 12" or "Categories:
                    ' 12".
                    sResource = "Kategorien: {0}"
                Case 2045 'Message status items
                    sResource = "Elemente: {0}"
                Case 2046 'Message status Synchronization
                    sResource = "Synchronisierung: {0}"
                Case 2074 'msgStatusFilteredCategories
                    ' The filtered status texts (2074/2075) differ from 2044/2045 only by the
                    ' "(Filter)" marker. All four take one {0} value.
                    sResource = "Kategorien (Filter): {0}"
                Case 2075 'msgStatusFilteredItems
                    sResource = "Elemente (Filter): {0}"
                Case 2076 'syncStatusOn
                    sResource = "Synchronisierung: Eingeschaltet"
                Case 2077 'syncStatusRunning
                    ' Non-ASCII letters are built with ChrW from their Unicode code points, so
                    ' this literal holds only ASCII. Some later entries write umlauts and ß
                    ' directly, and both forms give the same string.
                    sResource = "Synchronisierung: L" & ChrW(228) & "uft..."
                Case 2078 'syncStatusOff
                    sResource = "Synchronisierung: Ausgeschaltet"
                Case 2079 'syncStatusHalted
                    sResource = "Synchronisierung: Angehalten"
                Case 2118 'txtTextDateiImport
                    ' The trailing space is part of the text. Any text joined after it follows
                    ' without a separator, so trimming here would run the words together.
                    sResource = "Textdatei "
                Case 2200 'cboFilterItemCategoriesList All
                    ' [Alle] / [All] sit at 2200/12200, just before the comparison options
                    ' 2201-2206. So the whole filter list for this combo box lies in one block of
                    ' numbers per language.
                    sResource = "[Alle]"
                Case 2201 'Filteroption Equals
                    sResource = "Gleich"
                Case 2202 'Filteroption Unequal
                    sResource = "Ungleich"
                Case 2203 'Filteroption At least
                    sResource = "Mindestens"
                Case 2204 'Filteroption At most
                    sResource = "H" & ChrW(246) & "chstens"
                Case 2205 'Filteroption Less than
                    sResource = "Weniger als"
                Case 2206 'Filteroption More than
                    sResource = "Mehr als"




                Case 3000 'Menuctrl text File
                    sResource = "&Datei"
                Case 3002 'Menuctrl text Save
                    sResource = "&Speichern"
                Case 3004 'Menuctrl text Close
                    sResource = "S&chlie" & ChrW(223) & "en"
                Case 3100 'Menuctrl text Edit
                    sResource = "&Bearbeiten"
                Case 3102 'Menuctrl text Undo
                    sResource = "&R" & ChrW(252) & "ckg" & ChrW(228) & "ngig"
                Case 3104 'Menuctrl text Redo
                    sResource = "&Wiederholen"
                Case 3106 'Menuctrl text New categories
                    sResource = "&Neue Kategorien..."
                Case 3108 'Menuctrl text Edit categories
                    sResource = "Kategorien &bearbeiten..."
                Case 3110 'Menuctrl text Delete category 
                    sResource = "Kategorien &l" & ChrW(246) & "schen"
                Case 3112 'Menuctrl text Delete from Outlook items
                    sResource = "Aus &Outlookelementen l" & ChrW(246) & "schen"
                ' A tooltip takes the odd number after its menu text: 3112 is the caption and 3113
                ' its tooltip, and 3114/3115, 3206/3207, 3208/3209 and 3210/3211 follow the same
                ' pattern. Keep the pairs next to each other when you renumber.
                Case 3113 'Menuctrl Tooltiptext Deletes categories from all assigned Outlook items.
                    sResource = "L" & ChrW(246) & "scht Kategorien aus allen zugeordneten Outlookelementen."
                Case 3114 'Menuctrl text Delete from category list
                    sResource = "Aus Kategorien&liste l" & ChrW(246) & "schen"
                Case 3115 'Menuctrl Tooltiptext Deletes categories and colors from the category list.
                    sResource = "L" & ChrW(246) & "scht Kategorien und Farben aus der Kategorienliste."
                Case 3116 'Menuctrl text Find
                    sResource = "&Suchen..."
                Case 3118 'Menuctrl text Assign categories
                    sResource = "Kategorien &zuweisen..."
                Case 3120 'Menuctrl text Unassign categories
                    sResource = "Kategorien &entfernen..."
                ' 3122 is the delete-category task button text. Its English text sits at 13122.
                Case 3122 'fTaskbtnDeleteCategory 
                    sResource = "Kategorien l" & ChrW(246) & "schen"
                Case 3200 'Menuctrl text View
                    sResource = "&Ansicht"
                Case 3202 'Menuctrl text Filter settings
                    sResource = "&Filtereinstellungen"
                Case 3204 'Menuctrl text Outlook folder
                    sResource = "&Outlookordner"
                Case 3206 'Menuctrl text Open folder
                    ' This entry holds ö directly in the literal instead of using ChrW. That only
                    ' works if the source file is saved in an encoding that keeps the character.
                    sResource = "&Ordner öffnen..."
                Case 3207 'Menuctrl tooltip text Open folder
                    sResource = "Öffnet den Auswahldialog ohne Vorauswahl"
                Case 3208 'Menuctrl text Edit selection
                    sResource = "Aus&wahl ändern..."
                Case 3209 'Menuctrl tooltip text Edit selection
                    sResource = "Öffnet den Auswahldialog mit den aktuell ausgewählten Ordnern"
                Case 3210 'Menuctrl text Close
                    sResource = "Ordner s&chließen"
                Case 3211 'Menuctrl ToolTipText Close
                    sResource = "Entfernt alle Outlookelemente aus der Ansicht"
                Case 3212 'Menuctrl text Refresh
                    sResource = "&Aktualisieren"
                Case 3300 'Menuctrl text Tools
                    sResource = "&Extras"
                Case 3302 'Menuctrl text Category groups
                    sResource = "Kategorie&gruppen..."
                Case 3304 'Menuctrl text Category list
                    sResource = "&Kategorienliste"
                Case 3306 'Menuctrl text Copy
                    sResource = "&Kopieren..."
                Case 3308 'Menuctrl text Export 
                    sResource = "&Exportieren"
                Case 3310 'Menuctrl text Import
                    sResource = "&Importieren"
                Case 3312 'Menuctrl text Print
                    sResource = "&Drucken"
                Case 3314 'Menuctrl text Settings
                    sResource = "&Einstellungen..."
                Case 3316 'mnuTaskButtonMap
                    sResource = "Mapping Ordner->Kategorien"
                ' 3404-3430 are the task button texts. Several of them have the same wording as
                ' the 3000-3300 menu captions but without &, so no access key is shown on the
                ' buttons.
                Case 3404 'mnuButtonTasksRefresh
                    sResource = "Ansicht aktualisieren"
                Case 3406 'mnuButtonSave
                    sResource = "Speichern"
                Case 3408 'mnuAddCategories
                    sResource = "Neue Kategorien erstellen"
                Case 3410 'mnuEditCategories
                    sResource = "Kategorien bearbeiten"
                Case 3412 'mnuButtonUndo
                    sResource = "Letzte Aktion r" & ChrW(252) & "ckg" & ChrW(228) & "ngig machen"
                Case 3414 'mnuButtonRedo
                    sResource = "Letzte Aktion wiederholen"
                Case 3416 'mnuAssignCategories
                    sResource = "Ausgew" & ChrW(228) & "hlten Elementen Kategorien zuweisen"
                Case 3418 'mnuUnassignCategories
                    sResource = "Kategorien aus ausgew" & ChrW(228) & "hlten Elementen entfernen"
                Case 3420 'mnuTasksFind
                    sResource = "In Kategorien suchen"
                Case 3422 'mnuTasksFilterSettings
                    sResource = "Filtereinstellungen anzeigen"
                Case 3424 'mnuTasksOutlookFolder
                    sResource = "Outlookordner"
                Case 3426 'mnuButtonTasksFolderOpen
                    sResource = "Ordner öffnen"
                Case 3428 'mnuButtonTasksChangeSelection
                    sResource = "Auswahl ändern"
                Case 3430 'mnuButtonTasksFolderClose
                    sResource = "Ordner schlie" & ChrW(223) & "en"
                Case 3500 'Menuctrl text Edit
                    sResource = "Bearbeiten"
                Case 3502 'Menuctrl text Delete
                    sResource = "L" & ChrW(246) & "schen"
                Case 3504 'Menuctrl text Delete from Outlook items
                    sResource = "Aus Outlookelementen l" & ChrW(246) & "schen"
                Case 3506 'Menuctrl text Delete from category list
                    sResource = "Aus Kategorienliste l" & ChrW(246) & "schen"
                Case 3508 'mnuTasksDoubleClickAddCategory
                    sResource = "Zur Kategorienliste hinzuf" & ChrW(252) & "gen"
                Case 3510 'mnuTasksCategoryTextboxCancel
                    sResource = "Abbrechen"
                Case 3600 'mnuTasksFolderOpen
                    sResource = "Öffnen"
                Case 3602 'mnuTasksFolderAssignCategories
                    sResource = "Kategorien zuweisen"
                Case 3604 'mnuTasksFolderUnassignCategories
                    sResource = "Kategorien entfernen"
                Case 3700 'mnuButtonCopy
                    sResource = "Kopieren"
                Case 3702 'mnuButtonMove
                    sResource = "Verschieben"
                ' The English range starts here. Each number is the matching German number plus
                ' 10000, and the order follows the German block so matching pairs are easy to
                ' check.
                Case 12002 'Form text Explorer frmMain
                    sResource = " PrideTor Category-Manager"
                Case 12010 'Listview caption Category
                    sResource = "Category"
                Case 12011 'Listview caption Color
                    sResource = "Color"
                Case 12012 'Listview caption Use
                    sResource = "Use"
                Case 12013 'Listview caption Master
                    sResource = "Masterlist"
                Case 12014 'Listview caption Private
                    sResource = "Private"
                Case 12015 'Listview caption ColorValue
                    sResource = "ColorValue"
                Case 12017 'Listview caption Subject
                    sResource = "Subject"
                Case 12018 'Listview caption Date
                    sResource = "Date"
                Case 12019 'Listview caption Categories
                    sResource = "Categories"
                Case 12020 'Listview caption Folder
                    sResource = "Folder"
                Case 12021 'Global label filter for categories
                    sResource = "Filter for categories"
                Case 12022 'Menuctrl text All
                    sResource = "&All"
                Case 12023 'Menuctrl text In use
                    sResource = "&In use"
                Case 12024 'Menuctrl text Not in use
                    sResource = "&Not in use"
                Case 12025 'Menuctrl text All
                    sResource = "A&ll"
                Case 12026 'Menuctrl text In use
                    sResource = "In Category &List"
                Case 12027 'Menuctrl text Not in use
                    sResource = "No&t in Category List"
                Case 12028 'Global label filter for items
                    sResource = "Filter for items"
                Case 12030 'Menu Itemname Aufgabe
                    sResource = "Task"
                Case 12031 'Menu Itemname Email
                    sResource = "Email"
                Case 12032 'Menu Itemname Journal
                    sResource = "Journal"
                Case 12033 'Menu Itemname Contact
                    sResource = "Contact"
                Case 12034 'Menu Itemname Note
                    sResource = "Note"
                Case 12035 'Menu Itemname Message
                    sResource = "Message"
                Case 12036 'Menu Itemname Appointment
                    sResource = "Appointment"
                Case 12037 'Menu Itemname Distribution List
                    sResource = "DistList"
                Case 12038 'Menu Itemname Nummer of categories
                    sResource = "N&umber of categories"
                Case 12044 'Message status categories
                    sResource = "Categories: {0}"
                Case 12045 'Message status items
                    sResource = "Items: {0}"
                Case 12046 'Message status Synchronization
                    sResource = "Synchronization: {0}"
                Case 12074 'msgStatusFilteredCategories
                    sResource = "Categories (filter): {0}"
                Case 12075 'msgStatusFilteredItems
                    sResource = "Items (filter): {0}"
                Case 12076 'syncStatusOn
                    sResource = "Synchronization: On"
                Case 12077 'syncStatusRunning
                    sResource = "Synchronization: Running..."
                Case 12078 'syncStatusOff
                    sResource = "Synchronization: Off"
                Case 12079 'syncStatusHalted
                    sResource = "Synchronization: Halted"
                Case 12118 'txtTextDateiImport
                    sResource = "Text file "
                Case 12200 'cboFilterItemCategoriesList All
                    sResource = "[All]"
                Case 12201 'Filteroption Equals
                    sResource = "Equals"
                Case 12202 'Filteroption unequal
                    sResource = "Unequal"
                Case 12203 'Filteroption At least
                    sResource = "At least"
                Case 12204 'Filteroption At most
                    sResource = "At most"
                Case 12205 'Filteroption Less than
                    sResource = "Less than"
                Case 12206 'Filteroption More than
                    sResource = "More than"

                Case 13000 'Menuctrl text File
                    sResource = "&File"
                Case 13002 'Menuctrl text Save
                    sResource = "&Save"
                Case 13004 'Menuctrl text Close
                    sResource = "&Close"
                Case 13100 'Menuctrl text Edit
                    sResource = "&Edit"
                Case 13102 'Menuctrl text Undo
                    sResource = "&Undo"
                Case 13104 'Menuctrl text Redo
                    sResource = "&Redo"
                Case 13106 'Menuctrl text New categories
                    sResource = "&New categories..."
                Case 13108 'Menuctrl text Edit categories
                    sResource = "&Edit categories..."
                Case 13110 'Menuctrl text Delete category
                    sResource = "&Delete category"
                Case 13112 'Menuctrl text Delete Outlook items
                    sResource = "Delete from &Outlook items"
                Case 13113 'Menuctrl Tooltiptext Deletes categories from all assigned Outlook items.
                    sResource = "Deletes categories from all assigned Outlook items."
                Case 13114 'Menuctrl text Delete category list
                    ' The English texts say "Master Category List" where the German ones say only
                    ' Kategorienliste. The wording differs on purpose, but the numbers match one
                    ' to one.
                    sResource = "Delete from Master Category List"
                Case 13115 'Menuctrl Tooltiptext Deletes categories and colors from the category list.
                    sResource = "Deletes categories and colors from the Master Category List."
                Case 13116 'Menuctrl text Find
                    sResource = "&Find..."
                Case 13118 'Menuctrl text Assign categories
                    sResource = "&Assign categories..."
                Case 13120 'Menuctrl text Unassign categories
                    sResource = "&Unassign categories..."
                Case 13122 'fTaskbtnDeleteCategory 
                    sResource = "Delete categories"
                Case 13200            'Menuctrl text View
                    sResource = "&View"
                Case 13202 'Menuctrl text Filter settings
                    sResource = "&Filter settings"
                Case 13204 'Menuctrl text Outlook folder
                    sResource = "&Outlook folder"
                Case 13206 'Menuctrl text Open folder
                    sResource = "&Open folder"
                Case 13207 'Menuctrl tooltip text Open folder
                    sResource = "Opens the folder picker without a preselection"
                Case 13208 'Menuctrl text Edit selection
                    sResource = "&Edit selection"
                Case 13209 'Menuctrl tooltip text Edit selection
                    sResource = "Opens the folder picker with the current folders preselected"
                Case 13210 'Menuctrl text Close folder
                    sResource = "&Close folder"
                Case 13211 'Menuctrl ToolTipText Close folder
                    sResource = "Removes the Outlook items from the view"
                Case 13212 'Menuctrl text Refresh
                    sResource = "&Refresh"
                Case 13300 'Menuctrl text Tools
                    sResource = "&Tools"
                Case 13302 'Menuctrl text Category groups
                    sResource = "Category &groups..."
                Case 13304 'Menuctrl text Category list
                    sResource = "&Category List"
                Case 13306 'Menuctrl text Copy
                    sResource = "&Copy..."
                Case 13308 'Menuctrl text Export 
                    sResource = "&Export"
                Case 13310 'Menuctrl text Import
                    sResource = "&Import"
                Case 13312 'Menuctrl text Print
                    sResource = "&Print"
                Case 13314 'Menuctrl text Settings
                    sResource = "&Settings..."
                Case 13316 'mnuTaskButtonMap
                    sResource = "Mapping folders->categories"
                Case 13404 'mnuButtonTasksRefresh
                    sResource = "Refresh view"
                Case 13406 'mnuButtonSave
                    sResource = "Save"
                Case 13408 'mnuAddCtegories
                    sResource = "Add categories"
                Case 13410 'mnuEditCtegories
                    sResource = "Edit categories"
                Case 13412 'mnuButtonUndo
                    sResource = "Undo last action"
                Case 13414 'mnuButtonRedo
                    sResource = "Redo last action"
                Case 13416 'mnuAssignCategories
                    sResource = "Assign categories to selected items"
                Case 13418 'mnuUnassignCategories
                    sResource = "Remove categories from selected items"
                Case 13420 'mnuTasksFind
                    sResource = "Search categories"
                Case 13422 'mnuTasksFilterSettings
                    sResource = "Show filter settings"
                Case 13424 'mnuTasksOutlookFolder
                    sResource = "Outlook folder"
                Case 13426 'mnuButtonTasksFolderOpen
                    sResource = "Open folder"
                Case 13428 'mnuButtonTasksChangeSelection
                    sResource = "Edit selection"
                Case 13430 'mnuButtonTasksFolderClose
                    sResource = "Close folder"
                Case 13500 'Menuctrl text Edit
                    sResource = "Edit"
                Case 13502 'Menuctrl text Delete
                    sResource = "Delete"
                Case 13504 'Menuctrl text Delete Outlook items
                    sResource = "Delete from Outlook items"
                Case 13506 'Menuctrl text Delete category list
                    sResource = "Delete from Master Category List"
                Case 13508 'mnuTasksDoubleClickAddCategory
                    sResource = "Add to Master Category List"
                Case 13510 'mnuTasksCategoryTextboxCancel
                    sResource = "Cancel"
                Case 13600 'mnuTasksFolderOpen
                    sResource = "Open"
                Case 13602 'mnuTasksFolderAssignCategories
                    sResource = "Assign categories"
                Case 13604 'mnuTasksFolderUnassignCategories
                    sResource = "Remove categories"
                Case 13700 'mnuButtonCopy
                    sResource = "Copy"
                Case 13702 'mnuButtonMove
                    sResource = "Move"
            End Select
        End If

        ' Always a string and never Nothing: either a text from the table or "" for a Tag of 0 or
        ' an unknown number.
        Return sResource

    End Function

End Class
