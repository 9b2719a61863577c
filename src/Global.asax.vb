Namespace ASP
    ' ASP.NET names the class that it compiles from Global.asax ASP.global_asax as well, so Global.asax
    ' inherits [Global] below rather than this class.
    Public Class global_asax
        Inherits System.Web.HttpApplication

        ' Each new session reads the system settings anew, under their column names, so that a changed
        ' setting applies from the next visit on.
        Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
            Dim Settings As DataRow = Passwordstate.Common.QueryData("SELECT * FROM SystemSettings").Rows(0)
            For Each Column As DataColumn In Settings.Table.Columns
                Session(Column.ColumnName) = Settings(Column)
            Next
            Session("LoginFailureCount") = 0
        End Sub
    End Class
End Namespace

Public Class [Global]
    Inherits ASP.global_asax
End Class
