Imports System.Data.SqlClient
Public Class SQL
    ''' <summary>
    ''' One connection is shared by all SQL instances and opened on first use; nothing here closes
    ''' it.
    ''' </summary>
    Private Shared myConnection = Nothing
    Dim param As New Parameter
    Public Function Instance() As SqlConnection
        If myConnection Is Nothing Then
            ' An open failure is raised outside the Try blocks in Execute and ExecuteCommand. The
            ' connection is kept only once it is open, so the next call tries again.
            Dim newConnection As New SqlConnection(GetSqlconn)
            newConnection.Open()
            myConnection = newConnection
        End If
        Return myConnection

    End Function

    ''' <summary>
    ''' Keeps only recognised keys, matched case-insensitively at each trimmed token's start; double
    ''' quotes are removed first. "Data Source=s; Foo=1" gives "Data
    ''' Source=s;MultipleActiveResultSets=True;Connection Timeout=0".
    ''' </summary>
    Public Function GetSqlconn()
        Dim z As Integer
        Dim strConn As String = ""
        Dim arrToken() As String = Split(param.SQL_ConnectionString.Replace(Chr(34), ""), ";")
        For z = 0 To UBound(arrToken)
            arrToken(z) = Trim(arrToken(z))
            If UCase$(Left$(arrToken(z), 15)) = UCase$("Initial Catalog") Then
                strConn = strConn & IIf(strConn = "", "", ";") & arrToken(z)
            ElseIf UCase$(Left$(arrToken(z), 11)) = UCase$("Data Source") Then
                strConn = strConn & IIf(strConn = "", "", ";") & arrToken(z)
            ElseIf UCase$(Left$(arrToken(z), 7)) = UCase$("User ID") Then
                strConn = strConn & IIf(strConn = "", "", ";") & arrToken(z)
            ElseIf UCase$(Left$(arrToken(z), 8)) = UCase$("Password") Then
                strConn = strConn & IIf(strConn = "", "", ";") & "Password=" & Trim(Mid(arrToken(z), InStr(arrToken(z), "=") + 1))
            ElseIf UCase$(Left$(arrToken(z), 19)) = UCase$("Integrated Security") Then
                ' False and No keep the SQL login; any other value becomes Trusted_Connection=Yes.
                If Not {"FALSE", "NO"}.Contains(UCase(Trim(Mid(arrToken(z), InStr(arrToken(z), "=") + 1)))) Then
                    strConn = strConn & IIf(strConn = "", "", ";") & "Trusted_Connection=Yes"
                End If
            ElseIf UCase$(Left$(arrToken(z), 21)) = UCase$("Persist Security Info") Then
                strConn = strConn & IIf(strConn = "", "", ";") & arrToken(z)

            End If
        Next z
        ' MARS lets several readers stay open on the single shared connection; a timeout of 0
        ' waits indefinitely to connect.
        strConn = strConn & ";MultipleActiveResultSets=True;Connection Timeout=0"

        Return strConn
    End Function

    Public Function Execute(ByVal SQL_Statement As String) As DataSet
        Dim tempDataSet As New DataSet
        Dim tempDataAdapter As New SqlDataAdapter

        tempDataAdapter.SelectCommand = New SqlCommand(SQL_Statement, Instance())
        Try
            ' On error the message is shown and an empty DataSet is returned.
            tempDataAdapter.Fill(tempDataSet)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return tempDataSet

    End Function

    Public Sub ExecuteCommand(ByVal SelectCommand As SqlCommand)
        Dim tempDataSet As New DataSet
        Dim tempDataAdapter As New SqlDataAdapter

        ' Replaces any connection the caller set on the command.
        SelectCommand.Connection = Instance()
        Try
            SelectCommand.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Function GetDBName()
        GetDBName = ""
        ' Reads the raw parameter, quotes included, each token trimmed. Returns the text after the
        ' first "=", or "" when there is no Initial Catalog.
        Dim arrToken() As String = Split(param.SQL_ConnectionString, ";")
        For i = 0 To UBound(arrToken)
            arrToken(i) = Trim(arrToken(i))
            If UCase$(Left$(arrToken(i), 15)) = UCase$("Initial Catalog") Then
                GetDBName = Mid(arrToken(i), InStr(arrToken(i), "=") + 1, Len(arrToken(i)) - InStr(arrToken(i), "="))
                Exit For
            End If
        Next
    End Function

End Class
