' Shared helpers for day-month-year date text, for converting images to and from bytes and Base64,
' and for the strResult value that many methods return. Base64 text is decoded to bytes and then
' rebuilt as an image. The reverse path serialises the image with ImageConverter and encodes those
' bytes.
Imports System.IO

Public Module modGeneral

    Public baseDir As String

    ''' <summary>
    ''' Produces ddMMyyyy plus a space, zero-padding day and month: day 5 of month 3 gives "0503",
    ''' then the year. The time uses the current culture's short format. Seconds are appended as
    ''' ":ss" whenever pIncludeSeconds is set, even without the time.
    ''' </summary>
    Public Function getYmd(pDate As DateTime, pIncludeTime As Boolean, Optional pIncludeSeconds As Boolean = False) As String
        Dim result As String = ""

        result = result + Right("0" + pDate.Day.ToString, 2)
        result = result + Right("0" + pDate.Month.ToString, 2)
        result = result + pDate.Year.ToString + " "
        If (pIncludeTime) Then
            result = result + pDate.ToShortTimeString()
        End If
        If (pIncludeSeconds) Then
            result = result + ":" + Right("00" + pDate.Second.ToString, 2)
        End If

        Return result
    End Function


    Public Function getImageFromBytes(pBytes As Byte()) As Image

        ' Image.FromStream needs its stream to stay open. Copying into a new Bitmap lets the
        ' result outlive the stream and the source image, both of which are disposed when the
        ' Using block ends.
        Using ms As New MemoryStream(pBytes), editImage As Image = Image.FromStream(ms)
            Dim preview = New Bitmap(editImage, editImage.Width, editImage.Height)
            Return preview
        End Using

    End Function

    Public Function getImageFromBase64(pString As String) As Image
        Dim result As Image
        Dim b As Byte()

        ' Invalid Base64 text throws a FormatException here.
        b = Convert.FromBase64String(pString)
        result = getImageFromBytes(b)

        Return result

    End Function


    Public Function getBase64FromImage(pImage As Image) As String
        Dim bytes As Byte()
        Dim result As String

        bytes = getBytesFromImage(pImage)
        result = Convert.ToBase64String(bytes)

        Return result

    End Function


    Public Function getBytesFromImage(pImage As Image) As Byte()
        Dim converter As New ImageConverter
        Dim result As Byte()

        result = converter.ConvertTo(pImage, GetType(Byte()))

        Return result

    End Function


    Public Function addEntryToCombobox(pCombobox As ComboBox) As strResult
        Dim result As strResult

        result = New strResult


        Return result

    End Function


    Public Enum eLogType
        debug
        information
        normal
        ''' <summary>
        ''' The brackets let the keyword Error serve as a member name.
        ''' </summary>
        [error]
        warning
        success
    End Enum


    ''' <summary>
    ''' A default-constructed value has resultCode 0 and Nothing in both result and data.
    ''' </summary>
    Public Structure strResult
        Public Property resultCode As Integer
        Public Property result As String
        Public Property data As Object
        Public Sub New(pResult As String)
            resultCode = 0
            result = pResult
            data = Nothing
        End Sub
        Public Sub New(pResultCode As Integer, pResult As String, pData As Object)
            resultCode = pResultCode
            result = pResult
            data = pData
        End Sub
    End Structure


    Public Function saveImageBytesToFile(pBytes As Byte(), pFilename As String) As strResult
        Dim result As New strResult

        Return result

    End Function

End Module
