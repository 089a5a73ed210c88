' Stand-in for Microsoft.WindowsCE.Forms, the .NET Compact Framework's device forms library:
' the input panel and the notification balloon, with only the members the programs call.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace Microsoft.WindowsCE.Forms

    ' The soft keyboard: on the desktop it never covers the screen.
    Public Class InputPanel
        Inherits Component
        Private _enabled As Boolean
        Public Event EnabledChanged As EventHandler

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                _enabled = value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property VisibleDesktop As Rectangle
            Get
                Return Screen.PrimaryScreen.WorkingArea
            End Get
        End Property
    End Class

    Public Class BalloonChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Visible As Boolean
        Public Sub New(ByVal visible As Boolean)
            Me.Visible = visible
        End Sub
    End Class

    Public Class ResponseSubmittedEventArgs
        Inherits EventArgs
        Public ReadOnly Response As String
        Public Sub New(ByVal response As String)
            Me.Response = response
        End Sub
    End Class

    ' Shown as a small window with its caption and text; each link in the HTML text raises
    ' ResponseSubmitted with its href.
    Public Class Notification
        Inherits Component
        Private _window As Form
        Public Property Icon As Icon
        Public Property Caption As String = ""
        Public Property Critical As Boolean
        Public Property Text As String = ""
        ''' <summary>
        ''' This stub ignores the duration: the window stays open until Visible is set False,
        ''' whereas the device hides the balloon after this many seconds.
        ''' </summary>
        Public Property InitialDuration As Integer
        Public Event BalloonChanged As EventHandler(Of BalloonChangedEventArgs)
        Public Event ResponseSubmitted As EventHandler(Of ResponseSubmittedEventArgs)

        Public Property Visible As Boolean
            Get
                ' Closing the window with its own button leaves _window set, so Visible stays True
                ' and no BalloonChanged is raised, unlike the device, where dismissing the balloon
                ' raises it with Visible False.
                Return _window IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value = Visible Then Return
                If value Then ShowWindow() Else CloseWindow()
                RaiseEvent BalloonChanged(Me, New BalloonChangedEventArgs(value))
            End Set
        End Property

        Private Sub ShowWindow()
            _window = New Form With {.Text = Caption, .Size = New Size(260, 150), .TopMost = True,
                .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False}
            Const link As String = "<a href=""([^""]*)"">(.*?)</a>"
            Dim plain As String = Regex.Replace(Regex.Replace(Text, link, ""), "<br>", vbCrLf)
            _window.Controls.Add(New Label With {.Text = Regex.Replace(plain, "<[^>]*>", "").Trim(), .Dock = DockStyle.Fill})
            For Each m As Match In Regex.Matches(Text, link)
                Dim href As String = m.Groups(1).Value
                ' Placed at the lower right, not aligned there: Mono draws no link text aligned right.
                Dim linkLabel As New LinkLabel With {.Text = m.Groups(2).Value, .AutoSize = True, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
                AddHandler linkLabel.LinkClicked, Sub() RaiseEvent ResponseSubmitted(Me, New ResponseSubmittedEventArgs(href))
                _window.Controls.Add(linkLabel)
                linkLabel.Location = New Point(_window.ClientSize.Width - linkLabel.Width - 6, _window.ClientSize.Height - linkLabel.Height - 6)
                linkLabel.BringToFront()
            Next
            If Icon IsNot Nothing Then _window.Icon = Icon
            _window.Show()
        End Sub

        Private Sub CloseWindow()
            _window.Close()
            _window = Nothing
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _window IsNot Nothing Then CloseWindow()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
