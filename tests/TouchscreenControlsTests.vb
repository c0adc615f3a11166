Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit
Imports RALVONO.Common.Base
Imports RALVONO.Common.TouchscreenControls
Imports RALVONO.Common.TouchscreenControls.Types
Imports RALVONO.Common.TouchscreenControls.RALVONOAutoLayoutControls

' J25-J30: 008 RALVONO.Common.TouchscreenControls under Xvfb.
Public Class TouchscreenControlsTests

    ''' <summary>
    ''' The fixed order of this array sets the order of every expected button list below, whatever
    ''' the layout order on screen.
    ''' </summary>
    Private Shared ReadOnly ButtonNames() As String = {"btnOK", "btnYes", "btnYesToAll", "btnNo", "btnNoToall", "btnRetry", "btnAbort", "btnIgnore", "btnCreateNew", "btnCancel"}

    Private Shared Function VisibleButtons(ByVal i_Box As Form) As String()
        ' Only names whose button is visible are kept, so an array such as {"btnOK"} means every
        ' other button in the list is hidden.
        Return ButtonNames.Where(Function(i_Name) FormDriver.Find(Of RALVONORoundedButton)(i_Box, i_Name).Visible).ToArray()
    End Function

    ''' <summary>
    ''' Wraps a single key into event arguments for raising OnKeyDown directly, without real
    ''' keyboard input.
    ''' </summary>
    Private Shared Function KeyDown(ByVal i_Key As Keys) As KeyEventArgs
        Return New KeyEventArgs(i_Key)
    End Function

#Region "J25 message dialogs"

    <Fact>
    Public Sub CustomMsgBox_ShowsTheFlaggedButtonsAndReturnsTheOneClicked()
        Using l_Box As New frmCustomMsgBox()
            Dim l_Visible() As String = Nothing
            Dim l_Icon As Image = Nothing
            ' Abort_Retry_Ignore must show exactly Retry, Abort and Ignore, listed here in
            ' ButtonNames order.
            l_Box.Buttons = enmMessageBoxButtons.Abort_Retry_Ignore
            l_Box.Icons = MessageBoxIcon.Question
            l_Box.MessageText = "The disk is not ready."
            FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                         l_Visible = VisibleButtons(i_Box)
                                                         l_Icon = FormDriver.Find(Of PictureBox)(i_Box, "picIcon").Image
                                                         ' Clicking Abort from inside the handler ends the
                                                         ' modal loop, so ShowDialog returns with the result
                                                         ' of that button.
                                                         FormDriver.Find(Of RALVONORoundedButton)(i_Box, "btnAbort").Go()
                                                     End Sub)

            Assert.Equal(enmMessageBoxResult.Abort, l_Box.ShowDialog())
            Assert.Equal(New String() {"btnRetry", "btnAbort", "btnIgnore"}, l_Visible)
            ' The Question icon must put an image into picIcon.
            Assert.NotNull(l_Icon)
        End Using

        ' Y answers Yes, beside Yes to all and No to all.
        Using l_Box As New frmCustomMsgBox()
            l_Box.Buttons = enmMessageBoxButtons.Yes_YesToAll_No_NoToAll_Cancel
            ' With no button clicked, the Y key alone must close the dialog and answer Yes.
            FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box) FormDriver.Raise(i_Box, "OnKeyDown", KeyDown(Keys.Y)))
            Assert.Equal(enmMessageBoxResult.Yes, l_Box.ShowDialog())
        End Using
    End Sub

    <Fact>
    Public Sub DisplayUserMessage_TakesTitleIconAndButtonsFromTheReference()
        Dim l_Title As String = Nothing, l_Reference As String = Nothing
        Dim l_Visible() As String = Nothing
        Dim l_HasIcon As Boolean
        FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                     l_Title = i_Box.Title
                                                     l_Reference = i_Box.MessageReference
                                                     l_Visible = VisibleButtons(i_Box)
                                                     l_HasIcon = FormDriver.Find(Of PictureBox)(i_Box, "picIcon").Image IsNot Nothing
                                                     FormDriver.Find(Of RALVONORoundedButton)(i_Box, "btnOK").Go()
                                                 End Sub)

        ' The result comes back from the click on OK in the handler, while the title, reference,
        ' buttons and icon are taken from the E919 message alone.
        Assert.Equal(enmMessageBoxResult.OK, Common.TouchscreenControls.Common.DisplayUserMessageWithoutForm(UserMessages.CreateUserMessage(BaseUserMessages.E919)))
        Assert.Equal("Error", l_Title)
        ' The reference shown on the box carries an M in front of the message's own reference,
        ' E919.
        Assert.Equal("ME919", l_Reference)
        Assert.Equal(New String() {"btnOK"}, l_Visible)
        Assert.True(l_HasIcon)

        FormDriver.WhenShown(Of frmCustomMsgBox)(Sub(i_Box)
                                                     l_Title = i_Box.Title
                                                     l_Visible = VisibleButtons(i_Box)
                                                     FormDriver.Find(Of RALVONORoundedButton)(i_Box, "btnCancel").Go()
                                                 End Sub)
        ' DisplayYesNoCancelQuestion must give the title Question and the Yes, No and Cancel
        ' buttons, and it returns Cancel because that is the button clicked.
        Assert.Equal(enmMessageBoxResult.Cancel, Common.TouchscreenControls.Common.DisplayYesNoCancelQuestion("Keep it?"))
        Assert.Equal("Question", l_Title)
        Assert.Equal(New String() {"btnYes", "btnNo", "btnCancel"}, l_Visible)
    End Sub

    <Fact>
    Public Sub MessageBoxConversions_RejectWhatTheyCannotMap()
        Assert.Equal(enmMessageBoxButtons.Yes_No, Types.ConvertMessageBoxButtons(MessageBoxButtons.YesNo))
        Assert.Equal(DialogResult.Yes, Types.ConvertDialogResult(enmMessageBoxResult.Yes))
        ' AbortRetryIgnore has no matching enmMessageBoxButtons value, so the conversion throws,
        ' and the exception text carries the user message P918.
        Dim l_Ex = Assert.Throws(Of ApplicationException)(Function() Types.ConvertMessageBoxButtons(MessageBoxButtons.AbortRetryIgnore))
        Assert.True(UserMessages.UserMessageContainsGivenReference(l_Ex.Message, "P918"))
        ' YesToAll has no DialogResult counterpart, so this conversion also throws.
        Assert.Throws(Of ApplicationException)(Function() Types.ConvertDialogResult(enmMessageBoxResult.YesToAll))
    End Sub

