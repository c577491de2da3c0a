''' <summary>
''' Drives Form1 over a fresh data.db that addMedia fills with media rows. Showing the form sizes
''' the progress bar from the media rows. Clicking Button1 writes each row's image into a media
''' subfolder of the working folder, named by f_name, as png for type 0 and jpg for type 1. The last
''' test checks that clsDatabase reports failure when its filename points at a folder.
''' </summary>
Public Class Form1Tests

    <Fact>
    Sub StartSetsTheBarMaximumToTheMediaRows()
        freshFolder()
        addMedia("one", imageBytes(4, 3, Imaging.ImageFormat.Png), 0)
        addMedia("two", imageBytes(4, 3, Imaging.ImageFormat.Png), 0)
        Using form As New Form1
            form.Show()
            Assert.Equal(2, form.ProgressBar1.Maximum)
            Assert.True(form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Sub ExportWritesEachRowIntoMediaByItsType()
        Dim folder As String = freshFolder()
        ' The two rows have different sizes, so each exported file can be matched to its row.
        addMedia("red", imageBytes(40, 30, Imaging.ImageFormat.Png), 0)
        addMedia("photo", imageBytes(20, 10, Imaging.ImageFormat.Jpeg), 1)
        Using form As New Form1
            form.Show()
            form.Button1.PerformClick()
            ' After the export the bar is back at 0.
            Assert.Equal(0, form.ProgressBar1.Value)
        End Using
        Using png As Image = Image.FromFile(Path.Combine(folder, "media", "red.png")),
              jpg As Image = Image.FromFile(Path.Combine(folder, "media", "photo.jpg"))
            Assert.Equal(Imaging.ImageFormat.Png, png.RawFormat)
            Assert.Equal(New Size(40, 30), png.Size)
            Assert.Equal(Imaging.ImageFormat.Jpeg, jpg.RawFormat)
            Assert.Equal(New Size(20, 10), jpg.Size)
        End Using
    End Sub

    <Fact>
    Sub OpenConnectionFailsWhenDataDbCannotBeOpened()
        Dim folder As String = freshFolder()
        ' Pointing databaseFilename at the folder itself makes opening fail, and connectionIsOpen
        ' stays False.
        Dim database As New clsDatabase With {.databaseFilename = folder}
        Assert.False(database.openConnection())
        Assert.False(database.connectionIsOpen)
    End Sub

End Class
