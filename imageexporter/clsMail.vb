''' <summary>
''' Maps one row of the mail table, holding a message id, sender and recipient addresses and names,
''' a date and a subject, to properties and back. Rows are fetched through the clsDatabase in
''' cDatabase by the getRecord overloads, which pass a found row to populate to copy its columns by
''' position. Insert and update write the properties out as named parameters, with update matching
''' the row by id. The database comes from modSpecific.cDatabase, and no query is limited to a user.
''' </summary>
Public Class clsMail

    'fields
    Public Property id As Integer
    Public Property messageId As String
    Public Property fromEmailAddress As String
    Public Property fromName As String
    Public Property toEmailAddress As String
    Public Property toName As String
    Public Property [date] As String
    Public Property [subject] As String

    Public Property cDatabase As clsDatabase
    ''' <summary>
    ''' Table name used by insert and update; from1 below is initialised from it, relying on field
    ''' initialisers running in declaration order.
    ''' </summary>
    Dim thisTable As String = "mail"

    'defaults
    Dim select1 As String = ""
    Dim from1 As String = thisTable
    '
    Public Sub New()
        Me.cDatabase = modSpecific.cDatabase
    End Sub
    '
    Public Sub New(pId As Integer)
        Me.cDatabase = modSpecific.cDatabase
        ' Loads the row with this mailId; if none matches, every property keeps its default and id
        ' stays 0.
        Me.getRecord(pId)
    End Sub
    '
    Public Function insert(pMessageId As String, pFromEmailAddress As String, pFromName As String, pToEmailAddress As String, pToName As String, pDate As String, pSubject As String) As Integer
        ' The date column is written bracketed as [date] while its parameter is plain @date; each
        ' value is bound by name rather than written into the SQL text.
        insert = cDatabase.insert(thisTable,
                                "messageId,fromEmailAddress,fromName, toEmailAddress,toName,[date],subject",
                                 "@messageId,@fromEmailAddress,@fromName,@toEmailAddress,@toName,@date,@subject",
                                 New clsDatabase.strParameter("@messageId", pMessageId),
                                 New clsDatabase.strParameter("@fromEmailAddress", pFromEmailAddress),
                                 New clsDatabase.strParameter("@fromName", pFromName),
                                 New clsDatabase.strParameter("@toEmailAddress", pToEmailAddress),
                                 New clsDatabase.strParameter("@toName", pToName),
                                 New clsDatabase.strParameter("@date", pDate),
                                 New clsDatabase.strParameter("@subject", pSubject))
    End Function
    '
    Public Function insert() As Integer
        ' Writes the current properties as a new row; id is neither sent nor set from the result.
        insert = insert(messageId, fromEmailAddress, fromName, toEmailAddress, toName, [date], [subject])
    End Function
    '
    Public Overloads Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        getRecord = Me.cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
        ' A failed lookup skips populate, so earlier values stay in the properties.
        If getRecord Is Nothing Then Return Nothing
        Me.populate(getRecord)
    End Function
    '
    Public Overloads Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim startIndex = 0
        If pStartField > "" Then
            ' With a start field, mapping begins at the column after it; a start field at index 2
            ' puts id at column 3 and subject at column 10, and a field that isn't found returns
            ' False before any property changes.
            startIndex = Me.cDatabase.getStartFieldIndex(pDatarow, pStartField)
            If startIndex = -1 Then Return False
            startIndex += 1
        End If
        ' Columns are read by position, so the select list must keep the order id, messageId,
        ' fromEmailAddress, fromName, toEmailAddress, toName, date, subject; DBNull becomes
        ' Nothing, which for id means 0.
        Me.id = If(IsDBNull(pDatarow(startIndex + 0)), Nothing, pDatarow(startIndex + 0))
        Me.messageId = If(IsDBNull(pDatarow(startIndex + 1)), Nothing, pDatarow(startIndex + 1))
        Me.fromEmailAddress = If(IsDBNull(pDatarow(startIndex + 2)), Nothing, pDatarow(startIndex + 2))
        Me.fromName = If(IsDBNull(pDatarow(startIndex + 3)), Nothing, pDatarow(startIndex + 3))
        Me.toEmailAddress = If(IsDBNull(pDatarow(startIndex + 4)), Nothing, pDatarow(startIndex + 4))
        Me.toName = If(IsDBNull(pDatarow(startIndex + 5)), Nothing, pDatarow(startIndex + 5))
        Me.date = If(IsDBNull(pDatarow(startIndex + 6)), Nothing, pDatarow(startIndex + 6))
        Me.subject = If(IsDBNull(pDatarow(startIndex + 7)), Nothing, pDatarow(startIndex + 7))
        Return True
    End Function
    '
    Public Overloads Function getRecord(pId As Integer) As DataRow
        ' The integer id is formatted straight into the where clause, so an empty parameter array
        ' is passed.
        getRecord = getRecord(String.Format("mailId={0}", pId), "", New clsDatabase.strParameter() {})
    End Function
    '
    Public Overloads Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        getRecord = getRecord(select1, pWhere, pOrderBy, pParameters)
    End Function
    '
    Public Overloads Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        ' Returns every matching row without populating this instance, unlike getRecord.
        getRecords = Me.cDatabase.getRecords(pSelect, from1, pWhere, pOrderBy, pParameters)
    End Function
    '
    Public Overloads Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        getRecords = Me.cDatabase.getRecords(select1, from1, pWhere, pOrderBy, pParameters)
    End Function
    '
    'Update----------------
    Public Function update() As Integer
        ' Every column of the row whose mailId equals id is rewritten with the current values.
        update = cDatabase.update(thisTable,
                                "messageId=@messageId,fromEmailAddress=@fromEmailAddress,fromName=@fromName,toEmailAddress=@toEmailAddress,toName=@toName,[date]=@date,subject=@subject",
                                "mailId=@mailId",
                                 New clsDatabase.strParameter("@mailId", id),
                                 New clsDatabase.strParameter("@messageId", messageId),
                                 New clsDatabase.strParameter("@fromEmailAddress", fromEmailAddress),
                                 New clsDatabase.strParameter("@fromName", fromName),
                                 New clsDatabase.strParameter("@toEmailAddress", toEmailAddress),
                                 New clsDatabase.strParameter("@toName", toName),
                                 New clsDatabase.strParameter("@date", [date]),
                                 New clsDatabase.strParameter("@subject", [subject]))
    End Function

End Class
