''' <summary>
''' Holds state shared across the program: database wrappers, the log, the session id and the
''' download directory.
''' </summary>
Public Module modSpecific

    Public cLogDatabase As clsDatabase
    Public cDatabase As clsDatabase
    Public sessionId As Integer
    Public cComboboxHistoryDatabase As clsDatabase
    Public cLog As clsLog
    Public downloadDirectory As String


End Module
