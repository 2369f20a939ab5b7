' Stand-in for the Redemption library, working on the Outlook stand-in's in-memory mailbox.
' Enumerations used by the add-in. Property tags and default-folder numbers are the MAPI/Outlook ones.

Namespace Redemption

    ''' <summary>Kind of a message store; read from the mailbox store's Kind text.</summary>
    Public Enum TxStoreKind
        skUnknown = 0
        skUnknownStore = skUnknown
        skPstAnsi = 1
        skPstUnicode = 2
        skPrimaryExchangeMailbox = 3
        skDelegateExchangeMailbox = 4
        skPublicFolders = 5
        skIMAP4 = 6
        skIMAP = skIMAP4
        skHotmail = 7
        skEAS = 8
        skBCM = 9
    End Enum

    ''' <summary>Default folders, same numbers as Outlook's OlDefaultFolders.</summary>
    Public Enum rdoDefaultFolders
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
        olFolderRssSubscriptions = 25
        olFolderSuggestedContacts = 30
    End Enum

    Public Enum rdoAccountType
        atHTTP = 1
        atIMAP = 2
        atLDAP = 3
    End Enum

    ''' <summary>MAPI property tags (id in the high word, type in the low word).</summary>
    Public Enum MAPITags
        PR_MESSAGE_CLASS = &H1A001F
        PR_SUBJECT = &H37001F
        PR_MESSAGE_DELIVERY_TIME = &HE060040
        PR_ENTRYID = &HFFF0102
        PR_ACCESS = &HFF40003
        PR_CREATION_TIME = &H30070040
        PR_LAST_MODIFICATION_TIME = &H30080040
        ''' <summary>The modification time as the add-in reads it from tables.</summary>
        PR_FtCn = PR_LAST_MODIFICATION_TIME
        PR_ATTR_HIDDEN = &H10F4000B
        PR_LONGTERM_ENTRYID_FROM_TABLE = &H66700102
        PR_ROAMING_XMLSTREAM = &H7C080102
    End Enum

    Public Enum RestrictionKind
        RES_PROPERTY = 4
    End Enum

    ''' <summary>Relational operators of a property restriction (MAPI numbering).</summary>
    Public Enum PropsRelop
        RELOP_LT = 0
        RELOP_LE = 1
        RELOP_GT = 2
        RELOP_GE = 3
        RELOP_EQ = 4
        RELOP_NE = 5
    End Enum

    Public Enum rdoSaveAsType
        olMSGUnicode = 9
    End Enum

    ''' <summary>Options of PickFolder; the dialog takes any value and filters by the item type it is given.</summary>
    Public Enum rdoPickFolderFlags
        pfNone = 0
    End Enum

End Namespace
