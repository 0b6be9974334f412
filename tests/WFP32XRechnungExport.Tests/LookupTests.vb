''' <summary>The public lookups of F_Start, as another form of the larger program calls them.</summary>
Public Class LookupTests
    Implements IDisposable

    Private ReadOnly form As New F_Start()

    <Fact>
    Public Sub LoadStringTakesTheCustomerLvTextThenTheCustomerTextThenTheFixedText()
        Assert.Equal("kunde LV", form.LoadString(1))
        Assert.Equal("kunde", form.LoadString(2))
        Assert.Equal("fix", form.LoadString(3))
        Assert.Equal("", form.LoadString(99))
    End Sub

    <Fact>
    Public Sub GetBelegNummerReadsTheInvoiceNumber()
        Assert.Equal("RE-7", form.GetBelegNummer(7))
        Assert.Equal("", form.GetBelegNummer(8))
    End Sub

    <Fact>
    Public Sub LoadAdressKategorieNameGivesEmptyTextForNull()
        Assert.Equal("Lieferant", form.LoadAdressKategorieName(1))
        Assert.Equal("", form.LoadAdressKategorieName(2))
    End Sub

    <Fact>
    Public Sub GetAccessLevelJoinsTheAclRowsUnderALevel()
        Assert.Equal("4,12", form.GetAccessLevel("1"))
        Assert.Equal("", form.GetAccessLevel("99"))
    End Sub

    <Fact>
    Public Sub GetAccessLevelReturnsEmptyZeroAndNonNumericUnchanged()
        Assert.Equal("", form.GetAccessLevel(""))
        Assert.Equal("0", form.GetAccessLevel("0"))
        Assert.Equal("abc", form.GetAccessLevel("abc"))
    End Sub

    <Fact>
    Public Sub GetLanguageUsersReadsTheUsersLanguage()
        Assert.Equal("EN", form.GetLanguageUsers("2"))
        Assert.Equal("", form.GetLanguageUsers("0"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub
End Class
