''' <summary>
''' Shared forms, loaded settings and run-mode flags used across the application.
''' </summary>
Public Class Vars
    Public Shared Frm As UpdateFrm
    Public Shared Frm2 As RecoveryFrm
    Public Shared MyInfo As New MyInfoClass
    Public Shared IsAutoMode As Boolean
    Public Shared IsStopped As Boolean
End Class
