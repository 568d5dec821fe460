' Stands in for a webcam and its capture driver, from which frmCamera takes the user's photo: this machine has
' no camera. Plain: one camera whose frames are generated stills (a drawn bitmap: background, head and shoulders,
' and the time the frame was taken), so each frame differs from the one before.
Namespace Webcam

    Public Class VideoCaptureDevice

        Public ReadOnly Property FrameSize As New Size(320, 240)

        Public Function GetFrame() As Bitmap
            Dim bm As New Bitmap(FrameSize.Width, FrameSize.Height)
            Using gr As Graphics = Graphics.FromImage(bm)
                Using brBack As New Drawing2D.LinearGradientBrush(New Rectangle(Point.Empty, FrameSize), Color.LightSteelBlue, Color.SlateGray, 90.0F)
                    gr.FillRectangle(brBack, 0, 0, bm.Width, bm.Height)
                End Using
                gr.FillEllipse(Brushes.DarkSlateBlue, 90, 170, 140, 120)
                gr.FillEllipse(Brushes.PeachPuff, 120, 50, 80, 100)
                Using fnt As New Font(FontFamily.GenericSansSerif, 10)
                    gr.DrawString(Now.ToString("HH:mm:ss.f"), fnt, Brushes.White, 4, 4)
                End Using
            End Using
            Return bm
        End Function

    End Class

End Namespace
