<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Gives each test a new working folder holding a data.db made from the shipped schema, with the
''' program's three module databases pointed at it as Form1_Load points cDatabase.
''' </summary>
Module TestDatabase

    Function freshFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "imageexporter-" + Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        sessionId = 0
        For Each database As clsDatabase In {cDatabase, cLogDatabase, cComboboxHistoryDatabase}
            database.databaseFilename = Path.Combine(folder, "data.db")
        Next
        cDatabase.executeNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
        Return folder
    End Function

    Function imageBytes(pWidth As Integer, pHeight As Integer, pFormat As Imaging.ImageFormat) As Byte()
        Using bitmap As New Bitmap(pWidth, pHeight), ms As New MemoryStream
            Graphics.FromImage(bitmap).Clear(Color.Red)
            bitmap.Save(ms, pFormat)
            Return ms.ToArray
        End Using
    End Function

    Sub addMedia(pName As String, pBytes As Byte(), pType As Integer)
        cDatabase.insert("media", "f_name,f_main,f_type", "@name,@main,@type",
                         New clsDatabase.strParameter("@name", pName),
                         New clsDatabase.strParameter("@main", pBytes),
                         New clsDatabase.strParameter("@type", pType))
    End Sub

End Module
