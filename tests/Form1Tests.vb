Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports UsingWebcam
Imports Xunit

' Tests of Form1, driven through its own controls and events. The stand-in in stubs/ answers
' for avicap32.dll and user32; its capture drivers are the names in AVICAP32_DRIVERS.
Public Class Form1Tests

    Private Shared Function OpenForm(ByVal cameras As String) As Form1
        Environment.SetEnvironmentVariable("AVICAP32_DRIVERS", cameras)
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    ' Chooses the list's entry at index and double-clicks the list.
    Private Shared Sub DoubleClickCamera(ByVal form As Form1, ByVal index As Integer)
        form.ListBox1.SelectedIndex = index
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.ListBox1, {EventArgs.Empty})
    End Sub

    ' The handle of Form1's capture window.
    Private Shared Function CaptureWindow(ByVal form As Form1) As Integer
        Return CInt(GetType(Form1).GetField("hWnd", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
    End Function

    ' Sends a message to Form1's capture window, as Form1 does.
    Private Shared Function SendToCaptureWindow(ByVal form As Form1, ByVal msg As Integer, ByVal wParam As Integer) As Integer
        Return Form1.SendMessage(CaptureWindow(form), msg, wParam, 0)
    End Function

    ' True while the capture window stands and its driver is connected.
    Private Shared Function IsPreviewing(ByVal form As Form1) As Boolean
        Return SendToCaptureWindow(form, WM_CAP_SET_PREVIEW, -1) <> 0
    End Function

    ' Answers the modal dialogs that the next clicks open, in turn, from a timer that ticks in their
    ' message loop: clicks the button that an answer names, or types an answer that is a path as the
    ' file name and clicks Save. A dialog left without an answer is closed and marks the timer's Tag.
    Private Shared Function Answering(ByVal owner As Form, ByVal ParamArray answers() As String) As Timer
        Dim pending As New Queue(Of String)(answers)
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot owner AndAlso f.Visible)
                If dialog Is Nothing Then Return
                If pending.Count = 0 Then
                    timer.Tag = "unanswered " & dialog.Text
                    dialog.Close()
                    Return
                End If
                Dim answer = pending.Dequeue()
                If Path.IsPathRooted(answer) Then
                    dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answer
                    answer = "Save"
                End If
                dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = answer).PerformClick()
            End Sub
        timer.Start()
        Return timer
    End Function

    Private Shared ReadOnly CaptureFile As String = Path.Combine(Path.GetTempPath(), "CAPTURE.AVI")
    Private Const WM_CAP_DRIVER_CONNECT As Integer = &H400 + 10
    Private Const WM_CAP_SET_PREVIEW As Integer = &H400 + 50

    <Fact>
    Public Sub StartListsEveryCaptureDriverWithAllButtonsOff()
        Using form As Form1 = OpenForm("USB Camera;Laptop Camera")
            Assert.NotNull(form.BackgroundImage)
            Assert.Equal({"USB Camera", "Laptop Camera"}, form.ListBox1.Items.Cast(Of String)())
            Assert.False(form.Button1.Enabled OrElse form.Button2.Enabled OrElse form.Button3.Enabled OrElse form.Button4.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickPreviewsTheChosenCamera()
        Using form As Form1 = OpenForm("USB Camera;Laptop Camera")
            DoubleClickCamera(form, 1)
            Assert.False(form.Label1.Visible)
            Assert.True(IsPreviewing(form))
            Assert.True(form.Button1.Enabled AndAlso form.Button2.Enabled)
            Assert.False(form.Button4.Enabled)

            ' Double-clicking another camera while the preview runs releases the first one's window.
            Dim first = CaptureWindow(form)
            DoubleClickCamera(form, 0)
            Assert.Equal(0, Form1.SendMessage(first, WM_CAP_SET_PREVIEW, -1, 0))
            Assert.True(IsPreviewing(form))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewWhoseDriverDoesNotConnectDestroysTheCaptureWindow()
        Using form As Form1 = OpenForm("USB Camera")
            Environment.SetEnvironmentVariable("AVICAP32_DRIVERS", Nothing) ' the camera is unplugged
            DoubleClickCamera(form, 0)
            Environment.SetEnvironmentVariable("AVICAP32_DRIVERS", "USB Camera")
            ' A capture window that still stood would connect to the camera now.
            Assert.Equal(0, SendToCaptureWindow(form, WM_CAP_DRIVER_CONNECT, 0))
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsThePreview()
        Using form As Form1 = OpenForm("USB Camera")
            DoubleClickCamera(form, 0)
            form.Button1.PerformClick()
            Assert.False(IsPreviewing(form))
            Assert.True(form.Button4.Enabled)
            Assert.False(form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ShowPreviewsTheChosenCameraAgain()
        Using form As Form1 = OpenForm("USB Camera")
            DoubleClickCamera(form, 0)
            form.Button1.PerformClick()
            form.Button4.PerformClick()
            Assert.True(IsPreviewing(form))
            Assert.False(form.Button4.Enabled)
            Assert.True(form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RecordCapturesToTheCaptureFile()
        File.Delete(CaptureFile)
        Using form As Form1 = OpenForm("USB Camera")
            DoubleClickCamera(form, 0)
            form.Button2.PerformClick()
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(CaptureFile), 0, 4))
            Assert.True(form.Button3.Enabled)
            Assert.False(form.Button2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWithYesSavesTheRecordingUnderTheChosenName()
        Dim saved = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".avi")
        Using form As Form1 = OpenForm("USB Camera"), answers = Answering(form, "Yes", saved)
            DoubleClickCamera(form, 0)
            form.Button2.PerformClick()
            form.Button3.PerformClick()
            Assert.Null(answers.Tag)
            Assert.Equal(File.ReadAllBytes(CaptureFile), File.ReadAllBytes(saved))
            Assert.True(form.Button2.Enabled)
            Assert.False(form.Button3.Enabled)
        End Using
        File.Delete(saved)
    End Sub

    <Fact>
    Public Sub SaveWithNoAsksForNoFileName()
        Using form As Form1 = OpenForm("USB Camera"), answers = Answering(form, "No")
            DoubleClickCamera(form, 0)
            form.Button2.PerformClick()
            form.Button3.PerformClick()
            Assert.Null(answers.Tag)
            Assert.True(form.Button2.Enabled)
            Assert.False(form.Button3.Enabled)
        End Using
    End Sub

End Class
