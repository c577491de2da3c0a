''' <summary>
''' One entry typed into a combo box, keyed by form and combo box name. cDatabase must be set before
''' use.
''' </summary>
Public Class clsComboboxHistory

    ''' <summary>
    ''' Not written by insert. update matches on it, so it must come from populate or from the value
    ''' insert returns.
    ''' </summary>
    Public Property id As Integer
    Public Property username As String
    ''' <summary>
    ''' Stored as text. getRecords1 orders by this column descending, so its text format decides
    ''' which entries come first.
    ''' </summary>
    Public Property [date] As String
    ''' <summary>
    ''' getRecords1 finds only the rows whose form and combobox hold the controls' Name values.
    ''' insert stores whatever text it is given.
    ''' </summary>
    Public Property form As String
    Public Property combobox As String
    Public Property value As String
    ''' <summary>
    ''' Must be set before insert, getRecord, getRecords, populate or update, since each of them
    ''' calls through it.
    ''' </summary>
    Public Property cDatabase As clsDatabase

    ''' <summary>
    ''' Returns the new row id from clsDatabase.insert. The id property is left unchanged.
    ''' </summary>
    Public Function insert(pusername As String, pdate As String, pform As String, pcombobox As String, pvalue As String) As Integer
        Dim newId As Integer

        ' id is not written. Form and combo box are stored as names, not references.
        newId = cDatabase.insert("comboboxHistory",
            "username, date, form, combobox, value",
            "@username, @date, @form, @combobox, @value",
            New clsDatabase.strParameter("@username", pusername),
            New clsDatabase.strParameter("@date", pdate),
            New clsDatabase.strParameter("@form", pform),
            New clsDatabase.strParameter("@combobox", pcombobox),
            New clsDatabase.strParameter("@value", pvalue))

        Return newId
    End Function
    Public Function insert() As Integer
        Dim result As Integer

        ' Uses the current property values. id is ignored.
        result = insert(username, [date], form, combobox, value)

        Return result

    End Function


    Public Function getRecord(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim sql As String
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        '#####################################
        sql = "SELECT " + pSelect + " FROM comboboxHistory WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"
        ' Unlike getRecords below, this always emits WHERE and ORDER BY, so both pWhere and
        ' pOrderBy must be non-empty. The clause texts go into the SQL as given, and only
        ' pParameters are bound.
        records = cDatabase.executeSql(sql, pParameters)
        ' Only the first row is kept. The result is Nothing when there is none.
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
            ' Column order must be id, username, date, form, combobox, value. None may be DBNull.
            index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
            ' Starts at getStartFieldIndex, which gives 0 for an empty pStartField and the
            ' matching column's position otherwise. An unknown name gives the column count, so
            ' this read throws.
            id = pDatarow.Item(index)
            index = index + 1
            username = pDatarow.Item(index)
            index = index + 1
            [date] = pDatarow.Item(index)
            index = index + 1
            form = pDatarow.Item(index)
            index = index + 1
            combobox = pDatarow.Item(index)
            index = index + 1
            value = pDatarow.Item(index)
            ' Columns after value are not read, so a row may carry extra trailing columns.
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
    Public Function getRecord(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRow
        Dim result As DataRow

        ' Selects every column. populate relies on them arriving in its read order.
        result = getRecord("*", pWhere, pOrderBy, pParameters)

        Return result

    End Function
    'multiple
    Public Function getRecords(pSelect As String, pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        ' Returns all matching rows, or an empty collection when none match.
        Dim sql As String

        Dim result As DataRowCollection

        '#####################################
        sql = "SELECT " + pSelect + " FROM comboboxHistory"
        ' An empty clause is dropped here. getRecords1() passes an empty pWhere, which gives
        ' SELECT * FROM comboboxHistory ORDER BY date desc;.
        If (pWhere <> "") Then
            sql = sql + " WHERE " + pWhere
        End If
        If (pOrderBy <> "") Then
            sql = sql + " ORDER BY " + pOrderBy
        End If
        sql = sql + ";"
        result = cDatabase.executeSql(sql, pParameters)

        Return result

    End Function
    Public Function getRecords(pWhere As String, pOrderBy As String, ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
        Dim result As DataRowCollection

        result = getRecords("*", pWhere, pOrderBy, pParameters)

        Return result
    End Function


    ''' <summary>
    ''' Rewrites every column of the row with this id and returns the affected count, which is 0
    ''' when no row has that id.
    ''' </summary>
    Public Function update() As Integer
        Dim affectedRows As Integer

        affectedRows = cDatabase.update("comboboxHistory",
            "username = @username," +
            " date = @date," +
            " form = @form," +
            " combobox = @combobox," +
            " value = @value",
            "id = @id",
            New clsDatabase.strParameter("@username", username),
            New clsDatabase.strParameter("@date", [date]),
            New clsDatabase.strParameter("@form", form),
            New clsDatabase.strParameter("@combobox", combobox),
            New clsDatabase.strParameter("@value", value),
            New clsDatabase.strParameter("@id", id))

        Return affectedRows
    End Function


    'actual
    Public Function insertUpdate() As modGeneral.strResult
        Dim result As New modGeneral.strResult


        Return result
    End Function
    ''' <summary>
    ''' pForm and pCombobox must not be Nothing, because their Name is read. All matching rows come
    ''' back, and nothing here caps how many.
    ''' </summary>
    Public Function getRecords1(pForm As Form, pCombobox As ComboBox) As DataRowCollection
        Dim result As DataRowCollection

        ' Rows are matched by control Name, so renaming a form or combo box detaches its earlier
        ' history. Sorting is on the stored date text, which gives newest first only if that text
        ' sorts in time order.
        result = getRecords("form = @form" +
                       " and combobox = @combobox",
                       "date desc",
                       New clsDatabase.strParameter("@form", pForm.Name),
                       New clsDatabase.strParameter("@combobox", pCombobox.Name))

        'end
        Return result

    End Function

    Public Function getRecords1() As DataRowCollection
        Dim result As DataRowCollection

        ' No WHERE clause, so entries from all forms and combo boxes come back.
        result = getRecords("", "date desc")

        Return result
    End Function
    Public Function populateCombobox(pCombobox As ComboBox, pMaximumEntries As Integer) As modGeneral.strResult
        Dim result As New modGeneral.strResult

        Return result
    End Function

End Class
