''' <summary>
''' Tests the program's data classes against the data.db that freshFolder builds: sessions and log
''' rows, movie details with their audit rows, combobox history, mail records, and the image helpers
''' for base64 and files. Tests that touch the database begin with freshFolder, so each starts from
''' an empty schema with sessionId reset to zero. Session and movie tests start a session first,
''' because later writes are tied to the current session. Each test reads back what it wrote by
''' constructing a class from its stored id and comparing the fields.
''' </summary>
Public Class SessionAndLogTests

    <Fact>
    Sub StartSessionRecordsTheSessionAndFinishSessionStampsIt()
        freshFolder()
        Dim session As New clsSession
        Dim started As strResult = session.startSession()
        Assert.Equal(sessionId, started.data)
        ' Loading by id reads the stored row, so user, computer and application are checked as
        ' saved, and dateFinished stays Nothing until finishSession runs.
        Dim stored As New clsSession(sessionId)
        Assert.Equal(sessionId, stored.id)
        Assert.Equal(Environ("username"), stored.user)
        Assert.Equal(Environ("computername"), stored.computer)
        Assert.Equal("imageexporter", stored.application)
        Assert.Null(stored.dateFinished)

        session.finishSession()
        ' A fresh load is needed to see the stamp, because stored was read before finishSession
        ' ran.
        Assert.NotNull(New clsSession(sessionId).dateFinished)
    End Sub

    <Fact>
    Sub EachLogCallWritesItsTypeLetterUnderTheCurrentSession()
        freshFolder()
        ' The session must be started before logging so that each log row picks up its id.
        Dim session As Integer = New clsSession().startSession().data
        ' Each log call returns its new log id in data, in the same order as details, so one index
        ' pairs them.
        Dim ids As Object() = {cLog.logInfo("info").data, cLog.logError("error").data, cLog.logSuccess("success").data,
                               cLog.logWarning("warning").data, cLog.logDebug("debug").data}
        Dim details As String() = {"info", "error", "success", "warning", "debug"}
        For index As Integer = 0 To 4
            Dim stored As New clsLog(CInt(ids(index)))
            Assert.Equal(details(index), stored.detail)
            ' The type column holds the first letter of the level, so logWarning stores "w".
            Assert.Equal(details(index).Substring(0, 1), stored.type)
            Assert.Equal(session, stored.sessionId)
            ' stored.session loads the linked session row, which is checked through its id and
            ' user.
            Assert.Equal(session, stored.session.id)
            Assert.Equal(Environ("username"), stored.session.user)
        Next
    End Sub

End Class

