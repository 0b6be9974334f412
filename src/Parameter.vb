''' <summary>
''' Takes the process command line, strips leading and trailing pipes, and splits it on "|" into the
''' connection string, ini path, AccessLevel, ID_USER, ID_HEADERRECH and ID_FREI, in that order.
''' Each getter trims its field and returns "" when the field is absent, so "s|p" gives an empty
''' AccessLevel. CheckParameter returns 1, 2 or 3 for the first empty field among the first three,
''' and 0 otherwise. SQL takes its connection string from here.
''' </summary>
Public Class Parameter
    Dim strInteractionCommand As String = Command().Trim("|"c)
    Dim arrCommand() As String = Split(strInteractionCommand, "|")

    Public Function SQL_ConnectionString() As String
        SQL_ConnectionString = Trim(arrCommand(0))
    End Function

    Public Function ini_Path() As String
        ini_Path = If(UBound(arrCommand) >= 1, Trim(arrCommand(1)), "")
    End Function

    Public Function AccessLevel() As String
        AccessLevel = If(UBound(arrCommand) >= 2, Trim(arrCommand(2)), "")
    End Function

    Public Function ID_USER() As String
        ID_USER = If(UBound(arrCommand) >= 3, Trim(arrCommand(3)), "")
    End Function

    Public Function ID_HEADERRECH() As String
        ID_HEADERRECH = If(UBound(arrCommand) >= 4, Trim(arrCommand(4)), "")
    End Function

    Public Function ID_FREI() As String
        ID_FREI = If(UBound(arrCommand) >= 5, Trim(arrCommand(5)), "")
    End Function

    Public Function GetOriginalParam() As String
        GetOriginalParam = strInteractionCommand
    End Function


    Public Function CheckParameter() As Integer

        If Len(SQL_ConnectionString()) = 0 Then Return 1
        If Len(ini_Path()) = 0 Then Return 2
        If Len(AccessLevel()) = 0 Then Return 3

        If Not IsNumeric(ID_USER()) Then Return 0
        If IsNumeric(ID_HEADERRECH()) Then Return 0
        If Not IsNumeric(ID_FREI()) Then Return 0


    End Function

End Class
