''' <summary>
''' Shared helpers: a result structure that most operations return, the log type enum, date
''' formatting, conversions between images, bytes and base64, and a combo box history helper.
''' </summary>
Public Module modGeneral

    Public Structure strResult
        Public Property resultCode As Integer
        Public Property result As String
        Public Property data As Object
        Public Sub New(pResult As String)
            result = pResult
        End Sub
        Public Sub New(pResultCode As Integer, pResult As String, pData As Object)
            resultCode = pResultCode
            result = pResult
            data = pData
        End Sub
    End Structure

    ''' <summary>
    ''' The path always ends in a backslash, so a file name can be appended directly.
    ''' </summary>
    Public baseDir As String = String.Format("{0}{1}", My.Application.Info.DirectoryPath, If(My.Application.Info.DirectoryPath.EndsWith("\"), "", "\"))

    Public Enum eLogType
        debug
        information
        normal
        [error]
        warning
        success
    End Enum

    ''' <summary>
    ''' For a time of 14:07:09, the yyyy-MM-dd date is followed by nothing, by 14:07 or by 14:07:09;
    ''' HH is 24-hour, and the fixed order sorts correctly as text.
    ''' </summary>
    Public Function getYmd(pDate As Date, pIncludeTime As Boolean, Optional pIncludeSeconds As Boolean = False) As String
        If Not pIncludeTime Then Return String.Format("{0:yyyy-MM-dd}", pDate)
        If Not pIncludeSeconds Then Return String.Format("{0:yyyy-MM-dd HH:mm}", pDate)
        Return String.Format("{0:yyyy-MM-dd HH:mm:ss}", pDate)
    End Function

    Public Function getImageFromBytes(pBytes As Byte()) As Image
        Using ms As New IO.MemoryStream(pBytes), source As Image = Image.FromStream(ms)
            ' Copies the image into a new Bitmap so the returned image does not depend on the
            ' stream, which is disposed when the Using block ends.
            Return New Bitmap(source)
        End Using
    End Function

    Public Function getImageFromBase64(pString As String) As Image
        Return getImageFromBytes(Convert.FromBase64String(pString))
    End Function

    Public Function getBase64FromImage(pImage As Image) As String
        Return Convert.ToBase64String(getBytesFromImage(pImage))
    End Function

    Public Function getBytesFromImage(pImage As Image) As Byte()
        Using ms As New IO.MemoryStream
            ' Always encodes as JPEG whatever the source format, so transparency is lost and
            ' quality may drop.
            pImage.Save(ms, Imaging.ImageFormat.Jpeg)
            Return ms.ToArray
        End Using
    End Function

    Public Function addEntryToCombobox(pCombobox As ComboBox) As strResult
        Dim item As String = pCombobox.Text
        If item > "" Then
            pCombobox.Items.Insert(0, item)
            Dim count As Integer = pCombobox.Items.Count
            ' Scans from the last item down to index 1, skipping the entry just inserted at the
            ' top, and removes case-insensitive duplicates. For example, items b, A with text a
            ' become a, b, A, then A is removed, leaving a, b. Text is set again after each
            ' removal.
            For cc As Integer = count To 2 Step -1
                If pCombobox.Items(cc - 1).ToString.ToLower = item.ToLower Then
                    pCombobox.Items.RemoveAt(cc - 1)
                    pCombobox.Text = item
                End If
            Next
        End If
        Return New strResult("OK")
    End Function

    Public Function saveImageBytesToFile(pBytes As Byte(), pFilename As String) As strResult
        Using ms As New IO.MemoryStream(pBytes), img As Image = Image.FromStream(ms)
            ' Picks the format from the last three letters, ignoring case; any other extension,
            ' such as jpeg, writes no file but still returns OK.
            Dim ext As String = pFilename.Substring(pFilename.Length - 3).ToLower
            Select Case ext
                Case "jpg"
                    img.Save(pFilename, Imaging.ImageFormat.Jpeg)
                Case "png"
                    img.Save(pFilename, Imaging.ImageFormat.Png)
            End Select
        End Using
        Return New strResult("OK")
    End Function

End Module
