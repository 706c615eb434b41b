' Lists video capture drivers, shows a live preview from the chosen one inside a picture box, and
' records and saves video through the Video for Windows capture window. Two fields are shared by
' every handler: the list box selection sets the driver index, previewCamera creates a capture
' window and connects it, and stopPreviewCamera disconnects and destroys it. The buttons' Enabled
' flags carry the state between handlers. Button1 stops a preview and Button4 restarts one.
' Button2 records and Button3 saves, and Button3 is enabled only after recording starts.
Imports System

Public Partial Class Form1
    Inherits Form

    Declare Function capGetDriverDescriptionA Lib "avicap32.dll" (ByVal wDriverIndex As Short, ByVal lpszName As String, ByVal cbName As Integer, ByVal lpszVer As String, ByVal cbVer As Integer) As Boolean
    Declare Function capCreateCaptureWindowA Lib "avicap32.dll" (ByVal lpszWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Short, ByVal hWnd As Integer, ByVal nID As Integer) As Integer
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Declare Function DestroyWindow Lib "user32" (ByVal hndw As Integer) As Boolean

    Const WM_CAP_START As Short = &H400S
    Const WS_CHILD As Integer = &H40000000
    Const WS_VISIBLE As Integer = &H10000000
    Const WM_CAP_DRIVER_CONNECT As Integer = WM_CAP_START + 10
    Const WM_CAP_DRIVER_DISCONNECT As Integer = WM_CAP_START + 11
    Const WM_CAP_EDIT_COPY As Integer = WM_CAP_START + 30
    Const WM_CAP_SEQUENCE As Integer = WM_CAP_START + 62
    Const WM_CAP_FILE_SAVEAS As Integer = WM_CAP_START + 23
    Const WM_CAP_SET_SCALE As Integer = WM_CAP_START + 53
    Const WM_CAP_SET_PREVIEWRATE As Integer = WM_CAP_START + 52
    Const WM_CAP_SET_PREVIEW As Integer = WM_CAP_START + 50
    Const SWP_NOMOVE As Short = &H2S
    Const SWP_NOSIZE As Integer = 1
    Const SWP_NOZORDER As Short = &H4S
    Const HWND_BOTTOM As Integer = 1
    ''' <summary>
    ''' Zero-based driver index taken from ListBox1.SelectedIndex. It is -1 while nothing is
    ''' selected, and it is passed as the connect message's wParam.
    ''' </summary>
    Dim CamSource As Integer
    ''' <summary>
    ''' Handle of the current capture window. It is zero before the first preview, and each call to
    ''' previewCamera overwrites it.
    ''' </summary>
    Dim hWnd As Integer

    Private Sub cameraSource()
        ' The 80-space strings are fixed-size buffers the driver writes into, and 80 is passed as
        ' each length. Trim drops the padding left over.
        Dim Name As String = Space(80)
        Dim version As String = Space(80)
        Dim i As Integer = 0

        ' Indexes 0 through 9 are probed. A False return adds nothing, and the loop goes on to the
        ' next index.
        Do While i <= 9
            If capGetDriverDescriptionA(i, Name, 80, version, 80) Then ListBox1.Items.Add(Name.Trim())
            i = i + 1
        Loop
    End Sub

    Private Sub previewCamera(ByVal pbCtrl As PictureBox)
        ' The window starts at zero size as a child of the picture box, and SetWindowPos sizes it
        ' once the driver connects.
        hWnd = capCreateCaptureWindowA(CamSource, WS_VISIBLE Or WS_CHILD, 0, 0, 0, 0, pbCtrl.Handle.ToInt32(), 0)
        ' If the connect fails, the window is destroyed so no empty child is left, but hWnd keeps
        ' the old handle value.
        If SendMessage(hWnd, WM_CAP_DRIVER_CONNECT, CamSource, 0) Then
            ' The preview is scaled to the window and repainted every 30 ms. It is turned on only
            ' after both settings are made.
            SendMessage(hWnd, WM_CAP_SET_SCALE, -1, 0)
            SendMessage(hWnd, WM_CAP_SET_PREVIEWRATE, 30, 0)
            SendMessage(hWnd, WM_CAP_SET_PREVIEW, -1, 0)
            ' SWP_NOMOVE and SWP_NOZORDER mean only the width and height take effect, so the
            ' window fills the picture box.
            SetWindowPos(hWnd, HWND_BOTTOM, 0, 0, pbCtrl.Width, pbCtrl.Height, SWP_NOMOVE Or SWP_NOZORDER)
        Else
            DestroyWindow(hWnd)
        End If
    End Sub

    Private Sub stopPreviewCamera()
        SendMessage(hWnd, WM_CAP_DRIVER_DISCONNECT, CamSource, 0)
        DestroyWindow(hWnd)
    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call cameraSource()

        ' Every button stays off until a driver is double-clicked.
        Button4.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Label1.Visible = False
        ' A preview that still runs is stopped first, so that its window and driver are released.
        If Button1.Enabled Then Call stopPreviewCamera()
        Call previewCamera(PictureBox1)

        Button1.Enabled = True
        Button4.Enabled = False
        Button2.Enabled = True
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' Selecting only stores the index. A preview starts on a double-click or Button4.
        CamSource = ListBox1.SelectedIndex
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The window is destroyed here, so Button4 must create a new one before recording works
        ' again.
        Call stopPreviewCamera()

        Button4.Enabled = True
        Button1.Enabled = False
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Starts capturing to the capture file; Button3 then copies that file with
        ' WM_CAP_FILE_SAVEAS. A capture window that is gone records nothing, so Save stays off.
        If SendMessage(hWnd, WM_CAP_SEQUENCE, 0, 0) Then
            Button3.Enabled = True
            Button2.Enabled = False
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Even when the save is declined or cancelled, Button2 is re-enabled below, so a new
        ' recording can start.
        If MsgBox("Do you want to save your recording video", vbYesNo + vbInformation, "Recording Video") = vbYes Then
            Dim saveVDO As New SaveFileDialog()
            saveVDO.Filter = "Avi file(*.avi)|*.avi"
            If saveVDO.ShowDialog() = Windows.Forms.DialogResult.OK Then
                SendMessage(hWnd, WM_CAP_FILE_SAVEAS, 0, saveVDO.FileName)
            End If
        End If

        Me.Cursor = Cursors.Default
        Button2.Enabled = True
        Button3.Enabled = False
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The selection is read again so that Button4 previews whichever driver is selected now.
        CamSource = ListBox1.SelectedIndex
        Call previewCamera(PictureBox1)

        Button4.Enabled = False
        Button1.Enabled = True
    End Sub

End Class
