' Runs licence activation in the background on a timer that fires every _TimerInterval seconds.
' Each tick first surfaces any worker failure, then hands a finished server answer to the licence,
' then decides whether to start a new request. The first idle tick after SyncStart sends a request
' at once. Later ticks send one after 600 counted seconds, and only while the day check reports
' the day as checked. A request is an Activation1 whose Link carries the licence ID and hashed
' machine data. Worker.AsyncMethod sends it on a worker thread and parks the parsed answer in
' shared fields that a later tick takes.
Imports System.Threading

Friend Class PrideTorActivation
    ''' <summary>
    ''' Started by PrideTorOutlook at start-up.
    ''' </summary>
    Friend Shared ReadOnly Current As New PrideTorActivation()

    ''' <summary>
    ''' Created by SyncStart and disposed by SyncStop; its Elapsed event is handled through
    ''' WithEvents.
    ''' </summary>
    Private WithEvents _Timer As PrideTorTask.Timer = Nothing
    ''' <summary>
    ''' True from SyncStart until the first tick that finds no request running; that tick activates
    ''' immediately, and ticks are counted only afterwards.
    ''' </summary>
    Private _Startup As Boolean
    ''' <summary>
    ''' Re-entrance guard for the tick handler, cleared in its Finally so that every exit path,
    ''' early Return included, frees the next tick.
    ''' </summary>
    Private _Busy As Boolean
    ''' <summary>
    ''' Seconds per tick: SyncStart turns it into 2 * 1000 = 2000 ms for the timer, and
    ''' isNextActivateInterval multiplies the tick count by it to get elapsed seconds.
    ''' </summary>
    Private Const _TimerInterval As Integer = 2
    Private _ActivateTicks As Integer
    Private ReadOnly _ActivationDayCheck As PrideTor.Misc.DailyCheck = New PrideTor.Misc.DailyCheck("04031504")
    ''' <summary>
    ''' The licence ID of the request that is running; its answer is for this ID.
    ''' </summary>
    Private _RequestedId As String


    ''' <summary>
    ''' SyncStop runs first so an existing timer is disposed and only one timer ticks; the startup
    ''' flag and the counter are then reset so the next idle tick sends a request.
    ''' </summary>
    Friend Sub SyncStart()
        SyncStop()

        _Startup = True
        resetCounter()

        _Timer = New PrideTorTask.Timer()
        _Timer.Start(_TimerInterval * 1000, True, False)
    End Sub

    ''' <summary>
    ''' Does not touch a request already running in Worker.AsyncMethod; its answer stays in the
    ''' shared fields until a later tick takes it.
    ''' </summary>
    Friend Sub SyncStop()
        Try
            _Startup = False

            If Not _Timer Is Nothing Then
                _Timer.Dispose()
                _Timer = Nothing
            End If
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        End Try
    End Sub

    Private Sub _Timer_Elapsed() Handles _Timer.Elapsed
        'Executes in the Main thread

        'Prevents reenterance
        If _Busy Then Return

        _Busy = True
        Dim act As Activation1 = Nothing
        Try
            ' Checked inside the Try so the Finally still clears _Busy.
            If PrideTorOutlook.UnloadingAddin Then Return

            Dim unlim As Boolean

            ' With unlim the scheduling below still runs, including the counter reset, but no
            ' request is sent.
            If (PrideTorLicense.License.IsDemo()) Then unlim = True
            If PrideTorLicense.License.AccessAllowed = PrideTorLicense.AccessAllowedEnum.Full Then unlim = True

            ' A stored worker failure is rethrown here, wrapped, and the tick ends in the general
            ' Catch; a failed request therefore never reaches evaluateResponse.
            Worker.AsyncMethod.ThrowLastException()

            ' The answer of a finished request is handed to the licence on the next tick.
            Dim res As Worker.AsyncMethod.MethodResult = Worker.AsyncMethod.Result()
            ' Result() takes and clears the shared answer, so each answer is evaluated on one tick
            ' only.
            If res IsNot Nothing Then evaluateResponse(res.Data)

            Dim performActivation As Boolean

            ' The startup request ignores CheckedToday; only the repeats below depend on it.
            If _Startup Then
                ' A request still running from before SyncStart delays the startup activation
                ' until it finishes, and ticks are not counted meanwhile.
                If Not Worker.AsyncMethod.IsRunning Then
                    _Startup = False
                    performActivation = True
                End If
            Else
                ' Ticks are counted even while a request runs; for example, after 310 ticks of a
                ' slow request, the first idle tick sees 310 * 2 = 620 >= 600 and requests at
                ' once.
                incrementTicks()

                If Not Worker.AsyncMethod.IsRunning Then
                    ' isNextActivateInterval is evaluated first and resets the counter when due
                    ' even if CheckedToday is False; the request is then skipped and counting
                    ' starts over.
                    performActivation = isNextActivateInterval() AndAlso _ActivationDayCheck.CheckedToday
                End If
            End If


            If performActivation Then
                ' Building Activation1 reads the server address and collects the machine data,
                ' whether or not a request is then sent.
                act = New Activation1()

                Dim url As String = act.Link

                If (Not unlim) Then
                    ' Stored before the call starts because evaluateResponse applies the answer to
                    ' this ID on a later tick.
                    _RequestedId = act.Request.LicenseId
                    Worker.AsyncMethod.Invoke(New Worker.AsyncMethod.MethodData(act), True)
                End If
            End If


        Catch ex As PrideTor.Exceptions.AsyncRunningException
            PrideTor.Log.WriteMsg(ex)
        Catch ex As PrideTor.Exceptions.TimeoutException
            PrideTor.Log.WriteMsg(ex)
        Catch ex As PrideTorLogon.Exceptions.LimitExceededException
            PrideTor.Log.WriteMsg(ex)
        Catch ex As Exception
            PrideTor.Log.WriteMsg(ex)
        Finally
            _Busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Any answer of the server marks the day as checked, so the 10-minute repeats run. Only OK
    ''' confirms the licence; UnknownLicense, LockedLicense and LimitExceeded refuse it.
    ''' </summary>
    Private Sub evaluateResponse(response As Activation1.ServerResponce)
        ' Set before the Select, so None, ServerError and Timeout, which match no case and leave
        ' the licence unchanged, still count as an answer.
        _ActivationDayCheck.CheckedToday = True

        Select Case response.State
            Case ServerResponseEnum.OK
                PrideTorLicense.License.Activated(_RequestedId, True)
            Case ServerResponseEnum.UnknownLicense, ServerResponseEnum.LockedLicense
                PrideTorLicense.License.Activated(_RequestedId, False)
            Case ServerResponseEnum.LimitExceeded
                PrideTorLicense.License.Activated(_RequestedId, False)
                ' Thrown only after Activated has been called, so the licence update happens
                ' first; the tick handler logs it and skips scheduling for that tick.
                Throw New PrideTorLogon.Exceptions.LimitExceededException(_RequestedId)
        End Select
    End Sub

    '------------------------------------

    Private Sub incrementTicks()
        _ActivateTicks += 1
    End Sub

    Private Sub resetCounter()
        _ActivateTicks = 0
    End Sub

    Private Function isNextActivateInterval() As Boolean
        ' Due once ticks * 2 reaches 600 seconds, that is, at 300 ticks; 299 * 2 = 598 is not yet
        ' due.
        Dim ret = (_ActivateTicks * _TimerInterval >= 600)  'Every 10 min

        ' The reset makes each call that returns True start a new interval.
        If ret Then _ActivateTicks = 0
        Return ret
    End Function

    '------------------------------------

    Private Enum ServerResponseEnum
        ''' <summary>
        ''' A first line of "0" parses to None, which evaluateResponse treats as no decision.
        ''' </summary>
        None = 0
        OK = 1
        UnknownLicense = 2
        LockedLicense = 3
        LimitExceeded = 4
        ServerError = 5
        Timeout = 6
    End Enum

    Private Class BaseActivation
        Friend ReadOnly LastState As ActivationState
        Friend ReadOnly RunningCallState As ActivationState

    End Class

    Private Class Activation1
        Inherits BaseActivation

        '----------------------------------------------------------

        Friend Const ApiVersion As Integer = 1

        Friend Class RequestData
            Friend ReadOnly LicenseId As String
            Friend ReadOnly ComputerName As String
            Friend ReadOnly WindowsUser As String
            Friend ReadOnly BaseBoardNo As String
            Friend ReadOnly HddNo As String


            ''' <summary>
            ''' All values are captured once, when the object is built, so they reflect the moment
            ''' the tick created the request.
            ''' </summary>
            Friend Sub New()
                LicenseId = PrideTorLicense.License.LicenseID
                ComputerName = System.Windows.Forms.SystemInformation.ComputerName
                WindowsUser = System.Windows.Forms.SystemInformation.UserName

                BaseBoardNo = GetBaseBoardSerialNumber()
                HddNo = GetHardDiskSerialNo()
            End Sub

            Friend ReadOnly Property Data() As String
                Get
                    ' An upper bound of 4 gives five slots, filled in order by the pre-incremented
                    ' index: the licence ID unhashed, then the four hashed values.
                    Dim res(4) As String,
                        index As Integer

                    index = -1
                    index += 1 : res(index) = LicenseId
                    index += 1 : res(index) = GetHashedValue(ComputerName)
                    index += 1 : res(index) = GetHashedValue(WindowsUser)
                    index += 1 : res(index) = GetHashedValue(BaseBoardNo)
                    index += 1 : res(index) = GetHashedValue(HddNo)

                    ' Empty values keep their place, for example "ID;h1;h2;h3;" when the last
                    ' value is blank.
                    Return String.Join(";", res)
                End Get
            End Property


            Private Function GetHashedValue(value As String) As String
                Dim res As String = String.Empty

                ' Null or empty input yields an empty field instead of a hash, so blank data stays
                ' blank in Data.
                If Not String.IsNullOrEmpty(value) Then
                    res = PrideTor.Crypt.MD5Hash.Compute(value)
                End If
                Return res
            End Function

            Private Function GetBaseBoardSerialNumber() As String
                Dim res As String
                res = ""

                Return res
            End Function

            Private Function GetHardDiskSerialNo() As String
                Dim res As String
                res = ""

                Return res
            End Function

        End Class

        ''' <summary>
        ''' Evaluated for each Activation1, so settings.ini is reread for every request; "data=" is
        ''' appended to whichever address is chosen.
        ''' </summary>
        Private ReadOnly _Url As String = GetServerAddress("https://" & "www.activation.example/api/") & "data="

        ''' <summary>
        ''' The server address is the setting ActivationServer in section [Default] of the common
        ''' settings.ini (CommonData), else DefaultAddress.
        ''' </summary>
        Private Shared Function GetServerAddress(DefaultAddress As String) As String
            ' Read errors are logged and fall back to DefaultAddress, as do a missing file and a
            ' setting that is blank after Trim.
            Try
                Dim fn As String = PrideTor.Folder.GetFolderCommonAppData() & "settings.ini"
                If IO.File.Exists(fn) Then
                    Dim ini As New PrideTorTask.IniFile(3, 1000, 3000)
                    ini.Read(fn)
                    Dim value As String = ini("ActivationServer", "[Default]").Trim
                    If value.Length > 0 Then Return value
                End If
            Catch ex As Exception
                PrideTor.Log.WriteMsg(ex)
            End Try
            Return DefaultAddress
        End Function

        Friend ReadOnly Request As RequestData = New RequestData()


        Friend Sub New()
        End Sub

        Friend ReadOnly Property Link() As String
            Get
                ' Rebuilt from Request on each read; Execute reads it once to create the web
                ' request.
                Return _Url & Request.Data
            End Get
        End Property

        Friend Class ServerResponce
            ''' <summary>
            ''' Stays None when constructed without a server answer.
            ''' </summary>
            Friend ReadOnly State As ServerResponseEnum = ServerResponseEnum.None

            ''' <summary>
            ''' The server answers with the number of a ServerResponseEnum value in the first
            ''' line, e.g. "1" = OK, "2" = UnknownLicense. Anything else is a ServerError.
            ''' </summary>
            Public Sub New(Optional ServerResponse As String = Nothing)
                If ServerResponse Is Nothing Then Return
                Dim value As Integer
                ' Only entry 0 is used, so CRLF, CR and LF endings all work; for example, " 4 "
                ' followed by more lines gives LimitExceeded, while "7" or "abc" gives
                ' ServerError.
                Dim firstLine As String = ServerResponse.Split({vbCr, vbLf}, StringSplitOptions.None)(0).Trim
                If Integer.TryParse(firstLine, value) AndAlso [Enum].IsDefined(GetType(ServerResponseEnum), value) Then
                    State = CType(value, ServerResponseEnum)
                Else
                    State = ServerResponseEnum.ServerError
                End If
            End Sub


        End Class

        Friend ReadOnly Response As ServerResponce = New ServerResponce()


    End Class

    '--- Classes
    Private Class ActivationState
        Friend AttemptedOn As Date?
        Friend State As ServerResponseEnum = ServerResponseEnum.None

    End Class

    Private Class Worker


        Friend Partial Class AsyncMethod

