''' <summary>
''' Keeps a column of value and colour rows inside the container, with the add button below them. It
''' starts with one row.
''' </summary>
Public Class ColorList

    '--- delegate defs ---
    Public Delegate Sub changedEventHandler(ByVal sender As Object, ByVal args As System.EventArgs)
    Public Delegate Sub legendChangedEventHandler(ByVal sender As Object, ByVal args As System.EventArgs)
    '---------

    '--- events ---
    Public Event legendChanged As legendChangedEventHandler
    Public Event changed As changedEventHandler
    '---------

    '--- members ---
    Private WithEvents m_addButton As Button
    Private m_container As Control
    Protected m_colors As New ArrayList
    Private m_cancelChange As Boolean
    '---------

    '--- constructor ---
    Public Sub New(ByVal container As Control, _
                    ByVal addButton As Button)
        MyBase.New()

        'sanity check
        If container Is Nothing Or addButton Is Nothing Then Throw New ArgumentNullException
        ' The add button must sit inside the container, because orderColors places it below the
        ' rows and sizes the container from it.
        If Not addButton.Parent Is container Then Throw New ArgumentException

        'store the container and add button
        m_container = container
        m_addButton = addButton

        'add a single color to start off
        Me.addColor()

    End Sub

    ''' <summary>
    ''' Leaves the list with no rows and raises no changed event; callers add rows afterwards.
    ''' </summary>
    Public Sub clear()

        Dim color As ColorControl

        For Each color In m_colors
            color.removeFromContainer(m_container)
        Next

        m_colors.Clear()

    End Sub
    '---------

    '--- properties ---
    Public ReadOnly Property numColors() As Integer
        Get
            Return m_colors.Count
        End Get
    End Property

    Default Public ReadOnly Property value(ByVal index As Integer) As Single
        Get

            'sanity check
            If (index < 0) Or (index >= m_colors.Count) Then Throw New ArgumentOutOfRangeException

            ' m_colors is kept in descending order of value, so the index is reversed and index 0
            ' is the smallest value. With values 10, 5 and 1 stored as [10, 5, 1], value(0) is 1.
            Return CType(m_colors.Item(m_colors.Count - 1 - index), ColorControl).value
        End Get
    End Property

    Public ReadOnly Property color(ByVal index As Integer) As Color
        Get

            'sanity check
            If (index < 0) Or (index >= m_colors.Count) Then Throw New ArgumentOutOfRangeException

            Return CType(m_colors.Item(m_colors.Count - 1 - index), ColorControl).color
        End Get
    End Property

    Public ReadOnly Property cell(ByVal index As Integer) As LegendEntry
        Get

            'sanity check
            If (index < 0) Or (index >= m_colors.Count) Then Throw New ArgumentOutOfRangeException

            Return CType(m_colors.Item(m_colors.Count - 1 - index), LegendEntry)
        End Get
    End Property
    '---------

    '--- member functions ---
    Public Sub addColor()

        'create a new color control
        Dim c As New ColorControl(AddressOf legendDataChanged, _
                                AddressOf Me.colorChanged, _
                                AddressOf Me.colorDeleted)

        'add the new color control to the container
        c.addToContainer(m_container)
        m_colors.Add(c)

        'order the colors
        orderColors()

        'raise the changed event
        RaiseEvent changed(Me, Nothing)

    End Sub

    ''' <summary>
    ''' The row is filled before it is added, because addToContainer copies the value and colour
    ''' into the new controls. addToContainer must also run before orderColors, since a row's top
    ''' and height throw until it has its controls.
    ''' </summary>
    Public Sub addColor(ByVal value As Single, ByVal color As Color, ByVal legendString As String, ByVal overrideLegendString As Boolean)

        'create a new color control
        Dim c As New ColorControl(AddressOf legendDataChanged, _
                                AddressOf Me.colorChanged, _
                                AddressOf Me.colorDeleted)

        'fill in the values
        m_cancelChange = True
        ' Only the changed and legendChanged events are held back while the new row is filled;
        ' colorChanged still reorders the rows. One changed event is raised at the end.
        c.value = value
        c.color = color
        c.legendString = legendString
        ' This must follow the legendString assignment, because that setter always turns automatic
        ' text off. Swapping the two would leave every caption fixed.
        c.autoDraw = Not overrideLegendString

        'add the new color cell to the container
        c.addToContainer(m_container)
        m_colors.Add(c)

        'order the colors
        orderColors()
        m_cancelChange = False

        'raise the changed event
        RaiseEvent changed(Me, Nothing)

    End Sub

    Public Sub addColor(ByVal value As Single, ByVal color As Color)

        'create a new color control
        Dim c As New ColorControl(AddressOf legendDataChanged, _
                                AddressOf Me.colorChanged, _
                                AddressOf Me.colorDeleted)

        'fill in the values
        m_cancelChange = True
        c.value = value
        c.color = color

        'add the new color cell to the container
        c.addToContainer(m_container)
        m_colors.Add(c)

        'order the colors
        orderColors()
        m_cancelChange = False

        'raise the changed event
        RaiseEvent changed(Me, Nothing)

    End Sub

    Private Sub addButtonClicked(ByVal sender As System.Object, _
                ByVal args As System.EventArgs) Handles m_addButton.Click

        'ad a color control and return to the user
        addColor()

    End Sub

    Private Sub orderColors()

        Dim v As ColorControl

        'order the contained colors
        Dim top As Integer = 0
        ' Sort uses ColorControl.CompareTo, which orders by descending value, so the largest value
        ' is the top row. Rows are 3 pixels apart: with rows 20 high the tops are 0, 23 and 46.
        m_colors.Sort()
        For Each v In m_colors
            'set the top and let the delete button be visible if we have more colors than 1
            v.top = top
            ' The delete button is only enabled while more than one row exists, so the list keeps
            ' at least one.
            v.enableDelete = m_colors.Count > 1

            top = top + v.height + 3
        Next

        'set the vertical position of the add button and the height of the container
        m_addButton.Top = top + 3
        ' The container grows to hold every row plus the add button.
        m_container.Height = m_addButton.Top + m_addButton.Height

    End Sub

    Public Sub kill()

        Dim c As ColorControl
        For Each c In m_colors
            c.removeFromContainer(m_container)
        Next

        m_colors.Clear()

    End Sub
    '---------

    '--- handlers ---
    Private Sub colorChanged(ByVal color As Object, _
                            ByVal args As EventArgs)

        'order the colors
        orderColors()

        'raise the changed event
        If Not m_cancelChange Then
            RaiseEvent changed(Me, Nothing)
        End If

    End Sub

    Private Sub legendDataChanged(ByVal color As Object, _
                            ByVal args As EventArgs)

        'raise the changed event
        If Not m_cancelChange Then
            RaiseEvent legendChanged(Me, Nothing)
        End If

    End Sub

    Private Sub colorDeleted(ByVal color As Object, _
                            ByVal args As EventArgs)

        'delete the color from our list and container
        If (m_colors.Count > 1) Then
            ' The last remaining row is never removed.
            CType(color, ColorControl).removeFromContainer(m_container)
            m_colors.Remove(color)
            orderColors()

            'raise the changed event
            RaiseEvent changed(Me, Nothing)
        End If

    End Sub
    '---------

    '--- serialization functionality ---
    Public ReadOnly Property control(ByVal index As Integer) As ColorControl
        Get
            ' Unlike value, color and cell, this index is not reversed, so index 0 is the largest
            ' value.
            Return CType(m_colors.Item(index), ColorControl)
        End Get
    End Property

    ''' <summary>
    ''' Holds the value, colour, caption and caption override of each row, so the list can be saved
    ''' and rebuilt. Items are kept in storage order, but addColor re-sorts on restore anyway.
    ''' </summary>
    <Serializable()> Public Class Snapshot

        '--- member items ---
        Private m_colors As New ArrayList
        '---------

        '--- constructor ---
        Public Sub New(ByVal list As ColorList)
            MyBase.New()

            'sanity check
            If list Is Nothing Then Throw New ArgumentNullException

            Dim color As ColorControl
            For Each color In list.m_colors
                m_colors.Add(New Item(color))
            Next

        End Sub
        '---------

        '--- serialization members ---
        <Serializable()> Private Structure Item
            Public value As Single
            Public color As Color
            Public caption As String
            Public hasCaption As Boolean

            Public Sub New(ByVal item As ColorControl)
                Me.value = item.value
                Me.color = item.color
                Me.caption = item.legendString
                ' When the caption is automatic, the stored caption is the formatted value;
                ' restoring with hasCaption False turns automatic text back on.
                Me.hasCaption = Not item.autoDraw

            End Sub
        End Structure

        Public Sub restoreTo(ByVal list As ColorList)

            'sanity check
            If list Is Nothing Then Throw New ArgumentNullException

            'remove all old colors
            list.clear()

            'add the new colors
            Dim o As Item
            ' An empty snapshot leaves the list with no rows.
            For Each o In m_colors
                list.addColor(o.value, o.color, o.caption, o.hasCaption)
            Next

        End Sub
        '---------

    End Class
    '---------

End Class
