''' <summary>
''' One row of the mail table. cDatabase must be set before any database call.
''' </summary>
Public Class clsMail

    ''' <summary>
    ''' Not written by insert. update uses it as its WHERE key, so it must come from populate or
    ''' from the id that insert returns.
    ''' </summary>
    Public Property id As Integer
    ''' <summary>
    ''' Bound as text. Nothing in this class checks that it is unique.
    ''' </summary>
    Public Property messageId As String
    Public Property fromEmailAddress As String
    Public Property fromName As String
    Public Property toEmailAddress As String
    Public Property toName As String
    Public Property [date] As String
    Public Property subject As String
    ''' <summary>
    ''' Must be set before insert, getRecord, getRecords, populate or update, since each of them
    ''' calls through it.
    ''' </summary>
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Returns the new row id taken by clsDatabase.insert from LastInsertRowId. The id property is
    ''' left as it was.
    ''' </summary>
    Public Function insert(pMessageId As String, pFromEmailAddress As String, pFromName As String, pToEmailAddress As String, pToName As String, pDate As String, pSubject As String) As Integer
        Dim newId As Integer

        ' Values are stored exactly as given. date is free text, not a timestamp, and id is not
        ' written.
        newId = cDatabase.insert("mail",
            "messageId, fromEmailAddress, fromName, toEmailAddress, toName, date, subject",
            "@messageId, @fromEmailAddress, @fromName, @toEmailAddress, @toName, @date, @subject",
            New clsDatabase.strParameter("@messageId", pMessageId),
            New clsDatabase.strParameter("@fromEmailAddress", pFromEmailAddress),
            New clsDatabase.strParameter("@fromName", pFromName),
            New clsDatabase.strParameter("@toEmailAddress", pToEmailAddress),
            New clsDatabase.strParameter("@toName", pToName),
            New clsDatabase.strParameter("@date", pDate),
            New clsDatabase.strParameter("@subject", pSubject))

        Return newId
    End Function
    Public Function insert() As Integer
        Dim newId As Integer

        ' Sends the current property values. id is neither sent nor set from the result.
        newId = insert(messageId, fromEmailAddress, fromName, toEmailAddress, toName, [date], subject)

        Return newId
    End Function


    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM mail WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' Both WHERE and ORDER BY are always emitted, so pWhere and pOrderBy must be non-empty.
        ' They go into the text as given, and only pParameters are bound.
        records = cDatabase.executeSql(sql, pParameters)
        ' Only the first row is returned, or Nothing when there is no match, which populate turns
        ' into False.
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
            ' Column order must be id, messageId, fromEmailAddress, fromName, toEmailAddress,
            ' toName, date, subject. None may be DBNull.
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            ' Starts at getStartFieldIndex. With columns tag, id, messageId and so on, pStartField
            ' "id" gives 1 and tag is skipped. A name that is not present gives the column count,
            ' so this read throws.
            id = pDatarow.Item(index)
            index = index + 1
            messageId = pDatarow.Item(index)
            index = index + 1
            fromEmailAddress = pDatarow.Item(index)
            index = index + 1
            fromName = pDatarow.Item(index)
            index = index + 1
            toEmailAddress = pDatarow.Item(index)
            index = index + 1
            toName = pDatarow.Item(index)
            index = index + 1
            [date] = pDatarow.Item(index)
            index = index + 1
            ' Columns after subject are not read, so extra trailing columns are allowed.
            subject = pDatarow.Item(index)
            index = index + 1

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

        ' Selects every column, which populate can read only if the table's columns are in its
        ' read order.
        result = getRecord("*", pWhere, pOrderBy, pParameters)

        Return result

    End Function
    'multiple
    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim sql As String

        Dim result As DataRowCollection

        '#####################################
        sql = "SELECT " + pSelect + " FROM mail WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' Follows the same clause rules as getRecord but returns every matching row, or an empty
        ' collection when none match.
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
        affectedRows = cDatabase.update("mail",
            "messageId = @messageId," +
            " fromEmailAddress = @fromEmailAddress," +
            " fromName = @fromName," +
            " toEmailAddress = @toEmailAddress," +
            " toName = @toName," +
            " date = @date," +
            " subject = @subject",
            "id = @id",
            New clsDatabase.strParameter("@messageId", messageId),
            New clsDatabase.strParameter("@fromEmailAddress", fromEmailAddress),
            New clsDatabase.strParameter("@fromName", fromName),
            New clsDatabase.strParameter("@toEmailAddress", toEmailAddress),
            New clsDatabase.strParameter("@toName", toName),
            New clsDatabase.strParameter("@date", [date]),
            New clsDatabase.strParameter("@subject", subject),
            New clsDatabase.strParameter("@id", id))

        ' Rows changed, which is 0 when no row has this id, for example when id was not assigned
        ' after insert.
        Return affectedRows

    End Function

End Class
