''' <summary>
''' Runs registered jobs one at a time, in registration order, and prefers jobs whose group equals
''' the current priority group. ExecuteNextTask asks ReturnNextTaskToExecuteIndex for an entry,
''' marks it started and raises StartTask. The job finishes when the handler sets Completed, or
''' later when TaskCompleted is called with its ID. All state sits in GlobalData: the task array,
''' the running index and a count of completed entries. Once every entry is completed,
''' FlushCompletedTasks empties the array, so an index stays valid only until then.
''' </summary>
Public Class CTaskScheduler
    Public Event StartTask(ByVal ID As Object, ByVal AuxData As Object, ByRef Completed As Boolean)

    Public Sub New()
        With Globaldata
            .PriorityGroupID = ""
        End With

        Me.Clear()

    End Sub

    Public Sub Clear()
        With GlobalData
            ' ReDim to -1 leaves an empty array of Length 0 rather than Nothing, so loops over
            ' Tasks simply run zero times.
            ReDim .Tasks(-1)
            .IndexRunningTask = -1
            .NumberOfCompletedTasks = 0
        End With
    End Sub

    Public Function RegisterTask(ByVal ID As Object, Optional ByVal AuxData As Object = Nothing, Optional ByVal GroupID As String = Nothing, Optional ByVal AllowDuplicateIDs As Boolean = True, Optional ByVal DelayUntil As Date? = Nothing) As Boolean
        Dim Index As Integer

        With Globaldata
            ' With AllowDuplicateIDs True every call appends a fresh entry; with False an entry
            ' holding the same object reference is reused and reset below.
            Index = ReturnTaskIndex(ID, , AllowDuplicateIDs)

            With .Tasks(Index)
                ' A finished job registered again no longer counts as finished.
                If .Completed Then Globaldata.NumberOfCompletedTasks -= 1
                .AuxData = AuxData
                ' VB string comparison treats an empty string as equal to Nothing, so "" also
                ' falls back to the current priority group.
                If GroupID = Nothing Then
                    .GroupID = Globaldata.PriorityGroupID
                Else
                    .GroupID = GroupID
                End If
                .Started = False
                .Completed = False
                If Not DelayUntil.HasValue Then
                    ' Nothing for a Date is Date.MinValue, so an undelayed job passes the Now >=
                    ' DelayUntil test at once.
                    .DelayUntil = Nothing
                Else
                    .DelayUntil = CType(DelayUntil, Date)
                End If
            End With

        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns -1 as soon as any entry is started but not completed, which keeps a single job
    ''' running. Otherwise it returns the first ready entry in the priority group, or else the first
    ''' ready entry of any group, or else -1. Example: priority "P", entry 0 in "A" ready, entry 1
    ''' in "P" ready, so it returns 1.
    ''' </summary>
    Private Function ReturnNextTaskToExecuteIndex() As Integer
        Dim Index As Integer
        Dim IndexNotStartedNoPriority As Integer = -1
        Dim IndexNotStartedPriority As Integer = -1
        Dim Now As Date

        Now = Date.Now
        With Globaldata
            For Index = 0 To .Tasks.Length - 1
                With .Tasks(Index)
                    If Not .Started Then
                        ' A job still waiting is skipped but does not hold back later entries.
                        If Now >= .DelayUntil Then
                            If IndexNotStartedNoPriority = -1 Then
                                IndexNotStartedNoPriority = Index
                            End If
                            If .GroupID = GlobalData.PriorityGroupID Then
                                If IndexNotStartedPriority = -1 Then
                                    IndexNotStartedPriority = Index
                                End If
                            End If
                        End If
                    Else
                        If Not .Completed Then
                            Return -1
                        End If
                    End If
                End With
            Next
        End With
        If IndexNotStartedPriority > -1 Then
            Return IndexNotStartedPriority
        Else
            Return IndexNotStartedNoPriority
        End If

    End Function

    Public Function ExecuteNextTask() As Boolean
        Dim IndexNext As Integer

        IndexNext = ReturnNextTaskToExecuteIndex()
        If IndexNext > -1 Then
            With Globaldata.Tasks(IndexNext)
                .Started = True
                Globaldata.IndexRunningTask = IndexNext
                ' A handler that sets Completed finishes the job at once; if it leaves it False,
                ' the job stays running until TaskCompleted is called with its ID (which, called
                ' from the handler, has already counted it).
                RaiseEvent StartTask(.ID, .AuxData, .Completed)
                ' TaskCompleted sets IndexRunningTask to -1, so this test fails when the handler
                ' has already reported the job.
                If .Completed And Globaldata.IndexRunningTask = IndexNext Then
                    Globaldata.IndexRunningTask = -1
                    GlobalData.NumberOfCompletedTasks += 1
                    ' This may empty Tasks, so IndexNext must not be used after it.
                    Me.FlushCompletedTasks()
                End If
            End With
        End If

    End Function

    ''' <summary>
    ''' Acts only on the running entry and only when its ID is the same object reference. A boxed
    ''' value passed separately is a different object and is not matched. Any other call does
    ''' nothing.
    ''' </summary>
    Public Function TaskCompleted(ByVal ID As Object) As Boolean
        With GlobalData
            If .IndexRunningTask > -1 Then
                With .Tasks(.IndexRunningTask)
                    If .ID Is ID Then
                        If .Started Then
                            .Completed = True
                            Globaldata.IndexRunningTask = -1
                            GlobalData.NumberOfCompletedTasks += 1
                            Me.FlushCompletedTasks()
                        End If
                    End If
                End With
            End If
        End With
    End Function

    Private Sub FlushCompletedTasks()
        With Globaldata
            If .NumberOfCompletedTasks > 0 Then
                ' The array is cleared only when every entry is completed; until then finished
                ' entries stay and the scan passes over them.
                If .NumberOfCompletedTasks = .Tasks.Length Then
                    ReDim .Tasks(-1)
                    .NumberOfCompletedTasks = 0
                End If
            End If
        End With
    End Sub

    Public Function ReturnTaskIndex(ByVal ID As Object, Optional ByVal CreateIfNotExists As Boolean = True, Optional ByVal AllowDuplicateIDs As Boolean = True) As Integer
        Dim Index As Integer

        With Globaldata
            If Not AllowDuplicateIDs Then
                For Index = 0 To .Tasks.Length - 1
                    If .Tasks(Index).ID Is ID Then
                        Return Index
                    End If
                Next
            End If
            If CreateIfNotExists Then
                ' Setting the upper bound to the old Length adds one slot, e.g. entries 0..2
                ' become 0..3. The new entry starts with Started False, Completed False and
                ' DelayUntil Date.MinValue.
                ReDim Preserve Globaldata.Tasks(.Tasks.Length)
                With .Tasks(.Tasks.Length - 1)
                    .ID = ID
                End With
                Return .Tasks.Length - 1
            Else
                Return -1
            End If
        End With

    End Function

    Private GlobalData As New StructCTaskSchedulerGlobalData

    Private Structure StructCTaskSchedulerGlobalData
        Dim Tasks() As StructTaskEntry
        Dim PriorityGroupID As String
        Dim IndexRunningTask As Integer
        Dim NumberOfCompletedTasks As Integer
    End Structure

    Private Structure StructTaskEntry
        Dim ID As Object
        Dim AuxData As Object
        Dim GroupID As String
        Dim Started As Boolean
        Dim Completed As Boolean
        Dim DelayUntil As Date
    End Structure

#Region "Properties"

    ''' <summary>
    ''' Changing the priority group affects selection among jobs already registered, as well as the
    ''' default group of later registrations.
    ''' </summary>
    Public Property GroupID() As String
        Get
            Return GlobalData.PriorityGroupID
        End Get
        Set(ByVal value As String)
            GlobalData.PriorityGroupID = Value
        End Set
    End Property

    Public ReadOnly Property TaskRunning() As Boolean
        Get
            Return GlobalData.IndexRunningTask > -1
        End Get
    End Property

    Public ReadOnly Property TaskReadyToExecute() As Boolean
        Get
            Return ReturnNextTaskToExecuteIndex() > -1
        End Get
    End Property

    ''' <summary>
    ''' Jobs that are only waiting for DelayUntil do not count as active.
    ''' </summary>
    Public ReadOnly Property TasksActive() As Boolean
        Get
            If TaskRunning() Then Return True
            Return TaskReadyToExecute
        End Get
    End Property

#End Region

End Class
