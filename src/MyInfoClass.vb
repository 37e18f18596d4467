''' <summary>
''' The settings of the update centre (Updates.bb) and the errors recorded in this run: each message
''' in GetErrMsg has its dump file at the same index in GetErrDump.
''' </summary>
Public Class MyInfoClass
    Public MyInstallPath As String = ""
    Public MyUpdateStorePath As String = ""
    Public MyBackupPath As String = ""
    Public MyInstance As String = ""
    Public MySQLUser As String = ""
    Public MySQLPass As String = ""
    Public OperativeDB As String = ""
    Public MyHTTPUser As String = ""
    Public MyHTTPPass As String = ""
    ''' <summary>The installed version of edocs.exe as "major.minor".</summary>
    Public MySoftwareVersion As String = ""

    Private ReadOnly ErrMsg As New List(Of String)
    Private ReadOnly ErrDump As New List(Of String)

    Public Function GetErrMsg() As List(Of String)
        Return ErrMsg
    End Function

    Public Function GetErrDump() As List(Of String)
        Return ErrDump
    End Function

    Public Sub AddError(ByVal message As String, ByVal dumpPath As String)
        SyncLock ErrMsg
            ErrDump.Add(dumpPath)
            ErrMsg.Add(message)
        End SyncLock
    End Sub
End Class