#Region "Shared"

            ''' <summary>
            ''' Non-Nothing exactly while a call is in flight; Invoke sets it, and the callback's
            ''' Finally clears it, as does Invoke when BeginInvoke fails.
            ''' </summary>
            Private Shared _Worker As AsyncMethod = Nothing

            Private Delegate Function FunctionCaller(ByVal Data As MethodData) As MethodResult
            Private Delegate Sub MethodCaller(ByVal Data As MethodData)

            Friend Shared ReadOnly Property IsRunning() As Boolean
                Get
                    Return Not _Worker Is Nothing
                End Get
            End Property

            ''' <summary>
            ''' Hand the finished call's answer and failure from the worker thread to the tick;
            ''' Result() and ThrowLastException take and clear them, so each is delivered once.
            ''' </summary>
            Private Shared _Result As Object = Nothing
            Private Shared _LastException As Object = Nothing

            Private Shared _Started As Date? = Nothing
            ''' <summary>
            ''' Milliseconds, so 180 * 1000 = 180000 is three minutes; shared, so each new
            ''' AsyncMethod overwrites it for the call in flight.
            ''' </summary>
            Private Shared _TimeoutValue As Integer = 180 * 1000

            Friend Shared Function Result() As MethodResult
                Return Interlocked.Exchange(_Result, Nothing)
            End Function

            Friend Shared ReadOnly Property LastException() As Exception
                Get
                    Return _LastException
                End Get
            End Property

            Friend Shared Property Timeout() As Boolean
                Get
                    ' False when no call is running; assigning either value restarts the clock
                    ' from Now.
                    Return _Started.HasValue AndAlso Now.Subtract(_Started.Value).TotalMilliseconds >= _TimeoutValue
                End Get
                Set(value As Boolean)
                    Try
                    Finally
                        Interlocked.Exchange(_Started, Now)
                    End Try
                End Set
            End Property

            Friend Shared Sub Invoke(requestResult As Boolean, Optional TimeoutValue As Integer = 180 * 1000)
                Invoke(Nothing, requestResult, TimeoutValue)
            End Sub

            ''' <summary>
            ''' Runs Execute in a worker thread. With requestResult the response is kept for
            ''' Result(); a running call throws AsyncRunningException.
            ''' </summary>
            Friend Shared Sub Invoke(Data As MethodData, requestResult As Boolean, Optional TimeoutValue As Integer = 180 * 1000)
                If IsRunning Then Throw New PrideTor.Exceptions.AsyncRunningException()

                ' Constructing the worker clears any answer or error not yet taken, so callers
                ' take them first, as the tick handler does.
                Dim worker As New AsyncMethod(TimeoutValue)
                ' Marked as running before BeginInvoke, because the callback may run on another
                ' thread at once and must find the value already set.
                Interlocked.Exchange(_Worker, worker)
                Try
                    Dim callback As New AsyncCallback(AddressOf worker.AsyncMethodCallback)
                    Dim state As New CallbackData(requestResult, Data)
                    ' BeginInvoke runs the delegate on a thread-pool thread and calls
                    ' AsyncMethodCallback there when it finishes; CallbackData tells the callback
                    ' whether to fetch a result.
                    If requestResult Then
                        Dim caller As New FunctionCaller(AddressOf worker.FunctionCall)
                        caller.BeginInvoke(Data, callback, state)
                    Else
                        Dim caller As New MethodCaller(AddressOf worker.MethodCall)
                        caller.BeginInvoke(Data, callback, state)
                    End If
                Catch
                    ' Undoes the running state so a failed start does not block every later
                    ' Invoke.
                    Interlocked.Exchange(_Started, Nothing)
                    Interlocked.Exchange(_Worker, Nothing)
                    Throw
                End Try
            End Sub

            Friend Shared Sub ThrowLastException()

                Dim res As Exception = Interlocked.Exchange(_LastException, Nothing)

                If Not res Is Nothing Then
                    ' Wrapping keeps the worker's original exception, with its stack, as
                    ' InnerException.
                    Throw New Exception(res.Message, res)
                End If
            End Sub

            Private Class CallbackData
                Friend ReadOnly ResultRequested As Boolean
                Friend ReadOnly Data As MethodData

                Friend Sub New(requestResult As Boolean, value As MethodData)
                    ResultRequested = requestResult
                    Data = value
                End Sub

            End Class


