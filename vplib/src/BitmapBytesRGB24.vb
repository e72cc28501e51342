Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class BitmapBytesRGB24
    Public ImageBytes() As Byte ' BGR byte triples storage of image
    Public RowSizeBytes As Integer 'how many bytes in one row, including the padding
    Public total_size As Integer 'the total medmory occupied by the image. computed  as stride*height
    Public Const PixelDataSize As Integer = 24
    Private srcBitmap As Bitmap
    Private BmData As BitmapData
    Public Sub New(ByVal bm As Bitmap)
        srcBitmap = bm
        Dim rect1 As New Rectangle(0, 0, srcBitmap.Width, srcBitmap.Height)
        ' The bitmap is locked here only to read its stride. A 24-bit row is padded to a multiple
        ' of 4 bytes, so width 10 gives stride 32.
        BmData = srcBitmap.LockBits(rect1, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
        RowSizeBytes = BmData.Stride
        total_size = BmData.Stride * BmData.Height
        srcBitmap.UnlockBits(BmData)
        ' ReDim takes the upper bound, so the array holds total_size+1 bytes. Copies use
        ' total_size.
        ReDim ImageBytes(total_size)
    End Sub

    ''' <summary>
    ''' Edits to ImageBytes reach the bitmap only through UnlockBitmap, which must follow.
    ''' </summary>
    Public Sub LockBitmap()
        Dim rect1 As New Rectangle(0, 0, srcBitmap.Width, srcBitmap.Height)
        BmData = srcBitmap.LockBits(rect1, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
        'Copy the RGB values into the array.
        Marshal.Copy(BmData.Scan0, ImageBytes, 0, total_size)
    End Sub

    Public Sub UnlockBitmap()
        'Copy the RGB values back to the bitmap
        Marshal.Copy(ImageBytes, 0, BmData.Scan0, total_size)
        'Unlock the bits.
        srcBitmap.UnlockBits(BmData)
        ' A second UnlockBitmap without relocking fails on the cleared BmData.
        BmData = Nothing
    End Sub
End Class
