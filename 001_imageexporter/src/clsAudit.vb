''' <summary>
''' Friend, so visible only inside this assembly. One row of the audit table.
''' </summary>
Friend Class clsAudit

    ''' <summary>
    ''' Not written by insert. update uses it as the key in its WHERE clause, so it must hold the
    ''' row's id, taken either from populate or from the value insert returns.
    ''' </summary>
    Public Property id As Integer
    ''' <summary>
    ''' Bound as a text parameter. Nothing in this class checks or converts its format.
    ''' </summary>
    Public Property [date] As String 'unix timestamp in milliseconds
    Public Property [table] As String
    Public Property referenceId As Integer
    Public Property field As String
    Public Property valueFrom As String
    Public Property valueTo As String
    Public Property sessionId As Integer
    ''' <summary>
    ''' insert, getRecord, getRecords, populate and update all call through this, so it must be set
    ''' before any of them.
    ''' </summary>
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Returns the id that clsDatabase.insert reads from LastInsertRowId on its own connection. The
    ''' id property is not changed, so a caller that will later call update must assign it.
    ''' </summary>
    Public Function insert(pdate As String, ptable As String, pReferenceId As Integer, pfield As String, pvalueFrom As String, pvalueTo As String, psessionId As Integer) As Integer
        Dim newId As Integer

        ' TABLE is an SQL keyword, so the column is bracketed. The @table placeholder needs no
        ' brackets.
        newId = cDatabase.insert("audit",
            "date, [table], referenceId, field, valueFrom, valueTo, sessionId",
            "@date, @table, @referenceId, @field, @valueFrom, @valueTo, @sessionId",
            New clsDatabase.strParameter("@date", pdate),
            New clsDatabase.strParameter("@table", ptable),
            New clsDatabase.strParameter("@referenceId", pReferenceId),
            New clsDatabase.strParameter("@field", pfield),
            New clsDatabase.strParameter("@valueFrom", pvalueFrom),
            New clsDatabase.strParameter("@valueTo", pvalueTo),
            New clsDatabase.strParameter("@sessionId", psessionId))

        Return newId

    End Function
    ''' <summary>
    ''' Writes the current property values through the parameter overload. id is not sent, and the
    ''' returned value is not stored back into it.
    ''' </summary>
    Public Function insert() As Integer
        Dim result As Integer

        ' table here is the [table] property. VB resolves it without brackets in this position.
        result = insert([date], table, referenceId, field, valueFrom, valueTo, sessionId)

        Return result

    End Function


    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM audit WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' pSelect, pWhere and pOrderBy go into the statement text as given, and both WHERE and
        ' ORDER BY are always emitted, so neither clause may be empty. Only the values in
        ' pParameters are bound.
        records = cDatabase.executeSql(sql, pParameters)
        ' No match gives Nothing, which populate answers with False instead of throwing.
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
            ' Column order must be id, date, table, referenceId, field, valueFrom, valueTo,
            ' sessionId. A DBNull in any of them, valueFrom included, cannot convert and throws.
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            ' Reading starts at getStartFieldIndex. With a joined row whose columns are name, id,
            ' date and so on, passing "id" gives index 1, so name is skipped. A pStartField that
            ' is not in the row gives the column count, and this first Item read throws.
            id = pDatarow.Item(index)
            index = index + 1
            [date] = pDatarow.Item(index)
            index = index + 1
            table = pDatarow.Item(index)
            index = index + 1
            referenceId = pDatarow.Item(index)
            index = index + 1
            field = pDatarow.Item(index)
            index = index + 1
            valueFrom = pDatarow.Item(index)
            index = index + 1
            valueTo = pDatarow.Item(index)
            index = index + 1
            sessionId = pDatarow.Item(index)
            ' Columns after sessionId are never read, so extra trailing columns do no harm.
            index = index + 1

            result = True
        End If

        Return result

    End Function
    Public Function getRecord(pId As Integer) As DataRow
        Dim result As DataRow

        result = getRecord("*", "id = @id", "id", New clsDatabase.strParameter("@id", pId))

        Return result

    End Function
    ''' <summary>
    ''' Selects every column, which suits populate only if the table's column order matches the
    ''' order populate reads.
    ''' </summary>
    Public Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim result As DataRow

        result = getRecord("*", pWhere, pOrderBy, pParameters)

        Return result

    End Function
    'multiple
    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        ' Follows the same clause rules as getRecord but returns every matching row. No match
        ' gives an empty collection, not Nothing.
        Dim sql As String

        Dim result As DataRowCollection

        '#####################################
        sql = "SELECT " + pSelect + " FROM audit WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        result = cDatabase.executeSql(sql, pParameters)

        Return result

    End Function
    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim result As DataRowCollection

        result = getRecords("*", pWhere, pOrderBy, pParameters)

        Return result
    End Function


    ''' <summary>
    ''' Overwrites all seven data columns of the row whose id equals the id property and returns the
    ''' affected count. The count is 0 when no row has that id, for example when id was never set
    ''' after insert.
    ''' </summary>
    Public Function update() As Integer
        Dim affectedRows As Integer

        ' The bracketed column name is needed in SET as well.
        affectedRows = cDatabase.update("audit",
            "date = @date," +
            " [table] = @table," +
            " referenceId = @referenceId," +
            " field = @field," +
            " valueFrom = @valueFrom," +
            " valueTo = @valueTo," +
            " sessionId = @sessionId",
            "id = @id",
            New clsDatabase.strParameter("@date", [date]),
            New clsDatabase.strParameter("@table", table),
            New clsDatabase.strParameter("@referenceId", referenceId),
            New clsDatabase.strParameter("@field", field),
            New clsDatabase.strParameter("@valueFrom", valueFrom),
            New clsDatabase.strParameter("@valueTo", valueTo),
            New clsDatabase.strParameter("@sessionId", sessionId),
            New clsDatabase.strParameter("@id", id))

        Return affectedRows
    End Function


    'actual
    Public Function compare(pField As String, pValueFrom As String, pValueTo As String) As modGeneral.strResult
        Dim result As New modGeneral.strResult

        'end
        Return result
    End Function
End Class
