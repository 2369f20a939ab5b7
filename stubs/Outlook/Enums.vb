' Part of the Outlook stand-in (host program) for running the add-in without Outlook.
' The Outlook enumerations the add-in uses, with Outlook's numeric values.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
        olDistributionListItem = 7
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
        olFolderConflicts = 19
        olFolderSyncIssues = 20
        olFolderLocalFailures = 21
        olFolderServerFailures = 22
        olFolderJunk = 23
        olFolderRssFeeds = 25
        olFolderSuggestedContacts = 30
    End Enum

    Public Enum OlObjectClass
        olAppointment = 26
        olContact = 40
        olDocument = 41
        olJournal = 42
        olMail = 43
        olNote = 44
        olPost = 45
        olReport = 46
        olTask = 48
        olTaskRequest = 49
        olTaskRequestUpdate = 50
        olTaskRequestAccept = 51
        olTaskRequestDecline = 52
        olMeetingRequest = 53
        olMeetingCancellation = 54
        olMeetingResponseNegative = 55
        olMeetingResponsePositive = 56
        olMeetingResponseTentative = 57
        olDistributionList = 69
        olSharing = 104
        olStorageItem = 113
    End Enum

    Public Enum OlPane
        olOutlookBar = 1
        olFolderList = 2
        olPreview = 3
        olNavigationPane = 4
        olToDoBar = 5
    End Enum

    Public Enum OlRecurrenceState
        olApptNotRecurring = 0
        olApptMaster = 1
        olApptOccurrence = 2
        olApptException = 3
    End Enum

    Public Enum OlViewSaveOption
        olViewSaveOptionThisFolderEveryone = 0
        olViewSaveOptionThisFolderOnlyMe = 1
        olViewSaveOptionAllFoldersOfType = 2
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlNavigationModuleType
        olModuleMail = 0
        olModuleCalendar = 1
        olModuleContacts = 2
        olModuleTasks = 3
    End Enum

    Public Enum OlGroupType
        olCustomFoldersGroup = 0
        olMyFoldersGroup = 1
        olPeopleFoldersGroup = 2
        olOtherFoldersGroup = 3
        olFavoriteFoldersGroup = 4
        olRoomsGroup = 5
    End Enum

    ''' <summary>
    ''' Category colours; the category-list XML stores these one lower (None = -1, Red = 0).
    ''' </summary>
    Public Enum OlCategoryColor
        olCategoryColorNone = 0
        olCategoryColorRed = 1
        olCategoryColorOrange = 2
        olCategoryColorPeach = 3
        olCategoryColorYellow = 4
        olCategoryColorGreen = 5
        olCategoryColorTeal = 6
        olCategoryColorOlive = 7
        olCategoryColorBlue = 8
        olCategoryColorPurple = 9
        olCategoryColorMaroon = 10
        olCategoryColorSteel = 11
        olCategoryColorDarkSteel = 12
        olCategoryColorGray = 13
        olCategoryColorDarkGray = 14
        olCategoryColorBlack = 15
        olCategoryColorDarkRed = 16
        olCategoryColorDarkOrange = 17
        olCategoryColorDarkPeach = 18
        olCategoryColorDarkYellow = 19
        olCategoryColorDarkGreen = 20
        olCategoryColorDarkTeal = 21
        olCategoryColorDarkOlive = 22
        olCategoryColorDarkBlue = 23
        olCategoryColorDarkPurple = 24
        olCategoryColorDarkMaroon = 25
    End Enum

    Public Enum OlCategoryShortcutKey
        olCategoryShortcutKeyNone = 0
        olCategoryShortcutKeyCtrlF2 = 2
        olCategoryShortcutKeyCtrlF3 = 3
        olCategoryShortcutKeyCtrlF4 = 4
        olCategoryShortcutKeyCtrlF5 = 5
        olCategoryShortcutKeyCtrlF6 = 6
        olCategoryShortcutKeyCtrlF7 = 7
        olCategoryShortcutKeyCtrlF8 = 8
        olCategoryShortcutKeyCtrlF9 = 9
        olCategoryShortcutKeyCtrlF10 = 10
        olCategoryShortcutKeyCtrlF11 = 11
        olCategoryShortcutKeyCtrlF12 = 12
    End Enum

    ''' <summary>
    ''' Store.ExchangeStoreType; the add-in only writes it to its log.
    ''' </summary>
    Public Enum OlExchangeStoreType
        olPrimaryExchangeMailbox = 0
        olExchangeMailbox = 1
        olExchangePublicFolder = 2
        olNotExchange = 3
        olAdditionalExchangeMailbox = 4
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
        olOLE = 6
    End Enum

End Namespace
