Imports System.IO

''' <summary>
''' The vital-records sections (birth, death, marriage and assumed names), each run through the
''' module's own Convert sub from export files made for the test, with a copy of the three-page
''' data\three.tif in the source image folder where the section looks for the record's image.
''' </summary>
Public Class VitalRecordsTests

    ''' <summary>The key literal src/BirthAndDeathValidator.vb and src/MarriageData.vb encrypt with.</summary>
    Private Const SsnKey As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Private Const DeathHeader As String = "deathno,deceasedlast,deceasedfirst,deceasedmiddle,deceasedsuffix,filingdate,bookreel,pageframe,imagedirectory,dateofdeath,ssn,certificateno,pages,comments"

    ''' <summary>
    ''' The section should turn each export row into its own document, using the birth number as
    ''' both the document number and the conversion key.
    ''' </summary>
    <Fact>
    Public Sub Birth_becomes_a_document_with_its_person_and_pages()
        ' The returned folder is where the page files are checked for at the end.
        Dim resources As String = Fresh()
        ' The image sits in a folder named by the row's birth number and is named by its last
        ' column (BirthCert Number), so the first row finds it and the second row, whose last
        ' column is empty, has none.
        SourceImages("Birth/20150042/BC778899.tif")
        ' The second row has an empty child middle name and an empty mother middle name, so the
        ' mother's logged value joins first, empty middle and last with two spaces.
        WriteExport("allbirth.csv", "birthno,filingdate,certificateno,comments,bookreel,pageframe,childlast,childfirst,childmiddle,dateofbirth,sex,city,county,fatherfirst,fatherlast,motherfirst,mothermiddle,motherlast,BirthCert Number",
                    "20150042,20150314,142-2015-000042,,B12,345,Smith,Emma,Rose,3/9/2015,F,Houston,Harris,John,Smith,Mary,Ann,Smith,BC778899",
                    "20150043,20150315,142-2015-000043,,B12,346,Jones,Liam,,3/10/2015,M,Houston,Harris,Paul,Jones,Eve,,Jones,")

        ' Each test passes one section's Convert sub, so only that section runs against the fresh
        ' export.
        RunSection(AddressOf modMain.ConvertBirth)

        ' The yyyymmdd filing date becomes the recording date with no time of day.
        Dim docID As Integer = AssertDocument("20150042", "Birth", #3/14/2015#, "Birth Certificate", "20150042")
        ' Mother joins first, middle and last names, while father has only first and last. Sex F
        ' maps to female, and a birth record leaves DeathDate null.
        Assert.Equal(New Object() {"Birth", "Emma", "Rose", "Smith", "female", "Mary Ann Smith", "John Smith", #3/9/2015#, DBNull.Value, "Houston", "Harris"},
                     Rows("SELECT RecordType, FirstName, MiddleName, LastName, Gender, Mother, Father, BirthDate, DeathDate, City, County FROM BirthAndDeath WHERE DocID = @d", "@d", docID).Single())
        ' Sex M on the second row maps to male.
        Assert.Equal("male", Scalar("SELECT b.Gender FROM BirthAndDeath b JOIN Documents d ON d.DocID = b.DocID WHERE d.DocNumber = '20150043'"))
        ' The pages take the BirthCert Number as their key, not the birth number, and the
        ' three-page source image yields three pages.
        AssertPages(resources, docID, "Birth", #3/14/2015#, "BC778899")
        ' The person fields' log entries are stored with their own record's DocID.
        Assert.Equal(Scalar("SELECT DocID FROM Documents WHERE DocNumber = '20150043'"), Scalar("SELECT DocID FROM ConversionLogs WHERE OriginalValue = 'Eve  Jones'"))
    End Sub

    <Fact>
    Public Sub Death_becomes_a_document_with_its_person_encrypted_ssn_and_pages()
        Dim resources As String = Fresh()
        SourceImages("Death/2015/4521.tif")
        ' The Death Certificate instrument is made to exist before the run, because the document
        ' is expected to link to it by name.
        EnsureInstrument("Death Certificate")
        ' The certificate number 2015D123456 should become the document number 2015-123456, with
        ' the letter between year and sequence turned into a hyphen.
        WriteExport("alldeath.csv", DeathHeader, "4521,Brown,Walter,James,Sr,2015-03-14 15:20:00,D7,88,\\192.168.1.5\Death\2015\,2015-03-10,123-45-6789,2015D123456,3,")

        RunSection(AddressOf modMain.ConvertDeath)

        ' The recording time keeps the filing date's time of day, 3:20 PM, not just the date.
        Dim docID As Integer = AssertDocument("2015-123456", "Death", #3/14/2015 3:20:00 PM#, "Death Certificate", "2015-123456")
        ' A death record leaves BirthDate null.
        Assert.Equal(New Object() {"Death", "Walter", "James", "Brown", #3/10/2015#, DBNull.Value},
                     Rows("SELECT RecordType, FirstName, MiddleName, LastName, DeathDate, BirthDate FROM BirthAndDeath WHERE DocID = @d", "@d", docID).Single())
        Dim ssn As String = CStr(Scalar("SELECT SSN FROM BirthAndDeath WHERE DocID = @d", "@d", docID))
        ' The two NotEqual checks rule out storing the SSN in plain text, with or without dashes.
        Assert.NotEqual("123-45-6789", ssn)
        Assert.NotEqual("123456789", ssn)
        ' The stored value equals the encryption of the digits alone, so dashes are removed before
        ' encrypting.
        Assert.Equal(New DocuProSecUtil.Security().Encrypt("123456789", SsnKey), ssn)
        ' Pages are keyed by the death number, and the folder uses only the date part of the
        ' recording time.
        AssertPages(resources, docID, "Death", #3/14/2015#, "4521")
    End Sub

    <Fact>
    Public Sub Death_without_certificate_number_is_numbered_from_filing_date_and_death_number()
        Fresh()
        ' Only the death number, names and filing date are filled, so the certificate number,
        ' image folder and SSN are all empty.
        WriteExport("alldeath.csv", DeathHeader, "789,Brown,Walter,,,2015-03-14 15:20:00,,,,,,,,")

        RunSection(AddressOf modMain.ConvertDeath)

        ' The number is built from the filing date as yyyy-MM-dd plus a hyphen and the death
        ' number. If Scalar yields Nothing, CInt gives 0, and the next assert catches that.
        Dim docID As Integer = CInt(Scalar("SELECT DocID FROM Documents WHERE DocNumber = '2015-03-14-789'"))
        Assert.True(docID > 0, "no document 2015-03-14-789")
        Assert.Equal("Walter", Scalar("SELECT FirstName FROM BirthAndDeath WHERE DocID = @d", "@d", docID))
        ' Exactly one conversion log row should record the generated number, and it should carry
        ' the new DocID.
        Assert.Equal(New Object() {docID, "2015-03-14-789"},
                     Rows("SELECT DocID, DocNumber FROM ConversionLogs WHERE Comment LIKE 'No certificate number in source data%'").Single())
    End Sub

    <Fact>
    Public Sub Marriage_license_becomes_a_document_with_license_parties_and_pages()
        Dim resources As String = Fresh()
        SourceImages("Marriage/2015/56001.tif")
        ' The two rows differ only in marriage ID, license number and the mailaddress2 column,
        ' which is empty on the first row and a whole city-state-zip on the second.
        WriteExport("allmarriage.csv", "marriageid,licensenumber,licensetypecode,sworndate,marriagedate,bookreel,pageframe,deputy,county,mailaddress1,mailaddress2,mailaddress1city,mailaddress1state,mailaddress1zip," &
                    "mlast,mfirst,mmiddle,msuffix,msocial,mdob,mbirth,mbirthstate,mbirthcity,mbirthcounty,maddressstreet,maddresscity,maddressstate,maddresszip,mphoneno,memail,mdocument," &
                    "wlast,wfirst,wmiddle,wmaiden,wsocial,wdob,wbirth,wbirthstate,wbirthcity,wbirthcounty,waddressstreet,waddresscity,waddressstate,waddresszip,wphoneno,wemail,wdocument,imagedirectory",
                    MarriageRow("56001", "2015M004567", ""), MarriageRow("56002", "2015M004568", "Austin TX 78701"))

        RunSection(AddressOf modMain.ConvertMarriageLicenses)

        ' The license number 2015M004567 becomes the document number 2015-004567, recorded at the
        ' sworn date and time.
        Dim docID As Integer = AssertDocument("2015-004567", "Marriage", #3/14/2015 3:20:00 PM#, "Marriage License", "2015-004567")
        ' State columns hold State IDs, so the expected value is looked up rather than written as
        ' TX.
        Dim texas As Object = Scalar("SELECT StateID FROM States WHERE Code = 'TX'")
        Dim license As Object() = Rows("SELECT LicenseID, LicenseNumber, MarriageDate, ResidenceStreet, ResidenceCity, ResidenceState, ResidenceZip FROM MarriageLicenses WHERE DocID = @d", "@d", docID).Single()
        ' Residence fields come from the mail address columns. LicenseID is skipped here and used
        ' below to find the parties.
        Assert.Equal(New Object() {"2015M004567", #3/21/2015#, "12 Elm St", "Houston", texas, "77002"}, license.Skip(1).ToArray())
        ' Type 1 holds the m-prefixed columns and type 2 the w-prefixed ones. Each SSN is stored
        ' encrypted, and a missing suffix is stored as an empty string. Both parties get the TX
        ' ID, even though the w-prefixed address state is written Texas.
        Assert.Equal(New Object() {1, Encrypt("111223333"), "Doe", "Jr", texas, 2, Encrypt("444556666"), "Smith", "", texas},
                     Rows("SELECT Type, SSN, LastName, Suffix, State FROM MarriageParties WHERE LicenseID = @l ORDER BY Type", "@l", license(0)).SelectMany(Function(r) r))
        ' Party names are upper-cased in the order last, first, middle, suffix, and each party's
        ' type and sort order match.
        Assert.Equal(New Object() {1, 1, "DOE JOHN ALLEN JR", 2, 2, "SMITH JANE MARIE"},
                     Rows("SELECT PartyType, SortOrder, PartyName FROM Parties WHERE DocID = @d ORDER BY SortOrder", "@d", docID).SelectMany(Function(r) r))
        ' Marriage pages are keyed by the marriage ID.
        AssertPages(resources, docID, "Marriage", #3/14/2015#, "56001")

        ' A filled CSZ column goes whole into the city; state and zip stay empty.
        Assert.Equal(New Object() {"Austin TX 78701", 0, ""},
                     Rows("SELECT ResidenceCity, ResidenceState, ResidenceZip FROM MarriageLicenses WHERE LicenseNumber = '2015M004568'").Single())
    End Sub

    <Fact>
    Public Sub Assumed_name_license_becomes_one_document_with_business_and_owners()
        Dim resources As String = Fresh()
        SourceImages("AssumedNames/2015/AN000042.tif")
        Dim header As String = "LicenseNum,ImageFileName,FilingDate,BookReel,PageFrame,NumPages,ImagePath,BusName,BusStreet,BusCity,BusState,BusZip,OwnerFirst,OwnerMiddle,OwnerLast,OwnerStreet,OwnerCity,OwnerState,OwnerZip"
        Dim business As String = "AN2015-42,AN000042.tif,2015-03-14 10:05:00,A3,17,3,\\192.168.1.5\AssumedNames\2015\,The Blue Cafe,5 Main St,Houston 77001-9999,TX,"
        ' One license spans two rows that repeat the business columns and differ only in owner
        ' name, so both rows must merge into one document.
        WriteExport("allAN.csv", header, business & ",Ann,,Lee,9 Oak Ln,Katy,TX,77449", business & ",Bob,Q,Lee,9 Oak Ln,Katy,TX,77449")

        RunSection(AddressOf modMain.ConvertAssumedNames)

        ' The LicenseNum serves as document number and key, and the 10:05 AM filing time is kept.
        Dim docID As Integer = AssertDocument("AN2015-42", "Assumed Names", #3/14/2015 10:05:00 AM#, "Assumed Name", "AN2015-42")
        Assert.Equal("ASN", Scalar("SELECT i.Code FROM DocumentInstruments di JOIN Instruments i ON i.InstrumentID = di.InstrumentID WHERE di.DocID = @d", "@d", docID))
        ' A leading The is dropped from the business name. The business city column Houston
        ' 77001-9999 splits into city Houston and zip 77001, while the empty BusZip is ignored.
        ' Owners come after the business in row order as type 2, with an empty middle name leaving
        ' a single space.
        Assert.Equal(New Object() {1, 1, "Blue Cafe", "Houston", "77001", 2, 2, "Ann Lee", "Katy", "77449", 2, 3, "Bob Q Lee", "Katy", "77449"},
                     Rows("SELECT p.PartyType, p.SortOrder, p.PartyName, a.City, a.Zip FROM Parties p JOIN PartyAddresses a ON a.PartyID = p.PartyID WHERE p.DocID = @d ORDER BY p.SortOrder", "@d", docID).SelectMany(Function(r) r))
        ' Pages are keyed by ImageFileName without its extension.
        AssertPages(resources, docID, "Assumed Names", #3/14/2015 10:05:00 AM#, "AN000042")
    End Sub

    ''' <summary>
    ''' One marriage export row for the header above: John Allen Doe Jr. and Jane Marie Smith, sworn
    ''' 2015-03-14 15:20, married 2015-03-21, images under \\192.168.1.5\Marriage\2015\.
    ''' </summary>
    Private Function MarriageRow(marriageID As String, licenseNumber As String, csz As String) As String
        ' The values follow the header's column order, with csz filling mailaddress2. The
        ' w-prefixed birth and address states are spelled Texas rather than TX.
        Return String.Join(",", marriageID, licenseNumber, "M", "2015-03-14 15:20:00", "2015-03-21", "M4", "220", "Clerk Ray", "Harris", "12 Elm St", csz, "Houston", "TX", "77002",
                           "Doe", "John", "Allen", "Jr", "111223333", "1988-05-01", "Tulsa OK", "OK", "Tulsa", "Tulsa", "12 Elm St", "Houston", "TX", "77002", "7135550101", "jd@example.com", "DL",
                           "Smith", "Jane", "Marie", "Smith", "444556666", "1990-07-02", "Dallas TX", "Texas", "Dallas", "Dallas", "12 Elm St", "Houston", "Texas", "77002", "7135550102", "js@example.com", "DL",
                           "\\192.168.1.5\Marriage\2015\")
    End Function

    ''' <summary>
    ''' The expected SSNs are fresh encryptions, so these checks rely on the same input and key
    ''' always giving the same text.
    ''' </summary>
    Private Shared Function Encrypt(value As String) As String
        Return New DocuProSecUtil.Security().Encrypt(value, SsnKey)
    End Function

    ''' <summary>
    ''' Checks the one document with this number (department, recording date, instrument link and
    ''' conversion key) and returns its DocID.
    ''' </summary>
    Private Function AssertDocument(docNumber As String, department As String, recorded As Date, instrument As String, key As String) As Integer
        ' Single fails when the number matches no row, or when the join gives more than one row,
        ' such as a document linked to two instruments.
        Dim doc As Object() = Rows("SELECT d.DocID, p.Name, d.RecordDateTime, i.Name FROM Documents d JOIN Departments p ON p.DepartmentID = d.DepartmentID " &
                                   "JOIN DocumentInstruments di ON di.DocID = d.DocID JOIN Instruments i ON i.InstrumentID = di.InstrumentID WHERE d.DocNumber = @n", "@n", docNumber).Single()
        ' DocID is skipped, and the department name, recording date-time and instrument name are
        ' compared.
        Assert.Equal(New Object() {department, recorded, instrument}, doc.Skip(1).ToArray())
        ' Exactly one conversion key row must tie the DocID to its source key and department name.
        Assert.Equal(New Object() {key, department}, Rows("SELECT DocumentID, Department FROM ConversionKeys WHERE DocID = @d", "@d", doc(0)).Single())
        Return CInt(doc(0))
    End Function

    ''' <summary>
    ''' Checks the document's three Images rows and page files under
    ''' resource_path\Images\department\yyyy\MMM\dd, named key-0001.tif to key-0003.tif.
    ''' </summary>
    Private Sub AssertPages(resources As String, docID As Integer, department As String, recorded As Date, key As String)
        ' In Format, a doubled backslash gives a literal backslash, so the path is department,
        ' four-digit year, month abbreviation and two-digit day. The time of day is not included.
        Dim relative As String = department & "\" & Format(recorded, "yyyy\\MMM\\dd")
        ' The 0000 format pads each page number to four digits, giving names such as key-0001.tif.
        Dim names As String() = {1, 2, 3}.Select(Function(n) key & "-" & n.ToString("0000") & ".tif").ToArray()

        ' Each file name becomes a triple of page number (index plus one), name and relative path,
        ' which is compared with the rows flattened in page order.
        Assert.Equal(names.SelectMany(Function(n, i) New Object() {i + 1, n, relative}),
                     Rows("SELECT PageNumber, FileName, RelativePath FROM Images WHERE DocID = @d ORDER BY PageNumber", "@d", docID).SelectMany(Function(r) r))
        For Each name As String In names
            ' The stored path uses backslashes, so they are swapped for the platform separator
            ' before the file check under the Images folder.
            Assert.True(File.Exists(Path.Combine(resources, "Images", relative.Replace("\"c, Path.DirectorySeparatorChar), name)), "missing page " & name)
        Next
    End Sub




End Class
