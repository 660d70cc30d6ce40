' Stand-in for the licence server that LSConsole asks before it runs a task (LSConsole.QLM.LicenseValidator).
' No licence server can be reached on these machines, so no licence can ever be validated: the check always
' refuses. No key, setting, date or file makes it pass.

Namespace LSConsole.QLM

    Public Class LicenseValidator

        ' Asks the licence server whether this machine holds a valid licence. Returns False, with needsActivation
        ' set and a message saying why, because no licence server is available here.
        Public Function ValidateLicenseAtStartup(ByVal machineName As String, ByRef needsActivation As Boolean, ByRef message As String) As Boolean
            needsActivation = True
            message = "No licence could be validated for machine '" & machineName & "': the licence server cannot be reached."
            Return False
        End Function

    End Class

End Namespace
