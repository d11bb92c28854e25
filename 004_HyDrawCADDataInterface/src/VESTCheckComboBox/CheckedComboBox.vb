Imports System.Text
Imports System.Collections.Generic

Namespace VESTCheckComboBox
    Public Class CheckedComboBox

#Region "MouseDownEvent Change DroppedDown Status  把Mouse事件取消"
        ''' <summary>
        ''' Opening is handled by OnDropDown, which shows the separate Dropdown form. After base
        ''' processing, DroppedDown is forced back to False so that a mouse press does not leave the
        ''' native list open.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            DroppedDown = False
        End Sub
#End Region

#Region " Private Members "
        ''' <summary>
        ''' This popup form owns the checked list. Every item and check-state member of this class
        ''' forwards to its List, so the form must exist before any of those members are touched.
        ''' </summary>
        Private WithEvents odropdown As Dropdown
        ''' <summary>
        ''' This string is placed between item texts when checked items are joined into Text. The
        ''' constructor sets it to ";".
        ''' </summary>
        Private ovalueSeparator As String
        Friend eItemCheck As Object
        ''' <summary>
        ''' Supplies the "All" and "None" strings that item text and control text are compared
        ''' against.
        ''' </summary>
        Private resManager As New VestLocalization.ResManager
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' The separator that will be used to display the text of checked items.
        ''' </summary>
        Public Property ValueSeparator() As String
            Get
                Return ovalueSeparator
            End Get
            Set(ByVal value As String)
                ovalueSeparator = value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the CheckOnClick property of underlying checked list box.
        ''' </summary>
        Public Property CheckOnClick() As Boolean
            Get
                Return odropdown.List.CheckOnClick
            End Get
            Set(ByVal value As Boolean)
                ' The constructor sets this to True, so one click toggles an item's box instead of
                ' first only selecting it.
                odropdown.List.CheckOnClick = value
            End Set
        End Property

        ''' <summary>
        ''' Get or set DisplayMember of underlying checked list box.
        ''' </summary>
        Public Property DisplayMember() As String
            Get
                Return odropdown.List.DisplayMember
            End Get
            Set(ByVal value As String)
                odropdown.List.DisplayMember = value
            End Set
        End Property

        ''' <summary>
        ''' Items collection of underlying checked list box.
        ''' </summary>
        Public ReadOnly Property Items() As CheckedListBox.ObjectCollection
            Get
                ' This is the live collection, so adding or removing items changes how many rows
                ' DoDropDown sizes the popup for the next time it opens.
                Return odropdown.List.Items
            End Get
        End Property

        ''' <summary>
        ''' Checked items collection of underlying checked list box.
        ''' </summary>
        Public ReadOnly Property CheckedItems() As CheckedListBox.CheckedItemCollection
            Get
                Return odropdown.List.CheckedItems
            End Get
        End Property

        ''' <summary>
        ''' Checked Indices collection of underlying checked list box.
        ''' </summary>
        Public ReadOnly Property CheckedIndices() As CheckedListBox.CheckedIndexCollection
            Get
                Return odropdown.List.CheckedIndices
            End Get
        End Property

        ''' <summary>
        ''' Determines if the value of the control has changed relative to
        ''' the last CloseDown event.
        ''' </summary>
        Public ReadOnly Property ValueChanged() As Boolean
            Get
                ' Compares the current Text with the text that Dropdown captured in OnActivated,
                ' that is, when the popup was last activated.
                Return odropdown.ValueChanged
            End Get
        End Property
#End Region

