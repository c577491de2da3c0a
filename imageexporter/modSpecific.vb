''' <summary>
''' Shared state: the session id, three database objects, and a log that needs cLogDatabase created
''' first.
''' </summary>
Public Module modSpecific
    Public sessionId As Integer
    Public cLogDatabase As New clsDatabase
    Public cDatabase As New clsDatabase
    Public cComboboxHistoryDatabase As New clsDatabase
    Public cLog As New clsLog
    Public downloadDirectory As String = ""
End Module
