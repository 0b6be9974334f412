' Stand-in for Microsoft Excel (a host program that can't be had here): only the types and members
' that F_Start uses. No Excel runs behind it, so there is no active sheet.
Namespace Global.Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Property ActiveSheet As Object
    End Class

    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum

    Public Enum XlFixedFormatQuality
        xlQualityStandard = 0
    End Enum

End Namespace