#Region "Public Events"
        ''' <summary>
        ''' Underlying CheckedListBox's ItemChecked event.
        ''' </summary>
        Public Shadows Event ItemCheck As ItemCheckEventHandler
#End Region

#Region "Private Event Handlers"
        ''' <summary>
        ''' Passes a check event on to this control's ItemCheck subscribers unless the sender's Text
        ''' equals the "All" string. The sender is read late-bound, so it must have a Text member or
        ''' the call fails at run time.
        ''' </summary>
        Public Sub RaiseItemCheckEventFromDerivedClass(sender As Object, e As ItemCheckEventArgs)
            If sender.Text.Equals(resManager.GetString("All")) Then
                'Dont Trigger ItemCheck Event
            Else
                RaiseEvent ItemCheck(sender, e)
            End If
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' Creates an instance of CheckedComboBox.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            MyBase.DrawMode = DrawMode.OwnerDrawVariable
            Me.ValueSeparator = ";"
            ' With a height of 1 the native list has no usable area; the Dropdown form shown by
            ' DoDropDown takes its place.
            MyBase.DropDownHeight = 1
            ' The editable style lets Text hold the joined values. Typed characters are still
            ' swallowed by OnKeyPress.
            MyBase.DropDownStyle = ComboBoxStyle.DropDown
            ' Must come before CheckOnClick is set, because that property writes through to
            ' odropdown.List.
            Me.odropdown = New Dropdown(Me)
            Me.CheckOnClick = True
        End Sub

        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            ' The base call runs first so DropDown subscribers are notified, and then the custom
            ' popup is shown.
            MyBase.OnDropDown(e)
            DoDropDown()
        End Sub

        Private Sub DoDropDown()
            ' If the popup is already visible, a second drop-down request neither moves nor
            ' resizes it.
            If Not odropdown.Visible Then
                Dim rect As Rectangle = RectangleToScreen(ClientRectangle)
                odropdown.Location = New Point(rect.X, rect.Y + Me.Size.Height)
                ' The visible row count is clamped to the range 1 to 20. For example, 35 items
                ' give 20 rows, and 0 items give 1 row so the form never gets zero list height.
                Dim numOfItems As Integer = odropdown.List.Items.Count
                Me.MaxDropDownItems = 20
                If numOfItems > Me.MaxDropDownItems Then
                    numOfItems = Me.MaxDropDownItems
                ElseIf numOfItems = 0 Then
                    numOfItems = 1
                End If
                ' The value 20 above only serves the clamp; the property is left at 25 afterwards
                ' and plays no part in this sizing.
                Me.MaxDropDownItems = 25
                odropdown.FormBorderStyle = FormBorderStyle.Sizable
                ' Height is ItemHeight times the row count plus 2. For example, ItemHeight 13 and
                ' 5 items give 67 pixels; the width is always 14 more than the box.
                odropdown.Size = New Size(Me.Size.Width + 14, odropdown.List.ItemHeight * numOfItems + 2)
                ' The maximum uses the full item count, so with the sizable border the user can
                ' drag the form taller until every item shows (35 items at 13 give 457). The
                ' minimum pins the starting height as the floor.
                odropdown.MaximumSize = New Size(Me.Size.Width + 14, (odropdown.List.ItemHeight * odropdown.List.Items.Count + 2))
                odropdown.MinimumSize = New Size(Me.Size.Width + 14, odropdown.List.ItemHeight * numOfItems + 2)
                ' Shown modeless with the combo box as owner. Activation then triggers
                ' Dropdown.OnActivated, which takes a snapshot of the current checks.
                odropdown.Show(Me)
            End If
        End Sub

        ''' <summary>
        ''' Runs when the popup receives focus. The sender is odropdown itself, so the form is
        ''' activated, raised and focused, which makes it the active window and ensures that leaving
        ''' it later raises OnDeactivate.
        ''' </summary>
        Private Sub CustomCheckedListBoxFocus(sender As Object, e As EventArgs) Handles odropdown.GotFocus
            odropdown.Activate()
            odropdown.BringToFront()
            sender.Focus()
            odropdown.Focus()
        End Sub

        Private Sub odropdownResize(sender As Object, e As EventArgs) Handles odropdown.LocationChanged
            ' Every move of the popup snaps it back to 7 pixels left of and 21 pixels below the
            ' box's screen origin, so it cannot be dragged away. The offset set in DoDropDown is
            ' replaced here too, because that assignment raises this event. The nested call finds
            ' the position unchanged.
            Dim rect As Rectangle = RectangleToScreen(ClientRectangle)
            odropdown.Location = New Point(rect.X - 7, rect.Y + 21)
        End Sub

        Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
            ' Only calls that carry CCBoxEventArgs, which CloseDropdown sends, reach the base
            ' class and raise DropDownClosed. Closings of the native list are ignored.
            If TypeOf e Is Dropdown.CCBoxEventArgs Then
                MyBase.OnDropDownClosed(e)
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Every key press is marked handled before the base runs, so typing never edits Text.
            ' Text changes only through the check logic.
            e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub

        ''' <summary>
        ''' Gets checked state of item at specified index in custom check list box.
        ''' </summary>
        ''' <param name="index">Index of item.</param>
        ''' <returns>Checked state.</returns>
        Public Function GetItemChecked(ByVal index As Integer) As Boolean
            If index < 0 OrElse index > Items.Count Then Throw New ArgumentOutOfRangeException("index", "value out of range")
            Return odropdown.List.GetItemChecked(index)
        End Function

        ''' <summary>
        ''' Sets the checked state of specified item in internal CheckedListBox.
        ''' </summary>
        ''' <param name="index">Index of item.</param>
        ''' <param name="isChecked">Checked state.</param>
        Public Sub SetItemChecked(ByVal index As Integer, ByVal isChecked As Boolean)
            If index < 0 OrElse index > Items.Count Then Throw New ArgumentOutOfRangeException("index", "value out of range")
            ' Changing the check raises the list's ItemCheck, and cclb_ItemCheck may set Text
            ' during that call.
            odropdown.List.SetItemChecked(index, isChecked)
            ' Runs after that handler and rebuilds Text from all checked items, for example "A;C"
            ' when A and C are checked with separator ";".
            Text = odropdown.GetCheckedItemsStringValue()
        End Sub

        ''' <summary>
        ''' Gets the CheckState of the item at specified index position.
        ''' </summary>
        ''' <param name="index">Index of item.</param>
        ''' <returns>CheckState of the item.</returns>
        Public Function GetItemCheckState(ByVal index As Integer) As CheckState
            If index < 0 OrElse index > Items.Count Then Throw New ArgumentOutOfRangeException("index", "value out of range")
            Return odropdown.List.GetItemCheckState(index)
        End Function

        ''' <summary>
        ''' Sets the CheckState of specified item at given index.
        ''' </summary>
        ''' <param name="index">Index of the item.</param>
        ''' <param name="state">Checkstate to set.</param>
        Public Sub SetItemCheckState(ByVal index As Integer, ByVal state As CheckState)
            If index < 0 OrElse index > Items.Count Then Throw New ArgumentOutOfRangeException("index", "value out of range")
            ' As in SetItemChecked, Text is rebuilt after the list's ItemCheck has run. The
            ' select-all loop in cclb_ItemCheck calls this once per item and then replaces Text
            ' with "All".
            odropdown.List.SetItemCheckState(index, state)
            Text = odropdown.GetCheckedItemsStringValue()
        End Sub
#End Region

        ''' <summary>
        ''' An owned, taskbar-less form hosting the checked list. Activation takes a snapshot of the
        ''' text and checks; deactivation either keeps the changes or restores the snapshot.
        ''' </summary>
        Friend Class Dropdown
            Inherits Form

            Private WithEvents cclb As CustomCheckedListBox
            Private ccbParent As CheckedComboBox
            ''' <summary>
            ''' The parent's Text as captured in OnActivated; ValueChanged compares against it.
            ''' </summary>
            Private oldStrValue As String = ""
            ''' <summary>
            ''' Per-item checked flags captured in OnActivated and sized to the item count at that
            ''' moment. CloseDropdown(False) re-applies them.
            ''' </summary>
            Private checkedStateArr() As Boolean
            Private odropdownClosed As Boolean = True
            ''' <summary>
            ''' A fixed ";" independent of ValueSeparator; CustomCheckedListBox_ASDE uses ValueSeparator instead.
            ''' </summary>
            Private separator As String = ";"
            Private resManager As New VestLocalization.ResManager

            Public ReadOnly Property ValueChanged() As Boolean
                Get
                    Dim currentState As String = ccbParent.Text
                    ' When both texts are non-empty they are compared with the culture-sensitive
                    ' CompareTo.
                    If oldStrValue.Length > 0 AndAlso currentState.Length > 0 Then
                        'Means All Items are not in a Unchecked State
                        Return oldStrValue.CompareTo(currentState) <> 0
                    Else                              'Means All the items are in a unchecked state
                        ' When at least one side is empty, differing lengths mean a change. For
                        ' example, "" against "A" gives True and "" against "" gives False.
                        Return oldStrValue.Length <> currentState.Length
                    End If
                End Get
            End Property

            Public Property List() As CustomCheckedListBox
                Get
                    Return cclb
                End Get
                Set(value As CustomCheckedListBox)
                    cclb = value
                End Set
            End Property

            Public Sub New(ByVal ccbParent As CheckedComboBox)
                MyBase.New()

                Me.ccbParent = ccbParent

                ' ****************************************************
                ' Initialization 
                ' (can be leaved or deleted automatically by Designer)
                ' ****************************************************
                Me.InitializeComponent()

                ' Keeps the popup from appearing as its own taskbar entry.
                Me.ShowInTaskbar = False

                ' ******************************************************
                ' Set ItemCheckEvent handler of CustomCheckedListBox Class
                ' ******************************************************
                AddHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
            End Sub

            ' ****************************************************
            ' The Initialization of Form dropdown
            ' The following code can be leaved or deleted 
            ' (can be generated with mouse control in Visual Studio IDE).
            ' ****************************************************
            Private Sub InitializeComponent()
                Me.cclb = New CustomCheckedListBox()
                Me.SuspendLayout()
                '
                'cclb
                '
                Me.cclb.BorderStyle = BorderStyle.None
                Me.cclb.Dock = System.Windows.Forms.DockStyle.Fill
                Me.cclb.FormattingEnabled = True
                Me.cclb.Location = New System.Drawing.Point(0, 0)
                Me.cclb.Name = "cclb"
                Me.cclb.Size = New System.Drawing.Size(47, 15)
                Me.cclb.TabIndex = 0
                '
                'dropDwon
                ' 
                Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
                Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
                Me.BackColor = System.Drawing.SystemColors.Menu
                Me.ClientSize = New System.Drawing.Size(47, 16)
                Me.ControlBox = False
                Me.Controls.Add(Me.cclb)
                Me.ForeColor = System.Drawing.SystemColors.ControlText
                Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
                Me.MinimizeBox = False
                Me.Name = "ccbParent"
                Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                Me.ResumeLayout(False)

            End Sub

            ''' <summary>
            ''' Appends the text of all items and separates them with separator.
            ''' </summary>
            ''' <returns>Separated text of checked items.</returns>
            Public Function GetCheckedItemsStringValue() As String
                ' Joins each checked item's display text followed by ValueSeparator, then removes
                ' the trailing separator. Checked "A" and "B" with ";" give "A;B;" and then "A;B";
                ' no checked items give "". A checked item at index 0 comes first in the result.
                Dim sb As StringBuilder = New StringBuilder("")
                For i As Integer = 0 To cclb.CheckedItems.Count - 1
                    sb.Append(cclb.GetItemText(cclb.CheckedItems(i))).Append(ccbParent.ValueSeparator)
                Next
                If sb.Length > 0 Then sb.Remove(sb.Length - ccbParent.ValueSeparator.Length, ccbParent.ValueSeparator.Length)

                Return sb.ToString().Trim
            End Function

            ''' <summary>
            ''' Closes the dropdown and also checks if values need to be 
            ''' retained. If not, the earlier values are reassigned.
            ''' </summary>
            ''' <param name="enactChanges">Determines if values are to be
            ''' retained.</param>
            Public Sub CloseDropdown(ByVal enactChanges As Boolean)
                System.Diagnostics.Debug.WriteLine("CloseDropdown")
                If enactChanges Then
                    ' Clears any native selection before Text is assigned below.
                    ccbParent.SelectedIndex = -1
                    Dim sCheckedString As String = GetCheckedItemsStringValue()
                    ' The "All" text leading the joined string means index 0 is checked, so Text
                    ' collapses to just "All". An empty join shows "None"; otherwise the joined
                    ' list is shown.
                    If sCheckedString.StartsWith(resManager.GetString("All")) Then
                        ccbParent.Text = resManager.GetString("All")
                    ElseIf String.IsNullOrEmpty(sCheckedString) Then
                        ccbParent.Text = resManager.GetString("None")
                    Else
                        ccbParent.Text = sCheckedString
                    End If
                Else
                    ' Restores the snapshot from OnActivated. Each SetItemChecked raises
                    ' ItemCheck, so cclb_ItemCheck runs for every item being restored.
                    For i As Integer = 0 To cclb.Items.Count - 1
                        cclb.SetItemChecked(i, checkedStateArr(i))
                    Next
                End If
                odropdownClosed = True
                ' Hide is posted with BeginInvoke, so the form hides after the current activation
                ' handling returns rather than inside it.
                ccbParent.BeginInvoke(New MethodInvoker(Sub() Me.Hide()))
                ' The CCBoxEventArgs type is what lets the parent's OnDropDownClosed override
                ' forward this call to DropDownClosed.
                ccbParent.OnDropDownClosed(New CCBoxEventArgs(Nothing, False))

            End Sub

            ''' <summary>
            ''' Refreshes the old value and the checked states array
            ''' of check list box.
            ''' </summary>
            ''' <param name="e"></param>
            Protected Overrides Sub OnActivated(e As EventArgs)
                System.Diagnostics.Debug.WriteLine("OnActivated")
                MyBase.OnActivated(e)
                odropdownClosed = False
                ' Snapshot for ValueChanged and for restoring on a cancelled close.
                oldStrValue = ccbParent.Text
                ' The upper bound is Count minus 1, so with no items VB creates an empty array.
                ReDim checkedStateArr(cclb.Items.Count - 1)
                Dim i As Integer
                For i = 0 To cclb.Items.Count - 1
                    checkedStateArr(i) = cclb.GetItemChecked(i)
                Next i
                ' Keyboard input goes to the list while the popup is active.
                cclb.Focus()
            End Sub

            Protected Overrides Sub OnDeactivate(e As EventArgs)
                System.Diagnostics.Debug.WriteLine("OnDeactivate")
                MyBase.OnDeactivate(e)
                ' Focus loss from the window system arrives as ordinary EventArgs, so the cast
                ' fails and changes are kept. Only a CCBoxEventArgs with AssignValues False
                ' restores the snapshot.
                Dim ccbArg As CCBoxEventArgs = TryCast(e, CCBoxEventArgs)
                If ccbArg IsNot Nothing Then
                    CloseDropdown(ccbArg.AssignValues)
                Else
                    CloseDropdown(True)
                End If

            End Sub

            ''' <summary>
            ''' ItemCheck Event Handler CustomCheckedListBox(cclb)
            ''' </summary>
            ''' <param name="sender">Sender</param>
            ''' <param name="e">ItemCheckEventArgs</param>
            Private Sub cclb_ItemCheck(sender As Object, e As ItemCheckEventArgs)
                ' ItemCheck fires before the state changes, so e.NewValue holds the coming state
                ' while CheckedItems still shows the old one.
                If sender IsNot Nothing Then
                    Try
                        ' ListBox.Text returns the selected item's text. With single selection and
                        ' CheckOnClick this is normally the item being clicked.
                        Dim sendtext As String = sender.text
                        ' Despite its name, this holds the new CheckState as an integer, not an
                        ' item position.
                        Dim Index As Integer = CInt(e.NewValue)
                        ' This branch handles the "All" row, entered when the selected text
                        ' matches the "All" string or the changing item is at index 0. Or
                        ' evaluates both sides.
                        If sender.Text.Equals(resManager.GetString("All")) Or e.Index = 0 Then
                            If Index = CheckState.Checked Then
                                ' The handler is detached so the check changes below do not
                                ' re-enter this method, and it is attached again once they are
                                ' done.
                                RemoveHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                                For i As Integer = 0 To cclb.Items.Count - 1
                                    ' Checks every item, including index 0, through the parent,
                                    ' which rebuilds Text on each call; the next line then
                                    ' replaces Text with "All".
                                    ccbParent.SetItemCheckState(i, CheckState.Checked)
                                Next
                                ccbParent.Text = resManager.GetString("All")
                                AddHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                            Else
                                RemoveHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                                cclb.ClearSelected()
                                ' Unchecking "All" clears items from index 1 onward. Item 0 takes
                                ' its new state from the event itself.
                                For i As Integer = 1 To cclb.Items.Count - 1
                                    cclb.SetItemCheckState(i, CheckState.Unchecked)
                                Next
                                ccbParent.Text = resManager.GetString("None")
                                AddHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                            End If
                        Else
                            ' A normal item is changing while "All" is checked. "All" is unchecked
                            ' and Text is rebuilt from CheckedItems, which at this point still
                            ' holds the changing item's old state.
                            If cclb.Visible And ccbParent.GetItemChecked(0) Then
                                cclb.ClearSelected()
                                RemoveHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                                cclb.SetItemCheckState(0, CheckState.Unchecked)

                                Dim sCheckedString As String = GetCheckedItemsStringValue()
                                ccbParent.Text = sCheckedString
                                AddHandler cclb.ItemCheck, New ItemCheckEventHandler(AddressOf cclb_ItemCheck)
                            ElseIf cclb.Visible And e.Index <> 0 Then
                                ' Updates Text step by step with the clicked item's text before
                                ' checking whether every item is now checked.
                                CustomCheckedListBox_ASDE(sendtext)
                                If Index = CheckState.Checked Then
                                    Dim sb As StringBuilder = New StringBuilder("")
                                    Dim CheckedString As String = GetCheckedItemsStringValue()
                                    For i As Integer = 0 To cclb.Items.Count - 1
                                        ' Joins every item except the "All" row's text and the one
                                        ' being checked.
                                        If cclb.GetItemText(cclb.Items(i)) <> resManager.GetString("All") And cclb.GetItemText(cclb.Items(i)) <> sendtext Then
                                            sb.Append(cclb.GetItemText(cclb.Items(i))).Append(ccbParent.ValueSeparator)
                                        End If
                                    Next
                                    If sb.Length > 0 Then sb.Remove(sb.Length - ccbParent.ValueSeparator.Length, ccbParent.ValueSeparator.Length)
                                    ' If that equals the items checked before this change, this
                                    ' click completes the set. For example, with items All, A, B,
                                    ' C where A and B are checked, checking C gives "A;B" on both
                                    ' sides. Checking index 0 then re-enters this handler, which
                                    ' checks everything and sets Text to "All".
                                    If sb.ToString().Trim() = CheckedString Then
                                        cclb.SetItemChecked(0, True)
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As IndexOutOfRangeException
                    End Try
                End If
            End Sub

            Private Sub CustomCheckedListBox_ASDE(ByVal senderText As String)
                ' Toggles senderText inside the parent's Text, using the parent's ValueSeparator.
                Dim separator As String = ccbParent.ValueSeparator
                Dim ContainItSelf As Boolean = False
                Dim FinalString As String = String.Empty


                If ccbParent.Text.Equals(resManager.GetString("None")) Then
                    FinalString = senderText
                Else
                    ' First builds the appended form; for example, Text "A;B" and sender "C" give
                    ' "A;B;C". When Text is "None", the result is just the sender.
                    FinalString = ccbParent.Text.Trim() + separator + senderText.Trim()
                End If

                Dim parts As New List(Of String)(ccbParent.Text.Split(New String() {separator}, StringSplitOptions.None))
                If parts.Contains(senderText) Then

                    ' "X;X" means Text was exactly the sender, so removing it leaves nothing and
                    ' Text becomes "None".
                    If FinalString.Equals(senderText + separator + senderText) Then
                        ContainItSelf = True
                    ElseIf FinalString.EndsWith(senderText + separator + senderText) Then
                        ' The sender was last. Its entry is removed, so "A;X" becomes "A".
                        parts.Remove(senderText)
                        FinalString = String.Join(separator, parts)
                    Else
                        ' Otherwise the sender's entry is removed, so "X;A" becomes "A".
                        parts.Remove(senderText)
                        FinalString = String.Join(separator, parts).Trim()
                    End If

                End If
                If ContainItSelf Then
                    ccbParent.Text = resManager.GetString("None")
                    Exit Sub
                End If
                ccbParent.Text = FinalString

            End Sub

            ''' <summary>
            ''' Carries AssignValues, which tells CloseDropdown whether to keep or restore the
            ''' checks, together with wrapped EventArgs. Its type also serves as the marker that the
            ''' parent's OnDropDownClosed looks for.
            ''' </summary>
            Friend Class CCBoxEventArgs
                Inherits EventArgs

                Private oassignValues As Boolean
                Private e As EventArgs
                Public Property AssignValues As Boolean
                    Get
                        Return oassignValues
                    End Get
                    Set(ByVal value As Boolean)
                        oassignValues = value
                    End Set
                End Property
                Public Property EventArgs As EventArgs
                    Get
                        Return e
                    End Get
                    Set(ByVal value As EventArgs)
                        e = value
                    End Set
                End Property
                Public Sub New(ByVal e As EventArgs, ByVal assignValues As Boolean)
                    Me.e = e
                    Me.AssignValues = assignValues
                End Sub
            End Class

            Friend Class CustomCheckedListBox
                Inherits CheckedListBox

                Private curSelIndex As Integer = -1
                Public Sub New()
                    ' Single selection keeps ListBox.Text naming one item, which cclb_ItemCheck
                    ' reads as the clicked entry. The horizontal scrollbar lets long item texts be
                    ' reached.
                    Me.SelectionMode = SelectionMode.One
                    Me.HorizontalScrollbar = True
                End Sub
            End Class
        End Class
    End Class
End Namespace
