' Exports every row of the media table in data.db as an image file in a media folder. Load opens
' the database and sizes the progress bar to the row count. The button reads the rows again,
' decodes each blob and saves it as JPEG or PNG according to its type.
Imports System.IO

Public Class Form1

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cDatabase.databaseFilename = "data.db"
        If Not cDatabase.openConnection Then
            MsgBox("Could not open database", MsgBoxStyle.Critical)
            Button1.Enabled = False
        Else
            Dim rows As DataRowCollection = cDatabase.getRecords("media", "", "")
            ProgressBar1.Maximum = rows.Count
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The path is relative, so the folder is made under the current working directory, and a
        ' file with the same name is overwritten.
        Directory.CreateDirectory("media")
        Dim rows As DataRowCollection = cDatabase.getRecords("media", "", "")

        Dim lastSecond As Integer = 0
        For Each row As DataRow In rows
            ProgressBar1.Increment(1)
            Dim bytes() As Byte = row("f_main")
            Using imageMs As New MemoryStream(bytes), img As Image = Image.FromStream(imageMs)
                Dim filename As String = row("f_name")
                ' Type 1 gives a .jpg file; every other value, including 0, gives a .png file.
                If CInt(row("f_type")) = 1 Then
                    filename &= ".jpg"
                    img.Save(Path.Combine("media", filename), System.Drawing.Imaging.ImageFormat.Jpeg)
                Else
                    filename &= ".png"
                    img.Save(Path.Combine("media", filename), System.Drawing.Imaging.ImageFormat.Png)
                End If
            End Using
            ' Yields to the message loop only when the clock's second changes, about once a
            ' second, so the window repaints without calling DoEvents on every row.
            If Not lastSecond = Now.Second Then
                lastSecond = Now.Second
                Application.DoEvents()
            End If
        Next
        ProgressBar1.Value = 0
    End Sub
End Class
