Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' The rules the sections rest on: the shared helpers that read and clean exported fields (with
''' their log entries), and the validators' limits, required fields, what Validate refuses, and
''' their truncate-and-log and lookup paths.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Each log entry a helper writes takes these two fields from the template, and the tests check
    ''' that the template itself is left unchanged.
    ''' </summary>
    Private Shared Function template() As ConversionLog
        Return New ConversionLog() With {.DocNumber = "D-1", .ConversionSection = "Documents"}
    End Function

    ''' <summary>
    ''' The connection is opened for the validators whose setters look values up in the destination;
    ''' the caller disposes it.
    ''' </summary>
    Private Shared Function openDest() As SqlConnection
        Dim con As New SqlConnection(TestEnv.DestConnectionString)
        con.Open()
        Return con
    End Function

    <Fact>
    Public Sub GetDataField_trims_and_gives_empty_for_DBNull_or_no_name()
        ' A one-row table read through a DataTableReader gives GetDataField a live reader without
        ' any export file.
        Dim t As New DataTable
        t.Columns.Add("name")
        t.Columns.Add("missing")
        t.Rows.Add("  Smith ", DBNull.Value)
        Using dr As New DataTableReader(t)
            Assert.True(dr.Read())
            Assert.Equal("Smith", GetDataField(dr, "name"))
            ' A DBNull field, an empty column name and Nothing all come back as String.Empty
            ' rather than Nothing.
            Assert.Equal(String.Empty, GetDataField(dr, "missing"))
            Assert.Equal(String.Empty, GetDataField(dr, ""))
            Assert.Equal(String.Empty, GetDataField(dr, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub cleanText_logs_a_change_once_and_leaves_clean_text_alone()
        Dim logs As New List(Of ConversionLog)
        Dim tpl = template()

        ' Worked case: the tab becomes one space, the CR/LF pair becomes one space, and ChrW(1)
        ' and the outer spaces are dropped, which gives A B C.
        Assert.Equal("A B C", Cleaner.cleanText("  A" & vbTab & "B" & vbCrLf & "C" & ChrW(1) & "  ", logs, tpl))
        Dim entry = Assert.Single(logs)
        Assert.Equal({"D-1", "Documents", "  A" & vbTab & "B" & vbCrLf & "C" & ChrW(1) & "  ", "A B C", "Information"},
                     {entry.DocNumber, entry.ConversionSection, entry.OriginalValue, entry.NewValue, entry.Type})
        ' The entry is a new ConversionLog filled from the template rather than the template
        ' itself, so one template can serve every field of a record.
        Assert.NotSame(tpl, entry)
        Assert.Null(tpl.OriginalValue)

        ' Text that needs no change and Nothing add no entry, so the count stays at one; Nothing
        ' comes back as String.Empty.
        Assert.Equal("A B", Cleaner.cleanText("A B", logs, tpl))
        Assert.Equal(String.Empty, Cleaner.cleanText(Nothing, logs, tpl))
        Assert.Single(logs)
        ' The log's Type column holds these as text.
        Assert.Equal({"Warning", "Information", "Error", "Exception"}, {LogType.Warning, LogType.Information, ConversionLogType.Error, ConversionLogType.Exception})
    End Sub

    <Fact>
    Public Sub cleanDate_reads_dates_and_warns_on_unreadable_or_too_early_ones()
        Dim logs As New List(Of ConversionLog)
        Dim tpl = template()

        ' Surrounding spaces are trimmed before parsing, and empty or Nothing input gives Nothing
        ' without any warning.
        Assert.Equal(New Date(2020, 1, 31), Cleaner.cleanDate(" 1/31/2020 ", logs, tpl).Value)
        Assert.Null(Cleaner.cleanDate("", logs, tpl))
        Assert.Null(Cleaner.cleanDate(Nothing, logs, tpl))
        Assert.Empty(logs)

        ' Unreadable text and a date in 1700 each give Nothing with one Warning, and the raw text
        ' is kept as OriginalValue.
        Assert.Null(Cleaner.cleanDate("not a date", logs, tpl))
        Assert.Null(Cleaner.cleanDate("6/1/1700", logs, tpl))
        Assert.Equal(2, logs.Count)
        Assert.All(logs, Sub(l) Assert.Equal({"D-1", "Documents", "Warning"}, {l.DocNumber, l.ConversionSection, l.Type}))
        Assert.Equal({"not a date", "6/1/1700"}, logs.Select(Function(l) l.OriginalValue))
    End Sub

    <Fact>
    Public Sub FormatDateString_turns_yyyyMMdd_into_a_date_cleanDate_reads()
        Dim logs As New List(Of ConversionLog)
        ' Eight digits are rearranged as yyyy-MM-dd, while the slashed date and the seven-digit
        ' 1999120 come back unchanged.
        Assert.Equal("1999-12-05", FormatDateString("19991205"))
        ' The rearranged text parses with no warning, so an exported yyyyMMdd field can pass
        ' through FormatDateString straight into cleanDate.
        Assert.Equal(New Date(1999, 12, 5), Cleaner.cleanDate(FormatDateString("19991205"), logs, template()).Value)
        Assert.Empty(logs)
        Assert.Equal("12/5/1999", FormatDateString("12/5/1999"))
        Assert.Equal("1999120", FormatDateString("1999120"))
    End Sub

    <Fact>
    Public Sub New_validators_refuse_values_over_their_limits()
        ' Limits traced here: a name of 101 characters, a three-letter state, notes of 256
        ' characters, a license number of 21 characters and a file name of 51 characters each
        ' throw ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New SubdivisionsValidator().setSubdivisionName(New String("s"c, 101)))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New CustomersValidator().setState("TXX"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New HistoricalIndexListingValidator().setName(New String("h"c, 101)))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New LegalsValidator().setNotes(New String("n"c, 256)))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New MarriageLicensesValidator().setLicenseNumber(New String("1"c, 21)))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New ImagesValidator().setFileName(New String("x"c, 51)))
    End Sub

    <Fact>
    Public Sub New_validators_require_their_key_fields()
        ' Empty or Nothing names throw ArgumentNullException, while numeric keys throw
        ' ArgumentOutOfRangeException: -1 for a parent ID, and 0 for a document, sort or page
        ' number.
        Assert.Throws(Of ArgumentNullException)(Sub() Call New InstrumentsValidator().setInstrumentName("", New List(Of ConversionLog)))
        Assert.Throws(Of ArgumentNullException)(Sub() Call New SubdivisionsValidator().setSubdivisionName(Nothing))
        Assert.Throws(Of ArgumentNullException)(Sub() Call New CustomersValidator().setName(""))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New HistoricalIndexListingValidator().setParentID(-1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New LegalsValidator().setDocID(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New LegalsValidator().setLegalSort(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New ImagesValidator().setPageNumber(0))
        Assert.Throws(Of NullReferenceException)(Sub() Call New MarriageLicensesValidator().Validate())

        ' Validate gives Nothing without a name or a document, and the record once it has one.
        Dim hil As New HistoricalIndexListingValidator
        ' Validate gives Nothing rather than throwing while a required value is unset, and a
        ' parent ID of 0 is accepted, unlike -1.
        Assert.Null(hil.Validate())
        hil.setName("Book 1")
        hil.setParentID(0)
        Assert.Equal("Book 1", hil.Validate().Name)
        ' A page number alone is not enough, because the record comes back only once a DocID is
        ' set.
        Dim img As New ImagesValidator
        img.setPageNumber(2)
        Assert.Null(img.Validate())
        img.setDocID(7)
        Assert.Equal({7, 2}, {img.Validate().DocID, img.Validate().PageNumber})
    End Sub

    <Fact>
    Public Sub Instrument_name_over_50_is_truncated_and_logged_or_refused_without_a_list()
        Dim logs As New List(Of ConversionLog)
        Dim v As New InstrumentsValidator
        ' The name is fifty characters plus TAIL, which is four past the instrument name's limit
        ' of 50.
        Dim name As String = New String("i"c, 50) & "TAIL"

        ' When given a log list, the setter cuts the name to its first 50 characters and records
        ' an Information entry under Instruments holding both values; when the list is Nothing, it
        ' throws instead.
        v.setInstrumentName(name, logs)

        Assert.Equal(New String("i"c, 50), v.Validate().Name)
        Dim entry = Assert.Single(logs)
        Assert.Equal({"Instruments", "Information", name, New String("i"c, 50)}, {entry.ConversionSection, entry.Type, entry.OriginalValue, entry.NewValue})
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New InstrumentsValidator().setInstrumentName(name, Nothing))
    End Sub

    <Fact>
    Public Sub Customer_credit_is_set_only_by_yes_words()
        ' Each setCredit call replaces the earlier answer: " yes " is trimmed and sets Credit to
        ' true, and N sets it to false.
        Dim v As New CustomersValidator
        v.setName("Acme")
        v.setCredit(" yes ")
        ' This Validate overload takes two arguments, and both may be Nothing.
        Assert.True(v.Validate(Nothing, Nothing).Credit)
        v.setCredit("N")
        Assert.False(v.Validate(Nothing, Nothing).Credit)
    End Sub

    <Fact>
    Public Sub Marriage_license_residence_state_resolves_code_or_name()
        Using con = openDest()
            ' The test needs the TX row in the destination's States table, which is why it checks
            ' for a nonzero ID.
            Dim texas As Integer = CInt(Scalar("SELECT StateID FROM States WHERE Code = 'TX'"))
            Assert.NotEqual(0, texas)
            Dim v As New MarriageLicensesValidator
            v.setLicenseNumber("ML-1")
            ' The two-letter code and the full state name resolve to the same StateID through the
            ' open connection, and Nothing resets the value to 0.
            v.setResidenceState("TX", con)
            Assert.Equal(texas, v.Validate().ResidenceState)
            v.setResidenceState("Texas", con)
            Assert.Equal(texas, v.Validate().ResidenceState)
            v.setResidenceState(Nothing, con)
            Assert.Equal(0, v.Validate().ResidenceState)
        End Using
    End Sub

    <Fact>
    Public Sub Document_number_and_recording_date_rules()
        Dim v As New DocumentsValidator
        ' Twenty-one characters throws and leaves the validator with no number, so Validate gives
        ' Nothing.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() v.setDocNumber(New String("9"c, 21)))
        Assert.Null(v.Validate(Nothing))

        Dim logs As New List(Of ConversionLog)
        v.setDocNumber(New String("9"c, 20))
        ' Nor without a recording date, which the datetime column could not take.
        Assert.Null(v.Validate(Nothing))
        ' With the flag, list and template passed, the 1700 date is replaced by 1 January 1800 and
        ' a Warning is logged, rather than the date being refused.
        v.setRecordingDateTime(New Date(1700, 3, 1), True, logs, template())
        Dim d = v.Validate(logs)
        Assert.Equal(New String("9"c, 20), d.DocNum)
        Assert.Equal(New Date(1800, 1, 1), d.RecDateTime)
        Dim entry = Assert.Single(logs)
        Assert.Equal({"D-1", "Documents", "Warning"}, {entry.DocNumber, entry.ConversionSection, entry.Type})
    End Sub

    <Fact>
    Public Sub Document_return_zip_is_5_or_10_notes_append_lines_and_consideration_may_come_as_text()
        Dim v As New DocumentsValidator
        v.setDocNumber("D-1")
        ' This overload sets the recording date without logging anything.
        v.setRecordingDateTime(#1/5/2015#)
        ' A ten-character ZIP+4 is kept whole, and four characters throws when no log is given.
        v.setReturnZip("78701-1234")
        Assert.Equal("78701-1234", v.Validate(Nothing).ReturnZip)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() v.setReturnZip("7870"))
        Dim logs As New List(Of ConversionLog)
        ' With logging on, six digits are cut to the first five, while four digits are stored as
        ' given; each call adds one entry with the raw value.
        v.setReturnZip("787011", True, logs, template())
        Assert.Equal("78701", v.Validate(Nothing).ReturnZip)
        Assert.Equal("787011", Assert.Single(logs).OriginalValue)
        v.setReturnZip("7870", True, logs, template())
        Assert.Equal("7870", v.Validate(Nothing).ReturnZip)
        Assert.Equal("7870", logs(1).OriginalValue)

        ' Each setNotes call appends a line joined with Environment.NewLine instead of replacing
        ' the notes.
        v.setNotes("A")
        v.setNotes("B")
        Assert.Equal("A" & Environment.NewLine & "B", v.Validate(Nothing).Notes)

        ' The text amount is used only when the numeric amount is 0: 0 with 1500.50 gives 1500.5,
        ' while 20 keeps 20.
        v.setConsideration(0D, "1500.50", "D-1", logs)
        Assert.Equal(1500.5D, v.Validate(Nothing).Consideration)
        v.setConsideration(20D, "1500.50", "D-1", logs)
        Assert.Equal(20D, v.Validate(Nothing).Consideration)
    End Sub

    <Fact>
    Public Sub Document_instrument_is_looked_up_and_an_unknown_one_logged_or_refused()
        Using con = openDest()
            ' The lookup ignores case, so the lower-case name finds the Marriage License row.
            Dim known As Integer = CInt(Scalar("SELECT InstrumentID FROM Instruments WHERE Name = 'Marriage License'"))
            Dim v As New DocumentsValidator
            ' The resolved instrument comes back through ValidateDocInstrument, which is called
            ' here with 5.
            v.setInstrumentName(con, "marriage license", False, Nothing, Nothing)
            Assert.Equal(known, v.ValidateDocInstrument(5).InstrumentId)

            Dim logs As New List(Of ConversionLog)
            ' With logging on, an unknown name stores InstrumentId 0 and logs a Warning whose
            ' NewValue reads Unknown (ID: 0); with logging off it throws ArgumentException.
            v.setInstrumentName(con, "No Such Instrument", True, logs, template())
            Assert.Equal(0, v.ValidateDocInstrument(5).InstrumentId)
            Dim entry = Assert.Single(logs)
            Assert.Equal({"Warning", "No Such Instrument", "Unknown (ID: 0)"}, {entry.Type, entry.OriginalValue, entry.NewValue})
            Assert.Throws(Of ArgumentException)(Sub() v.setInstrumentName(con, "No Such Instrument", False, Nothing, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub Party_name_sort_order_and_document_rules()
        Dim v As New PartiesValidator
        Dim logs As New List(Of ConversionLog)
        ' The name is seventy-one characters, one past the party name's limit of 70.
        Dim name As String = New String("p"c, 70) & "Z"
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() v.setPartyName(name))
        v.setPartyName(name, True, logs, template())
        Assert.Equal({name, New String("p"c, 70)}, {Assert.Single(logs).OriginalValue, logs(0).NewValue})
        ' A sort order of 0 throws ArgumentException, and without a DocID Validate gives Nothing
        ' even though a name is set.
        Assert.Throws(Of ArgumentException)(Sub() v.setSortOrder(0))
        Assert.Null(v.Validate())
        v.setDocID(3)
        Assert.Equal(New String("p"c, 70), v.Validate().PartyName)
    End Sub

    <Fact>
    Public Sub Party_address_state_is_two_letters_and_party_is_required()
        Dim v As New PartyAddressValidator
        ' The state must be exactly two characters, so one and three characters both throw; a
        ' party ID of 0 throws ArgumentNullException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() v.setState("T"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() v.setState("TEX"))
        Assert.Throws(Of ArgumentNullException)(Sub() v.setPartyID(0))
        Assert.Throws(Of NullReferenceException)(Sub() v.Validate(1, "D-1"))
        v.setState("TX")
        v.setPartyID(4)
        Assert.Equal("TX", v.Validate(1, "D-1").State)
    End Sub

    <Fact>
    Public Sub Vital_records_store_the_SSN_encrypted_and_enforce_their_limits()
        Const ssn As String = "123-45-6789"
        ' The expected value comes from the same Security.Encrypt call and key string, so the test
        ' needs no fixed ciphertext and checks only that it differs from the plain number.
        Dim expected As String = New DocuProSecUtil.Security().Encrypt(ssn, "ENCRYPTION_KEY_PLACEHOLDER")
        Assert.NotEqual(ssn, expected)

        Dim mp As New MarriagePartiesValidator
        ' A license ID of 0 throws ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Sub() mp.setLicenseID(0))
        Assert.Throws(Of NullReferenceException)(Sub() mp.Validate())
        mp.setLicenseID(1)
        mp.setSSN(ssn)
        Assert.Equal(expected, mp.Validate().SSN)

        Dim bd As New BirthAndDeathValidator
        bd.setSSN(ssn)
        Assert.Equal(expected, bd.Validate().SSN)
        ' For the mother's name, 100 characters is accepted; 101 characters is refused for both
        ' parents' names.
        bd.setMotherName(New String("m"c, 100))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() bd.setMotherName(New String("m"c, 101)))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() bd.setFatherName(New String("f"c, 101)))
    End Sub

    <Fact>
    Public Sub Marriage_party_felony_answer_and_parent_state_are_stored_as_given()
        Dim mp As New MarriagePartiesValidator
        mp.setLicenseID(1)
        ' Each call replaces the stored answer, and True and False come back exactly as given.
        mp.setHasFelonyConviction(True)
        Assert.True(mp.Validate().HasFelonyConviction)
        mp.setHasFelonyConviction(False)
        Assert.False(mp.Validate().HasFelonyConviction)

        Dim parent As New MarriagePartyParentsValidator
        parent.setPartyID(1)
        parent.setState("TX")
        Assert.Equal("TX", parent.Validate().State)
        ' Eleven characters is refused for the parent's state, while TX is kept as given.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() parent.setState(New String("s"c, 11)))
    End Sub

End Class