Public Class MovieDetailsTests

    ''' <summary>
    ''' The rating is fixed, so only name, year, genres and synopsis vary between calls.
    ''' </summary>
    Private Function film(pName As String, pYear As Integer, pGenres As String, pSynopsis As String) As clsMovieDetails
        Return New clsMovieDetails With {.name = pName, .year = pYear, .genres = pGenres, .synopsis = pSynopsis, .imdbRating = 8.3}
    End Function

    <Fact>
    Sub InsertUpdateInsertsANewFilmAndUpdatesAStoredOneWithAnAuditRowPerChange()
        freshFolder()
        Dim session As Integer = New clsSession().startSession().data
        Dim inserted As strResult = film("Heat", 1995, "Crime", "A heist.").insertUpdate()
        Assert.Equal("insert", inserted.result)
        Dim id As Integer = inserted.data
        ' The same name with a different year inserts a second row, so a stored film is matched on
        ' name and year together.
        Assert.Equal("insert", film("Heat", 1986, "Crime", "Another film.").insertUpdate().result)

        ' The same name and year with new genres and synopsis updates the first row and returns
        ' its id.
        Dim updated As strResult = film("Heat", 1995, "Crime, Drama", "A long heist.").insertUpdate()
        Assert.Equal("update", updated.result)
        Assert.Equal(id, updated.data)
        Assert.Equal("Crime, Drama", New clsMovieDetails(id).genres)

        Dim audits As DataRowCollection = New clsAudit().getRecords("", "auditId")
        ' Two audit rows are expected, one for each changed field; name, year and rating were
        ' unchanged and add none.
        Assert.Equal(2, audits.Count)
        Dim expected As String()() = {New String() {"Genres", "Crime", "Crime, Drama"}, New String() {"Synopsis", "A heist.", "A long heist."}}
        For index As Integer = 0 To 1
            Dim audit As New clsAudit(CInt(audits(index)("auditId")))
            ' Each audit row names the table, the film id and the session started above; they are
            ' compared as strings so the property types need not match.
            Assert.Equal({"movieDetails", id.ToString, session.ToString}, {audit.table, audit.referenceId.ToString, audit.sessionId.ToString})
            ' Each row holds the field name and the old and new values, for example Genres from
            ' "Crime" to "Crime, Drama".
            Assert.Equal(expected(index), {audit.field, audit.valueFrom, audit.valueTo})
        Next
    End Sub

    <Fact>
    Sub ACaseOnlyChangeIsSavedWithoutAnAuditRow()
        freshFolder()
        Dim id As Integer = film("Heat", 1995, "Crime", "A heist.").insertUpdate().data
        ' A change in letter case only still counts as an update, and the new text is saved.
        Assert.Equal("update", film("Heat", 1995, "CRIME", "A heist.").insertUpdate().result)
        Assert.Equal("CRIME", New clsMovieDetails(id).genres)
        ' No audit row is written for it, so the change check ignores case. This test starts no
        ' session.
        Assert.Equal(0, New clsAudit().getRecords("", "").Count)
    End Sub

End Class

Public Class ComboboxHistoryTests

    ''' <summary>
    ''' Copies the items into an array so that whole lists can be compared in order.
    ''' </summary>
    Private Function items(pCombobox As ComboBox) As Object()
        Return pCombobox.Items.Cast(Of Object).ToArray
    End Function

    <Fact>
    Sub InsertUpdateStoresAValueOnceAndRefreshesItsDate()
        freshFolder()
        Using form As New Form With {.Name = "frmSearch"}, box As New ComboBox With {.Name = "cboTitle"}
            Dim history As New clsComboboxHistory(form, box) With {.value = "Heat"}
            Dim inserted As strResult = history.insertUpdate()
            ' The result words here are "inserted" and "updated", not the "insert" and "update" of
            ' clsMovieDetails.
            Assert.Equal("inserted", inserted.result)
            ' Backdates the stored row directly, so the next call can be seen to refresh the date.
            cComboboxHistoryDatabase.update("comboboxHistory", "date=@date", "comboboxHistoryId=@id",
                                            New clsDatabase.strParameter("@date", "2000-01-01 00:00:00"),
                                            New clsDatabase.strParameter("@id", inserted.data))

            ' Saving the same value again updates the existing row instead of adding one, and
            ' returns the same id.
            Dim updated As strResult = history.insertUpdate()
            Assert.Equal("updated", updated.result)
            Assert.Equal(inserted.data, updated.data)
            Dim stored As New clsComboboxHistory(CInt(inserted.data))
            Assert.NotEqual("2000-01-01 00:00:00", stored.date)
            ' The form and combobox names come from the controls' Name properties, and username
            ' from the environment.
            Assert.Equal({Environ("username"), "frmSearch", "cboTitle", "Heat"}, {stored.username, stored.form, stored.combobox, stored.value})
            Assert.Equal(1, history.getRecords1().Count)
        End Using
    End Sub

    <Fact>
    Sub PopulateComboboxAddsTheNewestValuesOfItsComboboxUpToTheMaximum()
        freshFolder()
        Using form As New Form With {.Name = "frmSearch"}, box As New ComboBox With {.Name = "cboTitle"}
            Dim history As New clsComboboxHistory(form, box)
            ' Rows are inserted out of date order, plus one for another combobox, to show that
            ' results are sorted by date and filtered by combobox name.
            history.insert(history.username, "2024-01-01 00:00:00", "frmSearch", "cboTitle", "old")
            history.insert(history.username, "2026-01-01 00:00:00", "frmSearch", "cboTitle", "new")
            history.insert(history.username, "2025-01-01 00:00:00", "frmSearch", "cboTitle", "middle")
            history.insert(history.username, "2027-01-01 00:00:00", "frmSearch", "cboOther", "other")
            ' With a maximum of 2, the three cboTitle rows give the newest two, newest first. The
            ' cboOther row is left out even though it is the newest of all.
            history.populateCombobox(box, 2)
            Assert.Equal({"new", "middle"}, items(box))
        End Using
    End Sub

    <Fact>
    Sub AddEntryToComboboxPutsTheTextFirstAndDropsOlderCopiesInAnyCase()
        Using box As New ComboBox
            box.Text = "Heat"
            box.Items.AddRange({"heat", "Ronin", "HEAT"})
            ' The current text goes to the front, and items equal to it ignoring case are removed.
            ' Here "heat" and "HEAT" go, and "Ronin" follows.
            addEntryToCombobox(box)
            Assert.Equal({"Heat", "Ronin"}, items(box))
            box.Text = ""
            ' Empty text adds nothing and leaves the list as it was.
            addEntryToCombobox(box)
            Assert.Equal({"Heat", "Ronin"}, items(box))
        End Using
    End Sub

