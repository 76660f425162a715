' Defines the three error level strings that ErrorClass compares and stores.
Imports Com.Fennono.DigitalFilesToolKits.Entity

Public Class ErrorLevel

    '20100714
    Public Const AP_ERR As String = "Application"
    Public Const DB_ERR As String = "DataBase"
    Public Const SYS_ERR As String = "System"

End Class
