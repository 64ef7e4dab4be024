''' <summary>
''' This control class is an up-down of sorts that provides a little different behavior from the up-down itself.
''' </summary>
<System.Diagnostics.MonitoringDescription("This control class is an up-down of sorts that provides a little different behavior from the up-down itself.")> _
Public Class NumericalScroll

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Holds a closed interval from min to max; the constructor and every setter keep min &lt;=
    ''' max, so span is never negative, while a Range left at its default value is 0 to 0.
    ''' </summary>
    Public Structure Range

        Private m_min As Single
        Private m_max As Single

        Public Sub New(ByVal min As Single, _
                       ByVal max As Single)
            Me.setRange(min, max)
        End Sub
        ''' <summary>
        ''' Changing one cap alone is checked against the other current cap: for 0 to 10, setting
        ''' min to 20 throws, so moving the whole interval upward needs setRange or setting max
        ''' first.
        ''' </summary>
        Public Property min() As Single
            Get
                Return Me.m_min
            End Get
            Set(ByVal Value As Single)
                If (Value > Me.m_max) Then Throw New System.ArgumentException("The new minimum must be less than " & _
                     "or equal to the current maximum.  " & _
                     "If you need to modify both range " & _
                     "caps simultaneously, use the " & _
                     "setRange method.")
                Me.m_min = Value
            End Set
        End Property
        Public Property max() As Single
            Get
                Return Me.m_max
            End Get
            Set(ByVal Value As Single)
                If (Value < Me.m_min) Then Throw New System.ArgumentException("The new maximum must be " & _
                    "greater than or equal to the " & _
                    "current minimum.  If you need " & _
                    "to modify both range caps " & _
                    "simultaneously, use the " & _
                    "setRange method.")
                Me.m_max = Value
            End Set
        End Property

        Public ReadOnly Property span() As Single
            Get
                Return Me.m_max - m_min
            End Get
        End Property

        ''' <summary>
        ''' Inclusive at both ends and declared Default, so valueRange tests a value with the
        ''' shorthand Value(m_value).
        ''' </summary>
        Default Public ReadOnly Property contains(ByVal val As Single) As Boolean
            Get
                Return (val >= min And val <= max)
            End Get
        End Property

        ''' <summary>
        ''' Picks the cap nearer to toValue, with ties going to min: for 0 to 10, a value of 5 gives
        ''' 0, and 12 gives 10 because the distances are 12 and 2.
        ''' </summary>
        Public Function getClosestCap(ByVal toValue As Single) As Single
            Dim minDist As Single

            minDist = Math.Abs(toValue - m_min)
            Dim maxDist As Single = Math.Abs(m_max - toValue)

            If (minDist <= maxDist) Then
                Return m_min
            Else
                Return m_max
            End If
        End Function

        ''' <summary>
        ''' Sets both caps together and checks only the new pair against each other, so it can move
        ''' an interval past its old bounds where the single-cap setters would throw.
        ''' </summary>
        Public Sub setRange(ByVal min As Single, _
                            ByVal max As Single)
            If (max < min) Then Throw New ArgumentException("The minimum value must be less than or equal to the maximum")
            Me.m_min = min
            Me.m_max = max
        End Sub

    End Structure

    ''' <summary>
    ''' Base for the changing notifications: a handler sets cancelChange to veto, and cancelError to
    ''' turn that veto into a ChangeCanceledException at the raising site instead of a silent no-op.
    ''' </summary>
    Public Class ChangingEventArgs
        Inherits System.EventArgs


        Private m_cancelChange As Boolean = False
        ''' <summary>
        ''' Copies the shared default when each instance is built, so changing defaultCancelError
        ''' later affects only arguments created afterwards.
        ''' </summary>
        Private m_cancelError As Boolean = m_defaultCancelError
        Private Shared m_defaultCancelError As Boolean = False
        ''' <summary>
        ''' Once true, cancelChange can no longer be set, though cancelError still can; the control
        ''' passes locked arguments when a change must go through.
        ''' </summary>
        Private m_locked As Boolean = False

        Public Shared Property defaultCancelError() As Boolean
            Get
                Return m_defaultCancelError
            End Get
            Set(ByVal Value As Boolean)
                m_defaultCancelError = Value
            End Set
        End Property

        Public Sub New()

        End Sub
        Public Sub New(ByVal cancelChange As Boolean, _
                       ByVal locked As Boolean)
            Me.m_cancelChange = cancelChange
            Me.m_locked = locked
        End Sub

        Public Property cancelChange() As Boolean
            Get
                Return Me.m_cancelChange
            End Get
            Set(ByVal Value As Boolean)
                ' Throws inside the handler itself, so the exception leaves through the RaiseEvent
                ' that passed these arguments.
                If (m_locked) Then Throw New InvalidOperationException("Cannot change the value of " & _
                    "cancelChange while the " & _
                    "object is locked")
                Me.m_cancelChange = Value
            End Set
        End Property

        Public Property cancelError() As Boolean
            Get
                Return Me.m_cancelError
            End Get
            Set(ByVal Value As Boolean)
                Me.m_cancelError = Value
            End Set
        End Property

        Public ReadOnly Property locked() As Boolean
            Get
                Return Me.m_locked
            End Get
        End Property

        ''' <summary>
        ''' There is no matching unlock, so a locked instance stays locked.
        ''' </summary>
        Public Sub lock()
            Me.m_locked = True
        End Sub

    End Class
    ''' <summary>
    ''' Carries the proposed range to rangeChanging handlers before any field of the control is
    ''' touched.
    ''' </summary>
    Public Class RangeChangingEventArgs
        Inherits ChangingEventArgs

        Private m_newRange As Range

        Public Sub New(ByVal newRange As Range)
            Me.m_newRange = newRange
        End Sub
        Public Sub New(ByVal newRange As Range, _
                       ByVal cancelChange As Boolean, _
                       ByVal lockCancelChange As Boolean)
            MyBase.New(cancelChange, lockCancelChange)
            Me.m_newRange = newRange
        End Sub

        Public ReadOnly Property newRange() As Range
            Get
                Return Me.m_newRange
            End Get
        End Property

    End Class
    Public Class ValueChangingEventArgs
        Inherits ChangingEventArgs

        ''' <summary>
        ''' User covers both typing in the text box and the step buttons, PropertySet the value
        ''' setter, and RangeChange the clamping done when valueRange excludes the current value.
        ''' </summary>
        Public Enum Reasons
            User
            PropertySet
            RangeChange
        End Enum

        Private m_reason As Reasons, m_newValue As Single

        Public Sub New(ByVal reason As Reasons, _
                       ByVal newValue As Single)
            Me.m_reason = reason
            Me.m_newValue = newValue
        End Sub
        Public Sub New(ByVal reason As Reasons, _
                       ByVal newValue As Single, _
                       ByVal cancelChange As Boolean, _
                       ByVal lockCancelChange As Boolean)
            MyBase.New(cancelChange, lockCancelChange)
            Me.m_reason = reason
            Me.m_newValue = newValue
        End Sub

        Public ReadOnly Property reason() As Reasons
            Get
                Return Me.m_reason
            End Get
        End Property
        Public ReadOnly Property newValue() As Single
            Get
                Return Me.m_newValue
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Raised only after m_value already holds newValue, so handlers reading the control see the
    ''' updated value.
    ''' </summary>
    Public Class ValueChangedEventArgs
        Inherits EventArgs

        Private m_newValue As Single, m_oldValue As Single

        Public Sub New(ByVal oldValue As Single, _
                       ByVal newValue As Single)
            Me.m_oldValue = oldValue
            Me.m_newValue = newValue
        End Sub

        Public ReadOnly Property newValue() As Single
            Get
                Return Me.m_newValue
            End Get
        End Property
        Public ReadOnly Property oldValue() As Single
            Get
                Return Me.m_oldValue
            End Get
        End Property

    End Class
    Public Class ChangeCanceledException
        Inherits Exception

        Public Sub New()
            MyBase.New("The property change was canceled")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class
    ''' <summary>
    ''' Governs the clamp in valueRange: ForceValueChange raises valueChanging with locked,
    ''' uncancelable arguments, while AllowValueChangeCancel lets a handler refuse the clamp, which
    ''' also refuses the whole range change.
    ''' </summary>
    Public Enum RangeChangeBehaviors
        ForceValueChange
        AllowValueChangeCancel
    End Enum

    Private m_textBoxColor As Color = SystemColors.Window
    ''' <summary>
    ''' Color for the text box while its text is valid; the setter reruns the text check with events
    ''' suppressed so the color applies at once, but invalid text stays red.
    ''' </summary>
    Public Property textBoxColor() As Color
        Get
            Return Me.m_textBoxColor
        End Get
        Set(ByVal Value As Color)
            Me.m_textBoxColor = Value
            m_ignoreEvents = True
            Me.m_val_TextChanged(Nothing, Nothing)
            m_ignoreEvents = False
        End Set
    End Property
    Private m_value As Single = 0
    ''' <summary>
    ''' When true, stepping past one cap wraps to the other and all four step buttons stay enabled.
    ''' </summary>
    Private m_cyclical As Boolean = True
    Private m_min As Single = 0, m_max As Single = 100
    Private m_manualEdit As Boolean = True
    Private m_bigStep As Single = 10
    Private m_smallStep As Single = 1
    Private m_behavior As RangeChangeBehaviors = RangeChangeBehaviors.ForceValueChange
    ''' <summary>
    ''' Set around internal text updates so m_val_TextChanged only recolors and re-enables buttons
    ''' instead of treating the text as user input and raising events again.
    ''' </summary>
    Private m_ignoreEvents As Boolean = False
    ''' <summary>
    ''' Signed step of the button being held, positive for up and negative for down; the tick
    ''' handler adds it and the text handler compares it against the steps.
    ''' </summary>
    Private m_curChange As Single
    ''' <summary>
    ''' Both delays feed Timer.Interval, so they are milliseconds between repeated steps while a
    ''' button is held; by default the large step repeats faster.
    ''' </summary>
    Private m_bigScrollDelay As Integer = 200
    Private m_smallScrollDelay As Integer = 500

    Public Property largeScrollDelay() As Integer
        Get
            Return Me.m_bigScrollDelay
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative delays are refused; the delay is read only when a button is next
            ' pressed, not by a running timer.
            If (Value <= 0) Then Throw New ArgumentOutOfRangeException
            Me.m_bigScrollDelay = Value
        End Set
    End Property
    Public Property smallScrollDelay() As Integer
        Get
            Return Me.m_smallScrollDelay
        End Get
        Set(ByVal Value As Integer)
            If (Value <= 0) Then Throw New ArgumentOutOfRangeException
            Me.m_smallScrollDelay = Value
        End Set
    End Property

    <System.Diagnostics.MonitoringDescription("Defines the range of values that the control can contain.")> _
    Public Property valueRange() As Range

        Get
            ' Returns a fresh Range built from the fields, so altering the returned structure does
            ' not change the control until it is assigned back.
            Return New Range(m_min, m_max)
        End Get
        Set(ByVal Value As Range)

            Dim newRangeArgs As New RangeChangingEventArgs(Value)

            ' Handlers see the proposed range while m_min, m_max and m_value still hold their old
            ' values.
            RaiseEvent rangeChanging(Me, newRangeArgs)

            ' A veto with cancelError throws; a veto without it falls through both branches and
            ' leaves range and value untouched.
            If (newRangeArgs.cancelChange And newRangeArgs.cancelError) Then
                Throw New ChangeCanceledException
            ElseIf Not (newRangeArgs.cancelChange) Then

                'Range respected--no need to change the value
                If Not (Value(m_value)) Then

                    'Range not respected--change required
                    Dim closestCap As Single = Value.getClosestCap(m_value)
                    Dim valChangingArgs As ValueChangingEventArgs
                    ' Reached only when the current value lies outside the new range; the value
                    ' moves to the nearer cap, so value 50 with a new range of 60 to 80 becomes
                    ' 60.
                    If (m_behavior = RangeChangeBehaviors.ForceValueChange) Then
                        ' The arguments are created locked, so a handler that tries to set
                        ' cancelChange gets an InvalidOperationException and the clamp cannot be
                        ' refused.
                        RaiseEvent valueChanging(Me, New ValueChangingEventArgs(ValueChangingEventArgs.Reasons.RangeChange, _
                                                                                closestCap, _
                                                                                False, _
                                                                                True))
                        Dim oldVal As Single = m_value
                        m_value = closestCap
                        RaiseEvent valueChanged(Me, New ValueChangedEventArgs(oldVal, m_value))
                        m_ignoreEvents = True
                        ' The text is written while m_min and m_max still hold the old range, so
                        ' the check it triggers may mark it red; the rerun after the range is
                        ' stored corrects the color and buttons.
                        Me.m_val.Text = Me.m_value.ToString
                        m_ignoreEvents = False
                    Else
                        valChangingArgs = New ValueChangingEventArgs(ValueChangingEventArgs.Reasons.RangeChange, closestCap)
                        RaiseEvent valueChanging(Me, valChangingArgs)
                        If (valChangingArgs.cancelChange) Then
                            ' A request for an error in either the value arguments or the earlier
                            ' range arguments is enough to throw.
                            If (valChangingArgs.cancelError Or newRangeArgs.cancelError) Then
                                Throw New ChangeCanceledException
                            Else
                                ' Leaving here also skips storing the new range, so a refused
                                ' clamp refuses the range change as a whole.
                                Exit Property
                            End If
                        End If
                        Dim oldVal As Single = m_value
                        m_value = closestCap
                        RaiseEvent valueChanged(Me, New ValueChangedEventArgs(oldVal, m_value))
                        m_ignoreEvents = True
                        Me.m_val.Text = Me.m_value.ToString
                        m_ignoreEvents = False
                    End If

                End If

                ' The range is stored last, after any clamp, so valueChanged handlers raised above
                ' still read the old caps through minValue and maxValue.
                m_min = Value.min
                m_max = Value.max
                m_ignoreEvents = True
                ' Rechecks the text color and button states against the new caps with events
                ' suppressed.
                Me.m_val_TextChanged(Nothing, Nothing)
                m_ignoreEvents = False
            End If
        End Set
    End Property
    Public Property minValue() As Single
        Get
            Return Me.m_min
        End Get
        Set(ByVal Value As Single)
            ' Goes through valueRange so events and clamping apply; the Range constructor throws
            ' ArgumentException first if the new minimum exceeds the current maximum.
            Me.valueRange = New Range(Value, Me.m_max)
        End Set
    End Property
    Public Property maxValue() As Single
        Get
            Return Me.m_max
        End Get
        Set(ByVal Value As Single)
            ' Same path as minValue; a maximum below the current minimum throws before any event
            ' is raised.
            Me.valueRange = New Range(Me.m_min, Value)
        End Set
    End Property

    <System.Diagnostics.MonitoringDescription("The current value of the control.")> _
    Public Property value() As Single
        Get
            Return Me.m_value
        End Get
        Set(ByVal Value As Single)
            ' Out-of-range values are refused before any event is raised; unlike valueRange, this
            ' setter never clamps.
            If (Value < Me.m_min Or Value > Me.m_max) Then Throw New ArgumentOutOfRangeException
            Dim valChangingArgs As New ValueChangingEventArgs(ValueChangingEventArgs.Reasons.PropertySet, Value)
            RaiseEvent valueChanging(Me, valChangingArgs)
            ' Cancel with cancelError throws; cancel alone leaves the value unchanged without
            ' notice.
            If (valChangingArgs.cancelChange And valChangingArgs.cancelError) Then
                Throw New ChangeCanceledException
            ElseIf Not (valChangingArgs.cancelChange) Then
                Dim oldVal As Single
                oldVal = Me.m_value
                Me.m_value = Value
                RaiseEvent valueChanged(Me, New ValueChangedEventArgs(oldVal, Me.m_value))
                m_ignoreEvents = True
                ' Text is written with events suppressed, so TextChanged recolors and updates
                ' buttons without raising a second pair of value events.
                Me.m_val.Text = Me.m_value.ToString
                m_ignoreEvents = False
            End If
        End Set
    End Property

    <System.Diagnostics.MonitoringDescription("The amount added to or removed from the value when the small change buttons are pressed by the user.")> _
    Public Property smallStep() As Single
        Get
            Return Me.m_smallStep
        End Get
        Set(ByVal Value As Single)
            ' Steps must be positive; rerunning the text check updates which buttons are enabled
            ' for the new step.
            If (Value <= 0) Then Throw New ArgumentOutOfRangeException
            Me.m_smallStep = Value
            Me.m_ignoreEvents = True
            Me.m_val_TextChanged(Nothing, Nothing)
            m_ignoreEvents = False
        End Set
    End Property
    <System.Diagnostics.MonitoringDescription("The amount added to or removed from the value when the large change buttons are pressed by the user.")> _
    Public Property largeStep() As Single
        Get
            Return Me.m_bigStep
        End Get
        Set(ByVal Value As Single)
            If (Value <= 0) Then Throw New ArgumentOutOfRangeException
            Me.m_bigStep = Value
            Me.m_ignoreEvents = True
            Me.m_val_TextChanged(Nothing, Nothing)
            Me.m_ignoreEvents = False
        End Set
    End Property
    Public Property cyclical() As Boolean
        Get
            Return Me.m_cyclical
        End Get
        Set(ByVal Value As Boolean)
            ' Rerunning the check right away enables every button when wrapping is on, or disables
            ' those that would step past a cap when it is off.
            Me.m_cyclical = Value
            m_ignoreEvents = True
            Me.m_val_TextChanged(Nothing, Nothing)
            m_ignoreEvents = False
        End Set
    End Property
    Public Property rangeChangeBehavior() As RangeChangeBehaviors
        Get
            Return Me.m_behavior
        End Get
        Set(ByVal Value As RangeChangeBehaviors)
            Me.m_behavior = Value
        End Set
    End Property

    ''' <summary>
    ''' All three are declared with plain EventArgs, so handlers cast to ValueChangedEventArgs,
    ''' RangeChangingEventArgs or ValueChangingEventArgs to read the details.
    ''' </summary>
    Public Event valueChanged(ByVal sender As Object, ByVal args As System.EventArgs)
    Public Event rangeChanging(ByVal sender As Object, ByVal args As System.EventArgs)
    Public Event valueChanging(ByVal sender As Object, ByVal args As System.EventArgs)

    ''' <summary>
    ''' Validates the text, turns it into the value when it came from the user, then updates the
    ''' four step buttons; internal callers invoke it with Nothing arguments under m_ignoreEvents
    ''' just to refresh colors and buttons.
    ''' </summary>
    Private Sub m_val_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_val.TextChanged
        ' Text that Utilities.IsSingle rejects only turns the box red and leaves m_value and the
        ' button states as they were.
        If Not (Utilities.IsSingle(Me.m_val.Text)) Then
            'Invalid format
            Me.m_val.BackColor = Color.Red
            Me.m_val.ForeColor = Color.White
            Exit Sub

        ElseIf ((CType(Me.m_val.Text, Single)) < Me.m_min Or CType(Me.m_val.Text, Single) > Me.m_max) Then
            'Value doesn't exist within the current constraints
            Me.m_val.BackColor = Color.Red
            Me.m_val.ForeColor = Color.White
            Exit Sub

        Else
            'Go ahead
            If Not (Me.m_ignoreEvents) Then
                Dim e2 As New ValueChangingEventArgs(ValueChangingEventArgs.Reasons.User, CType(Me.m_val.Text, Single))
                RaiseEvent valueChanging(Me, e2)
                ' A refused user edit keeps the typed text on screen but marks it red, and m_value
                ' keeps its old number.
                If (e2.cancelChange) Then
                    Me.m_val.BackColor = Color.Red

                    Me.m_val.ForeColor = Color.White
                    If (e2.cancelError) Then
                        Throw New ChangeCanceledException
                    Else
                        Exit Sub
                    End If
                End If
                Dim oldVal As Single = m_value
                Me.m_value = CType(Me.m_val.Text, Single)
                RaiseEvent valueChanged(Me, New ValueChangedEventArgs(oldVal, Me.m_value))
            End If
            Me.m_val.BackColor = Me.m_textBoxColor
            Me.m_val.ForeColor = SystemColors.WindowText

        End If

        If (Me.m_cyclical) Then

            Me.m_bigDown.Enabled = True
            Me.m_bigUp.Enabled = True
            Me.m_down.Enabled = True
            Me.m_up.Enabled = True

        Else

            ' Each button is enabled only if one step stays within the caps: with value 95, steps
            ' 10 and 1 and max 100, large up is disabled at 105 while small up stays enabled at
            ' 96.
            Me.m_bigDown.Enabled = (Me.m_value - Me.m_bigStep >= Me.m_min)
            Me.m_bigUp.Enabled = (Me.m_value + Me.m_bigStep <= Me.m_max)
            Me.m_down.Enabled = (Me.m_value - Me.m_smallStep >= Me.m_min)
            Me.m_up.Enabled = (Me.m_value + Me.m_smallStep <= Me.m_max)
            ' A timer that is not Nothing means a button is being held; if that button's direction
            ' has just become disabled, auto-repeat stops as if the mouse were released.
            If Not (Me.m_timer Is Nothing) Then
                'One of the buttons has just been disabled during scroll
                If (Me.m_curChange = Me.m_bigStep And Not (m_bigUp.Enabled)) Or _
                   (Me.m_curChange = -Me.m_bigStep And Not (m_bigDown.Enabled)) Or _
                   (Me.m_curChange = Me.m_smallStep And Not (m_up.Enabled)) Or _
                   (Me.m_curChange = -Me.m_smallStep And Not (m_down.Enabled)) Then
                    Me.changeMouseUp(Nothing, Nothing)
                End If

            End If

        End If
    End Sub

    Private Sub bigChangeMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_bigUp.MouseDown, m_bigDown.MouseDown
        ' The signed step is fixed at press time, so changing largeStep while the button is held
        ' does not alter the running scroll.
        If (sender Is m_bigUp) Then
            Me.m_curChange = m_bigStep
        Else
            Me.m_curChange = -m_bigStep
        End If
        ' Assigning the WithEvents field hooks m_timer_Tick to the new timer, and the direct call
        ' makes the first step happen on press, before the first interval elapses.
        m_timer = New Timer
        Me.m_timer.Interval = Me.m_bigScrollDelay
        Me.m_timer.Enabled = True
        Me.m_timer.Start()
        Me.m_timer_Tick(Nothing, Nothing)
    End Sub
    Private Sub smallChangeMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_up.MouseDown, m_down.MouseDown
        If (sender Is m_up) Then
            Me.m_curChange = m_smallStep
        Else
            Me.m_curChange = -m_smallStep
        End If
        Me.m_timer = New Timer
        Me.m_timer.Interval = Me.m_smallScrollDelay
        Me.m_timer.Enabled = True
        Me.m_timer.Start()
        Me.m_timer_Tick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Also called from m_val_TextChanged with Nothing arguments; the Nothing check makes repeated
    ''' calls harmless.
    ''' </summary>
    Private Sub changeMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_up.MouseUp, m_down.MouseUp, m_bigDown.MouseUp, m_bigUp.MouseUp
        If Not (Me.m_timer Is Nothing) Then
            Me.m_timer.Stop()
            Me.m_timer = Nothing
        End If
    End Sub
    Private WithEvents m_timer As System.Windows.Forms.Timer
    Private Sub m_timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_timer.Tick
        ' Wrap example with range 0 to 100: value 95 plus 10 gives 105, which becomes 0 + 5 = 5;
        ' value 3 minus 10 gives -7, which becomes 100 - 7 = 93.
        Dim newValue As Single = Me.m_value + Me.m_curChange
        If (newValue > Me.m_max) Then
            ' Wrapping requires a non-zero span, since with min equal to max each pass would leave
            ' newValue unchanged and the loop would never end; the loop repeats when a step is
            ' larger than the span.
            If (Me.m_cyclical And Me.m_max > Me.m_min) Then
                Do Until (newValue <= Me.m_max)
                    newValue = Me.m_min + (newValue - Me.m_max)
                Loop
            Else
                ' Non-cyclical stepping clamps at the cap instead of wrapping.
                newValue = Me.m_max
            End If
        ElseIf (newValue < Me.m_min) Then
            If (Me.m_cyclical And Me.m_max > Me.m_min) Then
                Do Until (newValue >= Me.m_min)
                    newValue = Me.m_max - (Me.m_min - newValue)
                Loop
            Else
                newValue = Me.m_min
            End If
        End If
        Dim valChangingArgs As New ValueChangingEventArgs(ValueChangingEventArgs.Reasons.User, newValue)
        RaiseEvent valueChanging(Me, valChangingArgs)
        ' A veto asking for an error throws out of this handler; a plain veto skips only this step
        ' and the timer keeps firing.
        If (valChangingArgs.cancelChange And valChangingArgs.cancelError) Then
            Throw New ChangeCanceledException
        ElseIf Not (valChangingArgs.cancelChange) Then

            Dim oldVal As Single = Me.m_value
            Me.m_value = newValue

            RaiseEvent valueChanged(Me, New ValueChangedEventArgs(oldVal, Me.m_value))
            Me.m_ignoreEvents = True
            ' Writing the text triggers m_val_TextChanged, which updates the buttons and can stop
            ' the timer when the held direction reaches a cap.
            Me.m_val.Text = Me.m_value.ToString
            Me.m_ignoreEvents = False
        End If
    End Sub
End Class
