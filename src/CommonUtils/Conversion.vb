' Converts between text and numbers or dates in a fixed form that does not depend on the culture,
' and turns a WPF BitmapSource into a GDI+ 32 bpp ARGB bitmap. The text parsers scan characters
' one by one and keep only those that can belong to a value. When the kept text does not parse,
' they return a fallback supplied by the caller instead of throwing. DateToStr writes year, month
' and day through DblToStr, and StrToDate reads "." as a separator, so text written with the
' default separator parses back to the same day. ImageSourceToGDI first builds a helper GDI bitmap
' through one of two private routes, then copies it row by row into the result with CopyMemory.
Imports System.Globalization
Imports System.Windows.Media.Imaging
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


Namespace CommonUtils
Public Class Conversion

    ''' <summary>
    ''' Falls back to 0, so a missing number and a real zero cannot be told apart.
    ''' </summary>
    Public Shared Function StrToDbl(ByVal sValue As String) As Double
        Return StrToDbl(sValue, 0)
    End Function

    Public Shared Function StrToDbl(ByVal sValue As String, ByVal dError As Double) As Double
        Dim ipos As Integer
        Dim sNumber As String
        Dim sCultureSeparator As String = ""
        Dim ch As Char

        ipos = 0
        sNumber = ""
        ' Keeps every digit, sign, comma and period anywhere in the text and drops the rest, so
        ' "Price 12,5 EUR" becomes "12,5". Separate numbers merge, so "a1 b2" gives "12".
        Do While (ipos < Len(sValue))
            ipos = ipos + 1
            ch = Mid(sValue, ipos, 1)
            If _
                ((Val(ch) <> 0) Or (ch = "0") Or (ch = "1") Or (ch = "2") Or (ch = "3") Or (ch = "4") _
                 Or (ch = "5") Or (ch = "6") Or (ch = "7") Or (ch = "8") Or (ch = "9") _
                 Or (ch = "+") Or (ch = "-") _
                 Or (ch = ",") Or (ch = ".")) Then
                sNumber = sNumber & ch
            End If
        Loop

        Try
            ' Both "." and "," become the current culture's decimal separator, so either is
            ' accepted as the decimal point. Text with both, such as "1,234.5", ends up with two
            ' decimal separators and returns dError.
            sCultureSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            sNumber = Replace(sNumber, ".", sCultureSeparator)
            sNumber = Replace(sNumber, ",", sCultureSeparator)
            ' Text without digits or marks leaves no text (Replace gives Nothing), which fails to
            ' parse and returns dError.
            Return Double.Parse(sNumber)
        Catch
            Return dError
        End Try
    End Function

    Public Shared Function DblToStr(ByVal dValue As Double, ByVal nDecimals As Integer) As String
        Dim sText As String
        Dim sCultureSeparator As String

        ' The F format writes fixed-point text with exactly nDecimals digits after the point and
        ' no group separators, so the decimal separator is the only mark that depends on the
        ' culture.
        sText = dValue.ToString("F" & Convert.ToString(nDecimals))
        sCultureSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' The output always uses ".", whatever the culture: 3.14159 with 2 decimals gives "3.14"
        ' even where the culture writes "3,14".
        If sCultureSeparator <> "." Then
            sText = Replace(sText, sCultureSeparator, ".")
        End If
        Return sText
    End Function

    Public Shared Function DblToStr(ByVal dValue As Double, ByVal sDecimalPoint As String, ByVal nDecimals As Integer) As String
        Dim sText As String
        Dim sCultureSeparator As String

        sText = dValue.ToString("F" & Convert.ToString(nDecimals))
        sCultureSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' Works like the two-argument overload but with a decimal point chosen by the caller.
        ' DateToStr passes 0 decimals, so only the whole number remains and the separator never
        ' appears.
        If sCultureSeparator <> sDecimalPoint Then
            sText = Replace(sText, sCultureSeparator, sDecimalPoint)
        End If
        Return sText
    End Function

    Public Shared Function StrToLong(ByVal sValue As String, ByVal nError As Long) As Long
        Dim ipos As Integer
        Dim sNumber As String
        Dim ch As Char

        ipos = 0
        sNumber = ""
        ' Unlike StrToDbl, scanning stops at the first character that is not a digit or sign, so
        ' "42px" gives 42 while "x42" keeps nothing.
        Do While (ipos < Len(sValue))
            ipos = ipos + 1
            ch = Mid(sValue, ipos, 1)
            If _
                ((Val(ch) <> 0) Or (ch = "0") Or (ch = "1") Or (ch = "2") Or (ch = "3") Or (ch = "4") _
                 Or (ch = "5") Or (ch = "6") Or (ch = "7") Or (ch = "8") Or (ch = "9") _
                 Or (ch = "+") Or (ch = "-")) Then
                sNumber = sNumber & ch
            Else
                Exit Do
            End If
        Loop

        Try
            ' Empty text, a lone or repeated sign, or a value beyond the Long range throws here
            ' and returns nError.
            Return Convert.ToInt64(sNumber)
        Catch
            Return nError
        End Try
    End Function

    Public Shared Function LongToStr(ByVal nValue As Long) As String
        Return Convert.ToString(nValue)
    End Function

    Public Shared Function DateToStr(ByVal dtDatum As Date) As String
        Dim strout As String = ""
        ' Comparing a Date with Nothing compares it with the default Date value. That value gives
        ' an empty string here, and StrToDate("") returns it again.
        If dtDatum <> Nothing Then
            Dim nDay As Integer = DateAndTime.Day(dtDatum)
            Dim nMonth As Integer = Month(dtDatum)
            ' Month and day are written without leading zeros, so month 3 and day 5 end in ".3.5".
            strout = Convert.ToString(Year(dtDatum)) & "." & DblToStr(nMonth, ".", 0) & "." & DblToStr(nDay, ".", 0)
        End If

        Return strout
    End Function

    Public Shared Function DateToStr(ByVal dtDatum As Date, ByVal sSeparator As String) As String
        Dim strout As String = ""
        If dtDatum <> Nothing Then
            Dim nDay As Integer = DateAndTime.Day(dtDatum)
            Dim nMonth As Integer = Month(dtDatum)
            strout = Convert.ToString(Year(dtDatum)) & sSeparator & DblToStr(nMonth, ".", 0) & sSeparator & DblToStr(nDay, ".", 0)
        End If

        Return strout
    End Function

    Public Shared Function DateToStr(ByVal dtDatum As Date, ByVal sSeparator As String, ByVal sEmpty As String) As Object
        If dtDatum <> Nothing Then
            Dim nDay As Integer = DateAndTime.Day(dtDatum)
            Dim nMonth As Integer = Month(dtDatum)
            Return Convert.ToString(Year(dtDatum)) & sSeparator & DblToStr(nMonth, ".", 0) & sSeparator & DblToStr(nDay, ".", 0)
        Else
            ' The default Date value yields sEmpty instead of an empty string.
            Return sEmpty
        End If

    End Function

    Public Shared Function StrToDate(ByVal sDate As String) As Date
        ' Falls back to the default Date value, the one DateToStr writes as empty text.
        Return StrToDate(sDate, Nothing)
    End Function

    Public Shared Function StrToDate(ByVal sDate As String, ByVal dtError As Date) As Date
        Dim sy As String = ""
        Dim sm As String = ""
        Dim sd As String = ""
        ' nState picks the part that receives digits: 0 is the year, 1 the month and 2 the day.
        Dim nState As Integer = 0
        Dim ipos, nLen As Integer
        Dim ch As Char
        Dim nSy, nSm, nSd As Integer

        If sDate IsNot Nothing Then
            ipos = 0
            nLen = Len(sDate)

            Do While ipos < nLen
                ipos = ipos + 1
                ch = Mid(sDate, ipos, 1)
                Select Case ch
                    ' Characters other than digits and the three separators are skipped. Hyphens
                    ' or slashes therefore never switch parts: all digits pile into the year,
                    ' month and day stay empty, and dtError is returned.
                    Case "1" To "9", "0"
                        If nState = 0 Then
                            sy = sy & ch
                        End If
                        If nState = 1 Then
                            sm = sm & ch
                        End If
                        If nState = 2 Then
                            sd = sd & ch
                        End If
                    Case "!", ".", ","
                        ' After the third separator the state wraps back to 0, so the digits of a
                        ' fourth part are appended to the year.
                        nState = nState + 1
                        If nState = 3 Then
                            nState = 0
                        End If
                End Select
            Loop

            If (sy <> "") And (sm <> "") And (sd <> "") Then
                nSy = Convert.ToInt32(sy)
                nSm = Convert.ToInt32(sm)
                nSd = Convert.ToInt32(sd)

                ' A month outside 1 to 12, a year outside 1 to 9999 or a day outside that month
                ' returns dtError instead of reaching the constructor.
                If (nSm < 1) Or (nSm > 12) Then
                    Return dtError
                End If
                If (nSy < 1) OrElse (nSy > 9999) OrElse (nSd < 1) OrElse (nSd > Date.DaysInMonth(nSy, nSm)) Then
                    Return dtError
                End If

                Return New Date(nSy, nSm, nSd)
            Else
                Return dtError
            End If
        Else
            Return dtError
        End If

    End Function

    Public Shared Function ImageSourceToGDI(ByVal src As BitmapSource) As Image
        Dim img As Drawing.Bitmap

        ' TypeOf on a parameter of this type is False only when src is Nothing, which returns
        ' Nothing.
        If Not TypeOf src Is System.Windows.Media.Imaging.BitmapSource Then
            Return Nothing
        End If

        ' The result always uses 32 bpp ARGB, the format both helper routes produce, so whole rows
        ' can be copied unchanged.
        img = New Drawing.Bitmap(src.PixelWidth, src.PixelHeight, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim rect As New Drawing.Rectangle(0, 0, src.PixelWidth, src.PixelHeight)

        ' A palette marks an indexed source, which goes through the GIF route.
        Dim palette = src.Palette

        Dim bmp As Drawing.Bitmap = Nothing

        'Pomocny bitmap ktery pixelsource obsahuje (PNG -  + priprava pro GIF)
        If palette Is Nothing Then
            'Pokus se nacist u GIFu skonci zde, protože Exception
            bmp = GenerateBitmapWithFormat(src, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Else
            'IS GIF
            bmp = GenerateBitmapFromGif(src)
        End If


        Dim bmpBits As Imaging.BitmapData
        Dim imgBits As Imaging.BitmapData
        Dim ImagePixelSize As Integer
        Dim BitmapPixelSize As Integer
        Dim row_width As Integer

        ' Lock bitmap and output buffer
        bmpBits = bmp.LockBits(rect, ImageLockMode.ReadOnly, bmp.PixelFormat)
        imgBits = img.LockBits(rect, Imaging.ImageLockMode.WriteOnly, img.PixelFormat)

        ImagePixelSize = Drawing.Bitmap.GetPixelFormatSize(img.PixelFormat)
        BitmapPixelSize = Drawing.Bitmap.GetPixelFormatSize(bmp.PixelFormat)

        ' Bytes to copy per row: 32 bits per pixel is 4 bytes, so an image 100 pixels wide copies
        ' 400 bytes per line.
        row_width = img.Width * ImagePixelSize \ 8

        ' Rows are copied one at a time, and each start address uses its own bitmap's Stride, so
        ' row padding in either buffer is skipped. The offsets are computed as Long so large
        ' images do not overflow Integer.
        For i As Integer = 0 To src.PixelHeight - 1
            ' Copy a single line 
            CopyMemory(CType(imgBits.Scan0.ToInt64() + i * CLng(imgBits.Stride), IntPtr), _
                       CType(bmpBits.Scan0.ToInt64() + i * CLng(bmpBits.Stride), IntPtr), row_width)
        Next i

        ' Both locks are released before the images are used again. bmp is only a helper and is
        ' disposed, while img goes to the caller, who owns it.
        img.UnlockBits(imgBits)
        bmp.UnlockBits(bmpBits)
        bmp.Dispose()

        Return img
    End Function

    ''' <summary>Copies nLength bytes from pSource to pDestination.</summary>
    Private Shared Sub CopyMemory(ByVal pDestination As IntPtr, ByVal pSource As IntPtr, ByVal nLength As Integer)
        ' Marshal.Copy has no pointer-to-pointer overload, so the bytes pass through a managed
        ' array allocated on each call.
        Dim arrBytes(nLength - 1) As Byte
        Marshal.Copy(pSource, arrBytes, 0, nLength)
        Marshal.Copy(arrBytes, 0, pDestination, nLength)
    End Sub

    ''' <summary>
    ''' A GDI bitmap of the given 32 bits per pixel format holding the pixels of src, which are
    ''' first converted to WPF's Bgra32, the memory layout of GDI's 32 bpp formats.
    ''' </summary>
    Private Shared Function GenerateBitmapWithFormat(ByVal src As BitmapSource, ByVal format As PixelFormat) As Bitmap
        Dim bmp As New Bitmap(src.PixelWidth, src.PixelHeight, format)
        ' The Stride and Scan0 from this lock tell CopyPixels where each GDI row begins, so the
        ' WPF pixels land in GDI's row layout.
        Dim bmpBits As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, format)
        ' The conversion is given no palette and an alpha threshold of 0.
        Dim converted As New FormatConvertedBitmap(src, System.Windows.Media.PixelFormats.Bgra32, Nothing, 0)
        ' An empty rectangle copies the whole image, and the buffer size is Stride times Height,
        ' the size of the locked area.
        converted.CopyPixels(System.Windows.Int32Rect.Empty, bmpBits.Scan0, bmpBits.Stride * bmpBits.Height, bmpBits.Stride)
        bmp.UnlockBits(bmpBits)
        Return bmp
    End Function

    ''' <summary>
    ''' A 32 bpp ARGB bitmap of an indexed (GIF) source: src is encoded as a GIF, which keeps its
    ''' palette and transparency, and GDI reads that back.
    ''' </summary>
    Private Shared Function GenerateBitmapFromGif(ByVal src As BitmapSource) As Bitmap
        Dim encoder As New GifBitmapEncoder()
        ' Only one frame, built from src, is encoded.
        encoder.Frames.Add(BitmapFrame.Create(src))
        Using stream As New IO.MemoryStream()
            encoder.Save(stream)
            Using gif As New Bitmap(stream)
                ' GDI+ needs the stream to stay open as long as a bitmap made from it lives, so a
                ' copy is returned before the stream and the bitmap read from it are disposed.
                Return New Bitmap(gif)
            End Using
        End Using
    End Function
End Class
End Namespace
