''' <summary>
''' Keeps a per-user history of values chosen in named combo boxes, stored as rows of the
''' comboboxHistory table reached through the clsDatabase held in cDatabase. Each instance mirrors
''' one row: the getRecord overloads fetch a row and hand it to populate, which copies its columns
''' into the properties by position, while insert and update write the properties back. A caller
''' usually constructs it with a form and a combo box, sets value and calls insertUpdate to record a
''' choice, then calls populateCombobox, which reads this user's rows for the same form and box,
''' newest date first. The username is read from the username environment variable at construction,
''' so insertUpdate and getRecords1 only see the current login's rows.
''' </summary>
Public Class clsComboboxHistory

    'fields
    Public Property id As Integer
    Public Property username As String
    Public Property [date] As String
    Public Property form As String
    Public Property combobox As String
    Public Property value As String

    Public Property cDatabase As clsDatabase
    ''' <summary>
    ''' Table name used by the insert and update statements; from1 below is initialised from it,
    ''' which works because field initialisers run in declaration order.
    ''' </summary>
    Dim thisTable As String = "comboboxHistory"

    'defaults
    Dim select1 As String = ""
    Dim from1 As String = thisTable
    '
    Public Sub New()
        Me.cDatabase = modSpecific.cComboboxHistoryDatabase
        ' Only the database and username are set, so id stays 0, and insertUpdate relies on that
        ' to tell a missing row from a found one.
        Me.username = Environ("username")
    End Sub
    '
    Public Sub New(pId As Integer)
        Me.username = Environ("username")
        Me.cDatabase = modSpecific.cComboboxHistoryDatabase
        ' Loads the row with this id; if none matches, the fields set above are left as they are
        ' and id stays 0.
        Me.getRecord(pId)
    End Sub
    '
    Public Sub New(pForm As Form, pCombobox As ComboBox)
        Me.username = Environ("username")
        Me.cDatabase = modSpecific.cComboboxHistoryDatabase
        Me.form = pForm.Name
        ' Only the controls' Name values are kept, so history is keyed by form and control name
        ' rather than by instance; value must still be set before insertUpdate.
        Me.combobox = pCombobox.Name
    End Sub
    '
    Public Function insert(pusername As String, pdate As String, pform As String, pcombobox As String, pvalue As String) As Integer
        ' Each value is bound as a named parameter that matches its placeholder in the values
        ' list.
        insert = cDatabase.insert(thisTable, "username,date,form,combobox,value", "@username,@date,@form,@combobox,@value",
                                 New clsDatabase.strParameter() With {.name = "@username", .value = pusername},
                                 New clsDatabase.strParameter() With {.name = "@date", .value = pdate},
                                 New clsDatabase.strParameter() With {.name = "@form", .value = pform},
                                 New clsDatabase.strParameter() With {.name = "@combobox", .value = pcombobox},
                                 New clsDatabase.strParameter() With {.name = "@value", .value = pvalue})
    End Function
    '
    Public Function insert() As Integer
        ' Writes the current properties as a new row; id is neither sent nor set from the result.
        insert = insert(username, [date], form, combobox, value)
    End Function
    '
    Public Overloads Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        getRecord = Me.cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
        ' When no row matches, populate is skipped, so the properties keep their previous values.
        If getRecord Is Nothing Then Return Nothing
        Me.populate(getRecord)
    End Function
    '
    Public Overloads Function populate(pDatarow As DataRow, Optional pStartField As String = "") As Boolean
        Dim startIndex = 0
        If pStartField > "" Then
            ' With a start field, mapping begins at the column after it, so a wider row can be
            ' read; a start field at index 3 puts id at column 4 and value at column 9, and a
            ' field that isn't found returns False before any property changes.
            startIndex = Me.cDatabase.getStartFieldIndex(pDatarow, pStartField)
            If startIndex = -1 Then Return False
            startIndex += 1
        End If
        ' Columns are read by position, not name, so the select list must keep the order id,
        ' username, date, form, combobox, value; DBNull becomes Nothing, which for id means 0.
        Me.id = If(IsDBNull(pDatarow(startIndex + 0)), Nothing, pDatarow(startIndex + 0))
        Me.username = If(IsDBNull(pDatarow(startIndex + 1)), Nothing, pDatarow(startIndex + 1))
        Me.date = If(IsDBNull(pDatarow(startIndex + 2)), Nothing, pDatarow(startIndex + 2))
        Me.form = If(IsDBNull(pDatarow(startIndex + 3)), Nothing, pDatarow(startIndex + 3))
        Me.combobox = If(IsDBNull(pDatarow(startIndex + 4)), Nothing, pDatarow(startIndex + 4))
        Me.value = If(IsDBNull(pDatarow(startIndex + 5)), Nothing, pDatarow(startIndex + 5))
        Return True
    End Function
    '
    Public Overloads Function getRecord(pId As Integer) As DataRow
        ' The integer id is formatted straight into the where clause, so an empty parameter array
        ' is passed.
        getRecord = getRecord(String.Format("comboboxHistoryId={0}", pId), "", New clsDatabase.strParameter() {})
    End Function
    '
    Public Overloads Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        getRecord = getRecord(select1, pWhere, pOrderBy, pParameters)
    End Function
    '
    Public Overloads Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        getRecords = Me.cDatabase.getRecords(pSelect, from1, pWhere, pOrderBy, pParameters)
    End Function
    '
    Public Overloads Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        getRecords = Me.cDatabase.getRecords(select1, from1, pWhere, pOrderBy, pParameters)
    End Function
    '
    'Update----------------
    Public Function update() As Integer
        update = cDatabase.update(thisTable, "username=@username,date=@date,form=@form,combobox=@combobox,value=@value", "comboboxHistoryId=@comboboxHistoryId",
                                 New clsDatabase.strParameter() With {.name = "@comboboxHistoryId", .value = id},
                                 New clsDatabase.strParameter() With {.name = "@username", .value = username},
                                 New clsDatabase.strParameter() With {.name = "@date", .value = [date]},
                                 New clsDatabase.strParameter() With {.name = "@form", .value = form},
                                 New clsDatabase.strParameter() With {.name = "@combobox", .value = combobox},
                                 New clsDatabase.strParameter() With {.name = "@value", .value = value})
    End Function
    '
    Public Function insertUpdate() As strResult
        Dim existing As New clsComboboxHistory
        ' Searches for a row with the same user, form, control and value on a fresh instance,
        ' whose id is only set if a row is found.
        existing.getRecord("username=@username and form=@form and combobox=@combobox and value=@value", "",
                                                 New clsDatabase.strParameter("@username", username),
                                                 New clsDatabase.strParameter("@form", form),
                                                 New clsDatabase.strParameter("@combobox", combobox),
                                                 New clsDatabase.strParameter("@value", value))
        If existing.id = 0 Then
            ' No match: a new row is inserted with the current time from getYmd, and the insert
            ' result becomes the third value of the result.
            insertUpdate = New strResult(0, "inserted", existing.insert(username, getYmd(Now, True, True), form, combobox, value))
        Else
            ' A match only gets its date refreshed, so choosing the same value again keeps a
            ' single row whose date is the latest use.
            existing.date = getYmd(Now, True, True)
            existing.update()
            insertUpdate = New strResult(0, "updated", existing.id)
        End If
    End Function
    '
    Public Function getRecords1(pForm As Form, pCombobox As ComboBox) As DataRowCollection
        ' Same query as the overload below, except the form and control names come from the
        ' arguments rather than the form and combobox properties.
        getRecords1 = getRecords("username=@username and form=@form and combobox=@combobox", "date desc",
                                                 New clsDatabase.strParameter("@username", username),
                                                 New clsDatabase.strParameter("@form", pForm.Name),
                                                 New clsDatabase.strParameter("@combobox", pCombobox.Name))
    End Function
    '
    Public Function getRecords1() As DataRowCollection
        ' Rows for the current user, form and control, ordered by the date column descending; form
        ' and combobox must already be set, as the form-and-combobox constructor does.
        getRecords1 = getRecords("username=@username and form=@form and combobox=@combobox", "date desc",
                                                 New clsDatabase.strParameter("@username", username),
                                                 New clsDatabase.strParameter("@form", form),
                                                 New clsDatabase.strParameter("@combobox", combobox))
    End Function
    '
    Public Function populateCombobox(pCombobox As ComboBox, pMaximumEntries As Integer) As strResult
        ' Items are appended without clearing the box, and the limit is checked against the box's
        ' total count, so items already present count toward it. An empty box with a limit of 10
        ' and 25 rows gets the 10 newest values, and a box already at or over the limit gets one. A
        ' limit of 0 or below is never matched, so every row is added.
        For Each datarow1 As DataRow In getRecords1()
            pCombobox.Items.Add(datarow1("value"))
            If pMaximumEntries > 0 AndAlso pCombobox.Items.Count >= pMaximumEntries Then Exit For
        Next
        ' OK is returned whether or not any rows were found.
        populateCombobox = New strResult("OK")
    End Function
End Class
