''' <summary>
''' Database access for the business classes, through the provider and connection string named
''' "EMR" in web.config, and date text.
''' </summary>
Public Class ClassDbFunctions

    ''' <summary>
    ''' Runs strSql with its "?" placeholders bound, in order, to Values (Nothing goes as NULL).
    ''' </summary>
    Public Function GetDataTable(ByVal strSql As String, ByVal ParamArray Values() As Object) As DataTable
        Dim Settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("EMR")
        Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(Settings.ProviderName)
        Using Connection As DbConnection = Factory.CreateConnection()
            Connection.ConnectionString = Settings.ConnectionString
            Connection.Open()
            Using Command As DbCommand = Connection.CreateCommand()
                Command.CommandText = strSql
                For Each Value As Object In Values
                    Dim Parameter As DbParameter = Command.CreateParameter()
                    Parameter.Value = If(Value, DBNull.Value)
                    Command.Parameters.Add(Parameter)
                Next
                Dim dt As New DataTable
                dt.Load(Command.ExecuteReader())
                Return dt
            End Using
        End Using
    End Function

    Public Function GetDateString(ByVal dDate As Date, ByVal strFormat As String) As String
        Return dDate.ToString(strFormat, CultureInfo.InvariantCulture)
    End Function
End Class
