Imports System.Drawing.Imaging

Public Class CJpeg

    Public Sub ConvertToJPG(ByVal source As String, ByVal dest As String, ByVal exportquality As Byte)
        ' Loads the whole source file. An unreadable path throws here.
        Dim ImgSource As Drawing.Bitmap = New Drawing.Bitmap(source)

        ' "encoder parameters" for controlling the encoding quality 
        Dim jgpEncoderParameters As EncoderParameters = New EncoderParameters
        ' define the quality of the jpeg from exportquality 
        Dim jgpEncoderParameter As EncoderParameter = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, _
            New Long() {exportquality})
        ' add the quality parameter to the list 
        jgpEncoderParameters.Param(0) = jgpEncoderParameter
        ' the JPEG encoder to use 
        Dim jgpCodecInfo As ImageCodecInfo = Nothing
        ' get information for all of the installed encoders 
        Dim arrayICI As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
        ' Takes the first installed encoder whose description is "JPEG".
        For intI As Integer = 0 To arrayICI.Length - 1
            ' get the JPEG encoder; note that this is <> Graphics.ImageFormat.Jpeg()
            If arrayICI(intI).FormatDescription.Equals("JPEG") Then
                jgpCodecInfo = arrayICI(intI)
                Exit For
            End If
        Next

        ' if the encoder exists, then save using the "encoder parameters" 
        If Not jgpCodecInfo Is Nothing Then
            ' With no JPEG encoder installed, nothing is written and no error is raised.
            ImgSource.Save(dest, jgpCodecInfo, jgpEncoderParameters)
        End If
        ImgSource.Dispose()
    End Sub

    ''' <summary>
    ''' Same as the path overload but encodes an already loaded bitmap, which stays owned by the
    ''' caller.
    ''' </summary>
    Public Sub ConvertToJPG(ByVal imgsource As System.Drawing.Bitmap, ByVal dest As String, ByVal exportquality As Byte)
        Dim bmpSource As Drawing.Bitmap = imgsource

        ' "encoder parameters" for controlling the encoding quality 
        Dim jgpEncoderParameters As EncoderParameters = New EncoderParameters
        ' define the quality of the jpeg from exportquality 
        Dim jgpEncoderParameter As EncoderParameter = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, _
            New Long() {exportquality})
        ' add the quality parameter to the list 
        jgpEncoderParameters.Param(0) = jgpEncoderParameter
        ' the JPEG encoder to use 
        Dim jgpCodecInfo As ImageCodecInfo = Nothing
        ' get information for all of the installed encoders 
        Dim arrayICI As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
        For intI As Integer = 0 To arrayICI.Length - 1
            ' get the JPEG encoder; note that this is <> Graphics.ImageFormat.Jpeg()
            If arrayICI(intI).FormatDescription.Equals("JPEG") Then
                jgpCodecInfo = arrayICI(intI)
                Exit For
            End If
        Next

        ' if the encoder exists, then save using the "encoder parameters" 
        If Not jgpCodecInfo Is Nothing Then
            bmpSource.Save(dest, jgpCodecInfo, jgpEncoderParameters)
        End If
    End Sub

    ''' <summary>
    ''' Hauteur comes before Largeur here, but Bitmap takes Largeur first. Keep the order straight
    ''' when calling.
    ''' </summary>
    Public Function ResizeImage(ByVal img As System.Drawing.Image, ByVal Hauteur As Integer, ByVal Largeur As Integer) As System.Drawing.Bitmap

        Dim ImgS As New Drawing.Bitmap(img)
        Dim ImgD As New Drawing.Bitmap(Largeur, Hauteur)
        Dim imggraph As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(ImgD)

        ' Drawing one pixel past each edge stretches the source over the full target. Anything
        ' beyond the bitmap is clipped, so a 100x50 target is drawn at 101x51.
        imggraph.DrawImage(ImgS, 0, 0, ImgD.Width + 1, ImgD.Height + 1)
        imggraph.Dispose()
        ImgS.Dispose()
        Return ImgD
    End Function

End Class
