''' <summary>
''' Counts completed tasks against pending tasks and passes both to a Display. While started,
''' progress is shown only after the job has run past the two-second threshold in completeTasks.
''' </summary>
Public Class ProgressReporter
    ' ****************************************************************************************
    ' Public Interface
    ' ****************************************************************************************
    Public Sub New(ByVal display As Display)
        If display Is Nothing Then Throw New ArgumentNullException()

        m_display = display
    End Sub ' New

    Public Function start() As Boolean
        ' Start the Progress Reporter.
        ' Returns true if work is about to begin.
        ' Returns false if it is already started

        If m_running Then
            ' A second start does not restart the timer or touch the counts.
            Return False
        Else
            ' Trap Start Time so we can know if we should start showing progress
            m_startTime = Now

            ' Just Flag that the Reporter has started
            m_running = True

            ' Clear all Reporting Displays
            m_display.reset()

            Return True
        End If
    End Function ' start

    Public Sub [stop]()
        ' Do not show progress.
        ' Discard information about all completed tasks.

        m_running = False

        ' Clear all the information
        Me.reset()
    End Sub '[stop]

    ''' <summary>
    ''' The running total here is the maxValue passed to showProgress.
    ''' </summary>
    Public Sub addTasks(ByVal number As Integer)
        ' Adds to the list of pending tasks.
        ' Increases the denominator for the percent complete

        m_numTasks += number
    End Sub ' addTasks

    ''' <summary>
    ''' The count is added whether or not the reporter is running. Outside start/stop every call
    ''' shows progress at once. DateDiff with Second counts whole second boundaries crossed, so
    ''' "&gt; 2" means at least three have passed.
    ''' </summary>
    Public Sub completeTasks(ByVal number As Integer)
        ' Completes a number of Tasks

        ' Add to total number of tasks completed
        m_tasks += number

        ' Display Progress
        If m_running AndAlso DateDiff(DateInterval.Second, m_startTime, Now) > 2 Then
            ' We are 'running'.  Only show progress if we've been running
            ' long enough.
            m_display.showProgress(m_tasks, m_numTasks)
        ElseIf Not m_running Then
            ' We're not running a 'normal' job.  Display progress regardless.
            m_display.showProgress(m_tasks, m_numTasks)
        End If
    End Sub ' completeTasks

    Public Sub reset()
        ' Completely reset the progress reporter.

        m_tasks = 0
        m_numTasks = 0

        m_display.reset()
    End Sub ' reset

    ' ****************************************************************************************
    ' Private Internals
    ' ****************************************************************************************
    Private m_startTime As Date
    Private m_running As Boolean
    Private m_tasks As Integer
    Private m_numTasks As Integer
    Private m_display As Display

    Public Interface Display
        Sub reset()
        Sub showProgress(ByVal value As Single, ByVal maxValue As Single)
    End Interface ' Display

End Class '_3DTopography.ProgressReporter