#End Region

#Region "J26 form bases and backgrounds"

    <Fact>
    Public Sub FormBase_FiresTheButtonOfTheKey()
        Using l_Form As New frmBase()
            Dim l_Fired As New List(Of String)
            ' Each button is found in a different way: by its own key, as the default (Return)
            ' button, or as the cancel (Escape) button; the hidden one has a key but must never
            ' fire.
            For Each l_Button As RALVONORoundedButton In {New RALVONORoundedButton With {.Text = "Save", .Key = Keys.F5},
                                                          New RALVONORoundedButton With {.Text = "OK", .DefaultKey = True},
                                                          New RALVONORoundedButton With {.Text = "Cancel", .CancelKey = True},
                                                          New RALVONORoundedButton With {.Text = "Hidden", .Key = Keys.F6, .Visible = False}}
                AddHandler l_Button.Click, Sub(i_Sender, i_Args) l_Fired.Add(CType(i_Sender, Control).Text)
                l_Form.Controls.Add(l_Button)
            Next
            l_Form.Show()

            ' F6 belongs only to the hidden button, so these four keys must give three clicks, in
            ' key order: Save for F5, Cancel for Escape, OK for Return.
            For Each l_Key As Keys In {Keys.F5, Keys.F6, Keys.Escape, Keys.Return}
                FormDriver.Raise(l_Form, "OnKeyDown", KeyDown(l_Key))
            Next
            ' The clicks may arrive after OnKeyDown returns, so the count is polled before their
            ' order is checked.
            Assert.True(FormDriver.WaitFor(Function() l_Fired.Count = 3))
            Assert.Equal(New String() {"Save", "Cancel", "OK"}, l_Fired.ToArray())

            ' Return stays with a text box that accepts it.
            Dim l_Box As New TextBox With {.AcceptsReturn = True, .Multiline = True}
            l_Form.Controls.Add(l_Box)
            l_Form.ActiveControl = l_Box
            FormDriver.Raise(l_Form, "OnKeyDown", KeyDown(Keys.Return))
            ' DoEvents runs any click still queued, so the count of 3 proves that Return went to
            ' the text box and not to the OK button.
            Application.DoEvents()
            Assert.Equal(3, l_Fired.Count)
        End Using
    End Sub

    ''' <summary>
    ''' A dialog whose page never validates, used to show that OK cannot close it.
    ''' </summary>
    Private Class RefusingDialog
        Inherits RALVONOAutoLayoutDialog
        Public Sub New()
            MyBase.New("Refusing", 400, 300)
        End Sub
        Public Overrides Function ValidatePage() As Boolean
            Return False
        End Function
    End Class

    <Fact>
    Public Sub AutoLayoutDialog_ClosesOnlyOnAValidPage()
        Using l_Dialog As New RefusingDialog()
            l_Dialog.Show()
            ' The handlers are called directly; with ValidatePage false, OK must leave
            ' DialogResult at None and the dialog open.
            l_Dialog.OKButtonClick(Nothing, EventArgs.Empty)
            Assert.Equal(DialogResult.None, l_Dialog.DialogResult)
            Assert.True(l_Dialog.Visible)
            ' Cancel does not depend on validation and sets DialogResult to Cancel.
            l_Dialog.CancelButtonClick(Nothing, EventArgs.Empty)
            Assert.Equal(DialogResult.Cancel, l_Dialog.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub RoundedArea_ShowsAnErrorThenAFadingMessageAndTheErrorComesBack()
        Using l_Area As New RoundedArea()
            Dim l_Message As Label = FormDriver.Find(Of Label)(l_Area, "lblMessage")
            ' The fade timer's tick handler is reached by reflection and called by hand, so each
            ' fade step runs at once instead of waiting for a real timer.
            Dim l_Tick = GetType(RoundedArea).GetMethod("UpdateFadeTimer_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            l_Area.Caption = "Task"
            Assert.Equal("Task", l_Area.Caption)

            l_Area.SetErrorMessage("Value missing")
            Assert.Equal("Value missing", l_Message.Text)
            ' An error message is shown in opaque pure red.
            Assert.Equal(Color.FromArgb(255, 0, 0), l_Message.ForeColor)

            l_Area.SetFadeMessage("Saved")
            Assert.Equal("Saved", l_Message.Text)
            For l_Step As Integer = 1 To 14
                l_Tick.Invoke(l_Area, {Nothing, EventArgs.Empty})
            Next
            ' After 14 ticks the fade message is drawn with alpha 64, and the 15th tick ends the
            ' fade and brings back the error message set before it.
            Assert.Equal(64, l_Message.ForeColor.A)
            l_Tick.Invoke(l_Area, {Nothing, EventArgs.Empty})
            Assert.Equal("Value missing", l_Message.Text)

            ' An error set while a fade runs fades in red.
            l_Area.SetFadeMessage("Saved")
            l_Area.SetErrorMessage("Value missing")
            For l_Step As Integer = 1 To 12
                l_Tick.Invoke(l_Area, {Nothing, EventArgs.Empty})
            Next
            ' An error set during a fade takes over the label, but the fade goes on, so after 12
            ' ticks the red is partly transparent, with alpha 191.
            Assert.Equal(Color.FromArgb(191, 255, 0, 0), l_Message.ForeColor)

            l_Area.ClearMessages()
            ' Clearing all messages hides the whole message panel, not only the label text.
            Assert.False(FormDriver.Find(Of Panel)(l_Area, "pnlMessage").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ControlGraphics_RoundsCornersWithinTheRectangle()
        Dim l_Rectangle As New Rectangle(10, 20, 100, 40)
        ' The same 100 by 40 rectangle is built with radius 0 and with radius 8, and both paths
        ' must keep exactly the rectangle's bounds.
        Using l_Plain = ControlGraphics.CreateRoundRectGraphicsPath(l_Rectangle, 0), l_Round = ControlGraphics.CreateRoundRectGraphicsPath(l_Rectangle, 8)
            Assert.Equal(New RectangleF(10, 20, 100, 40), l_Plain.GetBounds())
            Assert.Equal(New RectangleF(10, 20, 100, 40), l_Round.GetBounds())
            Assert.True(l_Plain.IsVisible(11, 21))
            ' The point (11, 21) lies one pixel in from the top left corner: it is inside the
            ' plain path but cut off by the 8 px rounded corner, while the centre (60, 40) stays
            ' inside.
            Assert.False(l_Round.IsVisible(11, 21))
            Assert.True(l_Round.IsVisible(60, 40))
        End Using
    End Sub

#End Region

#Region "J27 buttons"

    <Fact>
    Public Sub StickyButton_TogglesOrActsAsARadioGroup()
        ' In the Checked style each press toggles the button and raises OnChecked or OnUnchecked
        ' to match.
        Dim l_Button As New RALVONOStickyButton With {.ButtonStyle = RALVONOStickyButton.enmButtonStyle.Checked}
        Dim l_Events As New List(Of String)
        AddHandler l_Button.OnChecked, Sub() l_Events.Add("checked")
        AddHandler l_Button.OnUnchecked, Sub() l_Events.Add("unchecked")
        Dim l_Press As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)

        FormDriver.Raise(l_Button, "OnMouseDown", l_Press)
        FormDriver.Raise(l_Button, "OnMouseDown", l_Press)
        Assert.Equal(New String() {"checked", "unchecked"}, l_Events.ToArray())

        Dim l_Group As New Panel()
        ' Buttons made in code, with no names.
        Dim l_First As New RALVONOStickyButton(), l_Second As New RALVONOStickyButton()
        ' With the default style, buttons that share a parent act as one radio group: pressing the
        ' checked button again leaves it checked, and pressing another button unchecks it.
        l_Group.Controls.AddRange({l_First, l_Second})
        FormDriver.Raise(l_First, "OnMouseDown", l_Press)
        FormDriver.Raise(l_First, "OnMouseDown", l_Press)
        Assert.True(l_First.Checked)
        FormDriver.Raise(l_Second, "OnMouseDown", l_Press)
        Assert.True(l_Second.Checked)
        Assert.False(l_First.Checked)
    End Sub

    <Fact>
    Public Sub NavButton_SelectsOnPressAndShowsItsImages()
        Using l_Normal As New Bitmap(4, 4), l_Rollover As New Bitmap(4, 4), l_Selected As New Bitmap(4, 4), l_Nav As New RALVONONavButton()
            Dim l_Picture As PictureBox = FormDriver.Find(Of PictureBox)(l_Nav, "pbButton")
            Dim l_SelectedID As Integer = -1
            AddHandler l_Nav.OnSelect, Sub(i_ID) l_SelectedID = i_ID
            ' The ID 7 given here is the value that OnSelect later passes out, and the normal
            ' image shows first.
            l_Nav.InitializeControl(7, "Tasks", l_Normal, l_Rollover, l_Selected)
            Assert.Equal("Tasks", l_Nav.Caption)
            Assert.Same(l_Normal, l_Picture.Image)

            ' Events are raised on the inner picture box because it is the part that takes the
            ' mouse; a press selects at once and shows the selected image.
            FormDriver.Raise(l_Picture, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
            Assert.Equal(7, l_SelectedID)
            Assert.Same(l_Selected, l_Picture.Image)
            FormDriver.Raise(l_Picture, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
            ' On release the rollover image shows, since the pointer is taken to be still over the
            ' button.
            Assert.Same(l_Rollover, l_Picture.Image)

            l_Nav.Selected = True
            Assert.Same(l_Selected, l_Picture.Image)
            l_Nav.Hide()
            ' Hide also clears WantsToBeVisible, so the control records that it was hidden on
            ' purpose.
            Assert.False(l_Nav.WantsToBeVisible)
        End Using
    End Sub

#End Region

#Region "J28 input controls with change tracking"

    <Fact>
    Public Sub ChangedManagement_SeesAnEditAndResetClearsIt()
        Dim l_Screen As New RALVONOPanel(), l_Group As New RALVONOPanel()
        Dim l_Box As New RALVONOTextBox()
        Dim l_Check As New RALVONOCheckBox()
        l_Group.Controls.Add(l_Box)
        l_Screen.Controls.Add(l_Group)
        l_Screen.Controls.Add(l_Check)

        ' The flags are reset first so that only the edits below count; the text box sits inside a
        ' nested panel, so the screen's HasChanged must look through child panels.
        ControlChangedManagement.ResetChangedFlags(l_Screen)
        Assert.False(l_Screen.HasChanged)
        l_Box.Text = "edited"
        Assert.True(l_Screen.HasChanged)
        ' Leaving the group out of the checking hides the change in its text box, even though the
        ' text was really edited.
        l_Group.IncludeInChangedChecking = False
        Assert.False(l_Screen.HasChanged)

        l_Group.IncludeInChangedChecking = True
        ControlChangedManagement.ResetChangedFlags(l_Screen)
        Assert.False(l_Screen.HasChanged)
        l_Check.DoClick()
        Assert.True(l_Check.Checked)
        ' The checked box sits straight on the screen, so the group's text box, unchanged since
        ' the reset, plays no part in this result.
        Assert.True(ControlChangedManagement.CalculateHasChanged(l_Screen, True, False))

        ' A control left out of the checking reports no change of its own.
        Dim l_Label As New RALVONOImageLabel()
        l_Label.HasChanged = True
        CType(l_Label, IControlChanged).IncludeInChangedChecking = False
        ' Exclusion overrides a flag that is set: HasChanged reads False while
        ' IncludeInChangedChecking is False.
        Assert.False(l_Label.HasChanged)
    End Sub

    <Fact>
    Public Sub ListView_SortsByTheClickedColumnByItsType()
        Using l_Form As New Form(), l_List As New RALVONOListView()
            l_List.View = View.Details
            l_List.UseRALVONOCustomSorting = True
            l_List.Columns.Add(New RALVONOColumnHeader("Name", 100, HorizontalAlignment.Left, RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtString, RALVONOColumnHeader.enmRALVONOListViewColumnWidthBehaviour.cwbProportional))
            ' Size is a number column, so it sorts 9 before 10 and 100, where a string sort would
            ' not.
            l_List.Columns.Add(New RALVONOColumnHeader("Size", 100, HorizontalAlignment.Right, RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtNumber, RALVONOColumnHeader.enmRALVONOListViewColumnWidthBehaviour.cwbFixed))
            ' "d" has no size: the missing cell sorts as empty.
            For Each l_Row As String() In {New String() {"b", "10"}, New String() {"a", "100"}, New String() {"c", "9"}, New String() {"d"}}
                l_List.Items.Add(New ListViewItem(l_Row))
            Next
            l_Form.Controls.Add(l_List)
            l_Form.Show()
            Assert.Equal(2, CType(l_List, ListView).Columns.Count)
            ' The proportional column takes the width that the fixed one leaves.
            Assert.True(FormDriver.WaitFor(Function() l_List.Columns(0).Width = l_List.ClientRectangle.Width - 2 - 100))

            Dim l_Order As Func(Of String) = Function() String.Join(",", l_List.Items.Cast(Of ListViewItem)().Select(Function(i_Item) i_Item.Text))
            FormDriver.Raise(l_List, "OnColumnClick", New ColumnClickEventArgs(1))
            ' The first click sorts Size in ascending order, with the empty cell first: empty, 9,
            ' 10, 100 gives d,c,b,a.
            Assert.Equal("d,c,b,a", l_Order())
            FormDriver.Raise(l_List, "OnColumnClick", New ColumnClickEventArgs(1))
            ' A second click on the same column reverses the order.
            Assert.Equal("a,b,c,d", l_Order())
            FormDriver.Raise(l_List, "OnColumnClick", New ColumnClickEventArgs(0))
            ' Clicking another column starts that column ascending, here a,b,c,d by name.
            Assert.Equal("a,b,c,d", l_Order())
        End Using

        ' Proportional columns that are all zero wide share the width.
        Using l_Form As New Form(), l_List As New RALVONOListView()
            l_List.View = View.Details
            For Each l_Name As String In {"A", "B"}
                l_List.Columns.Add(New RALVONOColumnHeader(l_Name, 0, HorizontalAlignment.Left, RALVONOColumnHeader.enmRALVONOListViewColumnValueType.cvtString, RALVONOColumnHeader.enmRALVONOListViewColumnWidthBehaviour.cwbProportional))
            Next
            l_Form.Controls.Add(l_List)
            l_Form.Show()
            ' Two proportional columns made zero wide must each get a positive width, within one
            ' pixel of each other, as the remainder may be odd.
            Assert.True(FormDriver.WaitFor(Function() l_List.Columns(0).Width > 0 AndAlso Math.Abs(l_List.Columns(0).Width - l_List.Columns(1).Width) <= 1))
        End Using
    End Sub

    <Fact>
    Public Sub TreeView_KeepsTheMultiSelectionGivenBack()
        Using l_Tree As New RALVONOTreeView()
            l_Tree.Nodes.AddRange({New TreeNode("a"), New TreeNode("b")})
            ' The list returned by the getter is changed and then assigned back; both nodes must
            ' stay selected after that round trip.
            l_Tree.SelectedNodes = New List(Of TreeNode) From {l_Tree.Nodes(0)}
            Dim l_Selection As List(Of TreeNode) = l_Tree.SelectedNodes
            l_Selection.Add(l_Tree.Nodes(1))
            l_Tree.SelectedNodes = l_Selection
            Assert.Equal(2, l_Tree.SelectedNodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ProgressBar_AnEmptyRangeShowsNoBar()
        Using l_Bar As New RALVONOProgressBar(), l_Bitmap As New Bitmap(150, 24)
            l_Bar.Size = l_Bitmap.Size
            ' A Maximum of 0 gives an empty range: the value 5 must come back as 0, and drawing
            ' must still finish without an exception.
            l_Bar.Maximum = 0
            l_Bar.Value = 5
            l_Bar.DrawToBitmap(l_Bitmap, New Rectangle(Point.Empty, l_Bitmap.Size))
            Assert.Equal(0, l_Bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ComboBox_TracksChangesAndGoesReadOnly()
        Using l_Form As New Form(), l_Combo As New RALVONOComboBox()
            l_Combo.Items.AddRange(New Object() {"one", "two"})
            l_Form.Controls.Add(l_Combo)
            l_Form.Show()
            ' Choosing an item after the form is shown must mark the combo box as changed.
            l_Combo.SelectedIndex = 1
            Assert.True(l_Combo.HasChanged)
            l_Combo.SetReadOnly(True)
            ' Read-only mode shows itself by the ControlLight background.
            Assert.Equal(SystemColors.ControlLight, l_Combo.BackColor)
        End Using
    End Sub

#End Region

#Region "J29 base control"

    ''' <summary>
    ''' A screen whose closing can be refused by the test as well as by the base class rules.
    ''' </summary>
    Private Class Screen
        Inherits RALVONOBaseControl
        Public Closable As Boolean = True
        Public Overrides Function CanClose() As Boolean
            Return Closable AndAlso MyBase.CanClose()
        End Function
    End Class

    <Fact>
    Public Sub BaseControl_ShowsAndHidesAChildScreen()
        Using l_Form As New Form()
            Dim l_Main As New Screen(), l_Child As New Screen With {.Closable = False}
            l_Form.Controls.Add(l_Main)
            l_Form.Show()

            ' The child is placed into the main screen's parent, the form, as a sibling of the
            ' main screen, and it starts hidden; a hidden child does not block closing, even one
            ' that refuses.
            l_Main.AddChildControlAndSetParent(l_Child)
            Assert.Same(l_Form, l_Child.Parent)
            Assert.False(l_Child.Visible)
            Assert.True(l_Main.CanClose())

            l_Main.ShowChildControl(l_Child)
            Assert.True(l_Child.Visible)
            ' While the child shows, the main screen is disabled and its CanClose takes the
            ' child's refusal.
            Assert.False(l_Main.Enabled)
            Assert.False(l_Main.CanClose())

            ' Hiding the child enables the main screen again and lets it close.
            l_Main.HideChildControl(l_Child, l_Form)
            Assert.False(l_Child.Visible)
            Assert.True(l_Main.Enabled)
            Assert.True(l_Main.CanClose())
        End Using
    End Sub

