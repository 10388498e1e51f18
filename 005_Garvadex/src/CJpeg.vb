' Saves bitmaps as JPEG files at a chosen quality and scales images to a given size. Both
' ConvertToJPG overloads put one Quality encoder parameter from the byte argument into a parameter
' list. They then pick the first installed encoder whose format description is "JPEG" and save
' only if one was found. The path overload loads and disposes its own bitmap, while the Bitmap
' overload leaves the image to its caller. ResizeImage copies the source and draws it stretched
' onto a blank bitmap of width Largeur and height Hauteur.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging

Public Class CJpeg

    Public Sub ConvertToJPG(ByVal [source] As String, ByVal dest As String, ByVal exportquality As Byte)
        ' Using disposes the loaded bitmap when the method ends, which also releases the lock GDI+
        ' holds on the source file while the bitmap is alive.
        Using b As Bitmap = New Bitmap(source)
        ' The parameterless EncoderParameters constructor makes a list with exactly one slot, so
        ' Param(0) is the only entry to fill.
        Dim myEncoderParameters As New EncoderParameters()

        Dim myEncoderParameter As EncoderParameter
        Dim myEncoderParameterValue(0) As Long
        ' The Byte type keeps the quality within 0..255; it is widened to Long because the encoder
        ' parameter takes a 64-bit value.
        myEncoderParameterValue(0) = exportquality
        myEncoderParameter = New EncoderParameter([Encoder].Quality, myEncoderParameterValue)
        myEncoderParameters.Param(0) = myEncoderParameter

        Dim arrayICI() As ImageCodecInfo
        arrayICI = ImageCodecInfo.GetImageEncoders()


        Dim oImageCodecInfo As ImageCodecInfo = Nothing
        For e As Integer = 0 To arrayICI.Length - 1
            If arrayICI(e).FormatDescription.Equals("JPEG") Then
                oImageCodecInfo = arrayICI(e)
                Exit For

            End If

        Next e
        ' When no encoder matched, the method returns without writing a file and without raising
        ' an error.
        If Not (oImageCodecInfo Is Nothing) Then
            b.Save(dest, oImageCodecInfo, myEncoderParameters)

        End If
        End Using

    End Sub

    Public Sub ConvertToJPG(ByVal imgsource As Bitmap, ByVal dest As String, ByVal exportquality As Byte)
        ' The caller keeps ownership of the bitmap; it is neither copied nor disposed here.
        Dim b As Bitmap = imgsource
        Dim myEncoderParameters As New EncoderParameters()

        Dim myEncoderParameter As EncoderParameter
        Dim myEncoderParameterValue(0) As Long
        myEncoderParameterValue(0) = exportquality
        myEncoderParameter = New EncoderParameter([Encoder].Quality, myEncoderParameterValue)
        myEncoderParameters.Param(0) = myEncoderParameter

        Dim arrayICI() As ImageCodecInfo
        arrayICI = ImageCodecInfo.GetImageEncoders()


        Dim oImageCodecInfo As ImageCodecInfo = Nothing
        For e As Integer = 0 To arrayICI.Length - 1
            If arrayICI(e).FormatDescription.Equals("JPEG") Then
                oImageCodecInfo = arrayICI(e)
                Exit For

            End If

        Next e
        If Not (oImageCodecInfo Is Nothing) Then
            b.Save(dest, oImageCodecInfo, myEncoderParameters)

        End If

    End Sub
    Public Function ResizeImage(ByVal img As Image, ByVal Hauteur As Integer, ByVal Largeur As Integer) As Bitmap

        ' Working copy of the input, disposed below; the caller's image is left untouched.
        Dim sourceImage As New Bitmap(img)
        ' Bitmap takes width first, so Largeur is the width and Hauteur the height, the reverse of
        ' the parameter order.
        Dim destinationImage As New Bitmap(Largeur, Hauteur)

        Dim destinationGraphic As Graphics = Graphics.FromImage(destinationImage)
        ' The draw rectangle is one pixel wider and taller than the bitmap, so the extra column
        ' and row fall outside it; for example, a 100x50 target is drawn as 101x51.
        destinationGraphic.DrawImage(sourceImage, 0, 0, destinationImage.Width + 1, destinationImage.Height + 1)
        destinationGraphic.Dispose()
        sourceImage.Dispose()

        Return destinationImage
    End Function
End Class
