Imports System.Data.SqlClient

''' <summary>SQL.vb against the stand-in SQL Server, on the connection that all SQL instances share.</summary>
Public Class SqlTests
    <Fact>
    Public Sub ExecuteReturnsTheRowsWithNumbersAsNumbers()
        Dim rows = New SQL().Execute("select ID, LANGUAGE from users order by ID").Tables(0).Rows
        Assert.Equal(2, rows.Count)
        Assert.Equal(2, rows(1)("ID"))
        Assert.Equal("EN", rows(1)("LANGUAGE"))
    End Sub

    <Fact>
    Public Sub ExecuteShowsTheErrorAndReturnsAnEmptyDataSet()
        Dim data As DataSet = Nothing
        Dim shown = Answering(Sub() data = New SQL().Execute("select * from NOSUCHTABLE"))
        Assert.Contains("NOSUCHTABLE", Assert.Single(shown))
        Assert.Equal(0, data.Tables.Count)
    End Sub

    <Fact>
    Public Sub ExecuteCommandRunsAParameterizedCommand()
        Dim command As New SqlCommand("update T_KAT_ADRESS set LANG = @lang where ID = @id")
        command.Parameters.AddWithValue("@lang", "neu")
        command.Parameters.AddWithValue("@id", 3)
        Call New SQL().ExecuteCommand(command)
        Assert.Equal("neu", New SQL().Execute("select LANG from T_KAT_ADRESS where ID = 3").Tables(0).Rows(0)(0))
    End Sub
End Class
