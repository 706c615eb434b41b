Imports System.Linq
Imports UsingWebcam
Imports Xunit

' The jobs of Form1, through the window as the program joins it. The stand-in in stubs/ answers
' for avicap32.dll and user32; its capture drivers are the names in AVICAP32_DRIVERS.
Public Class Form1Tests

    Private Shared Function OpenForm(ByVal cameras As String) As Form1
        Environment.SetEnvironmentVariable("AVICAP32_DRIVERS", cameras)
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub StartListsEveryCaptureDriverWithAllButtonsOff()
        Using form As Form1 = OpenForm("USB Camera;Laptop Camera")
            Assert.NotNull(form.BackgroundImage)
            Assert.Equal({"USB Camera", "Laptop Camera"}, form.ListBox1.Items.Cast(Of String)())
            Assert.False(form.Button1.Enabled OrElse form.Button2.Enabled OrElse form.Button3.Enabled OrElse form.Button4.Enabled)
        End Using
    End Sub

End Class
