Imports System.Xml.Serialization
Imports Enumerations.QBStatusCodes.Code
Imports MySql.Data.MySqlClient
Imports Enumerations


Partial Public Class QBInterface

  'ADDEDIN082022
#Region "Variables"

  'ADDED: w82322 get check payee working
#End Region

End Class
