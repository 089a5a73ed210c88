' Stand-in for StedySoft SenseSDK, a third-party Windows Mobile list UI library: plain Windows
' Forms controls with only the members that Salat Reminder - SMS calls.
Namespace StedySoft.SenseSDK

    Public Enum ItemStatus
        [Off] = 0
        [On] = 1
    End Enum

    Public Enum SenseTexboxLayoutStyle
        StandardDocked = 0
        ColumnDocked = 1
        vbEx2003NoLabel = 2
    End Enum

    Public Class SenseColors
        Public Shared ReadOnly List_Background As Color = Color.White
    End Class

    ' The device's soft keyboard: the desktop has its own, so there is nothing to enable.
    Public Class SIP
        Public Shared Sub Enable(ByVal handle As IntPtr)
        End Sub
    End Class

    Public Class Time
        Public ReadOnly Value As Date
        Public Sub New(ByVal value As Date)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return Format(Value, "h:mm tt")
        End Function
    End Class

    Public Class SenseHeaderControl
        Inherits Label
        Public Sub New()
            TextAlign = ContentAlignment.MiddleLeft
            Font = New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold)
        End Sub
    End Class

    ' Shows its items top to bottom; the focused more-item's children take the list's place
    ' between ShowChildren and ShowParent.
    Public Class SenseListControl
        Inherits Panel

        Public Interface ISenseListItem
            ReadOnly Property Name As String
            ReadOnly Property ClientRectangle As Rectangle
        End Interface

        Private ReadOnly _items As New List(Of SensePanelItem)
        Private _shown As SensePanelMoreItem
        Private _updating As Integer
        Private _layingOut As Boolean

        Public Property FocusedItem As ISenseListItem
        ''' <summary>
        ''' From here to Velocity, the stub only stores these values and nothing reads them.
        ''' Scrolling is that of a plain AutoScroll panel, whereas the SenseSDK list uses such
        ''' settings to drive its kinetic, finger-driven scrolling.
        ''' </summary>
        Public Property IsMenuScrollType As Boolean
        Public Property IsSecondaryScrollType As Boolean
        Public Property MinimumMovement As Integer
        Public Property ShowScrollIndicator As Boolean
        Public Property Springback As Single
        Public Property ThreadSleep As Integer
        Public Property TopIndex As Integer
        Public Property Velocity As Single

        Public Event OnBeforeShowItemChildren(ByVal Sender As ISenseListItem, ByRef Cancel As Boolean)
        Public Event OnShowItemChildren(ByVal Sender As ISenseListItem)
        Public Event OnHideItemChildren(ByVal Sender As ISenseListItem)

        Public Sub New()
            AutoScroll = True
            BackColor = Color.White
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As ISenseListItem
            Get
                Return AllItems(_items).FirstOrDefault(Function(i) i.Name = name)
            End Get
        End Property

        Friend Shared Function AllItems(ByVal items As List(Of SensePanelItem)) As IEnumerable(Of SensePanelItem)
            Return items.SelectMany(Function(i) If(TypeOf i Is SensePanelMoreItem,
                New SensePanelItem() {i}.Concat(AllItems(CType(i, SensePanelMoreItem).Children)), {i}))
        End Function

        Friend ReadOnly Property Items As List(Of SensePanelItem)
            Get
                Return _items
            End Get
        End Property

        Public Function ItemExists(ByVal name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        Public Sub AddItem(ByVal item As SensePanelItem)
            _items.Add(item)
            item.Added(Me)
            LayoutItems()
        End Sub

        Public Sub RemoveItem(ByVal name As String)
            Dim found As SensePanelItem = CType(Item(name), SensePanelItem)
            If found Is Nothing Then Return
            _items.Remove(found)
            For Each more In AllItems(_items).OfType(Of SensePanelMoreItem)().ToList()
                more.Children.Remove(found)
            Next
            Controls.Remove(found)
            LayoutItems()
        End Sub

        Public Sub Clear()
            _items.Clear()
            _shown = Nothing
            Controls.Clear()
        End Sub

        Public Sub BeginUpdate()
            _updating += 1
        End Sub

        Public Sub EndUpdate()
            _updating = Math.Max(0, _updating - 1)
            LayoutItems()
        End Sub

        Public Sub ScrollList(ByVal offset As Integer)
            AutoScrollPosition = New Point(0, -AutoScrollPosition.Y - offset)
        End Sub

        Public Sub ShowChildren()
            Dim more As SensePanelMoreItem = TryCast(FocusedItem, SensePanelMoreItem)
            If more Is Nothing Then Return
            Dim cancel As Boolean = False
            RaiseEvent OnBeforeShowItemChildren(more, cancel)
            If cancel Then Return
            _shown = more
            LayoutItems()
            RaiseEvent OnShowItemChildren(more)
        End Sub

        Public Sub ShowParent()
            Dim more As SensePanelMoreItem = _shown
            If more Is Nothing Then Return
            _shown = Nothing
            LayoutItems()
            RaiseEvent OnHideItemChildren(more)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutItems()
        End Sub

        Friend Sub LayoutItems()
            If _updating > 0 OrElse _layingOut OrElse IsDisposed Then Return
            _layingOut = True
            Dim shown As List(Of SensePanelItem) = If(_shown Is Nothing, _items, _shown.Children)
            For Each c As Control In Controls.Cast(Of Control)().ToList()
                If Not shown.Contains(TryCast(c, SensePanelItem)) Then Controls.Remove(c)
            Next
            Dim y As Integer = AutoScrollPosition.Y
            For Each i As SensePanelItem In shown
                If i.Owner Is Nothing Then i.Added(Me)
                If i.Visible Then
                    i.SetBounds(0, y, ClientSize.Width - SystemInformation.VerticalScrollBarWidth, i.Height)
                    y += i.Height
                End If
                i.ShowItem(i.Visible)
                If i.Parent IsNot Me Then Controls.Add(i)
            Next
            _layingOut = False
        End Sub
    End Class

    Public MustInherit Class SensePanelItem
        Inherits UserControl
        Implements SenseListControl.ISenseListItem

        Friend Owner As SenseListControl
        Private _visible As Boolean = True
        Private _primaryText As String = ""
        Private _secondaryText As String = ""

        Public Property ShowSeparator As Boolean = True

        Protected Sub New(ByVal name As String)
            Me.Name = name
            Height = 36
            BackColor = Color.White
        End Sub

        Private ReadOnly Property ItemName As String Implements SenseListControl.ISenseListItem.Name
            Get
                Return Name
            End Get
        End Property

        Private ReadOnly Property ItemRectangle As Rectangle Implements SenseListControl.ISenseListItem.ClientRectangle
            Get
                Return Bounds
            End Get
        End Property

        Public Shadows Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If Owner IsNot Nothing Then Owner.LayoutItems()
            End Set
        End Property

        Public Overridable Property PrimaryText As String
            Get
                Return _primaryText
            End Get
            Set(ByVal value As String)
                _primaryText = value
                Invalidate()
            End Set
        End Property

        Public Property SecondaryText As String
            Get
                Return _secondaryText
            End Get
            Set(ByVal value As String)
                _secondaryText = value
                Invalidate()
            End Set
        End Property

        Friend Overridable Sub Added(ByVal list As SenseListControl)
            Owner = list
        End Sub

        Friend Sub ShowItem(ByVal show As Boolean)
            MyBase.Visible = show
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If Owner IsNot Nothing Then Owner.LayoutItems()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim brush As Brush = If(Enabled, Brushes.Black, Brushes.Gray)
            e.Graphics.DrawString(PrimaryText, Font, brush, 6, 4)
            e.Graphics.DrawString(SecondaryText, Font, Brushes.Gray, 6, 4 + Font.Height)
            If ShowSeparator Then e.Graphics.DrawLine(Pens.LightGray, 0, Height - 1, Width, Height - 1)
        End Sub
    End Class

    Public Class SensePanelDividerItem
        Inherits SensePanelItem
        Public Sub New(ByVal name As String, ByVal text As String)
            MyBase.New(name)
            PrimaryText = text
            Height = 22
            BackColor = Color.LightSteelBlue
        End Sub
    End Class

    Public Class SensePanelMoreItem
        Inherits SensePanelItem
        Public ReadOnly Property Children As New List(Of SensePanelItem)
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class SensePanelTimeItem
        Inherits SensePanelItem
        Private _time As Time
        Public Property AutoShowDialog As Boolean
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 40
        End Sub
        Public Property Time As Time
            Get
                Return _time
            End Get
            Set(ByVal value As Time)
                _time = value
                Invalidate()
            End Set
        End Property
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _time IsNot Nothing Then
                Dim text As String = _time.ToString()
                e.Graphics.DrawString(text, Font, If(Enabled, Brushes.Black, Brushes.Gray),
                    Width - e.Graphics.MeasureString(text, Font).Width - 8, 4)
            End If
        End Sub
    End Class

    Public Class SensePanelButtonItem
        Inherits SensePanelItem
        Private ReadOnly _button As New Button With {.Dock = DockStyle.Fill}
        Public Shadows Event OnClick(ByVal Sender As Object)
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Controls.Add(_button)
            AddHandler _button.Click, Sub() RaiseEvent OnClick(Me)
        End Sub
        Public Overrides Property Text As String
            Get
                Return If(_button Is Nothing, "", _button.Text)
            End Get
            Set(ByVal value As String)
                If _button IsNot Nothing Then _button.Text = value
            End Set
        End Property
    End Class

    Public Class SensePanelTextboxItem
        Inherits SensePanelItem
        Private ReadOnly _label As New Label With {.Dock = DockStyle.Top, .Height = 16}
        Private ReadOnly _box As New TextBox With {.Dock = DockStyle.Fill}
        Private _layout As SenseTexboxLayoutStyle

        Public Sub New()
            Me.New("")
        End Sub
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 44
            Controls.Add(_box)
            Controls.Add(_label)
            AddHandler _box.TextChanged, Sub(s, e) OnTextChanged(e)
            AddHandler _box.GotFocus, Sub(s, e) OnGotFocus(e)
            AddHandler _box.LostFocus, Sub(s, e) OnLostFocus(e)
        End Sub
        Public Overrides Property Text As String
            Get
                Return If(_box Is Nothing, "", _box.Text)
            End Get
            Set(ByVal value As String)
                If _box IsNot Nothing Then _box.Text = value
            End Set
        End Property
        Public Property LabelText As String
            Get
                Return _label.Text
            End Get
            Set(ByVal value As String)
                _label.Text = value
                _label.Height = (Split(value, vbLf).Length) * (Font.Height + 1)
                Height = Math.Max(Height, _label.Height + 24)
            End Set
        End Property
        Public Property Multiline As Boolean
            Get
                Return _box.Multiline
            End Get
            Set(ByVal value As Boolean)
                _box.Multiline = value
                _box.ScrollBars = If(value, ScrollBars.Vertical, ScrollBars.None)
            End Set
        End Property
        Public Property TextAlign As HorizontalAlignment
            Get
                Return _box.TextAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                _box.TextAlign = value
            End Set
        End Property
        Public Property LayoutSytle As SenseTexboxLayoutStyle
            Get
                Return _layout
            End Get
            Set(ByVal value As SenseTexboxLayoutStyle)
                _layout = value
                _label.Visible = value <> SenseTexboxLayoutStyle.vbEx2003NoLabel
            End Set
        End Property
    End Class

    Public Class SensePanelComboItem
        Inherits SensePanelItem

        Public Class Item
            Public ReadOnly Text As String
            Public ReadOnly Value As Object
            Public Sub New(ByVal text As String, ByVal value As Object)
                Me.Text = text
                Me.Value = value
            End Sub
            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        Private ReadOnly _label As New Label With {.Dock = DockStyle.Left, .Width = 90, .TextAlign = ContentAlignment.MiddleLeft}
        Private ReadOnly _combo As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private _setting As Boolean

        ' Raised when the user picks an entry, not when the code sets one.
        Public Event OnSelectedValueChanged(ByVal Sender As Object, ByVal Index As Integer)

        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Height = 30
            Controls.Add(_combo)
            Controls.Add(_label)
            AddHandler _combo.SelectedIndexChanged, Sub()
                                                        If Not _setting AndAlso _combo.SelectedIndex >= 0 Then RaiseEvent OnSelectedValueChanged(Me, _combo.SelectedIndex)
                                                    End Sub
        End Sub
        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return _combo.Items
            End Get
        End Property
        Public ReadOnly Property SelectedItem As Item
            Get
                Return CType(_combo.SelectedItem, Item)
            End Get
        End Property
        Public Property SelectedText As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.Text)
            End Get
            Set(ByVal value As String)
                _setting = True
                For i As Integer = 0 To Items.Count - 1
                    If CType(Items(i), Item).Text = value Then _combo.SelectedIndex = i
                Next
                _setting = False
            End Set
        End Property
        Public Property LabelText As String
            Get
                Return _label.Text
            End Get
            Set(ByVal value As String)
                _label.Text = value
                _label.Visible = value <> ""
            End Set
        End Property
    End Class

    ' Turning one radio item on turns off the others of its group in the same list.
    Public Class SensePanelRadioItem
        Inherits SensePanelItem
        Private ReadOnly _radio As New RadioButton With {.Dock = DockStyle.Fill, .AutoCheck = False}
        Public Property GroupName As String = ""
        Public Event OnStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Controls.Add(_radio)
            AddHandler _radio.Click, Sub()
                                         Status = ItemStatus.On
                                         RaiseEvent OnStatusChanged(Me, Status)
                                     End Sub
        End Sub
        Public Overrides Property PrimaryText As String
            Get
                Return _radio.Text
            End Get
            Set(ByVal value As String)
                _radio.Text = value
            End Set
        End Property
        Public Property Status As ItemStatus
            Get
                Return If(_radio.Checked, ItemStatus.On, ItemStatus.Off)
            End Get
            Set(ByVal value As ItemStatus)
                _radio.Checked = (value = ItemStatus.On)
                If value = ItemStatus.Off OrElse Owner Is Nothing Then Return
                For Each other In SenseListControl.AllItems(Owner.Items).OfType(Of SensePanelRadioItem)()
                    If other IsNot Me AndAlso other.GroupName = GroupName Then other._radio.Checked = False
                Next
            End Set
        End Property
        Friend Overrides Sub Added(ByVal list As SenseListControl)
            MyBase.Added(list)
            Status = Status
        End Sub
    End Class

    Public Class SensePanelCheckboxItem
        Inherits SensePanelItem
        Private ReadOnly _check As New CheckBox With {.Dock = DockStyle.Fill}
        Public Event OnStatusChanged(ByVal Sender As Object, ByVal Status As ItemStatus)
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Controls.Add(_check)
            AddHandler _check.Click, Sub() RaiseEvent OnStatusChanged(Me, Status)
        End Sub
        Public Overrides Property PrimaryText As String
            Get
                Return _check.Text
            End Get
            Set(ByVal value As String)
                _check.Text = value
            End Set
        End Property
        Public Property Status As ItemStatus
            Get
                Return If(_check.Checked, ItemStatus.On, ItemStatus.Off)
            End Get
            Set(ByVal value As ItemStatus)
                _check.Checked = (value = ItemStatus.On)
            End Set
        End Property
    End Class

    Public Class SensePanelNumericItem
        Inherits SensePanelItem
        Private ReadOnly _number As New NumericUpDown With {.Dock = DockStyle.Right, .Width = 70, .Maximum = 1440}
        Private _setting As Boolean
        Public Property AutoShowDialog As Boolean
        Public Property AutoShowDialogText As String
        Public Event OnValueChanged(ByVal Sender As Object, ByVal Value As Integer)
        Public Sub New()
            MyBase.New("")
            Controls.Add(_number)
            AddHandler _number.ValueChanged, Sub()
                                                 If Not _setting Then RaiseEvent OnValueChanged(Me, Value)
                                             End Sub
        End Sub
        Public Property Value As Integer
            Get
                Return CInt(_number.Value)
            End Get
            Set(ByVal value As Integer)
                _setting = True
                _number.Value = value
                _setting = False
            End Set
        End Property
    End Class

    ' The items below are named only by demo handlers that nothing starts.
    Public Class SensePanelOnOffItem
        Inherits SensePanelItem
        Public Property Status As ItemStatus
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class SensePanelMaskedEditItem
        Inherits SensePanelItem
        Public Property LayoutSytle As SenseTexboxLayoutStyle
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class SensePanelTrackbarItem
        Inherits SensePanelItem
        Public Property Value As Integer
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub
        ''' <summary>
        ''' The value is set at once, with no animation, unlike the SenseSDK trackbar item.
        ''' </summary>
        Public Sub AnimateValueTo(ByVal value As Integer)
            Me.Value = value
        End Sub
    End Class
