' Writes a list of invoices to the database by picking the population routine that matches the
' configured database type. Any exception is logged and recorded, not rethrown.
Imports Enumerations
Imports SDKCore10.Module_SDKCore


Partial Public Class Invoices

    Public Sub SendResponseToDatabase(ByVal _invoiceList As List(Of Invoice))
        Try

            ' A database type with no matching Case writes nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_invoiceList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_invoiceList)
                ' Azure uses the SQL Server routine.
                Case DatabaseType.Azure
                    SQLServerPopulate(_invoiceList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_invoiceList)
                Case DatabaseType.Oracle
                    OraclePopulate(_invoiceList)

            End Select


        Catch ex As Exception
            ' The caller gets no failure signal.
            glog.LogEntry(gError, "Error Sending Invoice Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try

    End Sub

End Class
