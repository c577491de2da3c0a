' Records and reads change-log rows in the audit table of the log database held by modSpecific,
' one row per changed field of a record in another table. A caller builds an instance tagged with
' the source table name and record id, then calls compare once per field. Each call that finds a
' difference fills in the field name, old and new values and a timestamp, then inserts a new row
' through the shared clsDatabase object. getRecord and populate load a stored row back into the
' properties by column position, and update rewrites the row whose key is held in id.
Option Explicit On 

Friend Class clsAudit
  Property id As Integer
  Property [date] As String
  Property [table] As String
  Property referenceId As Integer
  Property [field] As String
  Property valueFrom As String
  Property valueTo As String
  Property sessionId As Integer
  Property cDatabase As clsDatabase

  Private thisTable As String = "audit"
  Private select1 As String = ""
  ''' <summary>
  ''' from1 is set from thisTable, so every read and write in this class targets the same table.
  ''' </summary>
  Private from1 As String = thisTable

  ''' <summary>
  ''' Every row this instance writes is tagged with this source table and referenceId; compare never
  ''' changes them, so all rows logged through one instance share them.
  ''' </summary>
  Public Sub New(ByVal pTable As String, ByVal pReferenceId As Integer)
    [table] = pTable
    referenceId = pReferenceId
    cDatabase = modSpecific.cLogDatabase
    sessionId = modSpecific.sessionId
  End Sub

  ' record not yet written
  Public Sub New()
    cDatabase = modSpecific.cLogDatabase
    sessionId = modSpecific.sessionId
  End Sub

  ' record already written
  Public Sub New(ByVal pId As Integer)
    cDatabase = modSpecific.cLogDatabase
    sessionId = modSpecific.sessionId
    ' When no row has this id, the properties keep their defaults and id stays 0.
    getRecord(pId)
  End Sub

  ' returns id
  Public Overloads Function insert(ByVal pdate As String, ByVal ptable As String, ByVal pReferenceId As Integer, ByVal pfield As String, ByVal pvalueFrom As String, ByVal pvalueTo As String, ByVal psessionId As Integer) As Integer
    ' The new row's key is stored in id as well as returned, so a later update on this instance
    ' targets the row just written.
    id = cDatabase.insert(
         thisTable,
         "date,'table',referenceId,field,valueFrom,valueTo,sessionId",
         "@date,@table,@referenceId,@field,@valueFrom,@valueTo,@sessionId",
         New clsDatabase.strParameter() {
           New clsDatabase.strParameter With {.name = "@date", .value = pdate},
           New clsDatabase.strParameter("@referenceId", pReferenceId),
           New clsDatabase.strParameter With {.name = "@table", .value = ptable},
           New clsDatabase.strParameter With {.name = "@field", .value = pfield},
           New clsDatabase.strParameter With {.name = "@valueFrom", .value = pvalueFrom},
           New clsDatabase.strParameter With {.name = "@valueTo", .value = pvalueTo},
           New clsDatabase.strParameter With {.name = "@sessionId", .value = psessionId}
         }
         )
    Return id
  End Function

  Public Overloads Function insert() As Integer
    ' Writes the current property values; compare relies on this after setting field, values and
    ' date.
    Return insert([date], table, referenceId, field, valueFrom, valueTo, sessionId)
  End Function
  '================================================================================================================
  ' populate the properties from the specified table row containing all fields
  '
  Public Overloads Function getRecord(
ByVal pSelect As String, _
ByVal pWhere As String, _
ByVal pOrderBy As String, _
ByVal ParamArray pParameters() As clsDatabase.strParameter) As DataRow
    ' The function name doubles as the result variable: when no row matches, Nothing is returned
    ' and populate is skipped, leaving the properties as they were.
    getRecord = cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
    If getRecord Is Nothing Then Return Nothing
    populate(getRecord)
  End Function

  Public Overloads Function populate(ByVal pDatarow As DataRow,
Optional ByVal pStartField As String = "") As Boolean
    Dim index As Integer = 0

    ' get the field index into the record
    If pStartField > "" Then
      ' The index of -1 means the start field was not found, and the method returns False without
      ' touching any property; otherwise reading starts one column past it, so a start field at
      ' column 3 puts id at column 4 and sessionId at column 11.
      index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
      If index = -1 Then Return False
      index += 1
    End If
    ' Columns are read by position, so the row must yield id, date, table, referenceId, field,
    ' valueFrom, valueTo and sessionId in that order; a DBNull becomes Nothing, which is 0 for the
    ' Integer properties.
    id = If(IsDBNull(pDatarow(index + 0)), Nothing, pDatarow(index + 0))
    [date] = If(IsDBNull(pDatarow(index + 1)), Nothing, pDatarow(index + 1))
    table = If(IsDBNull(pDatarow(index + 2)), Nothing, pDatarow(index + 2))
    referenceId = If(IsDBNull(pDatarow(index + 3)), Nothing, pDatarow(index + 3))
    field = If(IsDBNull(pDatarow(index + 4)), Nothing, pDatarow(index + 4))
    valueFrom = If(IsDBNull(pDatarow(index + 5)), Nothing, pDatarow(index + 5))
    valueTo = If(IsDBNull(pDatarow(index + 6)), Nothing, pDatarow(index + 6))
    sessionId = If(IsDBNull(pDatarow(index + 7)), Nothing, pDatarow(index + 7))
    Return True
  End Function

  Public Overloads Function getRecord(ByVal pId As Integer) As DataRow
    ' The key is written into the where text as its digits, so 42 gives auditId=42.
    Return getRecord($"auditId={pId}", "")
  End Function

  Public Overloads Function getRecord(
ByVal pWhere As String,
ByVal pOrderBy As String,
ByVal ParamArray pParameters() As clsDatabase.strParameter) As DataRow
    Return getRecord(select1, pWhere, pOrderBy, pParameters)
  End Function

  Public Overloads Function getRecords(ByVal pSelect As String, _
ByVal pWhere As String, _
ByVal pOrderBy As String, _
ByVal ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
    Return cDatabase.getRecords(pSelect, from1, pWhere, pOrderBy, pParameters)
  End Function

  Public Overloads Function getRecords(ByVal pWhere As String, _
ByVal pOrderBy As String, _
ByVal ParamArray pParameters() As clsDatabase.strParameter) As DataRowCollection
    Return cDatabase.getRecords(select1, from1, pWhere, pOrderBy, pParameters)
  End Function

  Public Function update() As Integer
    ' Every column of the row keyed by id is rewritten, so id must already hold a stored key from
    ' getRecord or insert; the result is whatever cDatabase.update reports.
    Return cDatabase.update(thisTable,
    "date=@date,'table'=@table,referenceId=@referenceId,field=@field,valueFrom=@valueFrom,valueTo=@valueTo,sessionId=@sessionId",
    "auditId=@auditId",
    New clsDatabase.strParameter() {
    New clsDatabase.strParameter With {.name = "@auditId", .value = id},
    New clsDatabase.strParameter With {.name = "@date", .value = [date]},
    New clsDatabase.strParameter("@referenceId", referenceId),
    New clsDatabase.strParameter With {.name = "@table", .value = table},
    New clsDatabase.strParameter With {.name = "@field", .value = field},
    New clsDatabase.strParameter With {.name = "@valueFrom", .value = valueFrom},
    New clsDatabase.strParameter With {.name = "@valueTo", .value = valueTo},
    New clsDatabase.strParameter With {.name = "@sessionId", .value = sessionId}
    }
   )
  End Function

  'compare the pValueFrom and pValueTo, if different store them with the suppled audit data
  Public Function compare(ByVal pField As String, ByVal pValueFrom As String, ByVal pValueTo As String) As modGeneral.strResult
    ' The comparison ignores case, so "Drama" against "drama" counts as same and writes nothing;
    ' Visual Basic string comparison also treats Nothing as an empty string.
    If LCase(pValueFrom) <> LCase(pValueTo) Then
      field = pField
      valueFrom = pValueFrom
      valueTo = pValueTo
      [date] = getYmd(Now, True, True)
      ' insert sets id to the new row's key, which is returned in sr.data; field and values are
      ' overwritten on each differing call, so one instance can log several fields in turn.
      insert()
      Dim sr As New modGeneral.strResult("different")
      sr.data = id
      Return sr
    Else
      Return New modGeneral.strResult("same")
    End If
  End Function

End Class
