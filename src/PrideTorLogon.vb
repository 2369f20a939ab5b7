Imports System.Threading

''' <summary>
''' Seat count for shared lists. Each computer that synchronises logs on in &lt;Root&gt;\User\User.txt,
''' one line "computer;yyyy-MM-ddTHH:mm:ss" per computer. A logon counts the computers logged on
''' within the last LOGON_EXPIRES_MIN minutes against the licence's seat count (License.Cal,
''' -1 = Firmenlizenz); the trial has no seat limit. SyncHelper repeats the logon every 5-10 minutes.
''' </summary>
Friend Class PrideTorLogon

    ''' <summary>
    ''' A computer that has not logged on again for this long counts as logged off.
    ''' </summary>
    Private Const LOGON_EXPIRES_MIN As Integer = 20

    Private Shared _FirstLogonSucceeded As Boolean

    Friend Shared ReadOnly Property FirstLogonSucceeded() As Boolean
        Get
            Return _FirstLogonSucceeded
        End Get
    End Property

    ''' <summary>
    ''' Starts the logon in a worker thread; a failure (LimitExceededException too) is stored and
    ''' rethrown by AsyncMethod.ThrowLastException.
    ''' </summary>
    Friend Shared Sub Logon(ByVal Fullname As String)
        Dim seats As Integer
        If PrideTorLicense.License.IsDemo(True) AndAlso Not PrideTorLicense.License.IsDemoExpiredOrLocked() Then
            seats = -1
        Else
            seats = PrideTorLicense.License.Cal
        End If
        AsyncMethod.Invoke(New AsyncMethod.MethodData(Fullname, PrideTor.Misc.GetComputerName(), seats))
    End Sub

    Friend Class Exceptions

        Friend Class LimitExceededException
            Inherits ApplicationException

            Friend Sub New(Optional ByVal value As String = "", Optional ByVal inner As Exception = Nothing)
                MyBase.New(GetMsg(value), inner)
            End Sub

            Private Shared Function GetMsg(ByVal value As String) As String
                ' A non-empty value is appended in parentheses, e.g. "(3/2)".
                If Not value Is Nothing AndAlso value.Length > 0 Then
                    value = String.Format(" ({0})", value)
                End If
                Select Case PrideTor.Language.LangId
                    Case 1031
                        Return String.Format("Die Anzahl der Lizenzen ist überschritten{0}.", value)
                    Case Else
                        Return String.Format("The number of licenses is exceeded{0}.", value)
                End Select
            End Function
        End Class

    End Class

    Friend Class AsyncMethod

#Region "Shared"

        Private Shared _Worker As AsyncMethod = Nothing
        Private Shared _LastException As Object = Nothing

        Private Delegate Sub MethodCaller(ByVal Data As MethodData)

        Friend Shared ReadOnly Property IsRunning() As Boolean
            Get
                Return Not _Worker Is Nothing
            End Get
        End Property

        Friend Shared Sub Invoke(ByVal Data As MethodData)
            If IsRunning Then Throw New PrideTor.Exceptions.AsyncRunningException()

            Dim worker As New AsyncMethod
            Interlocked.Exchange(_Worker, worker)
            Try
                Dim caller As New MethodCaller(AddressOf worker.Execute)
                caller.BeginInvoke(Data, New AsyncCallback(AddressOf worker.AsyncMethodCallback), caller)
            Catch
                Interlocked.Exchange(_Worker, Nothing)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Rethrows and clears an exception of the worker thread. A LimitExceededException keeps
        ''' its type, so the caller can stop synchronising.
        ''' </summary>
        Friend Shared Sub ThrowLastException()
            Dim res As Exception = Interlocked.Exchange(_LastException, Nothing)

            If res Is Nothing Then Return
            If TypeOf res Is Exceptions.LimitExceededException Then
                Throw New Exceptions.LimitExceededException("", res)
            End If
            Throw New Exception(res.Message, res)
        End Sub

        Friend Class MethodData
            Friend ReadOnly Fullname As String
            Friend ReadOnly Computer As String
            Friend ReadOnly Seats As Integer

            Friend Sub New(ByVal FullnameValue As String, ByVal ComputerValue As String, ByVal SeatsValue As Integer)
                Fullname = FullnameValue
                Computer = ComputerValue
                Seats = SeatsValue
            End Sub
        End Class

#End Region

#Region "Instance"

        ''' <summary>
        ''' Runs in the worker thread. The file is held exclusively while it is read and written;
        ''' a file locked by another computer is tried again.
        ''' </summary>
        Private Sub Execute(ByVal Data As MethodData)
            Dim file As PrideTor.FileLocker = Nothing
            Try
                Dim task As New SyncWorker.LockTask(Data.Fullname)
                Dim repeater As New PrideTorTask.Repeater
                repeater.RunTask(10, task, , , 200, 1000)
                file = task.Locker

                Dim limit As Date = Now.AddMinutes(-LOGON_EXPIRES_MIN)
                Dim others As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
                For Each line As String In file.Read().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim parts() As String = line.Split(";"c)
                    Dim logged As Date
                    If parts.Length >= 2 AndAlso Date.TryParseExact(parts(1).Trim, "yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, logged) Then
                        If logged > limit AndAlso Not String.Equals(parts(0), Data.Computer, StringComparison.OrdinalIgnoreCase) Then
                            others(parts(0)) = logged
                        End If
                    End If
                Next

                ' This computer plus the others logged on.
                If Data.Seats <> -1 AndAlso others.Count + 1 > Data.Seats Then
                    Throw New Exceptions.LimitExceededException(String.Format("{0}/{1}", others.Count + 1, Data.Seats))
                End If

                Dim sb As New System.Text.StringBuilder
                For Each entry As KeyValuePair(Of String, Date) In others
                    sb.Append(entry.Key & ";" & entry.Value.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & vbCrLf)
                Next
                sb.Append(Data.Computer & ";" & Now.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & vbCrLf)
                file.Write(sb.ToString)

                _FirstLogonSucceeded = True

            Catch ex As Exception
                Interlocked.Exchange(_LastException, ex)
            Finally
                If Not file Is Nothing Then file.Close()
            End Try
        End Sub

        Private Sub AsyncMethodCallback(ByVal ar As IAsyncResult)
            'This part executes in the Worker thread
            Try
                DirectCast(ar.AsyncState, MethodCaller).EndInvoke(ar)
            Catch ex As Exception
                Interlocked.Exchange(_LastException, ex)
            Finally
                Interlocked.Exchange(_Worker, Nothing)
            End Try
        End Sub

#End Region

    End Class

End Class
