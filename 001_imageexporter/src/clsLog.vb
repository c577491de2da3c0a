''' <summary>
''' One row of the log table. cDatabase must be set before any database call.
''' </summary>
Public Class clsLog

    ''' <summary>
    ''' Not written by insert. update keys on it, so it must come from populate or from the id that
    ''' insert returns.
    ''' </summary>
    Public Property id As Integer
    ''' <summary>
    ''' Passed to the database unchanged. Nothing in this class produces or checks the millisecond
    ''' value.
    ''' </summary>
    Public Property [date] As String 'unix timestamp in milliseconds
    ''' <summary>
    ''' insert and update bind whatever string it holds.
    ''' </summary>
    Public Property type As String
    Public Property detail As String
    Public Property sessionId As Integer
    ''' <summary>
    ''' Neither populate nor insert touches this object. The link to the session row is stored
    ''' through sessionId.
    ''' </summary>
    Public Property session As clsSession
    ''' <summary>
    ''' Must be set before insert, getRecord, getRecords, populate or update, since each of them
    ''' calls through it.
    ''' </summary>
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Returns the new row id from clsDatabase.insert. The id property is not updated.
    ''' </summary>
    Public Function insert(pdate As String, ptype As String, pdetail As String, psessionId As Integer) As Integer
        Dim newId As Integer

        ' id is not written. The database supplies it.
        newId = cDatabase.insert("log", "date, type, detail, sessionId", "@date, @type, @detail, @sessionId",
            New clsDatabase.strParameter("@date", pdate),
            New clsDatabase.strParameter("@type", ptype),
            New clsDatabase.strParameter("@detail", pdetail),
            New clsDatabase.strParameter("@sessionId", psessionId))
        Return newId
    End Function
    Public Function insert() As Integer
        Dim result As Integer

        ' Sends the current property values. Only sessionId is written, and the session object is
        ' not consulted.
        result = insert([date], type, detail, sessionId)

        Return result

    End Function


    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM log WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' WHERE and ORDER BY are always emitted, so both clause arguments must be non-empty. They
        ' go into the SQL as text, and only pParameters are bound.
        records = cDatabase.executeSql(sql, pParameters)
        ' Keeps only the first row, or Nothing when none match.
        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function
    Public Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim result As Boolean
        Dim index As Integer

        '#####################################
        If (pDatarow Is Nothing) Then
            result = False
        Else
            ' Reads id, date, type, detail and sessionId in sequence from the start index. None
            ' may be DBNull, since it cannot convert to these property types.
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            ' Reading begins at getStartFieldIndex. With row columns label, id, date and so on,
            ' pStartField "id" gives 1 and label is skipped. An unknown name gives the column
            ' count, so this read throws.
            id = pDatarow.Item(index)
            index = index + 1
            [date] = pDatarow.Item(index)
            index = index + 1
            type = pDatarow.Item(index)
            index = index + 1
            detail = pDatarow.Item(index)
            index = index + 1
            ' Columns after sessionId are ignored, so a row with extra trailing columns still
            ' populates.
            sessionId = pDatarow.Item(index)

            result = True
        End If

        Return result

    End Function
    Public Function getRecord(pId As Integer) As DataRow
        Dim result As DataRow

        ' Ordering by id on a single-id match only satisfies the required ORDER BY.
        result = getRecord("*", "id = @id", "id", New clsDatabase.strParameter("@id", pId))

        Return result

    End Function
    Public Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim result As DataRow

        ' Selects every column, which populate can read only if the table's column order matches
        ' its own.
        result = getRecord("*", pWhere, pOrderBy, pParameters)

        Return result

    End Function
    'multiple
    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        ' Follows the same clause rules as getRecord, but all matching rows come back. The result
        ' is an empty collection when none match.
        Dim sql As String

        Dim result As DataRowCollection

        '#####################################
        sql = "SELECT " + pSelect + " FROM log WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        result = cDatabase.executeSql(sql, pParameters)

        Return result

    End Function
    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim result As DataRowCollection

        ' Passes pParameters on as the ParamArray, so the bound values reach executeSql unchanged.
        result = getRecords("*", pWhere, pOrderBy, pParameters)

        Return result
    End Function


    Public Function update() As Integer
        Dim affectedRows As Integer

        ' Every column of row id is rewritten with the current property values.
        affectedRows = cDatabase.update("log",
            "date = @date," +
            " type = @type," +
            " detail = @detail," +
            " sessionId = @sessionId",
            "id = @id",
            New clsDatabase.strParameter("@date", [date]),
            New clsDatabase.strParameter("@type", type),
            New clsDatabase.strParameter("@detail", detail),
            New clsDatabase.strParameter("@sessionId", sessionId),
            New clsDatabase.strParameter("@id", id))

        ' The count is 0 when no row has this id, for example when id was never assigned after
        ' insert.
        Return affectedRows
    End Function


    'actual
    Public Function logInfo(pDetail As String) As modGeneral.strResult
        Dim result As modGeneral.strResult

        ' The logX wrappers differ only in the eLogType they pass to log.
        result = log(modGeneral.eLogType.information, pDetail)

        Return result
    End Function
    Public Function logError(pDetail As String) As modGeneral.strResult
        Dim result As modGeneral.strResult

        result = log(modGeneral.eLogType.error, pDetail)

        Return result
    End Function
    Public Function logSuccess(pDetail As String) As modGeneral.strResult
        Dim result As modGeneral.strResult

        result = log(modGeneral.eLogType.success, pDetail)

        Return result
    End Function
    Public Function logWarning(pDetail As String) As modGeneral.strResult
        Dim result As modGeneral.strResult

        result = log(modGeneral.eLogType.warning, pDetail)

        Return result
    End Function
    Public Function logDebug(pDetail As String) As modGeneral.strResult
        Dim result As modGeneral.strResult

        result = log(modGeneral.eLogType.debug, pDetail)

        Return result
    End Function
    Public Function log(pType As modGeneral.eLogType, pDetail As String) As modGeneral.strResult
        Dim result As New modGeneral.strResult

        Return result
    End Function
End Class
