' Stand-in replacement for the ComponentOne FlexGrid control: the enumerations the add-in uses.
' Classic enums carry both spellings the code uses (flexXxx and the short name) with equal values.

Namespace C1.Win.C1FlexGrid

    ''' <summary>State of a check cell. The add-in relies on this order (Checked + 1 = Unchecked).</summary>
    Public Enum CheckEnum
        None = 0
        Checked = 1
        Unchecked = 2
        Grayed = 3
    End Enum

    ''' <summary>Position of an image inside its cell (same order as Classic.AlignmentSettings).</summary>
    Public Enum ImageAlignEnum
        LeftTop = 0
        LeftCenter = 1
        LeftBottom = 2
        CenterTop = 3
        CenterCenter = 4
        CenterBottom = 5
        RightTop = 6
        RightCenter = 7
        RightBottom = 8
    End Enum

    <Flags()>
    Public Enum ScrollFlags
        None = 0
        DelayedScroll = 1
        ScrollByRowColumn = 2
        ShowScrollTips = 8
    End Enum

    Public Enum FocusRectEnum
        None = 0
        Light = 1
        Heavy = 2
        Solid = 3
    End Enum

    <Flags()>
    Public Enum TreeStyleFlags
        None = 0
        Lines = 1
        Symbols = 2
        Leaf = 8
    End Enum

    Public Enum DropModeEnum
        None = 0
        Manual = 1
    End Enum

    Public Enum SubtotalPositionEnum
        AboveData = 0
        BelowData = 1
    End Enum

    Public Enum AllowResizingEnum
        None = 0
        Columns = 1
        Rows = 2
        Both = 3
    End Enum

    Public Enum AllowSortingEnum
        None = 0
        SingleColumn = 1
        MultiColumn = 2
    End Enum

    Public Enum HighLightEnum
        Never = 0
        Always = 1
        WithFocus = 2
    End Enum

    Public Enum NodeTypeEnum
        FirstChild = 0
        LastChild = 1
        NextSibling = 2
        PrevSibling = 3
    End Enum

    ''' <summary>Sort direction; values match Classic.SortSettings so the two convert into each other.</summary>
    <Flags()>
    Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls

    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 1
        Fixed3D = 2
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    ''' <summary>Any value other than None (including -1) lets the user edit.</summary>
    Public Enum EditableSettings
        flexEDNone = 0
        flexEDKbd = 1
        flexEDKbdMouse = 2
        None = 0
        Kbd = 1
        KbdMouse = 2
    End Enum

    ''' <summary>Horizontal position = value \ 3, vertical = value Mod 3.</summary>
    Public Enum AlignmentSettings
        flexAlignLeftTop = 0
        flexAlignLeftCenter = 1
        flexAlignLeftBottom = 2
        flexAlignCenterTop = 3
        flexAlignCenterCenter = 4
        flexAlignCenterBottom = 5
        flexAlignRightTop = 6
        flexAlignRightCenter = 7
        flexAlignRightBottom = 8
        flexAlignGeneral = 9
        LeftTop = 0
        LeftCenter = 1
        LeftBottom = 2
        CenterTop = 3
        CenterCenter = 4
        CenterBottom = 5
        RightTop = 6
        RightCenter = 7
        RightBottom = 8
        General = 9
    End Enum

    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpAlignment = 1
        flexcpPicture = 2
        flexcpPictureAlignment = 3
        flexcpChecked = 4
        flexcpBackColor = 5
        flexcpForeColor = 6
        flexcpFont = 7
        flexcpFontBold = 8
        flexcpFontItalic = 9
        Text = 0
        Alignment = 1
        Picture = 2
        PictureAlignment = 3
        Checked = 4
        BackColor = 5
        ForeColor = 6
        Font = 7
        FontBold = 8
        FontItalic = 9
    End Enum

    ''' <summary>Check state read and written through Cell(Checked, ...). TS = tri-state box.</summary>
    Public Enum CellCheckedSettings
        flexNoCheckbox = 0
        flexChecked = 1
        flexUnchecked = 2
        flexTSGrayed = 3
        flexTSChecked = 4
        flexTSUnchecked = 5
        NoCheckbox = 0
        Checked = 1
        Unchecked = 2
        TSGrayed = 3
        TSChecked = 4
        TSUnchecked = 5
    End Enum

    Public Enum SortSettings
        flexSortNone = 0
        flexSortGenericAscending = 1
        flexSortGenericDescending = 2
        None = 0
        GenericAscending = 1
        GenericDescending = 2
    End Enum

    Public Enum AllowUserResizeSettings
        flexResizeNone = 0
        flexResizeColumns = 1
        flexResizeRows = 2
        flexResizeBoth = 3
        None = 0
        Columns = 1
        Rows = 2
        Both = 3
    End Enum

    Public Enum GridStyleSettings
        flexGridNone = 0
        flexGridFlat = 1
        flexGridFlatHorz = 2
        flexGridFlatVert = 3
        None = 0
        Flat = 1
        FlatHorz = 2
        FlatVert = 3
    End Enum

    Public Enum OutlineBarSettings
        flexOutlineBarNone = 0
        flexOutlineBarSymbols = 1
        flexOutlineBarSymbolsLeaf = 2
        None = 0
        Symbols = 1
        SymbolsLeaf = 2
    End Enum

    ''' <summary>Sort = a header click sorts; Show (4) = the sort direction is drawn in the header.</summary>
    <Flags()>
    Public Enum ExplorerBarSettings
        flexExNone = 0
        flexExSort = 1
        flexExSortShow = 5
        None = 0
        Sort = 1
        SortShow = 5
    End Enum

    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionByRow = 1
        flexSelectionListBox = 3
        Free = 0
        ByRow = 1
        ListBox = 3
    End Enum

    Public Enum TabBehaviorSettings
        flexTabControls = 0
        Controls = 0
    End Enum

    Public Enum MergeSettings
        flexMergeNever = 0
        flexMergeFree = 1
        flexMergeOutline = 7
        Never = 0
        Free = 1
        Outline = 7
    End Enum

    Public Enum RedrawSettings
        flexRDNone = 0
        flexRDDirect = 1
        flexRDBuffered = 2
        None = 0
        Direct = 1
        Buffered = 2
    End Enum

End Namespace
