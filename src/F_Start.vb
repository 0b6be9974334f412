' Exports one invoice from the database as an XRechnung document in UBL Invoice XML, driven from a
' single form. Loading checks the start parameters through the Parameter object, opens the
' database through the SQL helper and shows the invoice number. The save button runs
' LoadXRechnung, where LoadXRechnungPos and LoadXRechnungHeader each call the same stored
' procedure with a different type and return XML fragments through ByRef strings; the joined text
' then goes to DateiSpeichern. The queries share objSql and the invoice ID from param, and the
' status label gathers progress text. Other helpers read localized strings, access levels, ini
' values and address fields, or mail an Excel sheet as PDF through Outlook.
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Data.SqlClient
Imports Excel = Microsoft.Office.Interop.Excel
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class F_Start
    'Globale Variabeln
    Dim objSql As New SQL()
    ''' <summary>
    ''' Start parameters of the program: CheckParameter validates them when the form loads,
    ''' ID_HEADERRECH names the invoice that the export and the form caption read, and
    ''' GetOriginalParam supplies the text shown by the parameter info button.
    ''' </summary>
    Dim param As New Parameter()
    Public cDbName As String
    ''' <summary>
    ''' Created together with the form, so an Excel application object exists as soon as F_Start is
    ''' constructed; Mailversand exports the active sheet of this instance to a PDF file.
    ''' </summary>
    Private objExcel As New Excel.Application()
    Public wfpIniPath As String
    Public wfpAccessLevel As String
    Public strAccessLevel As String
    Public bIsStarting As Boolean
    ''' <summary>
    ''' Filled by LoadXMLStrings with a complete Invoice document made of literal values;
    ''' LoadXRechnung assembles the saved text separately, so this field has no effect on the file
    ''' that is written.
    ''' </summary>
    Public strHeader As String

    ''' <summary>
    ''' Runs once when the form loads. CheckParameter returns 0 when all start parameters are valid;
    ''' codes 1 to 5 each name the faulty parameter for the error message, and any other non-zero
    ''' code is reported as SONST. On a failure the form closes and the handler leaves at once, so
    ''' the invoice number, caption, links and status text are never set and Instance is not called.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Stays True while the load handler runs and is reset once the caption and the validator
        ' links have been set.
        bIsStarting = True
        Dim Return_Val As Integer = param.CheckParameter()
        Dim strFehlerParam As String
        If Return_Val = 0 Then
            Cursor.Current = Cursors.WaitCursor
            ' Called before the first query of this handler; its result is not kept here, while
            ' both invoice loaders call Instance again to bind their commands.
            objSql.Instance()
            Cursor.Current = Cursors.Default
        Else
            ' Example: a return value of 3 yields the text Access Level, so the message tells the
            ' user that the Access Level parameter is wrong; a return value of 9 yields SONST.
            Select Case Return_Val
                Case 1
                    strFehlerParam = "Verbindung"
                Case 2
                    strFehlerParam = "WFP ini-Pfad"
                Case 3
                    strFehlerParam = "Access Level"
                Case 4
                    strFehlerParam = "ID_USER"
                Case 5
                    strFehlerParam = "ID_HEADERRECH"
                Case Else
                    strFehlerParam = "SONST"
            End Select
            MessageBox.Show("Fehler: Parameter " + strFehlerParam + " ist falsch. Bitte kontrollieren und ggf. korrigieren.", "WinforstPro NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Close inside the Load handler does not stop the running code, so Exit Sub is needed
            ' to keep the remaining setup from running on a form that is already closing.
            Close()
            Exit Sub
        End If


        ReinstallStrings()
        'Anzeige Beleg 
        Dim strBelegNummer As String = GetBelegNummer(param.ID_HEADERRECH())
        ' GetBelegNummer returns an empty string when no invoice row matches, so the group box
        ' then shows only the label text without a number.
        Me.grpBoxBeleg.Text = "Beleg: " + strBelegNummer
        ' The caption carries all four parts of the assembly version, read from
        ' My.Application.Info, so the build number shown always matches the running executable.
        Me.Text = "WFP32 X-Rechnung Export " + String.Format(" Version {0}.{1}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)

        Me.lnkPDF24.Text = "PDF24 X-Rechnung prüfen..."
        ' The link range starts at 0 and its length 26 equals the length of the label text set
        ' just above, so the whole text is clickable; the third argument is stored as LinkData and
        ' opened by lnkPDF24_LinkClicked. Changing the label text needs this length changed with
        ' it.
        lnkPDF24.Links.Add(0, 26, "https://tools.pdf24.org/de/elektronische-rechnung-erstellen")
        Me.lnkb2brouter.Text = "B2BRouter X-Rechnung prüfen..."
        ' Same pattern as the first link: the label text is 30 characters long, matching the range
        ' length, so again the whole text acts as the link to the second validator.
        lnkb2brouter.Links.Add(0, 30, "https://www.b2brouter.net/de/xrechnung-validator/")

        bIsStarting = False

        ' Every later export step appends to this text with +=, so the label keeps the full
        ' progress history of the session rather than only the latest step.
        Me.lbStatus.Text = "Status: Warte auf Export ..." + vbNewLine

        ' Keeps the form in front of other windows for as long as it stays open.
        Me.TopMost = True

    End Sub

    Private Sub F_Start_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

    End Sub

    ''' <summary>
    ''' Reads one value from an ini-style text file. Each line is split at its first equals sign;
    ''' the key part is trimmed and upper-cased and compared with the upper-cased, trimmed IniCode,
    ''' so the lookup ignores case and surrounding spaces. The loop never stops at a match, so when
    ''' a key appears twice the last line wins. Example: the line ' Pfad = X:\wfp ' with IniCode
    ''' 'pfad' returns 'X:\wfp'; an unknown key returns an empty string.
    ''' </summary>
    Private Function LoadWfpIni(IniCode As String, strIniPath As String) As String
        Dim strPath As String
        Dim iPos As Integer
        Dim strValue As String
        Dim ret As String
        Dim bFound As Boolean = False
        If strIniPath <> "" Then
            strPath = strIniPath
        End If
        strValue = ""
        ret = ""
        IniCode = UCase(Trim(IniCode))
        ' Encoding.Default is the platform's default text encoding, so the file has to be stored
        ' in that encoding for values with umlauts to come through correctly.
        For Each line In File.ReadLines(strPath, Encoding.Default)
            ' InStr is 1-based and returns 0 when there is no equals sign, so the test iPos > 1
            ' skips both lines without a sign and lines whose key part would be empty.
            iPos = InStr(1, line, "=", CompareMethod.Text)
            If iPos > 1 Then
                Dim strKey As String = Trim(UCase(Strings.Left(line, iPos - 1)))
                ' Right with Len(line) - iPos takes everything after the first equals sign, so a
                ' value may itself contain further equals signs without being cut.
                strValue = Trim(Strings.Right(line, Len(line) - iPos))
                If strKey = IniCode Then
                    ret = Trim(strValue)
                    bFound = True
                End If
            End If
        Next

        If bFound = False Then
            ret = ""
        End If
        LoadWfpIni = ret
    End Function

    ''' <summary>
    ''' Reads the template folder from the OPTIONEN table and makes sure it ends with a backslash,
    ''' so callers can append a file name directly. With several matching rows the last one wins,
    ''' and a NULL or empty value gives an empty string. Example: X:\Vorlagen becomes X:\Vorlagen\,
    ''' while X:\Vorlagen\ is returned unchanged.
    ''' </summary>
    Private Function GetTemplatesPath() As String
        Dim Ret As String = ""
        Dim SqlCmd As String = "select TEXT_VALUE from OPTIONEN where PROPERTY_NAME like 'PFAD_TEMPLATES' "
        Dim ds As DataSet = Me.objSql.Execute(SqlCmd)
        If ds.Tables.Count > 0 Then
            For Each drRow As DataRow In ds.Tables(0).Rows
                Ret = drRow.Item(0).ToString() & ""
            Next
            If Ret <> "" Then
                ' The emptiness test above must come first, since Substring on an empty string
                ' with a start of -1 would raise an error; only a non-empty path gets the trailing
                ' backslash check.
                If Ret.Substring(Ret.Length - 1, 1) <> "\" Then
                    Ret = Ret + "\"
                End If
            End If
        Else
            ' When the query yields no table at all, the user sees a message built from three
            ' localized texts loaded by ID through LoadString, and the method returns an empty
            ' path.
            MsgBox(LoadString(2009) & " " & LoadString(655) & " " & LoadString(1110))
            Ret = ""
        End If

        GetTemplatesPath = Ret
    End Function


    Private Sub btnSchliessen_Click(sender As Object, e As EventArgs) Handles btnSchliessen.Click
        Me.Close()
    End Sub

    Private Sub AusdruckStartBelegausdruck()


    End Sub

    ''' <summary>
    ''' Prepares a mail with a PDF of the current Excel sheet. It creates the mail item first and
    ''' stops with a message when Outlook cannot create one, then exports the active sheet of
    ''' objExcel to the user's temp folder, fills subject, body and recipients, attaches the PDF and
    ''' opens the mail window. Display only shows the mail, so sending is left to the user.
    ''' </summary>
    Private Sub Mailversand()
        Dim newMail As Outlook._MailItem
        Dim strPdf As String
        Dim strDateiname As String
        Dim strBelegName As String
        Dim ol As Outlook._Application = New Outlook.Application()

        Try
            newMail = ol.CreateItem(Outlook.OlItemType.olMailItem)
        Catch ex As Exception
            MsgBox("Kein Outlook verfügbar! " + vbCr + ex.Message)
            Exit Sub
        End Try
        ' GetTempPath returns the folder with a trailing directory separator, so the file name can
        ' be appended without adding one.
        strPdf = System.IO.Path.GetTempPath          'get the user's temp dir
        strBelegName = GetBelegNummer(param.ID_HEADERRECH())
        ' Slashes are removed because they would be read as folder separators in the path;
        ' example: the number R/17 gives the file name R17.pdf.
        strDateiname = strBelegName.Replace("/", "") + ".pdf"   'Dateinamen zusammenstellen
        ' The sheet is written as a PDF at standard quality, leaving out the document properties,
        ' honouring the sheet's print areas and not opening the file afterwards; the attachment
        ' below expects it at exactly this path.
        objExcel.ActiveSheet.ExportAsFixedFormat(Type:=Excel.XlFixedFormatType.xlTypePDF,
        Filename:=strPdf & strDateiname,
        Quality:=Excel.XlFixedFormatQuality.xlQualityStandard,
        IncludeDocProperties:=False,
        IgnorePrintAreas:=False,
        OpenAfterPublish:=False)

        'Mail
        newMail.Subject = "Betreff"
        newMail.Body = "Text                 "
        ' GetFieldFromADR returns every e-mail found for the address type WALDB joined by a
        ' semicolon and a space, a form Outlook accepts as several recipients in the To line.
        newMail.To = GetFieldFromADR("WALDB", "EMAIL")
        'Pfad für PDF


        Dim strFullName As String = strPdf + strDateiname
        Dim strDisplayName As String = strDateiname
        Dim iPosition As Integer

        Try
            If strDateiname <> "" Then
                ' The attachment position is the length of the body text, which places the file
                ' after the text; the display name is the bare file name, without the temp folder.
                iPosition = newMail.Body.Length
                newMail.Attachments.Add(strFullName, , iPosition, strDisplayName)
            End If
            newMail.Display()

        Catch ex As Exception
            ' Errors while attaching or displaying are reported with two localized texts followed
            ' by the exception message, and the mail window is then not shown.
            MsgBox(LoadString(204) & " " & LoadString(337) & ": " & vbCr & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Collects one column of the ADR table for the addresses linked to invoice data through the
    ''' HAB tables whose address category has the given TYP. The column name goes into the SELECT
    ''' list exactly as passed, so it must be a column of ADR. The values come back ordered by
    ''' KURZBEZEICHNUNG and are joined with a semicolon and a space; example: two rows A and B give
    ''' 'A; B', and no rows give an empty string.
    ''' </summary>
    Private Function GetFieldFromADR(strTyp As String, Field As String) As String

        Dim ID_ADR As String
        Dim SQLCmd As String
        SQLCmd = "SELECT " + Field + " FROM ADR WHERE ID IN "
        SQLCmd += "(SELECT DISTINCT(ID_ADR) FROM HAB_RECH_DATA INNER JOIN HAB "
        SQLCmd += " ON HAB_RECH_DATA.ID_HAB = HAB.ID INNER JOIN HAB_KOPF ON HAB_KOPF.ID = HAB.ID_HAB_KOPF "
        SQLCmd += " left join HAB_LOS_KOPF on HAB.ID_LOS_KOPF = HAB_LOS_KOPF.ID LEFT JOIN POLTER ON POLTER.ID = HAB.ID_POLTER "
        SQLCmd += ""
        ' Single quotes in strTyp are doubled, so the type value stays one SQL string literal
        ' inside the LIKE comparison.
        SQLCmd += " WHERE HAB_RECH_DATA.ID_T_KAT_ADRESS IN (SELECT ID FROM T_KAT_ADRESS WHERE TYP LIKE '" & Replace(strTyp, "'", "''") & "') And " + ID_ADR
        SQLCmd += " And ID_ADR Is Not NULL) ORDER BY KURZBEZEICHNUNG"

        Dim strReturn As String = ""

        Dim Data As DataSet
        Data = Me.objSql.Execute(SQLCmd)
        Dim index As Integer
        For index = 0 To Data.Tables(0).Rows.Count - 1 Step 1
            ' IIf starts the list with the first value and puts the separator before each later
            ' one, so no leading separator appears; when the first value is empty, strReturn stays
            ' empty and the next value is again taken without a separator.
            strReturn = IIf(strReturn = "", Data.Tables(0).Rows(index).Item(0).ToString(), strReturn & "; " & Data.Tables(0).Rows(index).Item(0).ToString())
        Next
        Return strReturn

    End Function 'GetFieldFromADR

    ''' <summary>
    ''' Returns the German text for a string ID. The language is fixed to D, and the ISNULL chain
    ''' prefers string_cust_LV, then string_cust, then string_fix, so a customer text overrides the
    ''' fixed one. Str puts a leading space before positive numbers, which Trim removes: 2009
    ''' becomes '2009' in the query. With no row or no DataSet the result is an empty string; the
    ''' return type is undeclared, so callers receive an Object holding a string.
    ''' </summary>
    Public Function LoadString(Id As Long)
        Dim Sprache As String = "D"
        Dim SqlCmd As String
        SqlCmd = "Select isnull(string_cust_LV_" & Sprache & ",isnull(string_cust_" & Sprache & ", string_fix_" & Sprache & ")) from strings where ID = " + Trim(Str(Id))
        Dim Data As DataSet
        Data = Me.objSql.Execute(SqlCmd)
        Dim Ret
        Ret = ""
        If Data Is Nothing = False Then
            If Data.Tables.Count > 0 Then
                For Each drRow As DataRow In Data.Tables(0).Rows
                    Ret = drRow.Item(0).ToString()
                Next
            End If
        End If
        LoadString = Ret
    End Function

    ''' <summary>
    ''' Returns R_NAME of the HEADERRECH row with the given ID, the document name shown in the form
    ''' caption area and used for the PDF file name; with no matching row it returns an empty
    ''' string, and with several rows the last one read.
    ''' </summary>
    Public Function GetBelegNummer(Id_Headerrech As Long) As String
        Dim SqlCmd As String
        SqlCmd = "Select  R_NAME FROM HEADERRECH WHERE ID = " + Trim(Str(Id_Headerrech))
        Dim Data As DataSet
        Data = Me.objSql.Execute(SqlCmd)
        Dim Ret As String
        Ret = ""
        If Data Is Nothing = False Then
            If Data.Tables.Count > 0 Then
                For Each drRow As DataRow In Data.Tables(0).Rows
                    Ret = drRow.Item(0).ToString()
                Next
            End If
        End If
        GetBelegNummer = Ret
    End Function

    ''' <summary>
    ''' Returns the LANG text of an address category; ISNULL in the query already turns a NULL into
    ''' an empty string, and a missing row leaves the result empty as well.
    ''' </summary>
    Public Function LoadAdressKategorieName(Id As Long)
        Dim SqlCmd As String
        SqlCmd = "Select isnull(LANG,'') as LANG from T_KAT_ADRESS where ID = " + Trim(Str(Id))
        Dim Data As DataSet
        Data = Me.objSql.Execute(SqlCmd)
        Dim Ret
        Ret = ""
        If Data Is Nothing = False Then
            If Data.Tables.Count > 0 Then
                For Each drRow As DataRow In Data.Tables(0).Rows
                    Ret = drRow.Item(0).ToString() & ""
                Next
            End If
        End If
        LoadAdressKategorieName = Ret

    End Function

    Private Sub btnParamInfo_Click(sender As Object, e As EventArgs) Handles btnParamInfo.Click
        ' The message shows whatever GetOriginalParam returns behind the label DB, which helps
        ' when the load handler has reported a wrong parameter.
        MsgBox("Parameter:" + vbCr + "DB: " + param.GetOriginalParam())
    End Sub

    'Returns all children of parent Access Level
    Public Function GetAccessLevel(ID_AL As String) As String
        Dim Ret As String = ""

        ' For a numeric ID other than 0 the query returns every acl row that has this ID at any of
        ' the five levels ID_ACL_0 to ID_ACL_4, and the IDs are joined with commas. Example: rows
        ' 7 and 12 give '7,12,' and then '7,12' once the last comma is cut. An empty string, '0'
        ' or non-numeric text is returned unchanged without a query, so only numeric text is
        ' placed into the declare statement.
        If ID_AL <> "" And ID_AL <> "0" And IsNumeric(ID_AL) Then
            Dim SqlCmd As String = "declare @acl as int = " & ID_AL & vbCrLf &
                "                select ID from acl where ISNULL(ID_ACL_4,0) = @acl OR ISNULL(ID_ACL_3,0) = @acl OR ISNULL(ID_ACL_2,0) = @acl OR ISNULL(ID_ACL_1,0) = @acl OR ISNULL(ID_ACL_0,0) = @acl"
            Dim ds As DataSet = objSql.Execute(SqlCmd)
            Ret = ""
            If ds.Tables.Count > 0 Then
                For Each drAccess As DataRow In ds.Tables(0).Rows()
                    Ret = Ret & drAccess.Item(0).ToString & ","
                Next
            End If
            'Last comma needs to be removed
            If Len(Ret) >= 2 Then Ret = Strings.Left(Ret, Len(Ret) - 1)
        Else
            Ret = ID_AL
        End If

        GetAccessLevel = Ret

    End Function 'GetAccessLevel

    ''' <summary>
    ''' Returns the LANGUAGE value of the user with the given ID, the last row read if there are
    ''' several; an empty, zero or non-numeric ID returns an empty string without running a query,
    ''' so only numeric text is concatenated into the SQL.
    ''' </summary>
    Public Function GetLanguageUsers(ID_USERS As String) As String
        Dim strReturn As String = ""

        If ID_USERS <> "" And ID_USERS <> "0" And IsNumeric(ID_USERS) Then
            Dim strSQLCmd As String = "select LANGUAGE from users where ID = " + ID_USERS
            Dim ds As DataSet = Me.objSql.Execute(strSQLCmd)
            If ds.Tables.Count > 0 Then
                For Each drInfoRow As DataRow In ds.Tables(0).Rows()
                    strReturn = drInfoRow.Item(0).ToString() & ""
                Next
            End If
        Else
            strReturn = ""
        End If

        Return strReturn

    End Function

    Public Sub ReinstallStrings()
        Dim sqlCommand As New SqlClient.SqlCommand()
    End Sub

    Public Sub LoadFormStrings()

        Dim strText As String = LoadString(418)
    End Sub


    Private Sub lbStatus_Click(sender As Object, e As EventArgs) Handles lbStatus.Click

    End Sub


    Private Sub btnSpeichern_Click(sender As Object, e As EventArgs) Handles btnSpeichern.Click
        ' The save button is the one place in this form that starts the XRechnung export.
        LoadXRechnung()

    End Sub

    ''' <summary>
    ''' Builds the complete XML document in memory and offers to save it. If the dialog is cancelled
    ''' nothing is written, but the status still ends with "Fertig!". After an error in reading the
    ''' invoice nothing is offered.
    ''' </summary>
    Private Sub LoadXRechnung()
        Dim strXRechnung As String
        Dim strXRechnungPos As String
        Dim strTaxTotal As String
        Dim strLegalMonetaryTotal As String
        Dim strXRechnungHeader As String
        Dim strBelegName As String

        Dim ID_HEADERRECH As String
        ' The invoice ID comes from the start parameters as text and is handed on to both loaders,
        ' which bind it to the Int parameter of the stored procedure.
        ID_HEADERRECH = param.ID_HEADERRECH()
        Me.lbStatus.Text += "Erstelle Beleg " & vbCrLf

        ' Positions are loaded first, then the header; both report their own errors. Each ByRef
        ' string stays Nothing when its loader leaves through its Catch before assigning it, which
        ' is what the test below relies on to stop the export.
        LoadXRechnungPos(ID_HEADERRECH, strTaxTotal, strLegalMonetaryTotal, strXRechnungPos)
        LoadXRechnungHeader(ID_HEADERRECH, strXRechnungHeader, strBelegName)
        If strXRechnungHeader Is Nothing Or strTaxTotal Is Nothing Then Exit Sub

        ' The fragments are joined in the order the UBL Invoice schema expects after PaymentTerms:
        ' TaxTotal, then LegalMonetaryTotal, then the InvoiceLine elements, with the closing tag
        ' last. With no position rows strXRechnungPos is still Nothing, which the & operator
        ' treats as an empty string.
        strXRechnung = strXRechnungHeader & strTaxTotal & strLegalMonetaryTotal & strXRechnungPos & "</Invoice>"
        ' LoadXMLStrings only fills the strHeader field; the text saved on the next line is
        ' strXRechnung alone.
        LoadXMLStrings()
        ' The invoice number BT1 from the header loader becomes the file name suggested by the
        ' save dialog.
        DateiSpeichern(strXRechnung, strBelegName)
        Me.lbStatus.Text += "Fertig!"
    End Sub

    ''' <summary>
    ''' Reads the document data of one invoice from wfp32_RECH_XRECHNUNG_SEL with type
    ''' Rechnungsdaten and builds the XML from the declaration up to PaymentTerms into
    ''' strRechHeader; strBelegName receives BT1. Each BT variable takes the result column of the
    ''' same name, and with several rows the last row wins. If the procedure returns no row, the
    ''' strings stay Nothing and the dates stay at Date.MinValue, and a header with empty elements
    ''' is still built.
    ''' </summary>
    Private Sub LoadXRechnungHeader(strID_HEADERRECH As String, ByRef strRechHeader As String, ByRef strBelegName As String)
        Dim dtAusgabedatum As Date
        Dim dtLeistungsdatum As Date
        Dim dtFaelligkeitsdatum As Date
        Dim BT1 As String '	Rechnungsnummer	‌/Invoice/cbc:ID	M
        Dim BT2 As String '	Rechnungsdatum	‌/Invoice/cbc:IssueDate	M
        Dim BT3 As String '	Rechnungsart	/Invoice/cbc:InvoiceTypeCode	M
        Dim BT5 As String '	Rechnungswährung	‌/Invoice/cbc:DocumentCurrencyCode	M
        Dim BT7 As Date '	Steuerpunktdatum	/Invoice/cbc:TaxPoint Date	C:
        Dim BT9 As String '	Zahlungsdatum	/Invoice/cac:PaymentTerms/cbc:PaymentDueDate	C: Kann nur in einer Fälligkeitsrechnung mit sofortiger Zahlung (Immediate Payment Usage) verwendet werden.
        Dim BT10 As String '	Käuferreferenz	‌/Invoice/cbc:BuyerReference	M
        Dim BT14 As String '	Leistungszeitraum	‌/Invoice/cac:InvoicePeriod	O
        Dim BT15 As String '	Lieferanschrift	‌	O
        Dim BT16 As String '	Abweichende Lieferanschrift	‌	O
        Dim BT18 As String '	Bestellnummer	‌	O
        Dim BT19 As String '	Objektnummer des beschriebenen Artikels (Vertragsnummer)	‌/Invoice/cac:ContractDocumentReference/cbc:ID	O
        Dim BT20 As String '	Weitere Bestimmungen, Text	‌/Invoice/cac:PaymentTerms/cbc:Note	O
        Dim BT22 As String '	Notitz, Sonstige Angaben zur Rechnung	‌/Invoice/cbc:Note	O
        Dim BT24 As String '	Name der Rechnungsdefinition	‌	O
        Dim BT25 As String '	Referenz auf die vorhergehende Rechnung	‌	O
        Dim BT27 As String '	Name des Verkäufers	‌/Invoice/cac:AccountingSupplierParty /cac:Party/cac:PartyLegalEntity/cbc:Registratio nName	M
        Dim BT29 As String '	Kennung des Verkäufers	‌ /Invoice/cac:AccountingSupplierParty/cac:Party /cac:PartyIdentification/cbc:ID	M
        Dim BT31 As String '	Umsatzsteuer-Identifikationsnummer (USt-IdNr.) des Verkäufers	‌ /Invoice/cac:AccountingSupplierParty /cac:Party /cac:PartyTaxScheme/cbc:CompanyID	O
        Dim BT32 As String '	Steuernummer (FC) des Verkäufers	‌ /Invoice/cac:AccountingSupplierParty /cac:Party /cac:PartyTaxScheme/cbc:CompanyID	O
        Dim BT34 As String '	Elektronische Adresse des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cbc:EndpointID	M: Wird benötigt um eine Rechnung im Netzwerk zu liefern
        Dim BT37 As String '	Ort des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cbc:CityName	M: Wird benötigt von den Verkäufer jurisdiction Prozessen.
        Dim BT38 As String '	Postleitzahl des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cbc:PostalZone	M: Wird benötigt von den Verkäufer jurisdiction Prozessen.
        Dim BT35 As String '	Postanschrift des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cbc:StreetName	M: Wird für die Lieferung über Netzwerke benötigt
        Dim BT36 As String '	Postanschrift des Verkäufers (zusätzliche Informationen)	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac: PostalAddress/cbc:AddtionalStreetName	O
        Dim BT40 As String '	Ländercode des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cac:Country/cbc: IdentificationCode	M: Wird benötigt von den Verkäufer jurisdiction Prozessen.
        Dim BT41 As String '	Ansprechpartner	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:C ontact/cbc:Name	O
        Dim BT42 As String '	Telefonnummer	‌/Invoice/cac:AccountingSupplierParty /cac:Party /cac:Contact/cbc:Telephone	O
        Dim BT43 As String '	E-Mail-Adresse des Verkäufers	‌/Invoice/cac:AccountingSupplierParty/cac:Party/cac:C ontact/cbc:ElectronicMail	O
        Dim BT44 As String '	Name des Käufers	‌/Invoice/cac:AccountingCustomerParty /cac:Party/cac:PartyLegalEntity/cbc:R egistrationName	M
        Dim BT45 As String '	Kennung des Käufers	‌/Invoice/cac:AccountingCustomerParty /cac:Party/cac:PartyLegalEntity/cbc:Company ID	O
        Dim BT46 As String '	Steuernummer (FC) des Käufers	‌/Invoice/cac:AccountingCustomerParty /cac:Party/cac:PartyTaxScheme/cbc:CompanyI D	O: Wie benötigt vom Käufer ja..
        Dim BT48 As String '	Umsatzsteuer-Identifikationsnummer (USt-IdNr.) des Käufers	‌/Invoice/cac:AccountingCustomerParty /cac:PartyTaxScheme/cbc:CompanyID	O: Wie benötigt vom Käufer ja..
        Dim BT49 As String '	Elektronische Adresse des Käufers	‌/Invoice/cac:AccountingCustomerParty/cac:Party/cbc:E ndpointID	M: Wird benötigt um eine Rechnung im Netzwerk austeuschen
        Dim BT50 As String '	Postanschrift des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:PostalAddress/cbc:St reetName	O
        Dim BT52 As String '	Ort des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:PostalAddress/cbc:Ci tyName	O
        Dim BT53 As String '	Postleitzahl des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:PostalAddress/cbc:Po stalZone	O
        Dim BT55 As String '	Ländercode des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:PostalAddress/cac:Co untry/cbc:id ebtificationCode	O
        Dim BT56 As String '	Ansprechpartner des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:Contact/cbc:Name	O
        Dim BT58 As String '	E-Mail-Adresse des Käufers	‌/Invoice/cac:AccountingCustomerPar ty/cac:Party/cac:Contact/cbc:Electro nicMail	O
        Dim BT71 As String '	Empfänger (Bezeichnung)	‌/Invoice/cac:PayeeParty/cac:PartyNa me/cbc:Name	O
        Dim BT72 As String '	Lieferdatum	‌/Invoice/cac:Delivery/cbc:ActualDeliv eryDate	C: oder Leistungszeitraum in der Rechnung enthalten sein.
        Dim BT73 As String '	Lieferzeitraum (Beginn-Ende)	‌	O
        Dim BT77 As String '	Speicherstandort (Bezeichnung)	‌	O
        Dim BT80 As String '	Derselbe wie der Bestimmungsort der Leistung	‌	O
        Dim BT81 As String '	Zahlungsart	‌/Invoice/cac:PaymentMeans/cbc:Pa ymentMeansCode	M: Für SEPA/Überweisungen Code 58 ist für alle Geschäfte gebraucht
        Dim BT83 As String '	Zahlungsverweis	‌/Invoice/cac:PaymentMeans/cbc:Pa ymentID	O
        Dim BT84 As String '	Kontokennung (Währung)	‌/Invoice/cac:PaymentMeans/cac:Pa yeeFinancialAccount/cbc:ID	C: Ist Überweisung als eine Zahlungsmittel ausgeführet (BT81 Code 58), Elektronische Adresse: IBAN ist angegeben.
        Dim BT85 As String '	Kontoname	‌/Invoice/cac:PaymentMeans/cac:Pa yeeFinancialAccount/cbc:Name	O
        Dim BT86 As String ''	Dienstanbieter (IBAN)	‌/Invoice/cac:PaymentMeans/cac:Pa yeeFinancialAccount/cac:FinancialInstit utionBranch/cbc:ID	O
        Dim BT115 As String '	Gesamtsumme des zu zahlenden Betrages	‌/Invoice/cac:LegalMonetaryTotal/cbc:P ayableAmount	M: beinhaltet USt und Vorauszahlung
        Dim cmd As New SqlClient.SqlCommand()
        cmd.Connection = Me.objSql.Instance()

        cmd.CommandType = CommandType.StoredProcedure
        ' One stored procedure serves both the header and the positions; the @pType value chooses
        ' which data it returns, here the document data of the invoice.
        cmd.CommandText = "wfp32_RECH_XRECHNUNG_SEL"

        Dim reader As SqlDataReader
        Dim param1 As SqlParameter = cmd.Parameters.Add("@pID_HEADERRECH", SqlDbType.Int)
        param1.Direction = ParameterDirection.Input
        ' Both parameters are input only; @pType has no size set, so its size is taken from the
        ' value assigned below.
        Dim param2 As SqlParameter = cmd.Parameters.Add("@pType", SqlDbType.NVarChar)
        param2.Direction = ParameterDirection.Input
        ' The ID is text bound to an Int parameter, so it is converted only when the command
        ' executes; text that is not a number raises an error inside the Try and ends in its
        ' Catch.
        param1.Value = strID_HEADERRECH
        param2.Value = "Rechnungsdaten"
        Try
            ' GetOrdinal raises an error when a named column is missing, so the result must
            ' contain every BT column read below; such an error skips the remaining reads and goes
            ' to the Catch.
            reader = cmd.ExecuteReader()
            While reader.Read
                BT1 = reader.GetValue(reader.GetOrdinal("BT1")) & ""
                ' Appending "" turns DBNull into an empty string. For the Date targets that string
                ' is then converted using the current culture, and a value that does not convert
                ' raises an exception that lands in the Catch below, so the later fields are not
                ' read. The optional dates BT7, BT72 and BT9 stay at Date.MinValue when NULL.
                dtAusgabedatum = reader.GetValue(reader.GetOrdinal("BT2")) & ""
                BT5 = reader.GetValue(reader.GetOrdinal("BT5")) & ""
                If Not reader.IsDBNull(reader.GetOrdinal("BT7")) Then BT7 = reader.GetValue(reader.GetOrdinal("BT7")) & ""
                ' A NULL delivery date leaves dtLeistungsdatum at Date.MinValue, which the header
                ' writes as 0001-01-01 in ActualDeliveryDate; a NULL due date reaches DueDate in
                ' the same way.
                If Not reader.IsDBNull(reader.GetOrdinal("BT72")) Then dtLeistungsdatum = reader.GetValue(reader.GetOrdinal("BT72")) & ""
                If Not reader.IsDBNull(reader.GetOrdinal("BT9")) Then dtFaelligkeitsdatum = reader.GetValue(reader.GetOrdinal("BT9")) & ""
                BT3 = reader.GetValue(reader.GetOrdinal("BT3")) & ""
                BT20 = reader.GetValue(reader.GetOrdinal("BT20")) & ""
                BT22 = reader.GetValue(reader.GetOrdinal("BT22")) & ""
                BT10 = reader.GetValue(reader.GetOrdinal("BT10")) & ""
                BT58 = reader.GetValue(reader.GetOrdinal("BT58")) & ""
                BT44 = reader.GetValue(reader.GetOrdinal("BT44")) & ""
                BT45 = reader.GetValue(reader.GetOrdinal("BT45")) & ""
                BT46 = reader.GetValue(reader.GetOrdinal("BT46")) & ""
                BT48 = reader.GetValue(reader.GetOrdinal("BT48")) & ""
                BT49 = reader.GetValue(reader.GetOrdinal("BT49")) & ""
                BT50 = reader.GetValue(reader.GetOrdinal("BT50")) & ""
                BT52 = reader.GetValue(reader.GetOrdinal("BT52")) & ""
                BT53 = reader.GetValue(reader.GetOrdinal("BT53")) & ""
                BT55 = reader.GetValue(reader.GetOrdinal("BT55")) & ""
                BT56 = reader.GetValue(reader.GetOrdinal("BT56")) & ""
                BT27 = reader.GetValue(reader.GetOrdinal("BT27")) & ""
                BT29 = reader.GetValue(reader.GetOrdinal("BT29")) & ""
                BT34 = reader.GetValue(reader.GetOrdinal("BT34")) & ""
                BT35 = reader.GetValue(reader.GetOrdinal("BT35")) & ""
                BT38 = reader.GetValue(reader.GetOrdinal("BT38")) & ""
                BT37 = reader.GetValue(reader.GetOrdinal("BT37")) & ""
                BT40 = reader.GetValue(reader.GetOrdinal("BT40")) & ""
                BT31 = reader.GetValue(reader.GetOrdinal("BT31")) & ""
                BT32 = reader.GetValue(reader.GetOrdinal("BT32")) & ""
                BT41 = reader.GetValue(reader.GetOrdinal("BT41")) & ""
                BT43 = reader.GetValue(reader.GetOrdinal("BT43")) & ""
                BT42 = reader.GetValue(reader.GetOrdinal("BT42")) & ""
                BT81 = reader.GetValue(reader.GetOrdinal("BT81")) & ""
                BT85 = reader.GetValue(reader.GetOrdinal("BT85")) & ""
                BT84 = reader.GetValue(reader.GetOrdinal("BT84")) & ""
                BT86 = reader.GetValue(reader.GetOrdinal("BT86")) & ""
                BT83 = reader.GetValue(reader.GetOrdinal("BT83")) & ""
            End While
            reader.Close()
        Catch ex As Exception
            ' Err.Description holds the same message as ex.Message here. The reader is closed so
            ' the shared connection stays usable, and no header is built, so nothing is saved.
            MsgBox("Fehler beim Ausfürhen der Stored Procedure wfp32_RECH_XRECHNUNG_SEL " & vbNewLine & Err.Description)
            If reader IsNot Nothing Then reader.Close()
            Exit Sub
        End Try

        ' For one export the status label ends up reading Erstelle Beleg, then Erstelle
        ' Detaildaten from the positions, then this line again, and finally Fertig!
        Me.lbStatus.Text += "Erstelle Beleg " & vbCrLf
        ' Builds everything from the XML declaration and the opening Invoice tag up to
        ' PaymentTerms. Dates are written as yyyy-MM-dd. Text values are escaped for XML, so they
        ' may contain &, < and >. PaymentMeansCode is always 58, SEPA credit
        ' transfer, and the EndpointIDs use scheme EM, an e-mail address.
        strRechHeader = "<?xml version=""1.0"" encoding=""UTF-8""?>" _
        & vbCrLf & vbCrLf _
        & "<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"">" _
        & vbCrLf & vbTab & "<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>" _
        & vbCrLf & vbTab & "<cbc:ProfileID>urn:fdc:peppol.eu:2017:poacc:billing:01:1.0</cbc:ProfileID>" _
        & vbCrLf & vbTab & "<cbc:ID>" & SecurityElement.Escape(BT1) & "</cbc:ID>" _
        & vbCrLf & vbTab & "<cbc:IssueDate>" & dtAusgabedatum.ToString("yyyy-MM-dd") & "</cbc:IssueDate>" _
        & vbCrLf & vbTab & "<cbc:DueDate>" & dtFaelligkeitsdatum.ToString("yyyy-MM-dd") & "</cbc:DueDate>" _
        & vbCrLf & vbTab & "<cbc:InvoiceTypeCode>" & SecurityElement.Escape(BT3) & "</cbc:InvoiceTypeCode>" _
        & vbCrLf & vbTab & "<cbc:DocumentCurrencyCode>" & SecurityElement.Escape(BT5) & "</cbc:DocumentCurrencyCode>" _
        & vbCrLf & vbTab & "<cbc:BuyerReference>" & SecurityElement.Escape(BT10) & "</cbc:BuyerReference>" _
        & vbCrLf & vbTab & "<cac:AccountingSupplierParty>" _
        & vbCrLf & vbTab & vbTab & "<cac:Party>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:EndpointID schemeID=""EM"">" & SecurityElement.Escape(BT34) & "</cbc:EndpointID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>" & SecurityElement.Escape(BT29) & "</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:StreetName>" & SecurityElement.Escape(BT35) & "</cbc:StreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:AdditionalStreetName></cbc:AdditionalStreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CityName>" & SecurityElement.Escape(BT37) & "</cbc:CityName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:PostalZone>" & SecurityElement.Escape(BT38) & "</cbc:PostalZone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:IdentificationCode>" & SecurityElement.Escape(BT40) & "</cbc:IdentificationCode>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>" & SecurityElement.Escape(BT31) & "</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>" & SecurityElement.Escape(BT32) & "</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>!VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:RegistrationName>" & SecurityElement.Escape(BT27) & "</cbc:RegistrationName>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:Contact>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Name>" & SecurityElement.Escape(BT41) & "</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Telephone>" & SecurityElement.Escape(BT42) & "</cbc:Telephone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ElectronicMail>" & SecurityElement.Escape(BT43) & "</cbc:ElectronicMail>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:Contact>" _
        & vbCrLf & vbTab & vbTab & "</cac:Party>" _
        & vbCrLf & vbTab & "</cac:AccountingSupplierParty>" _
        & vbCrLf & vbTab & "<cac:AccountingCustomerParty>" _
        & vbCrLf & vbTab & vbTab & "<cac:Party>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:EndpointID schemeID=""EM"">" & SecurityElement.Escape(BT49) & "</cbc:EndpointID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:StreetName>" & SecurityElement.Escape(BT50) & "</cbc:StreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CityName>" & SecurityElement.Escape(BT52) & "</cbc:CityName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:PostalZone>" & SecurityElement.Escape(BT53) & "</cbc:PostalZone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:IdentificationCode>" & SecurityElement.Escape(BT55) & "</cbc:IdentificationCode>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>" & SecurityElement.Escape(BT48) & "</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:RegistrationName>" & SecurityElement.Escape(BT44) & "</cbc:RegistrationName>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:Contact>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Name>" & SecurityElement.Escape(BT56) & "</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ElectronicMail>" & SecurityElement.Escape(BT58) & "</cbc:ElectronicMail>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:Contact>" _
        & vbCrLf & vbTab & vbTab & "</cac:Party>" _
        & vbCrLf & vbTab & "</cac:AccountingCustomerParty>" _
        & vbCrLf & vbTab & "<cac:Delivery>" _
        & vbCrLf & vbTab & vbTab & "<cbc:ActualDeliveryDate>" & dtLeistungsdatum.ToString("yyyy-MM-dd") & "</cbc:ActualDeliveryDate>" _
        & vbCrLf & vbTab & "</cac:Delivery>" _
        & vbCrLf & vbTab & "<cac:PaymentMeans>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PaymentMeansCode name=""SEPA credit transfer"">58</cbc:PaymentMeansCode>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PaymentID>" & SecurityElement.Escape(BT83) & "</cbc:PaymentID>" _
        & vbCrLf & vbTab & vbTab & "<cac:PayeeFinancialAccount>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:ID>" & SecurityElement.Escape(BT84) & "</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Name>" & SecurityElement.Escape(BT85) & "</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & "</cac:PayeeFinancialAccount>" _
        & vbCrLf & vbTab & "</cac:PaymentMeans>" _
        & vbCrLf & vbTab & "<cac:PaymentTerms>" _
        & vbCrLf & vbTab & vbTab & "<cbc:Note>" & SecurityElement.Escape(BT20) & "</cbc:Note>" _
        & vbCrLf & vbTab & "</cac:PaymentTerms>" & vbCrLf
        ' strBelegName receives BT1 as read, not in its escaped form, since LoadXRechnung uses it
        ' only as the suggested file name.
        strBelegName = BT1
    End Sub
    ''' <summary>
    ''' Reads the invoice positions from the same stored procedure with type Rechnungspositionen and
    ''' returns three fragments: one InvoiceLine element per row numbered from 1, a TaxTotal with
    ''' one TaxSubtotal per tax category and rate, and the LegalMonetaryTotal. The sums are gathered
    ''' while the lines are built, so all three fragments describe the same rows. When the read
    ''' fails, strTaxTotal and strLegalMonetaryTotal are not assigned.
    ''' </summary>
    Private Sub LoadXRechnungPos(strID_HEADERRECH As String, ByRef strTaxTotal As String, ByRef strLegalMonetaryTotal As String, ByRef strInvoiceLines As String)
        ' Running sums over all rows: the tax, the gross amount as net plus tax, and the net
        ' amount.
        Dim dEndbetragUstSumme As Decimal = 0.0
        Dim dEndbetragSumme As Decimal = 0.0
        Dim dSummeNetto As Decimal = 0.0
        ' Net sum and tax per tax category and rate, keyed "category|rate", e.g. "S|19".
        Dim dSubtotals As New Dictionary(Of String, Decimal())
        ' Line counter written both as the InvoiceLine ID and as its OrderLineReference LineID, so
        ' the two numbers match for every line.
        Dim iPositionLine As Short = 1

        Me.lbStatus.Text += "Erstelle Detaildaten ... " & vbCrLf
        Dim cmd As New SqlClient.SqlCommand()
        cmd.Connection = Me.objSql.Instance()
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = "wfp32_RECH_XRECHNUNG_SEL"

        Dim reader As SqlDataReader
        Dim param1 As SqlParameter = cmd.Parameters.Add("@pID_HEADERRECH", SqlDbType.Int)
        param1.Direction = ParameterDirection.Input
        Dim param2 As SqlParameter = cmd.Parameters.Add("@pType", SqlDbType.NVarChar)
        param2.Direction = ParameterDirection.Input
        ' As in the header loader, the text ID is converted to Int only when the command executes.
        param1.Value = strID_HEADERRECH
        param2.Value = "Rechnungspositionen"
        Dim BT118 As String
        Dim BT152 As String
        Dim BT153 As String
        Dim BT154 As String
        Dim BT155 As String
        Dim BT129 As String
        Dim BT130 As String
        Dim BT146 As String
        Dim BT131 As String
        Dim BT138 As String
        Dim BT136 As String
        Dim BT139 As String
        Try
            reader = cmd.ExecuteReader()
            While reader.Read
                ' The meaning of each column follows from where it is written below: BT118 tax
                ' category, BT152 rate, BT153 item name, BT154 description, BT155 seller item ID,
                ' BT129 quantity, BT130 unit code, BT146 price and BT131 net line amount.
                BT118 = reader.GetValue(reader.GetOrdinal("BT118")) & ""
                BT152 = reader.GetValue(reader.GetOrdinal("BT152")) & ""
                BT153 = reader.GetValue(reader.GetOrdinal("BT153")) & ""
                BT154 = reader.GetValue(reader.GetOrdinal("BT154")) & ""
                BT155 = reader.GetValue(reader.GetOrdinal("BT155")) & ""
                BT129 = reader.GetValue(reader.GetOrdinal("BT129")) & ""
                BT130 = reader.GetValue(reader.GetOrdinal("BT130")) & ""
                BT146 = reader.GetValue(reader.GetOrdinal("BT146")) & ""
                BT131 = reader.GetValue(reader.GetOrdinal("BT131")) & ""
                BT138 = reader.GetValue(reader.GetOrdinal("BT138")) & ""
                BT136 = reader.GetValue(reader.GetOrdinal("BT136")) & ""
                BT139 = reader.GetValue(reader.GetOrdinal("BT139")) & ""

                'Summen
                ' A line's tax is rounded to the cent in decimal, a half cent up.
                Dim dZeilenUst As Decimal = Math.Round(CDec(BT131) * CDec(BT152) / 100, 2, MidpointRounding.AwayFromZero)
                ' Worked example for a culture with a decimal comma: BT131 '357,04' at BT152 '19'
                ' gives 357.04 × 19 / 100 = 67.8376, rounded to 67.84; a second row '1500' at '19'
                ' gives 285.00. After both rows the tax sum is 352.84, the net sum 1857.04 and the
                ' gross sum 2209.88.
                dEndbetragUstSumme += dZeilenUst
                ' BT131 is still a string here; adding it to a Decimal makes Visual Basic convert
                ' it with the current culture, so it has to parse the same way it did in CDec
                ' above.
                dEndbetragSumme = dEndbetragSumme + BT131 + dZeilenUst
                dSummeNetto += BT131
                ' The key joins category and rate as text, so the same rate written differently,
                ' such as '19' and '19,00', ends up in two separate subtotals.
                Dim strSubtotalKey As String = BT118 & "|" & BT152
                ' The first row of a key creates a two-element array, index 0 for the net sum and
                ' index 1 for the tax; arrays are references, so the two += lines below update the
                ' entry in the dictionary in place.
                If Not dSubtotals.ContainsKey(strSubtotalKey) Then dSubtotals(strSubtotalKey) = {0D, 0D}
                dSubtotals(strSubtotalKey)(0) += BT131
                dSubtotals(strSubtotalKey)(1) += dZeilenUst

                ' Numbers arrive as culture-formatted strings. Replace turns a decimal comma into
                ' the dot that XML decimals need, e.g. "357,04" becomes "357.04", which works only
                ' while the strings carry no thousands separators. Text columns are escaped for
                ' XML.
                ' currencyID is always EUR here.
                strInvoiceLines = strInvoiceLines &
                        "       <cac:InvoiceLine>" _
                        & vbCrLf & vbTab & vbTab & "        <cbc:ID>" & iPositionLine & "</cbc:ID>" _
                        & vbCrLf & vbTab & vbTab & "        <cbc:InvoicedQuantity unitCode=""" & SecurityElement.Escape(BT130) & """>" & BT129.Replace(",", ".") & "</cbc:InvoicedQuantity>" _
                        & vbCrLf & vbTab & vbTab & "        <cbc:LineExtensionAmount currencyID=""EUR"">" & BT131.Replace(",", ".") & "</cbc:LineExtensionAmount>" _
                        & vbCrLf & vbTab & vbTab & "        <cac:OrderLineReference>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cbc:LineID>" & iPositionLine & "</cbc:LineID>" _
                        & vbCrLf & vbTab & vbTab & "        </cac:OrderLineReference>" _
                        & vbCrLf & vbTab & vbTab & "        <cac:Item>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cbc:Description>" & SecurityElement.Escape(BT154) & "</cbc:Description>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cbc:Name>" & SecurityElement.Escape(BT153) & "</cbc:Name>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cac:SellersItemIdentification>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "        <cbc:ID>" & SecurityElement.Escape(BT155) & "</cbc:ID>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        </cac:SellersItemIdentification>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cac:ClassifiedTaxCategory>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "        <cbc:ID>" & SecurityElement.Escape(BT118) & "</cbc:ID>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "        <cbc:Percent>" & BT152.Replace(",", ".") & "</cbc:Percent>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "        <cac:TaxScheme>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "        <cbc:ID>VAT</cbc:ID>" _
                        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "        </cac:TaxScheme>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        </cac:ClassifiedTaxCategory>" _
                        & vbCrLf & vbTab & vbTab & "        </cac:Item>" _
                        & vbCrLf & vbTab & vbTab & "        <cac:Price>" _
                        & vbCrLf & vbTab & vbTab & vbTab & "        <cbc:PriceAmount currencyID=""EUR"">" & BT146.Replace(",", ".") & "</cbc:PriceAmount>" _
                        & vbCrLf & vbTab & vbTab & "        </cac:Price>" _
                        & vbCrLf & vbTab & "        </cac:InvoiceLine>" _
                        & vbCrLf & "            "
                ' Incremented after each row so the next InvoiceLine receives the next number;
                ' with three rows the IDs are 1, 2 and 3.
                iPositionLine += 1

            End While
            reader.Close()
        Catch ex As Exception
            ' After an error the reader is closed so the shared connection stays usable, and no
            ' totals are built, so nothing is saved.
            MsgBox("Fehler beim Ausfürhen der Stored Procedure wfp32_RECH_XRECHNUNG_SEL " & vbNewLine & Err.Description)
            If reader IsNot Nothing Then reader.Close()
            Exit Sub
        End Try


        ' One TaxSubtotal is written per tax category and rate, in the order they first occur,
        ' with the net sum and tax of the lines that carry them. With no lines there is none.
        Dim strTaxSubtotals As String = ""
        ' Example: two rows under S|19 with 357.04 and 1500 and one row under S|7 with 100 give
        ' two subtotals, S at 19 with 1857.04 and 352.84, and S at 7 with 100 and 7. Splitting the
        ' key at the pipe gives back the category and the rate for TaxCategory.
        For Each kvSubtotal In dSubtotals
            strTaxSubtotals = strTaxSubtotals _
            & vbCrLf & vbTab & vbTab & "<cac:TaxSubtotal>" _
            & vbCrLf & vbTab & vbTab & vbTab & "<cbc:TaxableAmount currencyID=""EUR"">" & kvSubtotal.Value(0).ToString().Replace(",", ".") & "</cbc:TaxableAmount>" _
            & vbCrLf & vbTab & vbTab & vbTab & "<cbc:TaxAmount currencyID=""EUR"">" & kvSubtotal.Value(1).ToString().Replace(",", ".") & "</cbc:TaxAmount>" _
            & vbCrLf & vbTab & vbTab & vbTab & "<cac:TaxCategory>" _
            & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>" & SecurityElement.Escape(Split(kvSubtotal.Key, "|")(0)) & "</cbc:ID>" _
            & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Percent>" & Split(kvSubtotal.Key, "|")(1).Replace(",", ".") & "</cbc:Percent>" _
            & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
            & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
            & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
            & vbCrLf & vbTab & vbTab & vbTab & "</cac:TaxCategory>" _
            & vbCrLf & vbTab & vbTab & "</cac:TaxSubtotal>"
        Next
        ' The TaxTotal amount is the sum of the rounded line taxes, so it equals the sum of the
        ' TaxSubtotal amounts. LegalMonetaryTotal below writes the net sum as both
        ' LineExtensionAmount and TaxExclusiveAmount, and the gross sum as both TaxInclusiveAmount
        ' and PayableAmount. Decimal.ToString writes no thousands separators, so swapping the
        ' comma for a dot yields an XML decimal: 1857,04 becomes 1857.04.
        strTaxTotal = vbTab & "<cac:TaxTotal>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxAmount currencyID=""EUR"">" & dEndbetragUstSumme.ToString().Replace(",", ".") & "</cbc:TaxAmount>" _
        & strTaxSubtotals _
        & vbCrLf & vbTab & "</cac:TaxTotal>" & vbCrLf
        'Summen
        strLegalMonetaryTotal = vbTab & "<cac:LegalMonetaryTotal>" _
        & vbCrLf & vbTab & vbTab & "<cbc:LineExtensionAmount currencyID=""EUR"">" & dSummeNetto.ToString().Replace(",", ".") & "</cbc:LineExtensionAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxExclusiveAmount currencyID=""EUR"">" & dSummeNetto.ToString().Replace(",", ".") & "</cbc:TaxExclusiveAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxInclusiveAmount currencyID=""EUR"">" & dEndbetragSumme.ToString().Replace(",", ".") & "</cbc:TaxInclusiveAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PayableAmount currencyID=""EUR"">" & dEndbetragSumme.ToString().Replace(",", ".") & "</cbc:PayableAmount>" _
        & vbCrLf & vbTab & "</cac:LegalMonetaryTotal>" & vbCrLf
    End Sub

    ''' <summary>
    ''' Asks for a target file with a save dialog that filters on .xml, suggests strDateiName and
    ''' adds the .xml extension when the user types none. Cancelling writes nothing and shows no
    ''' message. File.WriteAllText without an encoding argument writes UTF-8 without a byte order
    ''' mark, matching the encoding named in the XML declaration. A write error is shown together
    ''' with its message, and the method returns normally.
    ''' </summary>
    Private Sub DateiSpeichern(StrXRechnung As String, strDateiName As String)

        Dim dlgSpeichern As New SaveFileDialog()
        dlgSpeichern.Filter = "Textdateien (*.xml)|*.xml" ' Dateityp-Filter
        dlgSpeichern.Title = "Datei speichern unter" ' Titelleiste des Dialogs
        dlgSpeichern.DefaultExt = "xml" ' Standard-Dateierweiterung
        dlgSpeichern.AddExtension = True ' Erweiterung automatisch hinzufügen
        dlgSpeichern.FileName = strDateiName ' Standard-Dateiname

        ' Zeigt den Speichern-Dialog an und überprüft, ob der Benutzer auf "Speichern" klickt
        If dlgSpeichern.ShowDialog() = DialogResult.OK Then
            Try ' Speichert den X-Rechnungstext in der angegebenen Datei
                File.WriteAllText(dlgSpeichern.FileName, StrXRechnung)
                MessageBox.Show("Datei erfolgreich gespeichert!", "Erfolg", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("Fehler beim Speichern der Datei: " & ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Fills strHeader with a complete Invoice document made only of literal values: header, both
    ''' parties, delivery, payment, a tax total and two invoice lines. Its figures agree with one
    ''' another: 357.04 plus 1500 net gives 1857.04, 19 percent tax gives 352.84 and the total is
    ''' 2209.88, the same arithmetic LoadXRechnungPos performs on real rows.
    ''' </summary>
    Private Sub LoadXMLStrings()
        strHeader = "<?xml version=""1.0"" encoding=""UTF-8""?>" _
        & vbCrLf & vbCrLf _
        & "<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"">" _
        & vbCrLf & vbTab & "<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>" _
        & vbCrLf & vbTab & "<cbc:ProfileID>urn:fdc:peppol.eu:2017:poacc:billing:01:1.0</cbc:ProfileID>" _
        & vbCrLf & vbTab & "<cbc:ID>RechnungsXX</cbc:ID>" _
        & vbCrLf & vbTab & "<cbc:IssueDate>2025-05-05</cbc:IssueDate>" _
        & vbCrLf & vbTab & "<cbc:DueDate>2025-05-26</cbc:DueDate>" _
        & vbCrLf & vbTab & "<cbc:InvoiceTypeCode>380</cbc:InvoiceTypeCode>" _
        & vbCrLf & vbTab & "<cbc:DocumentCurrencyCode>EUR</cbc:DocumentCurrencyCode>" _
        & vbCrLf & vbTab & "<cbc:BuyerReference>ReferenzKäuferLeitwegIDXX</cbc:BuyerReference>" _
        & vbCrLf & vbTab & "<cac:AccountingSupplierParty>" _
        & vbCrLf & vbTab & vbTab & "<cac:Party>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:EndpointID schemeID=""EM"">verkaeufer@firma.example</cbc:EndpointID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VerkäuferkennungLieferantennummerXX</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:StreetName>1234</cbc:StreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:AdditionalStreetName>Strasse 1</cbc:AdditionalStreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CityName>Musterstadt</cbc:CityName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:PostalZone>1234</cbc:PostalZone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:IdentificationCode>AT</cbc:IdentificationCode>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>DE123456789XX</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>STeuernummerXX</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>!VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:RegistrationName>UnternehmenRechnungsstellerXX</cbc:RegistrationName>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:Contact>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Name>Konakt XX</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Telephone>+49 1232 Tel</cbc:Telephone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ElectronicMail>kontakt@firma.example</cbc:ElectronicMail>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:Contact>" _
        & vbCrLf & vbTab & vbTab & "</cac:Party>" _
        & vbCrLf & vbTab & "</cac:AccountingSupplierParty>" _
        & vbCrLf & vbTab & "<cac:AccountingCustomerParty>" _
        & vbCrLf & vbTab & vbTab & "<cac:Party>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:EndpointID schemeID=""EM"">Email</cbc:EndpointID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:StreetName>StrasseEmpfängerXX</cbc:StreetName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CityName>OrtEmpfängerXX</cbc:CityName>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:PostalZone>55443</cbc:PostalZone>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:IdentificationCode>DE</cbc:IdentificationCode>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:Country>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PostalAddress>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:CompanyID>DE1232</cbc:CompanyID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyTaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:RegistrationName>RechnungsempfängerXX</cbc:RegistrationName>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:PartyLegalEntity>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:Contact>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Name>KontaktReviernameXX</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ElectronicMail>kontakt@kunde.example</cbc:ElectronicMail>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:Contact>" _
        & vbCrLf & vbTab & vbTab & "</cac:Party>" _
        & vbCrLf & vbTab & "</cac:AccountingCustomerParty>" _
        & vbCrLf & vbTab & "<cac:Delivery>" _
        & vbCrLf & vbTab & vbTab & "<cbc:ActualDeliveryDate>2025-05-09</cbc:ActualDeliveryDate>" _
        & vbCrLf & vbTab & "</cac:Delivery>" _
        & vbCrLf & vbTab & "<cac:PaymentMeans>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PaymentMeansCode name=""SEPA credit transfer"">58</cbc:PaymentMeansCode>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PaymentID>test</cbc:PaymentID>" _
        & vbCrLf & vbTab & vbTab & "<cac:PayeeFinancialAccount>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:ID>ATxxx</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Name>test</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & "</cac:PayeeFinancialAccount>" _
        & vbCrLf & vbTab & "</cac:PaymentMeans>" _
        & vbCrLf & vbTab & "<cac:PaymentTerms>" _
        & vbCrLf & vbTab & vbTab & "<cbc:Note>Bitte überweisen Sie den Rechnungsbetrag in Höhe von 2.209,88 EUR bis zum Fälligkeitsdatum 26.05.2025.</cbc:Note>" _
        & vbCrLf & vbTab & "</cac:PaymentTerms>" _
        & vbCrLf & vbTab & "<cac:TaxTotal>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxAmount currencyID=""EUR"">352.84</cbc:TaxAmount>" _
        & vbCrLf & vbTab & vbTab & "<cac:TaxSubtotal>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:TaxableAmount currencyID=""EUR"">1857.04</cbc:TaxableAmount>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:TaxAmount currencyID=""EUR"">352.84</cbc:TaxAmount>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:TaxCategory>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>S</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Percent>19</cbc:Percent>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:TaxCategory>" _
        & vbCrLf & vbTab & vbTab & "</cac:TaxSubtotal>" _
        & vbCrLf & vbTab & "</cac:TaxTotal>" _
        & vbCrLf & vbTab & "<cac:LegalMonetaryTotal>" _
        & vbCrLf & vbTab & vbTab & "<cbc:LineExtensionAmount currencyID=""EUR"">1857.04</cbc:LineExtensionAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxExclusiveAmount currencyID=""EUR"">1857.04</cbc:TaxExclusiveAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:TaxInclusiveAmount currencyID=""EUR"">2209.88</cbc:TaxInclusiveAmount>" _
        & vbCrLf & vbTab & vbTab & "<cbc:PayableAmount currencyID=""EUR"">2209.88</cbc:PayableAmount>" _
        & vbCrLf & vbTab & "</cac:LegalMonetaryTotal>" _
        & vbCrLf & vbTab & "<cac:InvoiceLine>" _
        & vbCrLf & vbTab & vbTab & "<cbc:ID>1</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & "<cbc:InvoicedQuantity unitCode=""HUR"">10.1</cbc:InvoicedQuantity>" _
        & vbCrLf & vbTab & vbTab & "<cbc:LineExtensionAmount currencyID=""EUR"">357.04</cbc:LineExtensionAmount>" _
        & vbCrLf & vbTab & vbTab & "<cac:OrderLineReference>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:LineID>1</cbc:LineID>" _
        & vbCrLf & vbTab & vbTab & "</cac:OrderLineReference>" _
        & vbCrLf & vbTab & vbTab & "<cac:Item>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Description>Dienstleistung für XX Beschreibung</cbc:Description>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Name>DienstleistungXX</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:SellersItemIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>1</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:SellersItemIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:ClassifiedTaxCategory>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>S</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Percent>19</cbc:Percent>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:ClassifiedTaxCategory>" _
        & vbCrLf & vbTab & vbTab & "</cac:Item>" _
        & vbCrLf & vbTab & vbTab & "<cac:Price>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:PriceAmount currencyID=""EUR"">35.35</cbc:PriceAmount>" _
        & vbCrLf & vbTab & vbTab & "</cac:Price>" _
        & vbCrLf & vbTab & "</cac:InvoiceLine>" _
        & vbCrLf & vbTab & "<cac:InvoiceLine>" _
        & vbCrLf & vbTab & vbTab & "<cbc:ID>2</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & "<cbc:InvoicedQuantity unitCode=""HUR"">20</cbc:InvoicedQuantity>" _
        & vbCrLf & vbTab & vbTab & "<cbc:LineExtensionAmount currencyID=""EUR"">1500</cbc:LineExtensionAmount>" _
        & vbCrLf & vbTab & vbTab & "<cac:OrderLineReference>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:LineID>2</cbc:LineID>" _
        & vbCrLf & vbTab & vbTab & "</cac:OrderLineReference>" _
        & vbCrLf & vbTab & vbTab & "<cac:Item>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Description>Dienstleistung 2. Artikel XX Beschreibung</cbc:Description>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:Name>DienstleistungXX</cbc:Name>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:SellersItemIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>1</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:SellersItemIdentification>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cac:ClassifiedTaxCategory>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>S</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cbc:Percent>19</cbc:Percent>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "<cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<cbc:ID>VAT</cbc:ID>" _
        & vbCrLf & vbTab & vbTab & vbTab & vbTab & "</cac:TaxScheme>" _
        & vbCrLf & vbTab & vbTab & vbTab & "</cac:ClassifiedTaxCategory>" _
        & vbCrLf & vbTab & vbTab & "</cac:Item>" _
        & vbCrLf & vbTab & vbTab & "<cac:Price>" _
        & vbCrLf & vbTab & vbTab & vbTab & "<cbc:PriceAmount currencyID=""EUR"">75</cbc:PriceAmount>" _
        & vbCrLf & vbTab & vbTab & "</cac:Price>" _
        & vbCrLf & vbTab & "</cac:InvoiceLine>" _
        & vbCrLf & "</Invoice>"
    End Sub

    ''' <summary>
    ''' Process.Start receives the validator address stored as LinkData by the load handler, so the
    ''' target is set in one place only.
    ''' </summary>
    Private Sub lnkPDF24_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkPDF24.LinkClicked
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub

    ''' <summary>
    ''' Same as the first link handler; both read the address from the clicked link rather than from
    ''' a constant, so changing an address needs only the Links.Add call in the load handler.
    ''' </summary>
    Private Sub lnkb2brouter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkb2brouter.LinkClicked
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub
End Class
