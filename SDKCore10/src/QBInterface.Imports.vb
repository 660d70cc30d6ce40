Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10
Imports IxlaTra
Imports LSSchedulerServerControllers
Imports MySql.Data.MySqlClient

Partial Public Class QBInterface

End Class
