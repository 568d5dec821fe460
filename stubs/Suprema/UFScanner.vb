' Stands in for the Suprema fingerprint scanner SDK (Suprema.UFScanner.dll and its scanner): only the members
' the client calls. Plain: the manager starts and finds no scanner attached.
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
        Private _blnImage As Boolean

        Public Function ClearCaptureImageBuffer() As UFS_STATUS
            _blnImage = False
            Return UFS_STATUS.UFS_OK
        End Function

        Public Function CaptureSingleImage() As UFS_STATUS
            Return UFS_STATUS.UFS_ERR_TIMEOUT
        End Function

        Public Function Extract(ByVal Template() As Byte, ByRef TemplateSize As Integer, ByRef EnrollQuality As Integer) As UFS_STATUS
            If Not _blnImage Then Return UFS_STATUS.UFS_ERR_NOT_GOOD_IMAGE
            Return UFS_STATUS.UFS_ERR_EXTRACTION_FAILED
        End Function
    End Class

End Namespace
