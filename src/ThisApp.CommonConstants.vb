Partial Friend Class ThisApp

    ''' <summary>
    ''' Column numbers of the two grids of the main dialog. They match the col_* constants in
    ''' frmMain.vb: the check columns of the category grid are 2 (master list) and 3 (private),
    ''' which SelCatStatistic reads by number.
    ''' </summary>
    Friend Class CommonConstants

        ''' <summary>
        ''' Category grid (fgCat). ItemDate holds the master-list check and DateCol the private
        ''' check; both show the check mark image for the text "1".
        ''' </summary>
        Friend Enum CatGrid
            Name = 0
            Color = 1
            ItemDate = 2
            DateCol = 3
            Count = 4
        End Enum

        ''' <summary>
        ''' Item grid (fgItem).
        ''' </summary>
        Friend Enum ItemGrid
            ImageKey = 0
            Subject = 1
            Lastmodify = 2
            Categories = 3
            Folder = 4
        End Enum

    End Class

End Class