End Namespace

Namespace StedySoft.SenseSDK.DrawingCE
    Public Enum SenseMessageBoxButtons
        OK = MessageBoxButtons.OK
        YesNo = MessageBoxButtons.YesNo
    End Enum

    Public Interface IPaintControl
        Sub InvokePaint(ByVal e As PaintEventArgs)
        Sub InvokePaintBackground(ByVal e As PaintEventArgs)
    End Interface

    Public Class Resolution
        Public Shared ReadOnly LRMargin As Integer = 8
        ''' <summary>
        ''' This is always True in this stub, whatever the display, while the SenseSDK value depends
        ''' on the device's actual screen.
        ''' </summary>
        Public Shared ReadOnly ScreenIsVGA As Boolean = True
    End Class

    ' A dark full-screen form: OnRender paints it, a click raises OnSenseClick.
    Public Class ITranslucentForm
        Inherits Form
        Public Event OnRender(ByVal g As Graphics)
        Public Event OnSenseClick(ByVal sender As Object)
        Public Sub New()
            BackColor = Color.FromArgb(32, 32, 32)
        End Sub
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Bounds = Screen.PrimaryScreen.Bounds
        End Sub
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            RaiseEvent OnRender(e.Graphics)
        End Sub
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent OnSenseClick(Me)
        End Sub
    End Class
