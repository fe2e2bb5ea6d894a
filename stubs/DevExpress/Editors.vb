' Stand-in for DevExpress.XtraEditors (.Controls, .Mask, .Repository), written from the calls in
' BRILETEC and Upgrader. Each editor is a WinForms control wrapping one standard control;
' its value is EditValue, which designers bind with Binding("EditValue", source, "Property", True).

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace XtraEditors
    ''' <summary>
    ''' Base of the editors. Setting EditValue (from code, from the binding or from the user) raises
    ''' EditValueChanging, which may cancel, then stores the value, shows it, raises EditValueChanged
    ''' and writes it to the bound property when that holds another value.
    ''' </summary>
    Public MustInherit Class BaseEdit
        Inherits Control

        Public Event EditValueChanging As ChangingEventHandler
        Public Event EditValueChanged As EventHandler

        Private _value As Object
        Private _showing As Boolean
        Protected ReadOnly Inner As Control

        Protected Sub New(properties As RepositoryItem)
            Me.Repository = properties
            Inner = CreateInner()
            Inner.Dock = DockStyle.Fill
            Controls.Add(Inner)
            Size = New Size(100, 20)
            AddHandler properties.Changed, Sub() ShowValue()
            AddHandler DataBindings.CollectionChanged, Sub() HookBoundItem()
        End Sub

        Friend ReadOnly Property Repository As RepositoryItem

        Public Property MenuManager As Object
        ''' <summary>
        ''' MenuManager and StyleController are only stored in this stub and change nothing, unlike
        ''' DevExpress, where a style controller applies its appearance and border settings to the
        ''' editors linked to it.
        ''' </summary>
        Public Property StyleController As Object

        <Bindable(True)>
        Public Property EditValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If TypeOf value Is DBNull Then value = Nothing
                If Object.Equals(_value, value) Then Return
                Dim e As New ChangingEventArgs(_value, value)
                RaiseEvent EditValueChanging(Me, e)
                If e.Cancel Then
                    ShowValue()
                    Return
                End If
                _value = value
                ShowValue()
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
                WriteToBinding()
            End Set
        End Property

        ''' <summary>Makes the standard control that shows and edits the value.</summary>
        Protected MustOverride Function CreateInner() As Control

        ''' <summary>Puts the value into the inner control.</summary>
        Protected MustOverride Sub ShowValueCore(value As Object)

        Protected Sub ShowValue()
            _showing = True
            Try
                ShowValueCore(_value)
            Finally
                _showing = False
            End Try
        End Sub

        ''' <summary>Called by the inner control's change event with the value the user entered.</summary>
        Protected Sub UserChanged(value As Object)
            If Not _showing Then EditValue = value
        End Sub

        Private _manager As BindingManagerBase
        Private _item As INotifyPropertyChanged

        Private Function EditValueBinding() As Binding
            Return DataBindings.Cast(Of Binding)().FirstOrDefault(Function(b) b.PropertyName = "EditValue")
        End Function

        Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
            MyBase.OnBindingContextChanged(e)
            HookBoundItem()
        End Sub

        ''' <summary>
        ''' Follows the bound item's PropertyChanged, so a change made to the item in code is read back
        ''' into EditValue; the current item is followed through the binding manager.
        ''' </summary>
        Private Sub HookBoundItem()
            Dim b = EditValueBinding()
            Dim bm = If(b Is Nothing, Nothing, b.BindingManagerBase)
            If bm IsNot _manager Then
                If _manager IsNot Nothing Then RemoveHandler _manager.CurrentChanged, AddressOf BoundCurrentChanged
                _manager = bm
                If bm IsNot Nothing Then AddHandler bm.CurrentChanged, AddressOf BoundCurrentChanged
            End If
            Dim cur = If(bm IsNot Nothing AndAlso bm.Count > 0 AndAlso bm.Position >= 0, TryCast(bm.Current, INotifyPropertyChanged), Nothing)
            If cur IsNot _item Then
                If _item IsNot Nothing Then RemoveHandler _item.PropertyChanged, AddressOf BoundPropertyChanged
                _item = cur
                If cur IsNot Nothing Then AddHandler cur.PropertyChanged, AddressOf BoundPropertyChanged
            End If
        End Sub

        Private Sub BoundCurrentChanged(sender As Object, e As EventArgs)
            HookBoundItem()
        End Sub

        Private Sub BoundPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim b = EditValueBinding()
            If b Is Nothing Then Return
            If String.IsNullOrEmpty(e.PropertyName) OrElse e.PropertyName = b.BindingMemberInfo.BindingField Then b.ReadValue()
        End Sub

        ''' <summary>Writes EditValue into the current item of each EditValue binding, converted.</summary>
        Private Sub WriteToBinding()
            For Each b As Binding In DataBindings
                If b.PropertyName <> "EditValue" Then Continue For
                Dim bm = b.BindingManagerBase
                If bm Is Nothing OrElse bm.Count = 0 OrElse bm.Position < 0 Then Continue For
                Dim pd = bm.GetItemProperties().Find(b.BindingMemberInfo.BindingField, True)
                If pd Is Nothing OrElse pd.IsReadOnly Then Continue For
                Dim item = bm.Current
                Dim v As Object
                Try
                    v = ConvertTo(_value, pd.PropertyType)
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    Continue For
                End Try
                If Not Object.Equals(pd.GetValue(item), v) Then pd.SetValue(item, v)
            Next
        End Sub

        Friend Shared Function ConvertTo(value As Object, t As Type) As Object
            Dim u = If(Nullable.GetUnderlyingType(t), t)
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso u IsNot GetType(String)) Then
                If t.IsValueType AndAlso Nullable.GetUnderlyingType(t) Is Nothing Then Return Activator.CreateInstance(t)
                Return Nothing
            End If
            If u.IsInstanceOfType(value) Then Return value
            If u.IsEnum Then
                If TypeOf value Is String Then Return [Enum].Parse(u, CStr(value))
                Return [Enum].ToObject(u, value)
            End If
            If u Is GetType(String) Then Return value.ToString()
            Return Convert.ChangeType(value, u)
        End Function
    End Class

    Public Class TextEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemTextEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return DirectCast(Repository, RepositoryItemTextEdit)
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return Inner.Text
            End Get
            Set(value As String)
                EditValue = value
            End Set
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim tb As New TextBox()
            AddHandler tb.TextChanged, Sub() UserChanged(tb.Text)
            Return tb
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim tb = DirectCast(Inner, TextBox)
            tb.ReadOnly = Properties.ReadOnly
            ' A null value shows here as an empty box, and Properties.NullText is never used,
            ' unlike DevExpress, where a TextEdit with a null EditValue displays its NullText.
            If value Is Nothing Then tb.Text = "" Else tb.Text = Properties.DisplayFormat.Format(value)
        End Sub
    End Class

    ''' <summary>A date picker; EditValue is a Date, or Nothing before one is chosen.</summary>
    Public Class DateEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemDateEdit())
        End Sub

        Friend Sub New(properties As RepositoryItemDateEdit)
            MyBase.New(properties)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return DirectCast(Repository, RepositoryItemDateEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim p As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
            AddHandler p.ValueChanged, Sub() UserChanged(NewValue(p.Value))
            Return p
        End Function

        ''' <summary>The picker changes only the date; the time of the old value is kept.</summary>
        Protected Overridable Function NewValue(picked As Date) As Object
            If TypeOf EditValue Is Date Then Return picked.Date + CDate(EditValue).TimeOfDay
            Return picked.Date
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim p = DirectCast(Inner, DateTimePicker)
            ' When the value is null or outside the picker's range, the picker keeps showing its
            ' previous date, unlike DevExpress DateEdit, which shows empty text (or its NullText)
            ' for a null EditValue.
            If TypeOf value Is Date AndAlso CDate(value) >= p.MinDate AndAlso CDate(value) <= p.MaxDate Then p.Value = CDate(value)
        End Sub
    End Class

    ''' <summary>A time picker; EditValue is a Date whose time of day is edited.</summary>
    Public Class TimeEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemTimeEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTimeEdit
            Get
                Return DirectCast(Repository, RepositoryItemTimeEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim p As New DateTimePicker() With {.Format = DateTimePickerFormat.Time, .ShowUpDown = True}
            AddHandler p.ValueChanged, Sub()
                                           Dim d = If(TypeOf EditValue Is Date, CDate(EditValue).Date, p.Value.Date)
                                           UserChanged(d + p.Value.TimeOfDay)
                                       End Sub
            Return p
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim p = DirectCast(Inner, DateTimePicker)
            If TypeOf value Is Date AndAlso CDate(value) >= p.MinDate AndAlso CDate(value) <= p.MaxDate Then p.Value = CDate(value)
        End Sub
    End Class

    ''' <summary>A number box; EditValue is a Decimal kept within MinValue and MaxValue when they are set.</summary>
    Public Class SpinEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemSpinEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit
            Get
                Return DirectCast(Repository, RepositoryItemSpinEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim n As New NumericUpDown() With {.Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
            AddHandler n.ValueChanged, Sub() UserChanged(n.Value)
            Return n
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim n = DirectCast(Inner, NumericUpDown)
            Dim p = Properties
            Dim ranged = p.MinValue <> 0 OrElse p.MaxValue <> 0
            n.Minimum = If(ranged, p.MinValue, Decimal.MinValue)
            n.Maximum = If(ranged, p.MaxValue, Decimal.MaxValue)
            n.Increment = If(p.Increment = 0, 1D, p.Increment)
            ' A mask such as "N0" (or "0###") fixes the decimals; otherwise float values get two.
            Dim m = p.Mask.EditMask
            Dim places As Integer
            If m.Length > 1 AndAlso "Nn".Contains(m(0)) AndAlso Integer.TryParse(m.Substring(1), places) Then
                n.DecimalPlaces = places
                n.ThousandsSeparator = True
            Else
                n.DecimalPlaces = If(m = "" AndAlso p.IsFloatValue, 2, 0)
            End If
            n.ReadOnly = p.ReadOnly
            If value IsNot Nothing Then
                Dim d As Decimal
                If Decimal.TryParse(Convert.ToString(value), d) Then n.Value = Math.Min(Math.Max(d, n.Minimum), n.Maximum)
            End If
        End Sub
    End Class

    ''' <summary>A check box; EditValue is a Boolean.</summary>
    Public Class CheckEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemCheckEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return DirectCast(Repository, RepositoryItemCheckEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim c As New CheckBox()
            AddHandler c.CheckedChanged, Sub() UserChanged(c.Checked)
            Return c
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim c = DirectCast(Inner, CheckBox)
            c.Text = Properties.Caption
            c.Checked = value IsNot Nothing AndAlso Convert.ToBoolean(value)
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down list of the rows of Properties.DataSource, shown by DisplayMember; EditValue is the
    ''' chosen row's ValueMember value, or the row itself when ValueMember is empty.
    ''' </summary>
    Public Class LookUpEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemLookUpEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemLookUpEdit
            Get
                Return DirectCast(Repository, RepositoryItemLookUpEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim cb As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
            AddHandler cb.SelectedIndexChanged, Sub()
                                                    Dim rows = Properties.Rows()
                                                    If cb.SelectedIndex >= 0 AndAlso cb.SelectedIndex < rows.Count Then UserChanged(Properties.ValueOf(rows(cb.SelectedIndex)))
                                                End Sub
            Return cb
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim cb = DirectCast(Inner, ComboBox)
            Dim rows = Properties.Rows()
            Dim texts = rows.Cast(Of Object)().Select(Function(r) Properties.TextOf(r)).ToArray()
            If Not texts.SequenceEqual(cb.Items.Cast(Of String)()) Then
                cb.Items.Clear()
                cb.Items.AddRange(texts)
            End If
            Dim sel = -1
            For i = 0 To rows.Count - 1
                If value IsNot Nothing AndAlso Object.Equals(Properties.ValueOf(rows(i)), value) Then
                    sel = i
                    Exit For
                End If
            Next
            cb.DropDownHeight = Math.Max(1, Properties.DropDownRows) * cb.ItemHeight + 2
            If cb.SelectedIndex <> sel Then cb.SelectedIndex = sel
        End Sub
    End Class

    ''' <summary>
    ''' A list of check boxes for the rows of Properties.DataSource; EditValue is the checked rows'
    ''' ValueMember values joined by ", " (for example "1, 3").
    ''' </summary>
    Public Class CheckedComboBoxEdit
        Inherits BaseEdit

        Public Sub New()
            MyBase.New(New RepositoryItemCheckedComboBoxEdit())
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckedComboBoxEdit
            Get
                Return DirectCast(Repository, RepositoryItemCheckedComboBoxEdit)
            End Get
        End Property

        Protected Overrides Function CreateInner() As Control
            Dim cl As New CheckedListBox() With {.CheckOnClick = True}
            AddHandler cl.ItemCheck, Sub(s, e)
                                         Dim rows = Properties.Rows()
                                         Dim vals As New List(Of String)
                                         For i = 0 To Math.Min(rows.Count, cl.Items.Count) - 1
                                             Dim isOn = If(i = e.Index, e.NewValue = CheckState.Checked, cl.GetItemChecked(i))
                                             If isOn Then vals.Add(Convert.ToString(Properties.ValueOf(rows(i))))
                                         Next
                                         UserChanged(If(vals.Count = 0, Nothing, String.Join(", ", vals)))
                                     End Sub
            Return cl
        End Function

        Protected Overrides Sub ShowValueCore(value As Object)
            Dim cl = DirectCast(Inner, CheckedListBox)
            Dim rows = Properties.Rows()
            Dim chosen = If(value Is Nothing, New String() {}, value.ToString().Split(","c).Select(Function(x) x.Trim()).ToArray())
            Dim texts = rows.Cast(Of Object)().Select(Function(r) Properties.TextOf(r)).ToArray()
            If Not texts.SequenceEqual(cl.Items.Cast(Of String)()) Then
                cl.Items.Clear()
                cl.Items.AddRange(texts)
            End If
            For i = 0 To rows.Count - 1
                Dim isOn = chosen.Contains(Convert.ToString(Properties.ValueOf(rows(i))))
                If cl.GetItemChecked(i) <> isOn Then cl.SetItemChecked(i, isOn)
            Next
        End Sub
    End Class

    Public Class SidePanel
        Inherits Panel
    End Class
End Namespace

Namespace XtraEditors.Controls
    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Enum EditValueChangedFiringMode
        [Default]
        Buffered
    End Enum

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Friend ReadOnly Property Kind As ButtonPredefines
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Public Sub AddRange(buttons As EditorButton())
            For Each b In buttons
                Add(b)
            Next
        End Sub
    End Class

    Public Delegate Sub ChangingEventHandler(sender As Object, e As ChangingEventArgs)

    ''' <summary>Raised before EditValue changes; setting Cancel keeps the old value.</summary>
    Public Class ChangingEventArgs
        Inherits CancelEventArgs

        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub

        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
    End Class

    Public Class LookUpColumnInfo
        Public Sub New(fieldName As String, caption As String)
            Me.FieldName = fieldName
            Me.Caption = caption
        End Sub

        ''' <summary>
        ''' This stub drops the width, format, visibility and alignment arguments, and the drop-down
        ''' never shows these columns, unlike DevExpress, where LookUpColumnInfo sets those traits
        ''' of a column in the lookup's drop-down list.
        ''' </summary>
        Public Sub New(fieldName As String, caption As String, width As Integer, formatType As Utils.FormatType, formatString As String, visible As Boolean, alignment As Utils.HorzAlignment)
            Me.New(fieldName, caption)
        End Sub

        Friend ReadOnly Property FieldName As String
        Friend ReadOnly Property Caption As String
    End Class

    Public Class LookUpColumnInfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of LookUpColumnInfo)

        Public Sub AddRange(columns As LookUpColumnInfo())
            For Each c In columns
                Add(c)
            Next
        End Sub
    End Class
End Namespace

Namespace XtraEditors.Mask
    Public Enum MaskType
        None
        Numeric
    End Enum

    Public Class MaskProperties
        Public Property EditMask As String = ""
        Public Property MaskType As MaskType
        Public Property UseMaskAsDisplayFormat As Boolean
    End Class

    Public Class MaskSettings
        Private ReadOnly _values As New Dictionary(Of String, Object)

        Public Sub [Set](name As String, value As Object)
            ' Mask settings are only stored here and never read, so they neither restrict input
            ' nor format the text, unlike DevExpress, where MaskSettings configure the editor's
            ' input mask.
            _values(name) = value
        End Sub
    End Class
End Namespace

Namespace XtraEditors.Repository
    Public Enum TimeEditStyle
        TouchUI
    End Enum

    ''' <summary>The settings of an editor (its Properties), or of a grid column's or bar item's editor.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Friend Event Changed As EventHandler

        Private _readOnly As Boolean

        Public ReadOnly Property Appearance As New Utils.AppearanceObject
        Public Property AutoHeight As Boolean = True
        Public Property Name As String
        Public ReadOnly Property DisplayFormat As New Utils.FormatInfo
        Public ReadOnly Property EditFormat As New Utils.FormatInfo
        ''' <summary>
        ''' The firing mode is stored but ignored, so EditValueChanged is raised at once on every
        ''' change, unlike DevExpress, where Buffered delays the event for a short time after the
        ''' user stops editing.
        ''' </summary>
        Public Property EditValueChangedFiringMode As EditValueChangedFiringMode

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                OnChanged()
            End Set
        End Property

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Makes an editor with these settings, for a bar edit item.</summary>
        Friend Overridable Function CreateEditor() As XtraEditors.BaseEdit
            Return New XtraEditors.TextEdit()
        End Function

        ''' <summary>
        ''' BeginInit does nothing in this stub, so each property set during initialization still
        ''' raises Changed at once, unlike DevExpress, where updates are held until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            OnChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        ''' <summary>
        ''' TextEdit ignores Mask here, so typed text is never restricted or reformatted, unlike
        ''' DevExpress, where the mask limits input. Only SpinEdit reads EditMask, and only to set
        ''' its decimal places.
        ''' </summary>
        Public ReadOnly Property Mask As New Mask.MaskProperties
        Public ReadOnly Property MaskSettings As New Mask.MaskSettings
        Public Property NullText As String = ""
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public ReadOnly Property Buttons As New EditorButtonCollection
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemButtonEdit

        Private _calendarTime As RepositoryItemDateEdit

        ''' <summary>Settings of the time part of the calendar; made on first use.</summary>
        Public ReadOnly Property CalendarTimeProperties As RepositoryItemDateEdit
            Get
                If _calendarTime Is Nothing Then _calendarTime = New RepositoryItemDateEdit()
                Return _calendarTime
            End Get
        End Property

        Friend Overrides Function CreateEditor() As XtraEditors.BaseEdit
            Return New XtraEditors.DateEdit()
        End Function
    End Class

    Public Class RepositoryItemTimeEdit
        Inherits RepositoryItemButtonEdit

        Public Property TimeEditStyle As TimeEditStyle
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit

        Private _min, _max As Decimal
        Private _inc As Decimal = 1
        Private _float As Boolean = True

        Public Property MinValue As Decimal
            Get
                Return _min
            End Get
            Set(value As Decimal)
                _min = value
                OnChanged()
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return _max
            End Get
            Set(value As Decimal)
                _max = value
                OnChanged()
            End Set
        End Property

        Public Property Increment As Decimal
            Get
                Return _inc
            End Get
            Set(value As Decimal)
                _inc = value
                OnChanged()
            End Set
        End Property

        Public Property IsFloatValue As Boolean
            Get
                Return _float
            End Get
            Set(value As Boolean)
                _float = value
                OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                OnChanged()
            End Set
        End Property

        Public Property GlyphAlignment As Utils.HorzAlignment
    End Class

    ''' <summary>Settings shared by the list editors: the rows, and the members shown and returned.</summary>
    Public Class RepositoryItemLookUpEditBase
        Inherits RepositoryItemButtonEdit

        Private _dataSource As Object
        Private _displayMember As String = ""
        Private _valueMember As String = ""

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                Dim old = TryCast(_dataSource, IBindingList)
                If old IsNot Nothing Then RemoveHandler old.ListChanged, AddressOf OnListChanged
                _dataSource = value
                Dim bl = TryCast(value, IBindingList)
                If bl IsNot Nothing Then AddHandler bl.ListChanged, AddressOf OnListChanged
                OnChanged()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _displayMember
            End Get
            Set(value As String)
                _displayMember = value
                OnChanged()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _valueMember
            End Get
            Set(value As String)
                _valueMember = value
                OnChanged()
            End Set
        End Property

        Public Property DropDownRows As Integer = 7

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            OnChanged()
        End Sub

        Friend Function Rows() As IList
            If _dataSource Is Nothing Then Return New Object() {}
            Return If(TryCast(ListBindingHelper.GetList(_dataSource), IList), New Object() {})
        End Function

        Private Shared Function Member(row As Object, name As String) As Object
            If row Is Nothing OrElse String.IsNullOrEmpty(name) Then Return row
            Dim pd = TypeDescriptor.GetProperties(row).Find(name, True)
            Return If(pd Is Nothing, row, pd.GetValue(row))
        End Function

        Friend Function ValueOf(row As Object) As Object
            Return Member(row, _valueMember)
        End Function

        Friend Function TextOf(row As Object) As String
            Return Convert.ToString(Member(row, _displayMember))
        End Function
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemLookUpEditBase

        ''' <summary>
        ''' Columns, ShowHeader and ShowFooter are ignored here, and the drop-down is a plain list
        ''' of DisplayMember texts, unlike DevExpress, where the lookup's drop-down shows these
        ''' columns with an optional header and footer.
        ''' </summary>
        Public ReadOnly Property Columns As New LookUpColumnInfoCollection
        Public Property ShowHeader As Boolean = True
        Public Property ShowFooter As Boolean = True
    End Class

    Public Class RepositoryItemCheckedComboBoxEdit
        Inherits RepositoryItemLookUpEditBase
    End Class

    Public Class RepositoryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RepositoryItem)

        Public Sub AddRange(items As RepositoryItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class
End Namespace
