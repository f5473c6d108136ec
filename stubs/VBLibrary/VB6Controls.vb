' Replacement for the VB6 compatibility runtime (VBLibrary): the VB6 controls of the forms, each a
' Windows Forms control with the VB6 members and events that the program uses.

Imports System.ComponentModel
Imports System.Drawing

Namespace VBLibrary

    ''' <summary>VB6 Label.</summary>
    Public Class VB6Label
        Inherits Label

        Private _backStyle As VB6BackStyleConstants = CType(1, VB6BackStyleConstants)
        Private _alignment As VBRUN.AlignmentConstants = CType(0, VBRUN.AlignmentConstants)
        Private _appearance As VB6AppearanceConstants = CType(1, VB6AppearanceConstants)
        Private _opaqueBackColor As Color

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ''' <summary>0 transparent, 1 opaque.</summary>
        Public Property BackStyle As VB6BackStyleConstants
            Get
                Return _backStyle
            End Get
            Set(ByVal value As VB6BackStyleConstants)
                If value = _backStyle Then Return
                _backStyle = value
                If value = VB6BackStyleConstants.Transparent Then
                    _opaqueBackColor = BackColor
                    BackColor = Color.Transparent
                Else
                    BackColor = _opaqueBackColor
                End If
            End Set
        End Property

        ''' <summary>0 left, 1 right, 2 centre (the text stays at the top, as in VB6).</summary>
        Public Property Alignment As VBRUN.AlignmentConstants
            Get
                Return _alignment
            End Get
            Set(ByVal value As VBRUN.AlignmentConstants)
                _alignment = value
                Select Case CInt(value)
                    Case 0 : TextAlign = ContentAlignment.TopLeft
                    Case 1 : TextAlign = ContentAlignment.TopRight
                    Case 2 : TextAlign = ContentAlignment.TopCenter
                    Case Else : Err.Raise(380)
                End Select
            End Set
        End Property

        ''' <summary>Flat (0) or 3-D (1); kept only (a label without border looks the same).</summary>
        Public Property Appearance As VB6AppearanceConstants
            Get
                Return _appearance
            End Get
            Set(ByVal value As VB6AppearanceConstants)
                _appearance = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' VB6 TextBox: Change is raised on every change of the text (by the user or by code);
    ''' KeyPress passes the key as KeyAscii, and setting it to 0 drops the key.
    ''' </summary>
    Public Class VB6TextBox
        Inherits TextBox

        Public Event Change()

        Public Shadows Event KeyPress(ByRef KeyAscii As Short)

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not VB6Form.DesignerIsRunning(Me) Then RaiseEvent Change()
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            Dim code As Integer = AscW(e.KeyChar)
            Dim keyAscii As Short = CShort(If(code > Short.MaxValue, code - 65536, code))
            Dim original As Short = keyAscii
            RaiseEvent KeyPress(keyAscii)
            If keyAscii = 0 Then
                e.Handled = True
            ElseIf keyAscii <> original Then
                e.KeyChar = ChrW(keyAscii And &HFFFF)
            End If
            MyBase.OnKeyPress(e)
        End Sub

    End Class

    ''' <summary>
    ''' VB6 ComboBox. As in VB6, Click is raised when the selection changes, whether the user picks
    ''' an item or code sets ListIndex, and not when the control is merely clicked.
    ''' </summary>
    Public Class VB6ComboBox
        Inherits ComboBox

        Private _newIndex As Integer = -1
        Private ReadOnly _itemData As New List(Of Integer)
        Private _raisingClick As Boolean
        Private _style As VBRUN.ComboBoxConstants = CType(0, VBRUN.ComboBoxConstants)

        ''' <summary>Index of the selected item, -1 for none. Setting it raises Click when it changes.</summary>
        Public Property ListIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public ReadOnly Property ListCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>Index of the item added last by AddItem.</summary>
        Public ReadOnly Property NewIndex As Integer
            Get
                Return _newIndex
            End Get
        End Property

        ''' <summary>Text of item Index ("" outside the list, as VB6).</summary>
        Public ReadOnly Property List(ByVal Index As Integer) As String
            Get
                If Index < 0 OrElse Index >= Items.Count Then Return ""
                Return GetItemText(Items(Index))
            End Get
        End Property

        ''' <summary>The number kept with item Index.</summary>
        Public Property ItemData(ByVal Index As Integer) As Integer
            Get
                SyncItemData()
                If Index < 0 OrElse Index >= Items.Count Then Err.Raise(381)
                Return _itemData(Index)
            End Get
            Set(ByVal value As Integer)
                SyncItemData()
                If Index < 0 OrElse Index >= Items.Count Then Err.Raise(381)
                _itemData(Index) = value
            End Set
        End Property

        ''' <summary>Adds Item at the end, or before position Index when Index is 0 or more.</summary>
        Public Sub AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1)
            SyncItemData()
            If Index < 0 Then
                _newIndex = Items.Add(Item)
            Else
                If Index > Items.Count Then Err.Raise(5)
                Items.Insert(Index, Item)
                _newIndex = Index
            End If
            _itemData.Insert(_newIndex, 0)
        End Sub

        Public Sub Clear()
            Items.Clear()
            _itemData.Clear()
            _newIndex = -1
        End Sub

        ''' <summary>0 drop-down combo, 1 simple combo, 2 drop-down list.</summary>
        Public Property Style As VBRUN.ComboBoxConstants
            Get
                Return _style
            End Get
            Set(ByVal value As VBRUN.ComboBoxConstants)
                _style = value
                Select Case CInt(value)
                    Case 0 : DropDownStyle = ComboBoxStyle.DropDown
                    Case 1 : DropDownStyle = ComboBoxStyle.Simple
                    Case 2 : DropDownStyle = ComboBoxStyle.DropDownList
                    Case Else : Err.Raise(380)
                End Select
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            ' A list emptied by Items.Clear is no selection by the user.
            If Items.Count = 0 OrElse VB6Form.DesignerIsRunning(Me) Then Return
            _raisingClick = True
            Try
                OnClick(EventArgs.Empty)
            Finally
                _raisingClick = False
            End Try
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            If _raisingClick Then MyBase.OnClick(e)
        End Sub

        ' Keeps one ItemData entry per item when the list was changed through Items.
        Private Sub SyncItemData()
            While _itemData.Count < Items.Count
                _itemData.Add(0)
            End While
            While _itemData.Count > Items.Count
                _itemData.RemoveAt(_itemData.Count - 1)
            End While
        End Sub

    End Class

    ''' <summary>VB6 CommandButton.</summary>
    Public Class VB6CommandButton
        Inherits Button

        ''' <summary>Moves the focus to the button (VB6 error 5 when it cannot take it).</summary>
        Public Sub SetFocus()
            If Not CanFocus Then Err.Raise(5)
            Focus()
        End Sub

    End Class

    ''' <summary>VB6 ListBox with Style = Checkbox: Selected(i) is the check mark.</summary>
    Public Class VB6CheckedListBox
        Inherits CheckedListBox

        Private _newIndex As Integer = -1

        Public Sub AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1)
            If Index < 0 Then
                _newIndex = Items.Add(Item)
            Else
                If Index > Items.Count Then Err.Raise(5)
                Items.Insert(Index, Item)
                _newIndex = Index
            End If
        End Sub

        Public Sub Clear()
            Items.Clear()
            _newIndex = -1
        End Sub

        Public ReadOnly Property ListCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Property ListIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public ReadOnly Property NewIndex As Integer
            Get
                Return _newIndex
            End Get
        End Property

        ''' <summary>Whether item Index is checked.</summary>
        Public Property Selected(ByVal Index As Integer) As Boolean
            Get
                Return GetItemChecked(Index)
            End Get
            Set(ByVal value As Boolean)
                SetItemChecked(Index, value)
            End Set
        End Property

        ''' <summary>Number of checked items.</summary>
        Public ReadOnly Property SelCount As Integer
            Get
                Return CheckedIndices.Count
            End Get
        End Property

    End Class

    ''' <summary>VB6 ListBox.</summary>
    Public Class VB6ListBox
        Inherits ListBox

        Public Sub AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1)
            If Index < 0 Then
                Items.Add(Item)
            Else
                If Index > Items.Count Then Err.Raise(5)
                Items.Insert(Index, Item)
            End If
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

    End Class

    ''' <summary>VB6 Frame.</summary>
    Public Class VB6Frame
        Inherits GroupBox

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' VB6 PictureBox: a container that shows Picture unscaled at its top-left corner and, with
    ''' AutoSize, takes the picture's size; Align docks it to an edge of the form.
    ''' </summary>
    Public Class VB6PictureBox
        Inherits UserControl
        Implements ISupportInitialize

        Private _picture As Image
        Private _autoSize As Boolean
        Private _autoRedraw As Boolean
        Private _align As VBRUN.AlignConstants = CType(0, VBRUN.AlignConstants)
        Private _appearance As VB6AppearanceConstants = CType(1, VB6AppearanceConstants)

        Public Sub New()
            MyBase.New()
            BackgroundImageLayout = ImageLayout.None
        End Sub

        Public Property Picture As Image
            Get
                Return _picture
            End Get
            Set(ByVal value As Image)
                _picture = value
                BackgroundImage = value
                FitPicture()
            End Set
        End Property

        ''' <summary>VB6 AutoSize: the box takes the size of its picture.</summary>
        Public Shadows Property AutoSize As Boolean
            Get
                Return _autoSize
            End Get
            Set(ByVal value As Boolean)
                _autoSize = value
                FitPicture()
            End Set
        End Property

        ''' <summary>Kept only: Windows Forms repaints the control itself.</summary>
        Public Property AutoRedraw As Boolean
            Get
                Return _autoRedraw
            End Get
            Set(ByVal value As Boolean)
                _autoRedraw = value
            End Set
        End Property

        ''' <summary>0 none, 1 top, 2 bottom, 3 left, 4 right.</summary>
        Public Property Align As VBRUN.AlignConstants
            Get
                Return _align
            End Get
            Set(ByVal value As VBRUN.AlignConstants)
                _align = value
                Select Case CInt(value)
                    Case 0 : Dock = DockStyle.None
                    Case 1 : Dock = DockStyle.Top
                    Case 2 : Dock = DockStyle.Bottom
                    Case 3 : Dock = DockStyle.Left
                    Case 4 : Dock = DockStyle.Right
                    Case Else : Err.Raise(380)
                End Select
            End Set
        End Property

        ''' <summary>Flat (0) or 3-D (1); kept only (the border comes from BorderStyle).</summary>
        Public Property Appearance As VB6AppearanceConstants
            Get
                Return _appearance
            End Get
            Set(ByVal value As VB6AppearanceConstants)
                _appearance = value
            End Set
        End Property

        Private Sub FitPicture()
            If _autoSize AndAlso _picture IsNot Nothing Then ClientSize = _picture.Size
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>VB6 MaskEdBox.</summary>
    Public Class VB6MaskEdBox
        Inherits MaskedTextBox

        ''' <summary>The text without the mask's literals and prompt characters.</summary>
        Public ReadOnly Property ClipText As String
            Get
                Return MaskedTextProvider.ToString(False, False)
            End Get
        End Property

        ''' <summary>The control itself (VB6 Object property).</summary>
        Public ReadOnly Property [Object] As VB6MaskEdBox
            Get
                Return Me
            End Get
        End Property

    End Class

    ''' <summary>VB6 OptionButton: setting Value to True from code raises Click, as in VB6.</summary>
    Public Class VB6OptionButton
        Inherits RadioButton

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Public Property Value As Boolean
            Get
                Return Checked
            End Get
            Set(ByVal value As Boolean)
                Dim wasChecked As Boolean = Checked
                Checked = value
                If value AndAlso Not wasChecked AndAlso Not VB6Form.DesignerIsRunning(Me) Then OnClick(EventArgs.Empty)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' VB6 StatusBar. The designer links the StatusStrip that shows the panels; Panels(i) is the
    ''' strip's i-th item, counting from 1.
    ''' </summary>
    Public Class VB6StatusBar
        Inherits Control
        Implements ISupportInitialize

        Private _simpleText As String = ""

        Public Property StatusStrip As StatusStrip

        Public ReadOnly Property Panels As VB6StatusBarPanels
            Get
                Return New VB6StatusBarPanels(Me)
            End Get
        End Property

        ''' <summary>Kept only: the panels are always shown.</summary>
        Public Property SimpleText As String
            Get
                Return _simpleText
            End Get
            Set(ByVal value As String)
                _simpleText = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>The panels of a VB6StatusBar, numbered from 1.</summary>
    Public Class VB6StatusBarPanels

        Private ReadOnly _bar As VB6StatusBar

        Friend Sub New(ByVal bar As VB6StatusBar)
            _bar = bar
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As ToolStripItem
            Get
                Return _bar.StatusStrip.Items(Index - 1)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' VB6 SSTab. Tab is the current tab; Click(PreviousTab) is raised when the tab changes, by the
    ''' user or by code.
    ''' </summary>
    Public Class VB6SSTab
        Inherits TabControl
        Implements ISupportInitialize

        Public Shadows Event Click(ByRef PreviousTab As Short)

        Private _currentTab As Integer

        Public Property Tab As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _currentTab = SelectedIndex
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim previous As Short = CShort(_currentTab)
            _currentTab = SelectedIndex
            If Not VB6Form.DesignerIsRunning(Me) Then RaiseEvent Click(previous)
        End Sub

    End Class

    ''' <summary>VB6 menu bar.</summary>
    Public Class VB6MainMenu
        Inherits MenuStrip
    End Class

    ''' <summary>VB6 menu item.</summary>
    Public Class VB6Menu
        Inherits ToolStripMenuItem
    End Class

End Namespace
