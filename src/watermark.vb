Imports System.Drawing
Imports System.Drawing.Imaging
Public Class watermark
    ''' <summary>
    ''' Cap on the longest side, in pixels. Images already within the cap keep their size.
    ''' </summary>
    Private iMaxDimension As Int16 = 500

    ''' <summary>
    ''' Returns True only when the watermarked JPEG is written; any exception inside the Try leaves
    ''' the default False.
    ''' </summary>
    Public Function ProcessImage(ByVal bmPic As Bitmap, ByVal sTempPath_Filename As String) As Boolean
        ' This first save sits outside the Try, so its exceptions reach the caller.
        bmPic.Save(sTempPath_Filename, System.Drawing.Imaging.ImageFormat.Jpeg)
        Try
            '*********************************************'
            '***get new pic size to do the text size*
            Dim sNewSize As String = GetNewPictureSize(sTempPath_Filename)

            '*******************************************************************
            Dim sWaterText As String = "jalravia.com Demo"

            Dim iFontSize As Int16 = 16
            Dim iScalHT As Int16 = 95 '95 is length of word

            Dim iShadowSpaceH As Int16 = 1
            Dim iShadowSpaceV As Int16 = 1
            Dim iResizeSpace_H As Int32
            Dim iResizeSpace_V As Int32

            '***********************************************************************
            Dim bmPhoto As Bitmap
            Dim grPhoto As Graphics
            Dim imPhoto As Image = Image.FromFile(sTempPath_Filename) 'load the pic to give to text to overlay on
            If InStr(sNewSize, "||", CompareMethod.Text) Then
                Try
                    Dim aNewSize() As String = Split(sNewSize, "||", , CompareMethod.Text)
                    ' The string parts convert to integers here; the picture is scaled to that
                    ' size.
                    bmPhoto = New Bitmap(imPhoto, aNewSize(0), aNewSize(1))
                    ' For 500x375 the text starts at x = 250 - 95 = 155 and y = 187.5, which
                    ' rounds to 188.
                    iResizeSpace_H = aNewSize(0) / 2 - iScalHT '(iScalHT >--size of word rough but it works)
                    iResizeSpace_V = aNewSize(1) / 2
                Catch ex As Exception
                    bmPhoto = New Bitmap(imPhoto) 'so that watemark will work if small pic, etc...
                    iResizeSpace_H = 10
                    iResizeSpace_V = 10
                End Try
            Else
                bmPhoto = New Bitmap(imPhoto)
            End If

            ' FromFile keeps the file open until disposed, so this must come before the delete.
            imPhoto.Dispose()
            imPhoto = Nothing
            System.IO.File.Delete(sTempPath_Filename) 'since we have it in bm, delete it
            grPhoto = Graphics.FromImage(bmPhoto)


            Dim objFont As Font
            Try
                objFont = New Font("Verdana", iFontSize, System.Drawing.FontStyle.Bold)
            Catch ex As Exception
                System.Diagnostics.Debugger.Break()
            End Try
            Dim objViewersViewerRed As Color = color.FromArgb(45, 255, 255, 255)  'lighter as transparent
            Dim objViewersDropShadow As Color = color.FromArgb(40, 100, 0, 0) 'closer to color
            Dim objViewersClosest As Color = color.FromArgb(60, 255, 0, 0)
            '****watermark it on the pic
            grPhoto.DrawString(sWaterText, objFont, New SolidBrush(objViewersViewerRed), iResizeSpace_H, iResizeSpace_V)
            ' Each later pass is drawn over the earlier one, one pixel lower right, giving a
            ' layered look with alphas 45, 40, 60 out of 255.
            grPhoto.DrawString(sWaterText, objFont, New SolidBrush(objViewersDropShadow), iResizeSpace_H + iShadowSpaceH, iResizeSpace_V + iShadowSpaceV)
            grPhoto.DrawString(sWaterText, objFont, New SolidBrush(objViewersClosest), iResizeSpace_H + iShadowSpaceH + iShadowSpaceH, iResizeSpace_V + iShadowSpaceV + iShadowSpaceV)

            '******************************************************************************
            '***save the pic with the watermark - just replace original
            bmPhoto.SetResolution(96, 96)  'the default and most popular
            ' Picks the first encoder whose MIME type is JPEG; if none matches, iImageCodecInfo
            ' stays Nothing.
            Dim aImageCodecs As Imaging.ImageCodecInfo() = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            Dim iImageCodecInfo As ImageCodecInfo = Nothing
            Dim iImageCodec As ImageCodecInfo
            For Each iImageCodec In aImageCodecs
                If iImageCodec.MimeType = "image/jpeg" Then
                    iImageCodecInfo = iImageCodec
                    Exit For
                End If
            Next

            Dim encoderParams As New EncoderParameters()
            ' The quality value must be a Long to match the EncoderParameter overload; the default
            ' collection holds exactly one slot.
            encoderParams.Param(0) = New EncoderParameter(Encoder.Quality, 80L) 'so big images come out better quality

            Try
                ' Writes to the path deleted above, so the file ends up holding only the
                ' watermarked picture.
                bmPhoto.Save(sTempPath_Filename, iImageCodecInfo, encoderParams) 'save with the watermark to same folder
                ProcessImage = True
            Catch es As Exception
                ProcessImage = False
            End Try


            '*******DONE*****************
            '*****dispose of object
            encoderParams.Dispose()
            objFont.Dispose()
            bmPhoto.Dispose()
            grPhoto.Dispose()
            encoderParams = Nothing
            iImageCodecInfo = Nothing
            objFont = Nothing
            bmPhoto = Nothing
            grPhoto = Nothing
            aImageCodecs = Nothing
            iImageCodec = Nothing


        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns width and height as "W||H", e.g. "500||375", for ProcessImage to split.
    ''' </summary>
    Private Function GetNewPictureSize(ByVal sThisImage As String, Optional ByVal bResizeIt As Boolean = True) As String
        Dim bm As New Bitmap(sThisImage)
        Dim nPicHeight As Int32
        Dim nPicWidth As Int32
        Dim nPicResizeW As Int32 'nPicWidth/nPicHeight
        Dim nPicResizeH As Int32

        nPicWidth = bm.Width
        nPicHeight = bm.Height


        '******************************************************************'
        If bResizeIt = True Then
            'get size to calc postion of watermark

            If nPicWidth > iMaxDimension Or nPicHeight > iMaxDimension Then
                ' A square picture over the cap becomes cap by cap.
                If nPicWidth = nPicHeight Then
                    nPicResizeW = iMaxDimension
                    nPicResizeH = iMaxDimension
                ElseIf nPicWidth > nPicHeight Then
                    nPicResizeW = iMaxDimension
                    ' The division gives a fraction, so 1366x768 becomes 500 x 281.1, stored as
                    ' 281.
                    nPicResizeH = iMaxDimension * (nPicHeight / nPicWidth)
                ElseIf nPicHeight > nPicWidth Then
                    nPicResizeH = iMaxDimension
                    nPicResizeW = iMaxDimension * (nPicWidth / nPicHeight)
                End If
            Else
                nPicResizeW = nPicWidth
                nPicResizeH = nPicHeight
            End If
        Else
            'just need to get the new size before resize -- to put text on pic
            nPicResizeW = nPicWidth
            nPicResizeH = nPicHeight


            If nPicResizeW > nPicResizeH Then
                iMaxDimension = nPicResizeW
            Else
                iMaxDimension = nPicResizeH
            End If
        End If

        ' Releases the file lock so ProcessImage can reload and delete the file.
        bm.Dispose()
        bm = Nothing
        GetNewPictureSize = nPicResizeW & "||" & nPicResizeH
    End Function
End Class