End Class

Public Class MailTests

    <Fact>
    Sub MailIsInsertedLoadedUpdatedAndLoadedAgain()
        freshFolder()
        Dim other As Integer = New clsMail With {.messageId = "<0@example.com>", .subject = "Other"}.insert()
        Dim id As Integer = New clsMail With {.messageId = "<1@example.com>", .fromEmailAddress = "ann@example.com", .fromName = "Ann",
                                              .toEmailAddress = "bob@example.com", .toName = "Bob", .date = "2026-12-16 10:00", .subject = "Hello"}.insert()
        Dim loaded As New clsMail(id)
        Assert.Equal({"<1@example.com>", "ann@example.com", "Ann", "bob@example.com", "Bob", "2026-12-16 10:00", "Hello"},
                     {loaded.messageId, loaded.fromEmailAddress, loaded.fromName, loaded.toEmailAddress, loaded.toName, loaded.date, loaded.subject})

        loaded.subject = "Re: Hello"
        loaded.toName = "Bea"
        ' update is expected to return 1 for the single changed row.
        Assert.Equal(1, loaded.update())
        Dim again As New clsMail(id)
        Assert.Equal({id.ToString, "<1@example.com>", "Bea", "Re: Hello"}, {again.id.ToString, again.messageId, again.toName, again.subject})
        Assert.Equal("Other", New clsMail(other).subject)
    End Sub

End Class

Public Class ImageTests

    <Fact>
    Sub Base64RoundTripsAnImageAsJpeg()
        Using source As New Bitmap(12, 8)
            Dim text As String = getBase64FromImage(source)
            ' The decoded bytes begin with the JPEG start marker, so the image was encoded as
            ' JPEG.
            Assert.Equal(New Byte() {&HFF, &HD8}, Convert.FromBase64String(text).Take(2).ToArray)
            Using result As Image = getImageFromBase64(text)
                Assert.Equal(source.Size, result.Size)
            End Using
        End Using
    End Sub

    <Fact>
    Sub SaveImageBytesToFileWritesJpgAndPngByTheirEndingAndNothingElse()
        Dim folder As String = freshFolder()
        ' The same PNG bytes are passed for all three names, so the output format follows the file
        ' ending alone, matched ignoring case as "b.PNG" shows.
        Dim bytes As Byte() = imageBytes(6, 4, Imaging.ImageFormat.Png)
        saveImageBytesToFile(bytes, Path.Combine(folder, "a.jpg"))
        saveImageBytesToFile(bytes, Path.Combine(folder, "b.PNG"))
        saveImageBytesToFile(bytes, Path.Combine(folder, "c.gif"))
        Using jpg As Image = Image.FromFile(Path.Combine(folder, "a.jpg")), png As Image = Image.FromFile(Path.Combine(folder, "b.PNG"))
            Assert.Equal(Imaging.ImageFormat.Jpeg, jpg.RawFormat)
            Assert.Equal(Imaging.ImageFormat.Png, png.RawFormat)
        End Using
        ' An ending other than jpg or png writes no file.
        Assert.False(File.Exists(Path.Combine(folder, "c.gif")))
    End Sub

End Class
