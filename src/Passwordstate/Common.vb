Imports System.Configuration
Imports System.IO
Imports System.Net

Namespace Passwordstate
    Public Class Common

        ' Runs one statement on web.config's database; parameters come as pairs of name and value.
        Public Shared Function QueryData(ByVal Sql As String, ByVal ParamArray Parameters() As Object) As DataTable
            ' The provider name in the "Security" connection string picks the DbProviderFactory,
            ' so this same code runs against whichever database provider web.config names.
            Dim Setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("Security")
            Using Connection As DbConnection = DbProviderFactories.GetFactory(Setting.ProviderName).CreateConnection()
                Connection.ConnectionString = Setting.ConnectionString
                Connection.Open()
                Dim Command As DbCommand = Connection.CreateCommand()
                Command.CommandText = Sql
                ' Parameters must come in name and value pairs, such as ("@UserID", "alice"):
                ' index 0 is the name and index 1 is the value. With an odd count, Parameters(i +
                ' 1) throws.
                For i As Integer = 0 To Parameters.Length - 1 Step 2
                    Dim Parameter As DbParameter = Command.CreateParameter()
                    Parameter.ParameterName = Parameters(i)
                    Parameter.Value = Parameters(i + 1)
                    Command.Parameters.Add(Parameter)
                Next
                Dim Table As New DataTable()
                ' INSERT and UPDATE statements return no rows, so the table comes back empty and
                ' those callers ignore it.
                Table.Load(Command.ExecuteReader())
                Return Table
            End Using
        End Function

        Public Shared Function ReturnCSSStyling() As String
            ' Reads the stylesheet from disk on every call and inlines it into the page as a style
            ' element.
            Return "<style type=""text/css"">" & File.ReadAllText(HttpContext.Current.Server.MapPath("~/css/login.css")) & "</style>"
        End Function

        Public Shared Function GetIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function

        ' Addresses compare as fixed-width hex bytes, whose text order is address order.
        Public Shared Function IsIpAddressValid(ByVal Address As String) As Boolean
            Dim Ranges As DataTable = QueryData("SELECT FirstAddress, LastAddress FROM AllowedIPRanges")
            ' When no ranges are stored, there is no restriction and every address passes.
            If Ranges.Rows.Count = 0 Then Return True
            Dim Bytes As String = AddressBytes(Address)
            For Each Range As DataRow In Ranges.Rows
                Dim First As String = AddressBytes(Range("FirstAddress"))
                ' The length check keeps a 4-byte IPv4 address from being compared with 16-byte
                ' IPv6 bounds.
                If Bytes.Length = First.Length AndAlso Bytes >= First AndAlso Bytes <= AddressBytes(Range("LastAddress")) Then Return True
            Next
            Return False
        End Function

        Private Shared Function AddressBytes(ByVal Address As String) As String
            ' IPAddress.Parse throws on text that is not an address, and that includes a stored
            ' range bound.
            Return BitConverter.ToString(IPAddress.Parse(Address).GetAddressBytes())
        End Function
    End Class
End Namespace
