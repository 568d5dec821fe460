' Stands in for the Suprema fingerprint scanner SDK (Suprema.UFScanner.dll and its scanner): only the members
' the client calls. One scanner is attached: a capture takes the image of a finger (a ridge pattern of its own
' direction and spacing), and Extract makes a template from that image (first byte &H45, then the mean of each
' image block) with its size and a quality from the image's contrast.
Namespace Suprema

    Public Enum UFS_STATUS
        UFS_OK = 0
        UFS_ERROR = -1
        UFS_ERR_NO_LICENSE = -101
        UFS_ERR_NOT_INITIALIZED = -201
        UFS_ERR_TIMEOUT = -211
        UFS_ERR_NOT_GOOD_IMAGE = -301
        UFS_ERR_EXTRACTION_FAILED = -302
    End Enum

    Public Class UFScannerManager
        Private ReadOnly _owner As Object
        Private _blnInit As Boolean
        Public ReadOnly Property Scanners As New List(Of UFScanner)

        Public Sub New(ByVal owner As Object)
            _owner = owner
        End Sub

        Public Function Init() As UFS_STATUS
            _blnInit = True
            Scanners.Clear()
            Scanners.Add(New UFScanner)
            Return UFS_STATUS.UFS_OK
        End Function

        Public Function Uninit() As UFS_STATUS
            If Not _blnInit Then Return UFS_STATUS.UFS_ERR_NOT_INITIALIZED
            _blnInit = False
            Scanners.Clear()
            Return UFS_STATUS.UFS_OK
        End Function
    End Class

    Public Class UFScanner
        Public Property Timeout As Integer = 5000
        Public Property TemplateSize As Integer = 1024
        Public Property nTemplateType As Integer = 2001
        Public Property DetectCore As Boolean
        Public Property Sensitivity As Integer = 4
        Private Const W As Integer = 288, H As Integer = 320
        Private _arrImage() As Byte
        Private Shared ReadOnly _rnd As New Random

        Public Function ClearCaptureImageBuffer() As UFS_STATUS
            _arrImage = Nothing
            Return UFS_STATUS.UFS_OK
        End Function

        Public Function CaptureSingleImage() As UFS_STATUS
            Dim dblAngle As Double = _rnd.NextDouble * Math.PI, dblPeriod As Double = 3 + _rnd.NextDouble * 3, dblDepth As Double = 30 + _rnd.Next(90)
            ReDim _arrImage(W * H - 1)
            For y As Integer = 0 To H - 1
                For x As Integer = 0 To W - 1
                    _arrImage(y * W + x) = CByte(128 + dblDepth * Math.Sin((x * Math.Cos(dblAngle) + y * Math.Sin(dblAngle)) / dblPeriod))
                Next
            Next
            Return UFS_STATUS.UFS_OK
        End Function

        Public Function Extract(ByVal Template() As Byte, ByRef TemplateSize As Integer, ByRef EnrollQuality As Integer) As UFS_STATUS
            If IsNothing(_arrImage) Then Return UFS_STATUS.UFS_ERR_NOT_GOOD_IMAGE
            TemplateSize = Math.Min(Me.TemplateSize, Template.Length)
            Template(0) = &H45
            Dim intBlock As Integer = _arrImage.Length \ TemplateSize, lngSum As Long
            For i As Integer = 1 To TemplateSize - 1
                lngSum = 0
                For j As Integer = i * intBlock To i * intBlock + intBlock - 1 : lngSum += _arrImage(j) : Next
                Template(i) = CByte(lngSum \ intBlock)
            Next
            EnrollQuality = Math.Min(100, (CInt(_arrImage.Max) - _arrImage.Min) * 100 \ 230)
            Return UFS_STATUS.UFS_OK
        End Function
    End Class

End Namespace
