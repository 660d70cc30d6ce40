Imports System.Data.SqlClient
Imports SDKDB10
Imports IxlaTra
Imports System.Security.Cryptography
Imports LSScheduler10.Enumerations
Imports LSSchedulerServerController
Imports LSEmailNotification
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class QBInterface
    ' Variables for all of the TableClasses

End Class
