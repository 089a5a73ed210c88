' Stand-in for Microsoft.WindowsMobile.PocketOutlook and Microsoft.WindowsMobile.Forms, the
' device's address book, calendar, tasks and SMS radio. Appointments, tasks and contacts are kept
' as plain text files (one item a line, Name=value fields split by tabs) in the device folder, a
' WindowsMobile folder under the user's application data; sent SMS are appended to outbox.txt.
Imports System.Globalization
Imports System.IO
Imports Microsoft.WindowsMobile.PocketOutlook

Namespace Microsoft.WindowsMobile.PocketOutlook

    Friend Module Device
        Friend Function FilePath(ByVal name As String) As String
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "WindowsMobile")
            Directory.CreateDirectory(folder)
            Return Path.Combine(folder, name)
        End Function
    End Module

    Public MustInherit Class PimItem
        Friend Saver As Action

        Friend Function ToLine() As String
            Return String.Join(vbTab, From p In [GetType]().GetProperties()
                                      Select p.Name & "=" & Convert.ToString(p.GetValue(Me), CultureInfo.InvariantCulture))
        End Function

        Friend Sub Load(ByVal line As String)
            For Each field As String In line.Split(CChar(vbTab))
                Dim pair() As String = field.Split(New Char() {"="c}, 2)
                Dim p As System.Reflection.PropertyInfo = [GetType]().GetProperty(pair(0))
                If p.PropertyType Is GetType(TimeSpan) Then
                    p.SetValue(Me, TimeSpan.Parse(pair(1), CultureInfo.InvariantCulture))
                Else
                    p.SetValue(Me, Convert.ChangeType(pair(1), p.PropertyType, CultureInfo.InvariantCulture))
                End If
            Next
        End Sub

        Public Sub Update()
            If Saver IsNot Nothing Then Saver()
        End Sub
    End Class

    Public Class Task
        Inherits PimItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property Categories As String = ""
        Public Property StartDate As Date
        Public Property DueDate As Date
        Public Property ReminderTime As Date
        ''' <summary>
        ''' These flags are only stored in the tasks file: this stub never raises the reminder at
        ''' ReminderTime, unlike the device, which alerts with a sound or a dialog as the flags ask.
        ''' </summary>
        Public Property ReminderSet As Boolean
        Public Property ReminderSound As Boolean
        Public Property ReminderDialog As Boolean
    End Class

    Public Class Appointment
        Inherits PimItem
        Public Property Subject As String = ""
        Public Property Categories As String = ""
        Public Property Start As Date
        Public Property Duration As TimeSpan
        ''' <summary>
        ''' These flags are likewise only stored: no reminder comes before Start, whereas the device
        ''' would play a sound, show a dialog or light the LED.
        ''' </summary>
        Public Property ReminderSet As Boolean
        Public Property ReminderSound As Boolean
        Public Property ReminderDialog As Boolean
        Public Property ReminderLed As Boolean
        Public Property ReminderMinutesBeforeStart As Integer
    End Class

    Public Class Contact
        Inherits PimItem
        Public Property FileAs As String = ""
        Public Property MobileTelephoneNumber As String = ""
        Public Overrides Function ToString() As String
            Return FileAs & "  " & MobileTelephoneNumber
        End Function
    End Class

    ' The items of one file, read when the session opens it; every change writes the file again.
    Public Class PimItemCollection(Of T As {PimItem, New})
        Inherits ObjectModel.Collection(Of T)
        Private ReadOnly _file As String

        Protected Sub New(ByVal fileName As String)
            _file = FilePath(fileName)
            If Not File.Exists(_file) Then Return
            For Each line As String In File.ReadAllLines(_file)
                Dim item As New T
                item.Load(line)
                item.Saver = AddressOf Save
                Items.Add(item)
            Next
        End Sub

        Public Function AddNew() As T
            Dim item As New T
            Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            item.Saver = AddressOf Save
            MyBase.InsertItem(index, item)
            Save()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            Save()
        End Sub

        Private Sub Save()
            File.WriteAllLines(_file, From i In Items Select i.ToLine())
        End Sub
    End Class

    Public Class TaskCollection
        Inherits PimItemCollection(Of Task)
        Public Sub New()
            MyBase.New("tasks.txt")
        End Sub
    End Class

    Public Class AppointmentCollection
        Inherits PimItemCollection(Of Appointment)
        Public Sub New()
            MyBase.New("appointments.txt")
        End Sub
    End Class

    Public Class ContactCollection
        Inherits PimItemCollection(Of Contact)
        Public Sub New()
            MyBase.New("contacts.txt")
        End Sub

        Public Class ContactCollectionEnumerator
            Private ReadOnly _inner As IEnumerator(Of Contact)
            Friend Sub New(ByVal inner As IEnumerator(Of Contact))
                _inner = inner
            End Sub
            Public ReadOnly Property Current As Contact
                Get
                    Return _inner.Current
                End Get
            End Property
            Public Function MoveNext() As Boolean
                Return _inner.MoveNext()
            End Function
        End Class

        Public Shadows Function GetEnumerator() As ContactCollectionEnumerator
            Return New ContactCollectionEnumerator(MyBase.GetEnumerator())
        End Function
    End Class

    Public Class PimFolder(Of TCollection As New)
        Public ReadOnly Property Items As New TCollection
    End Class

    Public Class OutlookSession
        Implements IDisposable
        Public ReadOnly Property Tasks As New PimFolder(Of TaskCollection)
        Public ReadOnly Property Appointments As New PimFolder(Of AppointmentCollection)
        Public ReadOnly Property Contacts As New PimFolder(Of ContactCollection)
        ''' <summary>
        ''' Empty in this stub, unlike the library, which releases its session here; each change has
        ''' already written its file.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Recipient
        Public ReadOnly Property Address As String
        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub
    End Class

    Public Class SmsMessage
        Public Property Body As String = ""
        Public ReadOnly Property [To] As New List(Of Recipient)

        ' The radio: each message goes to the outbox file, one line a recipient.
        Public Sub Send()
            File.AppendAllLines(FilePath("outbox.txt"), From r In [To] Select r.Address & vbTab & Body.Replace(vbCrLf, " "))
        End Sub
    End Class
End Namespace

Namespace Microsoft.WindowsMobile.Forms
    ' Lists the contacts file of the device folder and returns the pick.
    Public Class ChooseContactDialog
        ''' <summary>
        ''' Ignored: this stub's dialog never offers a new contact, whereas the device's chooser
        ''' shows that choice unless HideNew is True.
        ''' </summary>
        Public Property HideNew As Boolean
        Public Property Title As String = ""
        Public Property SelectedContact As Contact

        Public Function ShowDialog() As DialogResult
            Using dialog As New Form With {.Text = Title, .Size = New Size(240, 300), .StartPosition = FormStartPosition.CenterScreen}
                Dim list As New ListBox With {.Dock = DockStyle.Fill}
                list.Items.AddRange(New OutlookSession().Contacts.Items.ToArray())
                Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
                dialog.Controls.Add(list)
                dialog.Controls.Add(ok)
                dialog.AcceptButton = ok
                Dim result As DialogResult = dialog.ShowDialog()
                SelectedContact = TryCast(list.SelectedItem, Contact)
                Return If(SelectedContact Is Nothing, DialogResult.Cancel, result)
            End Using
        End Function
    End Class
End Namespace
