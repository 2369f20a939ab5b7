' Tracks whether the Redemption session's store collection holds an IMAP4 store, and raises
' StoreChanged only when that flag flips. The constructor takes the stores from
' PrideTor.Dimdo.Session and scans them once. The StoreAdd, StoreChange and StoreRemove handlers
' then update the flag, each comparing it before and after the update. Exceptions are passed to
' PrideTor.Log.WriteMsg instead of propagating.
Imports Redemption

Friend Class Stores


#Region " Declares "

    Private WithEvents _Stores As Redemption.RDOStores

#End Region

#Region " Properties "

    Friend Event StoreChanged()

    Private _IsImapStoreLoaded As Boolean
    Friend ReadOnly Property IsImapStoreLoaded() As Boolean
        Get
            Return _IsImapStoreLoaded
        End Get
    End Property

#End Region

#Region " Methods "

    Private Sub SearchImapStore()

        Dim IsLoaded As Boolean = False
        Dim RDOImapStore As RDOStore = Nothing

        ' Stops at the first IMAP4 store; with zero stores the loop body never runs and the flag
        ' becomes False.
        For i As Integer = 1 To _Stores.Count
            RDOImapStore = _Stores.Item(i)
            If RDOImapStore.StoreKind = TxStoreKind.skIMAP4 Then
                IsLoaded = True
                Exit For
            End If
        Next
        Me._IsImapStoreLoaded = IsLoaded

    End Sub

#Region " Events "

    Private Sub _Stores_StoreAdd(ByVal Store As Redemption.IRDOStore) Handles _Stores.StoreAdd
        Try
            Dim CurrentState As Boolean = Me._IsImapStoreLoaded

            ' Adding a store can only set the flag, never clear it, so a non-IMAP store never
            ' raises the event.
            If Store.StoreKind = TxStoreKind.skIMAP4 Then
                Me._IsImapStoreLoaded = True
            End If

            If CurrentState <> Me._IsImapStoreLoaded Then
                RaiseEvent StoreChanged()
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _Stores_StoreChange(ByVal Store As Redemption.IRDOStore) Handles _Stores.StoreChange
        Try
            Dim CurrentState As Boolean = Me._IsImapStoreLoaded
            Me.SearchImapStore()

            ' After the rescan, the changed store still counts as IMAP4 even if the rescan missed
            ' it.
            If Store.StoreKind = TxStoreKind.skIMAP4 Then
                Me._IsImapStoreLoaded = True
            End If

            If CurrentState <> Me._IsImapStoreLoaded Then
                RaiseEvent StoreChanged()
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _Stores_StoreRemove(ByVal InstanceKey As String) Handles _Stores.StoreRemove
        Try
            Dim CurrentState As Boolean = Me._IsImapStoreLoaded
            ' Only the removed store's key is given, so the remaining stores must be rescanned to
            ' learn the new state.
            Me.SearchImapStore()

            If CurrentState <> Me._IsImapStoreLoaded Then
                RaiseEvent StoreChanged()
            End If

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

#End Region

#End Region

#Region " Constructors "

    Friend Sub New()

        Try
            Dim session As RDOSession = PrideTor.Dimdo.Session

            ' If the session lookup throws, _Stores stays Nothing, no store events are handled,
            ' and the flag stays False.
            Me._Stores = session.Stores

            Me.SearchImapStore()

        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

#End Region

End Class