#End Region

#Region "Instance"

            Private Sub MethodCall(Data As MethodData)
                Execute(Data)
            End Sub

            Private Function FunctionCall(Data As MethodData) As MethodResult
                Return Execute(Data)
            End Function

            ''' <summary>
            ''' Resets the shared state for the new call: the old answer and error are dropped and
            ''' the timeout clock starts.
            ''' </summary>
            Friend Sub New(Optional TimeoutValue As Integer = 180 * 1000)
                _TimeoutValue = TimeoutValue

                Try
                Finally
                    Interlocked.Exchange(_Result, Nothing)
                    Interlocked.Exchange(_LastException, Nothing)
                    Interlocked.Exchange(_Started, Now)
                End Try
            End Sub

            Friend Class MethodData
                Friend ReadOnly Data As Activation1

                Friend Sub New(DataValue As Activation1)
                    Data = DataValue
                End Sub

            End Class

            Friend Class MethodResult
                Friend ReadOnly Data As Activation1.ServerResponce

                Friend Sub New(DataValue As Activation1.ServerResponce)
                    Data = DataValue
                End Sub

            End Class

            ''' <summary>
            ''' Returns Nothing on any failure; the exception is stored for ThrowLastException
            ''' instead of propagating, so the callback still runs its clean-up normally.
            ''' </summary>
            Private Function Execute(Data As MethodData) As MethodResult
                'This code executes in the Worker threads
                Dim res As MethodResult = Nothing

                Dim resp As Net.HttpWebResponse = Nothing
                Dim strm As IO.Stream, reader As IO.StreamReader

                Try
                    'Send request   
                    Dim request As Net.HttpWebRequest = Net.WebRequest.Create(Data.Data.Link)
                    ' GetResponse throws for HTTP error status codes, so such answers land in the
                    ' Catch and are not parsed.
                    resp = request.GetResponse()
                    strm = resp.GetResponseStream()

                    'Read response
                    reader = New IO.StreamReader(strm)

                    Dim response As Activation1.ServerResponce

                    response = New Activation1.ServerResponce(reader.ReadToEnd())

                    res = New MethodResult(response)

                Catch ex As Exception
                    Try
                    Finally
                        Interlocked.Exchange(_LastException, ex)
                    End Try
                Finally
                    If Not resp Is Nothing Then
                        ' Closing the response also releases its stream and the reader built on
                        ' it.
                        resp.Close()
                    End If
                    ' Assigning to the function name in Finally sets the return value on both the
                    ' success and failure paths.
                    Execute = res
                End Try
            End Function

            Private Sub AsyncMethodCallback(ByVal ar As IAsyncResult)
                'This part executes in the Worker thread
                Try
                    Dim res As MethodResult = Nothing
                    Dim data = DirectCast(ar.AsyncState, CallbackData)

                    ' Only a FunctionCaller is started with ResultRequested, so this cast matches
                    ' the delegate that BeginInvoke used; without it, res stays Nothing.
                    If data.ResultRequested Then
                        Dim caller As FunctionCaller = DirectCast(DirectCast(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, FunctionCaller)
                        res = caller.EndInvoke(ar)
                    End If

                    Try
                    Finally
                        Interlocked.Exchange(_Result, res)
                    End Try

                Catch ex As Exception
                    Try
                    Finally
                        Interlocked.Exchange(_LastException, ex)
                    End Try

                Finally
                    Interlocked.Exchange(_Started, Nothing)
                    ' Cleared after the result is published, so IsRunning turns False only once
                    ' Result() can already return the answer.
                    Interlocked.Exchange(_Worker, Nothing)
                End Try
            End Sub


#End Region

        End Class

    End Class


End Class
