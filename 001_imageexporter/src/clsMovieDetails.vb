''' <summary>
''' Maps rows of the movieDetails table to properties and back through cDatabase, which must be
''' assigned before any database call. insert and update write the properties as bound parameters,
''' the getRecord overloads return raw rows, and populate copies a row into the properties by column
''' position. insertUpdate keys on name plus year: it inserts when no row matches, and otherwise
''' takes the matching row's id and updates that row.
''' </summary>
Public Class clsMovieDetails

    Public Property id As Integer
    Public Property name As String
    Public Property year As Integer
    Public Property genres As String
    Public Property image As String
    Public Property imageURL As String
    Public Property ytsURL As String
    Public Property imdbRating As Single
    Public Property synopsis As String
    ''' <summary>
    ''' The class never creates this wrapper, so every database method throws a
    ''' NullReferenceException until a caller sets it.
    ''' </summary>
    Public Property cDatabase As clsDatabase


    ''' <summary>
    ''' Values are bound by name to the placeholders in the VALUES list rather than pasted into the
    ''' SQL. Returns the id SQLite gave the new row.
    ''' </summary>
    Public Function insert(pname As String, pyear As Integer, pgenres As String, pimage As String, pimageURL As String, pytsURL As String, pimdbRating As Single, psynopsis As String) As Integer
        Dim newId As Integer

        newId = cDatabase.insert("movieDetails",
            "name, year, genres, image, imageURL, ytsURL, imdbRating, synopsis",
            "@name, @year, @genres, @image, @imageURL, @ytsURL, @imdbRating, @synopsis",
            New clsDatabase.strParameter("@name", pname),
            New clsDatabase.strParameter("@year", pyear),
            New clsDatabase.strParameter("@genres", pgenres),
            New clsDatabase.strParameter("@image", pimage),
            New clsDatabase.strParameter("@imageURL", pimageURL),
            New clsDatabase.strParameter("@ytsURL", pytsURL),
            New clsDatabase.strParameter("@imdbRating", pimdbRating),
            New clsDatabase.strParameter("@synopsis", psynopsis))

        '#####################################

        Return newId

    End Function
    ''' <summary>
    ''' Inserts the current properties. The id property is neither written nor updated, so callers
    ''' that need the new id must keep the return value.
    ''' </summary>
    Public Function insert() As Integer
        Dim newId As Integer

        newId = insert(name, year, genres, image, imageURL, ytsURL, imdbRating, synopsis)

        Return newId

    End Function

    ''' <summary>
    ''' Adds WHERE and ORDER BY only when their text is non-empty, and returns the first row, or
    ''' Nothing when none match. pSelect, pWhere and pOrderBy go into the SQL as text; values belong
    ''' in pParameters, bound by the names used in pWhere.
    ''' </summary>
    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM movieDetails"
        If (pWhere <> "") Then
            sql = sql + " WHERE " + pWhere
        End If
        If (pOrderBy <> "") Then
            sql = sql + " ORDER BY " + pOrderBy
        End If
        sql = sql + ";"
        records = cDatabase.executeSql(sql, pParameters)
        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function
    ''' <summary>
    ''' Copies nine consecutive columns, id through synopsis in property order, starting at the
    ''' column named pStartField, or at column 0 when it is empty. For a row with columns a, b, id,
    ''' name… and pStartField "id", reading starts at index 2. Returns False and leaves the
    ''' properties unchanged when pDatarow is Nothing.
    ''' </summary>
    Public Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim result As Boolean
        Dim index As Integer

        '#####################################
        If (pDatarow Is Nothing) Then
            result = False
        Else
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            ' These columns have no null check, so a DBNull here throws an InvalidCastException on
            ' conversion.
            id = pDatarow.Item(index)
            index = index + 1
            name = pDatarow.Item(index)
            index = index + 1
            year = pDatarow.Item(index)
            index = index + 1
            genres = pDatarow.Item(index)
            index = index + 1
            ' Only image, imageURL and ytsURL accept NULL; isNull3 turns it into an empty string.
            image = cDatabase.isNull3(pDatarow.Item(index))
            index = index + 1
            imageURL = cDatabase.isNull3(pDatarow.Item(index))
            index = index + 1
            ytsURL = cDatabase.isNull3(pDatarow.Item(index))
            index = index + 1
            imdbRating = pDatarow.Item(index)
            index = index + 1
            synopsis = pDatarow.Item(index)
            index = index + 1

            result = True
        End If

        Return result

    End Function
    Public Function getRecord(pId As Integer) As DataRow
        Dim result As DataRow

        result = getRecord("*", "id = @id", "", New clsDatabase.strParameter("@id", pId))

        Return result

    End Function
    Public Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim result As DataRow

        result = getRecord("*", pWhere, pOrderBy, pParameters)

        Return result

    End Function
    'multiple
    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim sql As String

        Dim result As DataRowCollection

        '#####################################
        sql = "SELECT " + pSelect + " FROM movieDetails WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' Unlike getRecord, this always emits WHERE and ORDER BY, so pWhere and pOrderBy both need
        ' non-empty text for valid SQL.
        result = cDatabase.executeSql(sql, pParameters)

        Return result

    End Function
    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim result As DataRowCollection

        result = getRecords("*", pWhere, pOrderBy, pParameters)

        Return result
    End Function


    ''' <summary>
    ''' Rewrites every column of the row whose id equals the id property, which populate or
    ''' insertUpdate must have set. Returns the number of rows changed, which is 0 when no row has
    ''' that id.
    ''' </summary>
    Public Function update() As Integer
        Dim affectedRows As Integer

        affectedRows = cDatabase.update("movieDetails",
            "name = @name," +
            " year = @year," +
            " genres = @genres," +
            " image = @image," +
            " imageURL = @imageURL," +
            " ytsURL = @ytsURL," +
            " imdbRating = @imdbRating," +
            " synopsis = @synopsis",
            "id = @id",
            New clsDatabase.strParameter("@name", name),
            New clsDatabase.strParameter("@year", year),
            New clsDatabase.strParameter("@genres", genres),
            New clsDatabase.strParameter("@image", image),
            New clsDatabase.strParameter("@imageURL", imageURL),
            New clsDatabase.strParameter("@ytsURL", ytsURL),
            New clsDatabase.strParameter("@imdbRating", imdbRating),
            New clsDatabase.strParameter("@synopsis", synopsis),
            New clsDatabase.strParameter("@id", id))

        Return affectedRows

    End Function


    'actual
    Public Function getRecord1(pMovieName As String) As DataRow
        ' Matches the exact name with no ORDER BY, so when several rows share the name, the first
        ' one SQLite returns is used.
        Dim result As DataRow

        result = getRecord("name = @name", "", New clsDatabase.strParameter("@name", pMovieName))

        Return result
    End Function
    Public Function getRecord1(pMovieName As String, pYear As Integer) As DataRow
        Dim result As DataRow

        result = getRecord("name = @name and year = @year", "",
            New clsDatabase.strParameter("@name", pMovieName),
            New clsDatabase.strParameter("@year", pYear))

        Return result

    End Function
    ''' <summary>
    ''' For example, if a row with the same name and year has id 42, id becomes 42 and update
    ''' overwrites that row with the current properties. With no match, a new row is inserted.
    ''' </summary>
    Public Function insertUpdate() As modGeneral.strResult
        Dim result As New modGeneral.strResult
        Dim record As DataRow
        Dim affectedRows As Integer

        record = getRecord1(name, year)
        If (record Is Nothing) Then
            affectedRows = insert()
        Else
            ' Adopting the found row's id is what makes update target that row instead of the id
            ' held before.
            id = record.Item("id")
            affectedRows = update()
        End If

        Return result

    End Function
    Public Function createAudit() As modGeneral.strResult
        Dim result As New modGeneral.strResult

        'end
        Return result

    End Function

End Class
