''' <summary>
''' Records one run of the application as a row in the Session table: user, computer, start and
''' finish text, application and version. startSession inserts the row from the current properties
''' and keeps the new id both in id and in the shared sessionId. finishSession later stamps
''' dateFinished and rewrites the row by id, so id must already be set, normally by startSession on
''' the same instance. populate resets everything through setDefaults before copying a row by column
''' position, and cDatabase must be assigned before any database call.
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

    Public Function setDefaults() As modGeneral.strResult
        Dim result As New modGeneral.strResult

        id = 0
        user = ""
        computer = ""
        dateStarted = ""
        application = ""
        version = ""
        dateFinished = ""


        Return result
    End Function

    Public Function insert(pusername As String, pcomputerName As String, pdateStarted As String, papplicationName As String, pversion As String, pDateFinished As String) As Integer
        Dim newId As Integer

        newId = cDatabase.insert("Session",
            "user, computer, dateStarted, application, version, dateFinished",
            "@username, @computerName, @dateStarted, @applicationName, @version, @dateFinished",
            New clsDatabase.strParameter("@username", pusername),
            New clsDatabase.strParameter("@computerName", pcomputerName),
            New clsDatabase.strParameter("@dateStarted", pdateStarted),
            New clsDatabase.strParameter("@applicationName", papplicationName),
            New clsDatabase.strParameter("@version", pversion),
            New clsDatabase.strParameter("@dateFinished", pDateFinished))
        Return newId
    End Function
    ''' <summary>
    ''' Uses the current properties; the id property is ignored and is not updated.
    ''' </summary>
    Public Function insert() As Integer
        Dim result As Integer

        result = insert(user, computer, dateStarted, application, version, dateFinished)

        Return result

    End Function

    ''' <summary>
    ''' WHERE and ORDER BY are always emitted, so pWhere and pOrderBy both need non-empty text.
    ''' Returns the first row, or Nothing when none match.
    ''' </summary>
    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM Session WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        records = cDatabase.executeSql(sql, pParameters)
        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function
    ''' <summary>
    ''' Because setDefaults runs first, a Nothing row leaves every property zero or empty instead of
    ''' holding a previous row's values, and the method returns False. Otherwise seven consecutive
    ''' columns, id through dateFinished, are read from the pStartField column onward, with no
    ''' DBNull handling.
    ''' </summary>
    Public Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim result As Boolean
        Dim index As Integer

        setDefaults()

        '#####################################
        If (pDatarow Is Nothing) Then
            result = False
        Else
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            id = pDatarow.Item(index)
            index = index + 1
            user = pDatarow.Item(index)
            index = index + 1
            computer = pDatarow.Item(index)
            index = index + 1
            dateStarted = pDatarow.Item(index)
            index = index + 1
            application = pDatarow.Item(index)
            index = index + 1
            version = pDatarow.Item(index)
            index = index + 1
            dateFinished = pDatarow.Item(index)
            index = index + 1
            result = True
        End If

        Return result

    End Function
    Public Function getRecord(pId As Integer) As DataRow
        Dim result As DataRow

        ' Passes "id" as the ORDER BY because this getRecord always emits that clause and needs
        ' non-empty text.
        result = getRecord("*", "id = @id", "id", New clsDatabase.strParameter("@id", pId))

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
        sql = "SELECT " + pSelect + " FROM Session WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' Same rule as getRecord: both clauses are always emitted.
        result = cDatabase.executeSql(sql, pParameters)

        Return result

    End Function
    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim result As DataRowCollection

        result = getRecords("*", pWhere, pOrderBy, pParameters)

        Return result
    End Function


    ''' <summary>
    ''' Rewrites every column of the row whose id equals the id property. Returns the count of rows
    ''' changed, which is 0 when no row has that id.
    ''' </summary>
    Public Function update() As Integer
        Dim affectedRows As Integer

        affectedRows = cDatabase.update("Session",
            "user = @user," +
            " computer = @computer," +
            " dateStarted = @dateStarted," +
            " application = @application," +
            " version = @version," +
            " dateFinished = @dateFinished",
            "id = @id",
            New clsDatabase.strParameter("@user", user),
            New clsDatabase.strParameter("@computer", computer),
            New clsDatabase.strParameter("@dateStarted", dateStarted),
            New clsDatabase.strParameter("@application", application),
            New clsDatabase.strParameter("@version", version),
            New clsDatabase.strParameter("@dateFinished", dateFinished),
            New clsDatabase.strParameter("@id", id))

        Return affectedRows
    End Function

    ''' <summary>
    ''' The properties must be filled before calling, since insert writes them as they stand.
    ''' </summary>
    Public Function startSession() As modGeneral.strResult
        Dim result As New modGeneral.strResult

        ' insert returns the id the database gave this session's new row.
        id = insert()
        ' Publishes the id through the module-level sessionId declared in modSpecific.
        sessionId = id
        Debug.WriteLine("   > sessionId: " + sessionId.ToString)

        Return result
    End Function
    Public Function finishSession() As modGeneral.strResult
        Dim result As New modGeneral.strResult
        Dim rows As Integer

        ' Now is converted implicitly to the String property, so its text follows the current
        ' culture's date format.
        dateFinished = Now
        ' Targets the row by id, so startSession or populate must have set it first.
        rows = update()

        Return result
    End Function

End Class
