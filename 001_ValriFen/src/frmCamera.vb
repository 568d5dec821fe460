''' <summary>
''' A picture from the webcam (frmUsers.btnWebcam): the preview follows the camera until Take photo puts the still
''' into the user's photo (frmUsers.subInsertImageToUser) and closes the window.
''' </summary>
Public Class frmCamera

    Private camera As New Webcam.VideoCaptureDevice

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub tmrPreview_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPreview.Tick
        Dim imgOld As Image = picPreview.Image
        picPreview.Image = camera.GetFrame()
        If Not IsNothing(imgOld) Then imgOld.Dispose()
    End Sub

    Private Sub btnTake_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTake.Click
        tmrPreview.Enabled = False
        If IsNothing(picPreview.Image) Then picPreview.Image = camera.GetFrame()
        frmUsers.subInsertImageToUser(picPreview.Image)
        Me.Close()
    End Sub

End Class