#End Region

#Region "J30 auto-layout kit"

    <Fact>
    Public Sub CheckBoxPanel_RaisesChangedAndLaysOutItsLabel()
        Dim l_Panel As New RALVONOAutoLayoutLeftCheckBoxPanel(300, "Show results", True)
        Dim l_Changed As Integer = 0
        AddHandler l_Panel.Changed, Sub(i_Sender, i_Args) l_Changed += 1
        ' A click anywhere on the panel toggles its check box and raises Changed once.
        FormDriver.Raise(l_Panel, "OnClick", EventArgs.Empty)
        Assert.Equal(1, l_Changed)
        Assert.True(l_Panel.CheckBox.Checked)

        l_Panel.LayoutControl()
        ' After layout the label takes the panel width less 32 px and the error marker's width.
        Assert.Equal(300 - 32 - ErrorMarkerWidth, l_Panel.Label.Width)

        ' A right-aligned box sits 3 px right of its label and ends at the panel's right edge.
        Dim l_Right As New RALVONOAutoLayoutRightCheckBoxPanel(300, RALVONOAutoLayoutRightCheckBoxPanel.Align.Right, 100, "Show results", False)
        Assert.Equal(l_Right.Label.Right + 3, l_Right.CheckBox.Left)
        Assert.Equal(300, l_Right.CheckBox.Right)
    End Sub

    <Fact>
    Public Sub RadioButtonPanels_AClickOnARowUnchecksItsSiblings()
        Dim l_Parent As New Panel()
        Dim l_First As New RALVONOAutoLayoutRadioButtonPanel(300, "First"), l_Second As New RALVONOAutoLayoutRadioButtonPanel(300, "Second")
        l_Parent.Controls.AddRange({l_First, l_Second})
        Dim l_Changed As Integer = 0
        AddHandler l_Second.Changed, Sub(i_Sender, i_Args) l_Changed += 1

        ' The second click lands on the label, not the panel, and must still select that row.
        FormDriver.Raise(l_First, "OnClick", EventArgs.Empty)
        FormDriver.Raise(l_Second.Label, "OnClick", EventArgs.Empty)
        Assert.True(l_Second.RadioButton.Checked)
        Assert.False(l_First.RadioButton.Checked)
        ' Only the second panel's Changed is counted, and it fires once, for its own selection.
        Assert.Equal(1, l_Changed)
    End Sub

    <Fact>
    Public Sub ButtonPanel_LaysOutItsButtonsByAlignment()
        ' Buttons are 112 wide and 40 high, with the row centred in the panel.
        Dim l_Panel As New RALVONOAutoLayoutHorizontalButtonPanel(112, 40, RALVONOAutoLayoutHorizontalButtonPanel.Align.Center)
        Dim l_OK As RALVONORoundedButton = l_Panel.AddButton("OK", Keys.None, True, False)
        Dim l_Cancel As RALVONORoundedButton = l_Panel.AddButton("Cancel", Keys.None, False, True)
        l_Panel.Width = 400
        l_Panel.Height = 40
        l_Panel.LayoutControl()
        ' Two buttons and the 8 px gap between them make a row of 112 + 8 + 112 = 232 px; centred
        ' in 400 px it starts at (400 - 232) / 2 = 84, and Cancel starts at 84 + 120 = 204.
        Assert.Equal(New Integer() {84, 204}, New Integer() {l_OK.Left, l_Cancel.Left})
        Assert.Equal(40, l_Cancel.Height)
        ' The preferred width is that same 232 px row, without the free space on either side.
        Assert.Equal(232, l_Panel.GetPreferredWidth())
    End Sub

#End Region

End Class