End Namespace

Namespace StedySoft.SenseSDK.DrawingCE.SenseAPIs
    Public Class SenseMessageBox
        Public Shared Function Show(ByVal text As String, ByVal caption As String,
                                    Optional ByVal buttons As SenseMessageBoxButtons = SenseMessageBoxButtons.OK) As DialogResult
            Return MessageBox.Show(text, caption, CType(buttons, MessageBoxButtons))
        End Function
    End Class

    Public Class SenseImage
        Private Class BitmapImage
            Implements Microsoft.Drawing.IImage
            Public Property Image As Image Implements Microsoft.Drawing.IImage.Image
        End Class

        ' Read through a stream, so that a path with backslashes works under MONO_IOMAP.
        Public Shared Function LoadIImageFromFile(ByVal path As String) As Microsoft.Drawing.IImage
            Using stream As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                Return New BitmapImage With {.Image = New Bitmap(New Bitmap(stream))}
            End Using
        End Function

        Public Shared Function GetIImageSize(ByVal img As Microsoft.Drawing.IImage) As Size
            Return img.Image.Size
        End Function

        Public Shared Sub ReleaseIImage(ByVal img As Microsoft.Drawing.IImage)
            img.Image.Dispose()
        End Sub
    End Class
End Namespace

Namespace Microsoft.Drawing
    Public Interface IImage
        ReadOnly Property Image As Image
    End Interface

    Public Class GraphicsExtension
        Public Shared Sub DrawImageAlphaChannel(ByVal g As Graphics, ByVal img As IImage, ByVal rect As Rectangle)
            g.DrawImage(img.Image, rect)
        End Sub
    End Class
End Namespace
