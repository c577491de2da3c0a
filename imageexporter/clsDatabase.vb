' Wraps one SQLite database file. SQL text is built from table, column and condition fragments,
' strParameter values are bound as named SQLite parameters, and results come back as a
' DataRowCollection. executeSql, executeNonQuery, insert and update each open a fresh connection
' on connectionString, then close and dispose it once the command has run; openConnection and
' closeConnection manage the connection property separately. The parameterised getRecord and
' getRecords overloads funnel into the five-argument getRecords and then executeSql, with
' getRecord keeping only the first row.
Imports System.Data.SQLite

Public Class clsDatabase

    Structure strParameter

        Public Property name As String
        Public Property value As Object
        Public Sub New(pName As String, pValue As Object)
            name = pName
            value = pValue
        End Sub

    End Structure


    ''' <summary>
    ''' Every connection is opened on the file named by databaseFilename.
    ''' </summary>
    Public ReadOnly Property connectionString As String
        Get
            Return "Data Source=" + databaseFilename
        End Get
    End Property
    ''' <summary>
    ''' Set by openConnection, and also replaced by executeSql and executeNonQuery with their own
    ''' short-lived connection, which they dispose before returning.
    ''' </summary>
    Public Property connection As SQLiteConnection
    Public Property databaseFilename As String
    ''' <summary>
    ''' True after a successful openConnection. closeConnection sets it to the opposite of its own
    ''' success, so a failed close leaves it True.
    ''' </summary>
    Public Property connectionIsOpen As Boolean
    ''' <summary>
    ''' Holds the most recent statement given to executeSql or executeNonQuery. It is recorded
    ''' before execution, so it still holds the statement after a failure.
    ''' </summary>
    Public Property lastSql As String


    ''' <summary>
    ''' Any exception while creating or opening the connection is swallowed and reported only as
    ''' False, with connectionIsOpen set to match.
    ''' </summary>
    Public Function openConnection() As Boolean
        Dim result As Boolean

        result = False
        Try
            connection = New SQLiteConnection(connectionString)
            connection.Open()
            result = True
        Catch ex As Exception
            'nothing
        End Try

        connectionIsOpen = result

        Return result

    End Function
    Public Function closeConnection(pDispose As Boolean) As Boolean
        Dim result As Boolean

        result = False
        Try
            ' If connection is still Nothing, Close throws, the exception is caught, and the
            ' method returns False.
            connection.Close()
            If (pDispose) Then
                connection.Dispose()
            End If

            result = True
        Catch ex As Exception
            'nothing
        End Try

        connectionIsOpen = Not result

        Return result

    End Function


    Public Function executeSql(pSql As String, ParamArray pParameterData() As strParameter) As DataRowCollection
        Dim cmd As SQLiteCommand
        Dim reader As SQLiteDataReader = Nothing
        Dim records As DataRowCollection = Nothing
        Dim parameter As SQLiteParameter

        lastSql = pSql

        connection = New SQLiteConnection(connectionString)
        connection.Open()

        cmd = New SQLiteCommand(pSql, connection)

        ' A ParamArray called without arguments arrives as an empty array, so this check skips the
        ' loop only when Nothing is passed explicitly.
        If (pParameterData IsNot Nothing) Then
            For Each parameterData In pParameterData
                parameter = New SQLiteParameter(parameterData.name, parameterData.value)
                cmd.Parameters.Add(parameter)
            Next
        End If

        Try
            reader = cmd.ExecuteReader()

            Dim dt As New DataTable()
            ' DataTable.Load reads every row into memory, so the returned rows stay usable after
            ' the reader and connection are closed below.
            dt.Load(reader)

            records = dt.Rows()
        Finally
            If reader IsNot Nothing Then reader.Close()
            connection.Close()
            connection.Dispose()
        End Try

        Return records

    End Function
    ''' <summary>
    ''' Runs SQL with no parameters and returns the rows-affected count that the provider reports.
    ''' </summary>
    Public Function executeNonQuery(pSql As String) As Integer
        Dim cmd As SQLiteCommand
        Dim affectedRows As Integer

        lastSql = pSql
        connection = New SQLiteConnection(connectionString)
        connection.Open()
        cmd = New SQLiteCommand(pSql, connection)
        Try
            affectedRows = cmd.ExecuteNonQuery()
        Finally
            connection.Close()
            connection.Dispose()
        End Try

        Return affectedRows

    End Function


    ''' <summary>
    ''' pColumns and pData are placed into the statement as given. pData holds the placeholders that
    ''' pParameterData binds. A local connection is used, so the connection property is left
    ''' untouched. Returns the new row's id.
    ''' </summary>
    Public Function insert(pTable As String, pColumns As String, pData As String, ParamArray pParameterData() As strParameter) As Integer
        Dim cmd As SQLiteCommand
        Dim parameter As SQLiteParameter
        Dim newId As Integer
        Dim sql As String
        Dim connection As SQLiteConnection

        ' For example, table movieDetails, columns "name, year" and data "@name, @year" give
        ' INSERT INTO movieDetails (name, year) VALUES (@name, @year);.
        sql = "INSERT INTO " + pTable + " (" + pColumns + ") VALUES (" + pData + ");"

        connection = New SQLiteConnection(connectionString)
        connection.Open()
        cmd = New SQLiteCommand(sql, connection)

        If (pParameterData IsNot Nothing) Then
            For Each parameterData In pParameterData
                parameter = New SQLiteParameter(parameterData.name, parameterData.value)
                cmd.Parameters.Add(parameter)
            Next
        End If

        Try
            cmd.ExecuteNonQuery()
            ' LastInsertRowId belongs to a connection, so it is read on the same connection before
            ' closing. The value is a Long, and assigning it to an Integer throws an
            ' OverflowException above Integer.MaxValue.
            newId = connection.LastInsertRowId
        Finally
            connection.Close()
            connection.Dispose()
        End Try

        Return newId

    End Function


    Public Function getRecord(pFrom As String, pWhere As String, ParamArray pParameters() As strParameter) As DataRow
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        ' Passes an empty ORDER BY, so the statement has no ORDER BY and no trailing semicolon.
        records = getRecords("*", pFrom, pWhere, "", pParameters)

        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function
    Public Function xgetRecord(pSelect As String, pFrom As String, pWhere As String, pOrderBy As String) As DataRow
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        records = xgetRecords(pSelect, pFrom, pWhere, pOrderBy)

        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function
    Public Function getRecord(pSelect As String, pFrom As String, pWhere As String, pOrderBy As String, ParamArray pParameterData() As strParameter) As DataRow
        Dim records As DataRowCollection
        Dim result As DataRow = Nothing

        records = getRecords(pSelect, pFrom, pWhere, pOrderBy, pParameterData)

        If (records.Count > 0) Then
            result = records.Item(0)
        End If

        Return result

    End Function


    Public Function xgetRecords(pSelect As String, pFrom As String, pWhere As String, pOrderBy As String) As DataRowCollection
        Dim sql As String
        Dim records As DataRowCollection

        ' WHERE and ORDER BY are always emitted, so pWhere and pOrderBy both need non-empty text.
        sql = "SELECT " + pSelect + " FROM " + pFrom + " WHERE " + pWhere + " ORDER BY " + pOrderBy + ";"

        records = executeSql(sql)

        Return records
    End Function
    Public Function getRecords(pFrom As String, pWhere As String, pOrderBy As String, ParamArray pParameterData() As strParameter) As DataRowCollection

        Dim records As DataRowCollection

        records = getRecords("*", pFrom, pWhere, pOrderBy, pParameterData)

        Return records

    End Function
    ''' <summary>
    ''' An empty pSelect reads every column. WHERE and ORDER BY are left out when their argument is
    ''' "". The trailing ';' is added only together with ORDER BY.
    ''' </summary>
    Public Function getRecords(pSelect As String, pFrom As String, pWhere As String, pOrderBy As String, ParamArray pParameterData() As strParameter) As DataRowCollection
        Dim sql As String
        Dim records As DataRowCollection

        ' For example, "", "Session", "id = @id" and "" give SELECT * FROM Session WHERE id = @id,
        ' with no semicolon.
        sql = "SELECT " + If(pSelect = "", "*", pSelect) + " FROM " + pFrom
        If (pWhere <> "") Then
            sql = sql + " WHERE " + pWhere
        End If
        If (pOrderBy <> "") Then
            sql = sql + " ORDER BY " + pOrderBy + ";"
        End If

        records = executeSql(sql, pParameterData)

        Return records
    End Function


    Public Function update(pTable As String, pSet As String, pWhere As String, ParamArray pParameterData() As strParameter) As Integer
        Dim cmd As SQLiteCommand
        Dim parameter As SQLiteParameter
        Dim affectedRows As Integer
        Dim sql As String
        Dim connection As SQLiteConnection

        ' WHERE is always emitted, so pWhere must be non-empty. Returns 0 when no row matches.
        sql = "UPDATE " + pTable + " SET " + pSet + " WHERE " + pWhere + ";"

        connection = New SQLiteConnection(connectionString)
        connection.Open()
        cmd = New SQLiteCommand(sql, connection)

        If (pParameterData IsNot Nothing) Then
            For Each parameterData In pParameterData
                parameter = New SQLiteParameter(parameterData.name, parameterData.value)
                cmd.Parameters.Add(parameter)
            Next
        End If

        Try
            affectedRows = cmd.ExecuteNonQuery()
        Finally
            connection.Close()
            connection.Dispose()
        End Try

        Return affectedRows

    End Function


    'get values from database
    Public Function isNull(pValue As Object, pDefault As Integer) As Integer
        Dim result As Integer

        ' Non-null values are converted implicitly, which throws if the value cannot become an
        ' Integer.
        If (pValue Is DBNull.Value) Then
            result = pDefault
        Else
            result = pValue
        End If

        Return result

    End Function
    Public Function isNull(pValue As Object, pDefault As String) As String
        Dim result As String

        If (pValue Is DBNull.Value) Then
            result = pDefault
        Else
            result = pValue
        End If

        Return result

    End Function
    ''' <summary>
    ''' Reads a count of milliseconds since the Unix epoch in UTC and returns it as local time; for
    ''' example, 1500 becomes 1.5 seconds after the epoch before conversion. DBNull yields Nothing,
    ''' which for a DateTime is DateTime.MinValue.
    ''' </summary>
    Public Function isNull2(pValue As Object) As DateTime
        Dim result As DateTime
        Dim unixTimeStampInMilliSeconds As Double
        Dim unixTimeStampInSeconds As Double
        Dim dateTime As DateTime

        If (pValue Is DBNull.Value) Then
            result = Nothing
        Else
            unixTimeStampInMilliSeconds = pValue
            unixTimeStampInSeconds = unixTimeStampInMilliSeconds / 1000
            dateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
            result = dateTime.AddSeconds(unixTimeStampInSeconds).ToLocalTime()
        End If

        Return result

    End Function
    ''' <summary>
    ''' Turns DBNull into an empty string and passes other values through as String.
    ''' </summary>
    Public Function isNull3(pValue As Object) As String
        Dim result As String

        If (pValue Is DBNull.Value) Then
            result = ""
        Else
            result = pValue
        End If

        Return result

    End Function
    ''' <summary>
    ''' Returns the zero-based position of the column named pField, or 0 when pField is empty. With
    ''' columns id, name and year, "name" gives 1. A name that is not present gives the column
    ''' count, 3, which is one past the last index.
    ''' </summary>
    Public Function getStartFieldIndex(pDatarow As DataRow, pField As String) As Integer
        Dim result As Integer = 0
        Dim field As String

        If (pField <> "") Then
            For Each col As DataColumn In pDatarow.Table.Columns
                field = col.ColumnName
                If (field = pField) Then
                    Exit For
                Else
                    result = result + 1
                End If
            Next
        End If

        Return result

    End Function

End Class
