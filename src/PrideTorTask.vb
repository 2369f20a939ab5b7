' Retries file and INI operations and wraps a Windows Forms timer. Repeater.RunTask calls an
' IRepeaterCallback up to a set number of times and sleeps a random interval between failed
' attempts. File, FileLocker and IniFile each build a fresh private ReadTask or WriteTask per
' call. That task stores its inputs in fields, passes itself to its own Repeater, and leaves the
' result in a field that is read after RunTask returns. IniFile holds no loaded file until Read
' succeeds. Timer fires once or repeatedly, raising either Elapsed or a counted Tick, and logs any
' exception a handler throws.
Imports System.Threading
Imports System.Windows.Forms

Friend Class PrideTorTask

#Region "  --- IRepeaterCallback ---  "

    ''' <summary>Running the Task inside<br/>
    ''' Raport to the Repeater<br/>
    ''' that the Task failed = TRUE/FALSE<br/>
    ''' or throw an Exception='Task failed'</summary>
    Friend Interface IRepeaterCallback
        ''' <summary>
        ''' Returning True ends the retries. Returning False or throwing asks for another attempt;
        ''' Repeat is the 1-based number of the current attempt.
        ''' </summary>
        Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean
    End Interface

    ''' <summary>Execute the Task many times with Wait</summary>
    Friend Class Repeater
        ''' <summary>
        ''' Random.Next(WaitMin, WaitMax) excludes WaitMax and throws if WaitMin is greater than
        ''' WaitMax, so callers must keep WaitMin &lt;= WaitMax.
        ''' </summary>
        Private _Random As New Random
        ''' <summary>Run the Task many times, with random Wait intervals<br/>
        ''' If the Task not executed success (TaskFailed=TRUE) in MaxAttempts<br/>
        ''' When the date argument is optional<br/>
        ''' WaitMin and WaitMax the defaults are 40ms - 200ms</summary>
        Friend Sub RunTask(ByVal MaxAttempts As Integer, ByVal Callback As IRepeaterCallback, Optional ByRef TaskFailed As Boolean = False,
                           Optional ByVal data As Object = Nothing, Optional ByVal WaitMin As Integer = 40, Optional ByVal WaitMax As Integer = 200)
            ' Call_Try counts attempts made so far. AgainReady marks that the loop will go round
            ' again and so must sleep first.
            Dim Call_Try As Integer = 0
            Dim retBool As Boolean = False
            Dim AgainReady As Boolean = False
            ' TaskFailed is reset on entry, so the caller sees only this run's outcome. The
            ' wrappers in this class omit it, so they learn of failure only through the exception.
            TaskFailed = False
            ' Zero or a negative count still gives one attempt; for example, MaxAttempts = 0 runs
            ' DoExecute once.
            If MaxAttempts < 1 Then MaxAttempts = 1
            Do While Call_Try < MaxAttempts
                Call_Try += 1
                Try
                    retBool = Callback.DoExecute(Call_Try, data)
                    ' On success the sub returns at once, without sleeping.
                    If retBool = True Then Exit Sub
                    If Call_Try < MaxAttempts Then
                        AgainReady = True
                    Else
                        ' A False result on the last attempt ends the loop quietly with TaskFailed
                        ' = True and throws nothing.
                        TaskFailed = True
                    End If
                Catch ex As Exception
                    ' Earlier exceptions are swallowed and retried. For example, with MaxAttempts
                    ' = 3, attempts 1 and 2 each throw and are followed by a sleep, and a throw on
                    ' attempt 3 propagates.
                    If Call_Try < MaxAttempts Then
                        AgainReady = True
                    Else
                        TaskFailed = True
                        ' The last exception is rethrown as a new Exception with the same message,
                        ' keeping the original as InnerException.
                        Throw New Exception(ex.Message, ex)
                    End If
                End Try
                If AgainReady = True Then
                    AgainReady = False
                    ' The sleep blocks the calling thread. With the defaults it lasts 40 to 199
                    ' ms; the file wrappers here default to 1000 to 2999 ms.
                    Thread.Sleep(_Random.Next(WaitMin, WaitMax))
                End If
            Loop
        End Sub
    End Class

#End Region


#Region "  --- Common Timer ---  "
    ''' <summary>Common Timer wrapper --- Forces the Timer event to be launched </summary>
    Friend Class Timer : Implements IDisposable
        ''' <summary>
        ''' Elapsed is raised when ticks are not counted, and Tick, carrying the running count, when
        ''' they are; a single tick never raises both.
        ''' </summary>
        Public Delegate Sub ElapsedEventHandler()
        Public Delegate Sub TickEventHandler(ByRef TotalTicks As Integer)

        Private _frm As New frmTimer
        ''' <summary>
        ''' Declaring the timer WithEvents binds Timer_Tick to the Tick event of the timer owned by
        ''' the hidden frmTimer instance.
        ''' </summary>
        Private WithEvents _Timer As Windows.Forms.Timer = _frm.Timer
        Public Event Elapsed As ElapsedEventHandler
        Public Event Tick As TickEventHandler
        ''' <summary>
        ''' _Done guards Timer_Tick: once it is True, any further tick does nothing. Stopp, Dispose
        ''' and the first tick of a one-shot run set it.
        ''' </summary>
        Private _Repeat As Boolean = False
        Private _Done As Boolean = False
        Private _IsRunning As Boolean = False
        Private _CountTicks As Boolean = False
        Private _TotalTicks As Integer = 0
        Private _SkipTimer As Boolean = False

        ''' <summary>
        ''' Start resets the count and _Done but leaves SkipTimer unchanged. Interval must be at
        ''' least 1, since Windows Forms Timer rejects smaller values. Calling Start after Dispose
        ''' finds _Timer set to Nothing.
        ''' </summary>
        Friend Sub Start(ByVal Interval As Integer, ByVal Repeat As Boolean, Optional ByVal CountTicks As Boolean = False)
            _Repeat = Repeat
            _CountTicks = CountTicks
            _TotalTicks = 0
            _Done = False
            _Timer.Interval = Interval
            _Timer.Start()
            _IsRunning = True
        End Sub

        Friend Sub Stopp()
            ' _Done is set before stopping, so a tick already queued is ignored.
            _Done = True
            _Timer.Stop()
            _IsRunning = False
        End Sub

        ''' <summary>Default is FALSE, to set skip the Timer_Tick execution<br/>
        '''  True = Disable the Timer_Tick execution, but not Stop/End the Timer_Tick</summary>
        Friend Property SkipTimer As Boolean
            Get
                Return _SkipTimer
            End Get
            Set(value As Boolean)
                ' Skipping is only honoured in repeat mode, judged by the last Start. Before any
                ' Start, or for a one-shot timer, the value is forced to False.
                If _Repeat = False Then value = False
                _SkipTimer = value
            End Set
        End Property

        ''' <summary>If one time or repet (Timer.Start) is running, TRUE</summary>
        Friend ReadOnly Property IsRunning As Boolean
            Get
                Return _IsRunning
            End Get
        End Property

        Private Sub Timer_Tick(sender As System.Object, e As System.EventArgs) Handles _Timer.Tick
            If _Done = False Then
                ' A one-shot timer stops itself on its first tick before raising the event, so
                ' IsRunning already reads False inside that handler.
                If _Repeat = False Then _Done = True
                If _Done = True Then
                    _Timer.Stop()
                    _IsRunning = False
                End If
                ' CountTicks, fixed by Start, decides which of the two events this tick raises.
                If _CountTicks = False Then
                    If _SkipTimer = False Then
                        Try
                            ' Handler exceptions are logged rather than propagated, so a throwing
                            ' handler does not stop a repeating timer.
                            RaiseEvent Elapsed()
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    End If
                Else
                    ' The counter wraps instead of overflowing: from Integer.MaxValue it resets to
                    ' 0 and the increment below makes it 1.
                    If _TotalTicks = Integer.MaxValue Then _TotalTicks = 0
                    _TotalTicks += 1
                    ' Skipped ticks still advance the count, so the next unskipped Tick reports
                    ' the total number of ticks.
                    If _SkipTimer = False Then
                        Try
                            RaiseEvent Tick(_TotalTicks)
                        Catch ex As Exception
                            PrideTor.Log.WriteMsg(ex)
                        End Try
                    End If
                End If
            End If
        End Sub


