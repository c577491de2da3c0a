' Holds one movie's details and moves them to and from the movieDetails table of the main database
' in modSpecific, loading rows by column position. insertUpdate looks up an existing row by name
' and year. If none is found it inserts this record; otherwise it copies the values onto the found
' row and updates it. Every update first runs createAudit, which reloads the stored row by id and,
' through one clsAudit instance, logs a row for each field whose text differs. The log thus holds
' the old and new values before the table row is overwritten.
Option Explicit On 

Public Class clsMovieDetails
  Property id As Integer
  Property name As String
  Property year As Integer
  Property genres As String
  Property image As String
  Property imageURL As String
  Property ytsURL As String
  Property imdbRating As Single
  Property synopsis As String
  Property cDatabase As clsDatabase

  Private thisTable As String = "movieDetails"
  Private select1 As String = ""
  Private from1 As String = thisTable

  ' record not yet written
  Public Sub New()
    cDatabase = modSpecific.cDatabase
  End Sub

  ' record already written
  Public Sub New(ByVal pId As Integer)
    cDatabase = modSpecific.cDatabase
    ' When no row has this id, getRecord leaves every property at its default, so id stays 0 and
    ' callers can test it to detect a missing record.
    getRecord(pId)
  End Sub

  '================================================================================================================
  ' insert, no audit, 
  Public Function insert( _
                       ByVal pname As String, _
                       ByVal pyear As Integer, _
                       ByVal pgenres As String, _
                       ByVal pimage As String, _
                       ByVal pimageURL As String, _
                       ByVal pytsURL As String, _
                       ByVal pimdbRating As Single, _
                       ByVal psynopsis As String _
                       ) As Integer
    ' The new key is returned without being stored in id; insertUpdate assigns it itself. No audit
    ' rows are written for an insert.
    insert = cDatabase.insert( _
             thisTable,
             "name,year,genres,image,imageURL,ytsURL,imdbRating,synopsis",
             "@name,@year,@genres,@image,@imageURL,@ytsURL,@imdbRating,@synopsis",
             New clsDatabase.strParameter() {
               New clsDatabase.strParameter With {.name = "@name", .value = pname},
               New clsDatabase.strParameter With {.name = "@year", .value = pyear},
               New clsDatabase.strParameter With {.name = "@genres", .value = pgenres},
               New clsDatabase.strParameter With {.name = "@image", .value = pimage},
               New clsDatabase.strParameter With {.name = "@imageURL", .value = pimageURL},
               New clsDatabase.strParameter With {.name = "@ytsURL", .value = pytsURL},
               New clsDatabase.strParameter With {.name = "@imdbRating", .value = pimdbRating},
               New clsDatabase.strParameter With {.name = "@synopsis", .value = psynopsis}
             }
                  )
  End Function

  Public Function insert() As Integer
    Return insert(name, year, genres, image, imageURL, ytsURL, imdbRating, synopsis)
  End Function
  '================================================================================================================
  ' populate the properties from the specified table row containing all fields
  '
  Public Overloads Function getRecord(ByVal pSelect As String, _
                                      ByVal pWhere As String, _
                                      ByVal pOrderBy As String, _
                                      ByVal ParamArray pParameters() As clsDatabase.strParameter) As DataRow
    ' The function name doubles as the result variable: Nothing comes back when no row matches,
    ' and populate is skipped, so the properties keep their earlier values.
    getRecord = cDatabase.getRecord(pSelect, from1, pWhere, pOrderBy, pParameters)
    If getRecord Is Nothing Then Return Nothing
    populate(getRecord)
  End Function

  Public Overloads Function populate(ByVal pDatarow As DataRow,
Optional ByVal pStartField As String = "") As Boolean
    Dim index As Integer = 0

    ' get the field index into the record
    If pStartField > "" Then
      ' A start field found at column 2 makes index 3, so id is read from column 3 and synopsis
      ' from column 11; a result of -1 returns False with no property touched.
      index = cDatabase.getStartFieldIndex(pDatarow, pStartField)
      If index = -1 Then Return False
      index += 1
    End If
    ' The order must be id, name, year, genres, image, imageURL, ytsURL, imdbRating, synopsis; a
    ' DBNull becomes Nothing, which is 0 for year and imdbRating.
    id = If(IsDBNull(pDatarow(index + 0)), Nothing, pDatarow(index + 0))
    name = If(IsDBNull(pDatarow(index + 1)), Nothing, pDatarow(index + 1))
    year = If(IsDBNull(pDatarow(index + 2)), Nothing, pDatarow(index + 2))
    genres = If(IsDBNull(pDatarow(index + 3)), Nothing, pDatarow(index + 3))
    image = If(IsDBNull(pDatarow(index + 4)), Nothing, pDatarow(index + 4))
    imageURL = If(IsDBNull(pDatarow(index + 5)), Nothing, pDatarow(index + 5))
    ytsURL = If(IsDBNull(pDatarow(index + 6)), Nothing, pDatarow(index + 6))
    imdbRating = If(IsDBNull(pDatarow(index + 7)), Nothing, pDatarow(index + 7))
    synopsis = If(IsDBNull(pDatarow(index + 8)), Nothing, pDatarow(index + 8))
    Return True
  End Function

  Public Overloads Function getRecord(ByVal pId As Integer) As DataRow
    ' The key column is movieDetailId, and the Integer is written into the text as its digits.
    Return getRecord($"movieDetailId={pId}", "")
  End Function

  Public Overloads Function getRecord(ByVal pWhere As String, _
                                      ByVal pOrderBy As String, _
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
  '================================================================================================================
  ' update, with audit
  Public Function update() As Integer
    ' createAudit must run before the write because it reloads the stored row by id to get the old
    ' values; run after, it would see the new values and log nothing. Its result is not checked,
    ' so the update goes ahead whether or not anything changed.
    createAudit()
    Return cDatabase.update(thisTable,
                            "name=@name,year=@year,genres=@genres,image=@image,imageURL=@imageURL,ytsURL=@ytsURL,imdbRating=@imdbRating,synopsis=@synopsis",
                            "movieDetailId=@movieDetailId",
                            New clsDatabase.strParameter() {
                            New clsDatabase.strParameter With {.name = "@movieDetailId", .value = id},
                            New clsDatabase.strParameter With {.name = "@name", .value = name},
                            New clsDatabase.strParameter With {.name = "@year", .value = year},
                            New clsDatabase.strParameter With {.name = "@genres", .value = genres},
                            New clsDatabase.strParameter With {.name = "@image", .value = image},
                            New clsDatabase.strParameter With {.name = "@imageURL", .value = imageURL},
                            New clsDatabase.strParameter With {.name = "@ytsURL", .value = ytsURL},
                            New clsDatabase.strParameter With {.name = "@imdbRating", .value = imdbRating},
                            New clsDatabase.strParameter With {.name = "@synopsis", .value = synopsis}
                            }
                           )
  End Function
  '================================================================================================================
  ' CUSTOM CODE

  ' populate the properties from the specified table row containing all fields
  Public Overloads Function getRecord1(ByVal pMovieName As String) As DataRow
    ' The name is passed as a parameter rather than written into the where text.
    Return getRecord("name=@name", "", New clsDatabase.strParameter("@name", pMovieName))
  End Function
  ' populate the properties from the specified table row containing all fields
  Public Overloads Function getRecord1(ByVal pMovieName As String, ByVal pYear As Integer) As DataRow
    ' Both must match: the year goes into the text as digits, and the name goes in as a parameter.
    Return getRecord($"name=@name and year={pYear}", "", New clsDatabase.strParameter("@name", pMovieName))
  End Function

  Function insertUpdate() As modGeneral.strResult
    ' A separate instance does the lookup, so populate cannot overwrite this object's values,
    ' which are the new ones to save.
    Dim mTarget As New clsMovieDetails()
    mTarget.getRecord1(name, year)
    ' An id of 0 means no row matched name and year, since getRecord left the default; the new key
    ' is then stored in this object's id.
    If mTarget.id = 0 Then
      id = insert()
      Return New modGeneral.strResult(0, "insert", id)
    Else
      ' Name is not copied because the row was found by it; the found row's update then audits and
      ' writes each changed field.
      mTarget.genres = genres
      mTarget.image = image
      mTarget.imageURL = imageURL
      mTarget.imdbRating = imdbRating
      mTarget.synopsis = synopsis
      mTarget.year = year
      mTarget.ytsURL = ytsURL
      mTarget.update()
      ' The result carries the existing row's key; this object's own id is not changed on this
      ' path.
      Return New modGeneral.strResult(0, "update", mTarget.id)
    End If
  End Function

  ' compare this record with an existing and creates a set of audit rows for each difference
  ' returns: error code, message, updateCount, (of changes)
  Function createAudit() As modGeneral.strResult
    ' The audit rows are tagged with movieDetails and this record's id; that id must be a stored
    ' key because it is also used to reload the old values.
    Dim mAudit As New clsAudit("movieDetails", id)
    ' mTarget holds the values now stored, compared as the old side against this object's values
    ' as the new side.
    Dim mTarget As New clsMovieDetails(id)
    Dim updates = 0
    With mAudit
      updates += If(.compare("Image", mTarget.image, image).result = "same", 0, 1)
      updates += If(.compare("Image URL", mTarget.imageURL, imageURL).result = "same", 0, 1)
      updates += If(.compare("Genres", mTarget.genres, genres).result = "same", 0, 1)
      ' Numbers are compared as text: a stored 7.5 against a new 7.5 gives the same string and
      ' logs nothing, while 7.5 against 7.6 writes one audit row and adds 1.
      updates += If(.compare("IMDB rating", mTarget.imdbRating.ToString, imdbRating.ToString).result = "same", 0, 1)
      updates += If(.compare("Name", mTarget.name, name).result = "same", 0, 1)
      updates += If(.compare("Synopsis", mTarget.synopsis, synopsis).result = "same", 0, 1)
      updates += If(.compare("Year", mTarget.year.ToString, year.ToString).result = "same", 0, 1)
      updates += If(.compare("YTS URL", mTarget.ytsURL, ytsURL).result = "same", 0, 1)

      ' Each compare that found a difference has already inserted its audit row, so the count only
      ' summarises; three changed fields give code 1, "changes" and 3.
      If updates = 0 Then
        Return New modGeneral.strResult(0, "no changes", 0)
      Else
        Return New modGeneral.strResult(1, "changes", updates)
      End If
    End With
  End Function

End Class
