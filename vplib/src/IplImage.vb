Imports System.Runtime.InteropServices
''' <summary>
''' OpenCV's IplImage header as the native plug-ins see it in a 32-bit process (112 bytes, the
''' nSize propImage sets). colorModel and channelSeq are char[4] there; BorderMode and
''' BorderConst are int[4], spelled out so the structure stays blittable for pinning.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure IplImage
    Public nSize As Integer
    Public ID As Integer
    Public nChannels As Integer
    Public alphaChannel As Integer
    Public depth As Integer
    Public colorModel As Integer
    Public channelSeq As Integer
    Public dataOrder As Integer
    Public origin As Integer
    Public align As Integer
    Public width As Integer
    Public height As Integer
    Public roi As IntPtr
    Public maskROI As IntPtr
    Public imageId As IntPtr
    Public tileInfo As IntPtr
    Public imageSize As Integer
    Public imagedata As IntPtr
    Public widthStep As Integer
    Public BorderMode0, BorderMode1, BorderMode2, BorderMode3 As Integer
    Public BorderConst0, BorderConst1, BorderConst2, BorderConst3 As Integer
    Public imageDataOrigin As IntPtr
End Structure