#Region " IDisposable Support "

        ' Track whether Dispose has been called.
        Protected disposed As Boolean = False

        ''' <summary>
        ''' Marking _Done first makes any tick still pending a no-op. The timer is then stopped and
        ''' released, and the hidden form is closed; errors here are logged, not thrown.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    Try
                        _Done = True
                        If Not (_Timer Is Nothing) Then
                            _Timer.Stop()
                            _Timer = Nothing
                        End If
                        If Not (_frm Is Nothing) Then
                            _frm.Close()
                            _frm = Nothing
                        End If
                    Catch ex As Exception
                        PrideTor.Log.WriteMsg(ex)
                    End Try
                End If
            End If
            ' The flag is set on both paths, so a second Dispose does nothing.
            Me.disposed = True
        End Sub

        ' Implement IDisposable.
        ' Do not make this method virtual.
        ' A derived class should not be able to override this method.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Call Dispose(True).
            ' Call our other overloaded Dispose methods.
            ' Tell the GC that the finalizer should not be invoked.
            Dispose(True)
            ' Dispose(True) has already released the form and the timer, so finalization is
            ' suppressed.
            GC.SuppressFinalize(Me)
            ' Suppress finalization of this disposed instance.  
        End Sub

#End Region
    End Class
#End Region


    ''' <summary>Run in Task/Repeater/IRepeaterCallback<br/>
    ''' Control the Repeats, Wait<br/> 
    ''' Call the Read/Write/Exists methods</summary>
    Friend Class File
        ''' <summary>
        ''' Defaults are 3 attempts with 1000 to 2999 ms waits; the second constructor replaces
        ''' them.
        ''' </summary>
        Private _File As PrideTor.File = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        ''' <summary>Returns _File.Read</summary>
        Friend Function Read(Optional ByVal ShareRead As Boolean = True) As String
            ' A new ReadTask for each call keeps this call's content and settings separate from
            ' any other call.
            Dim File As New ReadTask(Me._File, _Repeat, _WaitMinMs, _WaitMaxMs, ShareRead)
            Return File.Read
        End Function

        ''' <summary>Runs the _File.Write</summary>
        Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
            Dim File As New WriteTask(Me._File, _Repeat, _WaitMinMs, _WaitMaxMs)
            File.Write(Msg, Append)
        End Sub

        ''' <summary>If exists the file True/False</summary>
        Friend ReadOnly Property Exists As Boolean
            Get
                ' Exists and FullName go straight to the underlying file without retries.
                Return _File.Exists
            End Get
        End Property

        ''' <summary>Returns _File.FullName</summary>
        Friend ReadOnly Property FullName As String
            Get
                ' The directory's full name and the file name are joined by plain concatenation.
                Return _File.Directory.FullName & _File.Name
            End Get
        End Property

        Friend Sub New(ByVal FileName As String)
            _File = New PrideTor.File(FileName)
        End Sub

        ''' <summary>
        ''' Repeat values below 1 still give one attempt, because RunTask raises them to 1.
        ''' </summary>
        Friend Sub New(ByVal FileName As String, ByVal Repeat As Integer, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
            _File = New PrideTor.File(FileName)
        End Sub

        ''' <summary>
        ''' Read retries only on exceptions, because DoExecute always reports success.
        ''' </summary>
        Private Class ReadTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.File
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _ShareRead As Boolean

            Friend Function Read() As String
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                ' If every attempt threw, RunTask rethrows and this Return is never reached.
                ' Otherwise _Content holds the text from the successful read.
                Return _Content
            End Function

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' The read result is kept in a field because DoExecute can return only its Boolean
                ' success flag.
                _Content = _File.Read(_ShareRead)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.File, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer, ByVal ShareRead As Boolean)
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
                _ShareRead = ShareRead
            End Sub
        End Class
        ''' <summary>
        ''' The message and append flag are stored before RunTask so that every attempt writes the
        ''' same data.
        ''' </summary>
        Private Class WriteTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.File
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _Append As Boolean

            Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
                _Content = Msg
                _Append = Append
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                _File.Write(_Content, _Append)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.File, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class


    ''' <summary>Run in Task/Repeater/IRepeaterCallback<br/>
    ''' Control the Repeats, Wait<br/> 
    ''' Call the Read/Write... methods</summary>
    Friend Class FileLocker
        ''' <summary>
        ''' FileLocker follows the same retry pattern as File, wrapping a PrideTor.FileLocker with
        ''' the same defaults.
        ''' </summary>
        Private _File As PrideTor.FileLocker = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        ''' <summary>Returns _File.Read</summary>
        Friend Function Read() As String
            Dim File As New ReadTask(Me._File, _Repeat, _WaitMinMs, _WaitMaxMs)
            Return File.Read()
        End Function

        ''' <summary>Runs the _File.Write</summary>
        Friend Sub Write(ByVal msg As String, ByVal Append As Boolean)
            Dim File As New WriteTask(Me._File, _Repeat, _WaitMinMs, _WaitMaxMs)
            File.Write(msg, Append)
        End Sub

        ''' <summary>
        ''' Close is called directly, without retries.
        ''' </summary>
        Friend Sub Close()
            _File.Close()
        End Sub

        Friend Sub New(ByVal FileName As String)
            _File = New PrideTor.FileLocker(FileName)
        End Sub

        Friend Sub New(ByVal FileName As String, ByVal Repeat As Integer, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
            _File = New PrideTor.FileLocker(FileName)
        End Sub

        Private Class ReadTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.FileLocker
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""

            Friend Function Read() As String
                ' As in File.ReadTask, a final failure propagates from RunTask and the stored
                ' content is not returned.
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                Return _Content
            End Function

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                _Content = _File.Read()
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.FileLocker, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
        Private Class WriteTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.FileLocker
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Content As String = ""
            Private _Append As Boolean

            ''' <summary>
            ''' Each attempt writes the same stored message and append flag.
            ''' </summary>
            Friend Sub Write(ByVal Msg As String, ByVal Append As Boolean)
                _Content = Msg
                _Append = Append
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                _File.Write(_Content, _Append)
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.FileLocker, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class

    ''' <summary>Run the Task inside<br/>
    ''' Control the Repeats, Wait<br/> 
    ''' Call the Read/Write/Item/Exists methods</summary>
    Friend Class IniFile
        ''' <summary>
        ''' _File stays Nothing until Read succeeds. Until then, Write and Item throw
        ''' NullReferenceException, and Exists does too because it has no guard.
        ''' </summary>
        Private _File As PrideTor.IniFileShared = Nothing
        Private _Repeat As Integer = 3
        Private _WaitMaxMs As Integer = 3000
        Private _WaitMinMs As Integer = 1000

        ''' <summary>
        ''' A successful Read replaces _File with a newly built IniFileShared, so earlier Item
        ''' changes that were not written are dropped from this wrapper.
        ''' </summary>
        Friend Sub Read(ByVal FileName As String)
            Dim File As New ReadTask(_Repeat, _WaitMinMs, _WaitMaxMs)
            _File = File.Read(FileName)
        End Sub
        Friend Sub Write()
            ' Write saves the object loaded by Read; nothing is written before a file has been
            ' loaded.
            If _File Is Nothing Then Throw New NullReferenceException
            Dim File As New WriteTask(Me._File, _Repeat, _WaitMinMs, _WaitMaxMs)
            File.Write()
        End Sub
        ''' <summary>
        ''' When no section is given, the key is looked up in "[Default]". Reads and writes act on
        ''' the loaded object in memory and reach disk only through Write.
        ''' </summary>
        Default Friend Property Item(ByVal key As String, Optional section As String = "[Default]") As String
            Get
                If _File Is Nothing Then Throw New NullReferenceException
                Return _File.Item(key, section)
            End Get
            Set(value As String)
                If _File Is Nothing Then Throw New NullReferenceException
                _File.Item(key, section) = value
            End Set
        End Property
        ''' <summary>If exists the file True/False</summary>
        Friend ReadOnly Property Exists As Boolean
            Get
                Return _File.Exists
            End Get
        End Property
        ''' <summary>
        ''' The constructor only stores the retry settings; no file is touched until Read.
        ''' </summary>
        Friend Sub New(Optional ByVal Repeat As Integer = 3, Optional ByVal WaitMinMs As Integer = 1000, Optional ByVal WaitMaxMs As Integer = 3000)
            _Repeat = Repeat
            _WaitMaxMs = WaitMaxMs
            _WaitMinMs = WaitMinMs
        End Sub

        ''' <summary>
        ''' Each attempt constructs a new IniFileShared from the path, so the loading is what gets
        ''' retried. The object from the first attempt that does not throw is returned.
        ''' </summary>
        Private Class ReadTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.IniFileShared = Nothing
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer
            Private _Fullname As String = ""

            Friend Function Read(ByVal Fullname As String) As PrideTor.IniFileShared
                _Fullname = Fullname
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
                Return _File
            End Function

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' If this constructor throws, _File keeps its previous value (Nothing on the first
                ' attempt) and RunTask decides whether to try again.
                _File = New PrideTor.IniFileShared(_Fullname)
                Return True
            End Function

            Friend Sub New(ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
        Private Class WriteTask : Implements IRepeaterCallback
            Private _Repeater As New Repeater
            Private _File As PrideTor.IniFileShared = Nothing
            Private _Repeat As Integer
            Private _WaitMaxMs As Integer
            Private _WaitMinMs As Integer

            Friend Sub Write()
                _Repeater.RunTask(_Repeat, Me, , , _WaitMinMs, _WaitMaxMs)
            End Sub

            Public Function DoExecute(ByVal Repeat As Integer, Optional ByVal data As Object = Nothing) As Boolean Implements IRepeaterCallback.DoExecute
                ' Save is retried on exceptions with the same object, so each attempt saves the
                ' same in-memory content.
                _File.Save()
                Return True
            End Function

            Friend Sub New(ByVal File As PrideTor.IniFileShared, ByVal Repeat As Integer, ByVal WaitMinMs As Integer, ByVal WaitMaxMs As Integer)
                _File = File
                _Repeat = Repeat
                _WaitMaxMs = WaitMaxMs
                _WaitMinMs = WaitMinMs
            End Sub
        End Class
    End Class

End Class
