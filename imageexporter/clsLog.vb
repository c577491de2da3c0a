''' <summary>
''' Reads and writes single log entries and offers shortcuts that stamp a new entry with the current
''' time and session. Writes go to the log table through insert and update. Reads go through the
''' vwLog view, and populate fills the entry and its nested session from that one row. Each instance
''' uses the shared log database assigned in its constructor.
''' </summary>
Public Class clsLog

    Public Property id As Integer
    Public Property [date] As String
    Public Property type As String
    Public Property detail As String
    Public Property sessionId As Integer
    Public Property session As New clsSession
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Used only by insert and update; reads use from1 instead.
    ''' </summary>
    Private thisTable As String = "log" ' Table name. Ensure that this is correct
    Private select1 As String = "*"
    Private from1 As String = "vwLog"

    Public Sub New()
        cDatabase = cLogDatabase
    End Sub

    ''' <summary>
    ''' Loads entry pId at once; if no row matches, getRecord skips populate and the fields keep
    ''' their defaults.
    ''' </summary>
    Public Sub New(pId As Integer)
        cDatabase = cLogDatabase
        getRecord(pId)
    End Sub

    Public Function insert(pdate As String, ptype As String, pdetail As String, psessionId As Integer) As Integer
        ' The value returned by the database insert is kept on id as well as returned, so a later
        ' update targets the same row.
        id = cDatabase.insert(thisTable,
                                  "date,type,detail,sessionId",
                                  "@date,@type,@detail,@sessionId",
                                  {New clsDatabase.strParameter With {.name = "@date", .value = pdate},
                                   New clsDatabase.strParameter With {.name = "@type", .value = ptype},
                                   New clsDatabase.strParameter With {.name = "@detail", .value = pdetail},
                                   New clsDatabase.strParameter With {.name = "@sessionId", .value = psessionId}})
        Return id
    End Function

    Public Function insert() As Integer
        Return insert([date], type, detail, sessionId)
    End Function

    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim row As DataRow = cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
        If row Is Nothing Then Return Nothing
        populate(row)
        Return row
    End Function

    Public Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim offset As Integer = 0
        ' With a start field, reading begins at the column after it: if getStartFieldIndex returns
        ' 5, id comes from column 6 and sessionId from column 10. A result of -1 returns False
        ' before any property changes.
        If pStartField > "" Then
            offset = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            If offset = -1 Then Return False
            offset += 1
        End If

        ' Columns are read by position, so the row must hold id, date, type, detail and sessionId
        ' in that order from offset; DBNull becomes 0 or Nothing.
        id = If(IsDBNull(pDatarow(offset + 0)), 0, pDatarow(offset + 0))
        [date] = If(IsDBNull(pDatarow(offset + 1)), Nothing, pDatarow(offset + 1))
        type = If(IsDBNull(pDatarow(offset + 2)), Nothing, pDatarow(offset + 2))
        detail = If(IsDBNull(pDatarow(offset + 3)), Nothing, pDatarow(offset + 3))
        sessionId = If(IsDBNull(pDatarow(offset + 4)), 0, pDatarow(offset + 4))

        ' Session fields are taken from the columns after xSession. If that column is absent,
        ' session.populate returns False and the session keeps its previous values, but this
        ' method still returns True.
        session.populate(pDatarow, "xSession")
        Return True
    End Function

    Public Function getRecord(pId As Integer) As DataRow
        ' Matches on the logId column of vwLog.
        Return getRecord($"logId={pId}", "")
    End Function

    Public Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Return getRecord(select1, pWhere, pOrderBy, pParameters)
    End Function

    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Return cDatabase.getRecords(pSelect, from1, pWhere, pOrderBy, pParameters)
    End Function

    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Return cDatabase.getRecords(select1, from1, pWhere, pOrderBy, pParameters)
    End Function

    Public Function update() As Integer
        ' id fills @logId in the where clause, so id must hold an existing row's id, set by insert
        ' or by a load, before update is called.
        Return cDatabase.update(thisTable,
                                "date=@date,type=@type,detail=@detail,sessionId=@sessionId",
                                "logId=@logId",
                                {New clsDatabase.strParameter With {.name = "@logId", .value = id},
                                 New clsDatabase.strParameter With {.name = "@date", .value = [date]},
                                 New clsDatabase.strParameter With {.name = "@type", .value = type},
                                 New clsDatabase.strParameter With {.name = "@detail", .value = detail},
                                 New clsDatabase.strParameter With {.name = "@sessionId", .value = sessionId}})
    End Function

    Public Function logInfo(pDetail As String) As strResult
        Return log(eLogType.information, pDetail)
    End Function

    Public Function logError(pDetail As String) As strResult
        Return log(eLogType.error, pDetail)
    End Function

    Public Function logSuccess(pDetail As String) As strResult
        Return log(eLogType.success, pDetail)
    End Function

    Public Function logWarning(pDetail As String) As strResult
        Return log(eLogType.warning, pDetail)
    End Function

    Public Function logDebug(pDetail As String) As strResult
        Return log(eLogType.debug, pDetail)
    End Function

    Public Function log(pType As eLogType, pDetail As String) As strResult
        ' The type column gets the first letter of the enum name, so error is stored as e, warning
        ' as w and debug as d. The date includes seconds, and the session is whatever
        ' modSpecific.sessionId holds, which is 0 until startSession runs.
        Return New strResult("OK") With {.data = insert(getYmd(Now, True, True), $"{pType}".Substring(0, 1), pDetail, modSpecific.sessionId)}
    End Function

End Class
