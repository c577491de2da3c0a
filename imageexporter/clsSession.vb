''' <summary>
''' Records one run of the application as a row in the sessions table: who ran it, on which
''' computer, which title and version, and when it started and finished. The parameterless
''' constructor fills these from the environment. startSession inserts the row and publishes its id
''' in modSpecific.sessionId, and finishSession later reloads that row, stamps the finish time and
''' writes it back. Log entries carry the same id, and clsLog fills a nested instance from its view
''' through populate.
''' </summary>
Public Class clsSession
    Public Property id As Integer
    Public Property user As String
    Public Property computer As String
    Public Property dateStarted As String
    Public Property application As String
    Public Property version As String
    Public Property dateFinished As String
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Both reads and writes use this table, since from1 is initialised from it.
    ''' </summary>
    Private thisTable As String = "sessions" ' Table name. Ensure that this is correct
    Private select1 As String = ""
    Private from1 As String = thisTable

    ''' <summary>
    ''' Fills user, computer, start time, title and version; dateFinished stays Nothing until
    ''' finishSession sets it.
    ''' </summary>
    Public Sub New()
        cDatabase = cLogDatabase
        setDefaults()
    End Sub

    ''' <summary>
    ''' Skips setDefaults; if no row has this id, the fields stay unset.
    ''' </summary>
    Public Sub New(pId As Integer)
        cDatabase = cLogDatabase
        getRecord(pId)
    End Sub

    Public Function setDefaults() As strResult
        ' Reads the USERNAME and COMPUTERNAME environment variables; Environ gives an empty string
        ' when a variable is not set.
        user = Environ("username")
        computer = Environ("computername")
        dateStarted = getYmd(Now, True, True)
        application = My.Application.Info.Title
        version = My.Application.Info.Version.ToString
        Return New strResult("OK")
    End Function

    Public Function insert(pusername As String, pcomputerName As String, pdateStarted As String, papplicationName As String, pversion As String, pDateFinished As String) As Integer
        id = cDatabase.insert(thisTable,
                                  "user,computer,dateStarted,application,version,dateFinished",
                                  "@username,@computerName,@dateStarted,@applicationName,@version,@dateFinished",
                                  {New clsDatabase.strParameter With {.name = "@username", .value = pusername},
                                   New clsDatabase.strParameter With {.name = "@computerName", .value = pcomputerName},
                                   New clsDatabase.strParameter With {.name = "@dateStarted", .value = pdateStarted},
                                   New clsDatabase.strParameter With {.name = "@applicationName", .value = papplicationName},
                                   New clsDatabase.strParameter With {.name = "@version", .value = pversion},
                                   New clsDatabase.strParameter("@dateFinished", pDateFinished)})
        Return id
    End Function

    Public Function insert() As Integer
        Return insert(user, computer, dateStarted, application, version, dateFinished)
    End Function

    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim row As DataRow = cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
        If row Is Nothing Then Return Nothing
        populate(row)
        Return row
    End Function

    Public Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim offset As Integer = 0
        ' With xSession as the start field, the seven columns after it are read, which is how
        ' clsLog fills its session from a vwLog row.
        If pStartField > "" Then
            offset = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            If offset = -1 Then Return False
            offset += 1
        End If

        ' Expects the columns in the order sessionId, user, computer, dateStarted, application,
        ' version, dateFinished, starting at offset; DBNull becomes 0 or Nothing.
        id = If(IsDBNull(pDatarow(offset + 0)), 0, pDatarow(offset + 0))
        user = If(IsDBNull(pDatarow(offset + 1)), Nothing, pDatarow(offset + 1))
        computer = If(IsDBNull(pDatarow(offset + 2)), Nothing, pDatarow(offset + 2))
        dateStarted = If(IsDBNull(pDatarow(offset + 3)), Nothing, pDatarow(offset + 3))
        application = If(IsDBNull(pDatarow(offset + 4)), Nothing, pDatarow(offset + 4))
        version = If(IsDBNull(pDatarow(offset + 5)), Nothing, pDatarow(offset + 5))
        dateFinished = If(IsDBNull(pDatarow(offset + 6)), Nothing, pDatarow(offset + 6))

        Return True
    End Function

    Public Function getRecord(pId As Integer) As DataRow
        ' Matches on the sessionId column of the sessions table.
        Return getRecord($"sessionId={pId}", "")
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
        ' Every column is written back with id in the where clause, so a load or insert must come
        ' first; otherwise the stored values are replaced by whatever the properties hold.
        Return cDatabase.update(thisTable,
                                "user=@user,computer=@computer,dateStarted=@dateStarted,application=@application,version=@version,dateFinished=@dateFinished",
                                "sessionId=@sessionId",
                                {New clsDatabase.strParameter("@sessionId", id),
                                 New clsDatabase.strParameter("@user", user),
                                 New clsDatabase.strParameter("@computer", computer),
                                 New clsDatabase.strParameter("@dateStarted", dateStarted),
                                 New clsDatabase.strParameter("@application", application),
                                 New clsDatabase.strParameter("@version", version),
                                 New clsDatabase.strParameter("@dateFinished", dateFinished)})
    End Function

    Public Function startSession() As strResult
        ' The new id is returned in data and also set on id and on modSpecific.sessionId, which
        ' log and audit rows and finishSession read.
        sessionId = insert()
        Return New strResult(0, "OK", sessionId)
    End Function

    Public Function finishSession() As strResult
        ' Reloads the row for modSpecific.sessionId first, so the update writes back the stored
        ' values with only dateFinished changed; this relies on startSession having set sessionId.
        getRecord(sessionId)
        dateFinished = getYmd(Now, True, True)
        update()
        Return New modGeneral.strResult("OK")
    End Function

End Class
