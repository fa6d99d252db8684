' Stand-in for the SX_ResizeImage photo resize library: fits an image within width x height with System.Drawing.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Public Class SX_ResizeImage
    Public Sub Resize_Image(ByVal srcFile As String, ByVal destFile As String, ByVal width As Integer, ByVal height As Integer)
        Using src As Image = Image.FromFile(srcFile)
            Dim scale As Double = Math.Min(width / src.Width, height / src.Height)
            Dim w As Integer = Math.Max(1, CInt(src.Width * scale))
            Dim h As Integer = Math.Max(1, CInt(src.Height * scale))
            Using bmp As New Bitmap(w, h)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.InterpolationMode = InterpolationMode.HighQualityBicubic
                    g.DrawImage(src, 0, 0, w, h)
                End Using
                bmp.Save(destFile, FormatFor(destFile, src.RawFormat))
            End Using
        End Using
    End Sub

    Private Shared Function FormatFor(ByVal file As String, ByVal srcFormat As ImageFormat) As ImageFormat
        Select Case Path.GetExtension(file).ToLowerInvariant()
            Case ".png" : Return ImageFormat.Png
            Case ".jpg", ".jpeg" : Return ImageFormat.Jpeg
            Case ".bmp" : Return ImageFormat.Bmp
            Case ".gif" : Return ImageFormat.Gif
        End Select
        If srcFormat.Equals(ImageFormat.MemoryBmp) Then Return ImageFormat.Png
        Return srcFormat
    End Function
End Class
