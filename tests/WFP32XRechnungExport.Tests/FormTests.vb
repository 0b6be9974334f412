Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Xml

''' <summary>F_Start opened in this process, started with the tests' parameter string (invoice 7).</summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly form As New F_Start()

    Public Sub New()
        form.Show()
    End Sub

    <Fact>
    Public Sub StartShowsTheInvoiceNumberAndWaits()
        Assert.Equal("WFP32 X-Rechnung Export  Version 1.0.0.0", form.Text)
        Assert.Equal("Beleg: RE-7", Find(Of GroupBox)(form, "grpBoxBeleg").Text)
        Assert.StartsWith("Status: Warte auf Export ...", Find(Of Label)(form, "lbStatus").Text)
    End Sub

    <Theory>
    <InlineData("lnkPDF24", "PDF24 X-Rechnung prüfen...", "https://tools.pdf24.org/de/elektronische-rechnung-erstellen")>
    <InlineData("lnkb2brouter", "B2BRouter X-Rechnung prüfen...", "https://www.b2brouter.net/de/xrechnung-validator/")>
    Public Sub EachLinkCoversItsTextAndHoldsItsUrl(name As String, text As String, url As String)
        Dim label = Find(Of LinkLabel)(form, name)
        Assert.Equal(text, label.Text)
        Dim link = Assert.Single(label.Links.Cast(Of LinkLabel.Link))
        Assert.Equal({0, text.Length, url}, {link.Start, link.Length, link.LinkData})
        ' Debian's Mono 6.8 starts no URL (a known fault of that runtime), so the call to
        ' Process.Start shows up as its exception.
        Dim click = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim thrown = Record.Exception(Sub() click.Invoke(label, {New LinkLabelLinkClickedEventArgs(link)}))
        Assert.Contains("Process.Start", thrown.InnerException.StackTrace)
        Assert.Contains(name & "_LinkClicked", thrown.InnerException.StackTrace)
    End Sub

    <Fact>
    Public Sub SpeichernSavesTheXRechnungWithTheTotalsOfTheLines()
        Dim xml As XmlDocument = Nothing
        Assert.Equal({"RE-7", "Datei erfolgreich gespeichert!"}, Speichern(xml))
        Assert.EndsWith("Fertig!", Find(Of Label)(form, "lbStatus").Text)
        Dim names As New XmlNamespaceManager(xml.NameTable)
        names.AddNamespace("i", "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2")
        names.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
        names.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
        Dim value = Function(path As String) xml.SelectSingleNode("/i:Invoice/" & path, names).InnerText
        Assert.Equal("RE-7", value("cbc:ID"))
        Assert.Equal("2025-05-05", value("cbc:IssueDate"))
        Assert.Equal("Verkäufer & Co. GmbH", value("cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName"))
        Assert.Equal("k@example.org", value("cac:AccountingCustomerParty/cac:Party/cbc:EndpointID"))
        Assert.Equal("kontakt@example.org", value("cac:AccountingCustomerParty/cac:Party/cac:Contact/cbc:ElectronicMail"))
        Assert.Equal("352.84", value("cac:TaxTotal/cbc:TaxAmount"))
        Assert.Equal("1857.04", value("cac:TaxTotal/cac:TaxSubtotal/cbc:TaxableAmount"))
        Assert.Equal("1857.04", value("cac:LegalMonetaryTotal/cbc:LineExtensionAmount"))
        Assert.Equal("2209.88", value("cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount"))
        Assert.Equal("2209.88", value("cac:LegalMonetaryTotal/cbc:PayableAmount"))
        Dim lines = xml.SelectNodes("/i:Invoice/cac:InvoiceLine/cbc:LineExtensionAmount", names).Cast(Of XmlNode)
        Assert.Equal({"357.04", "1500"}, lines.Select(Function(line) line.InnerText))
    End Sub

    <Fact>
    Public Sub SpeichernWritesOneTaxSubtotalPerCategoryAndRate()
        Dim removal = AddLine(100, 7)
        Dim xml As XmlDocument = Nothing
        Try
            Speichern(xml)
        Finally
            Call New SQL().ExecuteCommand(removal)
        End Try
        Assert.Equal("359.84", xml.GetElementsByTagName("cac:TaxTotal")(0)("cbc:TaxAmount").InnerText)
        Dim subtotals = xml.GetElementsByTagName("cac:TaxSubtotal").Cast(Of XmlNode).Select(
            Function(subtotal) String.Join(" ", subtotal("cac:TaxCategory")("cbc:ID").InnerText, subtotal("cac:TaxCategory")("cbc:Percent").InnerText,
                                           subtotal("cbc:TaxableAmount").InnerText, subtotal("cbc:TaxAmount").InnerText))
        Assert.Equal({"S 19 1857.04 352.84", "S 7 100 7"}, subtotals)
    End Sub

    <Fact>
    Public Sub ALineWithoutAmountShowsTheErrorAndLeavesTheConnectionUsable()
        Dim removal = AddLine(DBNull.Value, 19)
        Dim shown = Answering(Sub()
                                  Find(Of Button)(form, "btnSpeichern").PerformClick()
                                  Call New SQL().ExecuteCommand(removal)
                              End Sub)
        Assert.StartsWith("Fehler beim Ausfürhen der Stored Procedure", shown(0))
        Assert.All(shown, Sub(message) Assert.DoesNotContain("DataReader", message))
        Assert.Equal("RE-7", form.GetBelegNummer(7))
    End Sub

    <Fact>
    Public Sub CancelInTheSaveDialogWritesNothing()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Environment.CurrentDirectory = folder
        Dim shown = Answering(Sub() Find(Of Button)(form, "btnSpeichern").PerformClick())
        Assert.Equal({"RE-7"}, shown)
        Assert.EndsWith("Fertig!", Find(Of Label)(form, "lbStatus").Text)
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    <Fact>
    Public Sub QuestionMarkShowsTheRawParameterString()
        Dim shown = Answering(Sub() Find(Of Button)(form, "btnParamInfo").PerformClick())
        Assert.Equal({"Parameter:" & vbCr & "DB: " & Command().Trim("|"c)}, shown)
    End Sub

    ''' <summary>Clicks "Speichern...", saves under a new file name, and returns what the dialogs showed and the saved document.</summary>
    Private Function Speichern(ByRef xml As XmlDocument) As List(Of String)
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim shown = Answering(Sub() Find(Of Button)(form, "btnSpeichern").PerformClick(), file)
        xml = New XmlDocument()
        xml.Load(file)
        IO.File.Delete(file)
        Return shown
    End Function

    ''' <summary>Adds line 3 of tax category S to invoice 7 and returns the command that removes it.</summary>
    Private Shared Function AddLine(amount As Object, rate As Integer) As SqlCommand
        Dim line As New SqlCommand("insert into HEADERRECH_POS (ID, ID_HEADERRECH, BT118, BT131, BT152) values (@id, @invoice, @category, @amount, @rate)")
        line.Parameters.AddWithValue("@id", 3)
        line.Parameters.AddWithValue("@invoice", 7)
        line.Parameters.AddWithValue("@category", "S")
        line.Parameters.AddWithValue("@amount", amount)
        line.Parameters.AddWithValue("@rate", rate)
        Call New SQL().ExecuteCommand(line)
        line.CommandText = "delete from HEADERRECH_POS where ID = @id"
        Return line
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Application.DoEvents() ' takes the window down, so that only the program under test shows its title
    End Sub
End Class
