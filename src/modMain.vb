Option Explicit On
Imports BellaRex.GlobalMethods
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController
Imports System.Deployment.Application


Partial Module modMain

    ''''''''Set these constants to either true or false to specify the conversion source.
    Public Const USE_SOURCE_TEXT_FILE As Boolean = True
    ''' <summary>
    ''' Both switches are Const, so choosing between the text file and the database source takes a
    ''' rebuild rather than a setting.
    ''' </summary>
    Public Const USE_SOURCE_DATABASE As Boolean = False

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Some instruments don't have codes and only a name.  
    'When this happens, look at the InstrumentExists function to find out how it was handled in 
    'the match between the code and the name.
    'You can find this function in the InstrumentValidator.vb file.
    'The same CAN happen when a database instrument element contains spaces.  Ofter space will denote a comment so everyting after the space is cut off
    'You MUST put in at least one code and name pair for the instrument classification as it is NOT NULL in the database.
    'This is a good opportuniuty to get the tester involved in providing a good mapping.
    'The instrument dictionary is filled in with your found mappings throughout the conversion.
    'The dictionary is checked BEFORE using the mappings in the InstrumentExists function.
    'The tester will need to fill the dictionary even if the instrument list is all named with codes.  Have him just comment those out.
    'He can have a dictionary by subsection and only fill in the ones that pertain to an individual subsectio.
    'It is not fatal if he fills more in than is needed for a conversion.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    '''''''''''''''''''''New conversion requirements
    'Must run through the subdivisonnames table BEFORE doing anything else in the conversion.
    'Instruments must be done before documents/instrumentnumbers to set the proper record type.
    'The create date for the document record is in the edtimestamp field in the public export.  This is a date value.
    'The create time for the document record is in the edtimestamp field in the public export.  This is a time value.
    'Customer id is now the raw version of the court district field.  The court district is a numerical value.
    'ValidatedDateField must be populated with the same date and time values as the edtimestamp field.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'June 17,2010
    'The business structure should nto store the zip code in the city.
    'Also we need to set that field as well for the ZIP.
    'Houston is 77001-9999 which should store the 77001 in the set ZIP and the Houston in the set city field.
    'Assumed Names
    'The word "A" "The" should be removed from the BusName Variable.
    '"A" and "AN" mapping to an empty string during the BusType resolution should result in a count in the business structure.
    'The business structure should nto store the zip code in the city.
    'Also we needto set that field as well for the ZIP.
    'Houston is 77001-9999 which should store the 77001 in the set ZIP field and the Houston in the set city field.
    'I need to program in the capability to split the business names into Primary and Secondary fiedls.  Do that at the end of conversions.
    '
    'Here is where you want to place all constants for source file table names and field
    'names for the conversion.
    'Do not make hardcoded fields names and table names the conversion will not work
    'on anyone elses system
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''FILE HEADERS into ODBC names''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Tables
    Private Const instrumentsTable As String = ""
    Private Const subdivisionsTable As String = ""
    Private Const customersTable As String = ""
    Private Const documentsTable As String = ""
    Private Const partiesTable As String = ""
    Private Const grantorsTable As String = ""
    Private Const granteesTable As String = ""
    Private Const legalsTable As String = ""
    Private Const parcelsTable As String = ""
    Private Const relatedDocsTable As String = ""
    ''' <summary>
    ''' Under the header's ODBC naming, each text export's file name stands in as its table name, so
    ''' the file name and extension have to match the export exactly.
    ''' </summary>
    Private Const marriageLicensesTable As String = "allmarriage.csv"
    Private Const birthTable As String = "allbirth.csv"
    Private Const deathTable As String = "alldeath.csv"
    Private Const imagesTable As String = "publicexport.csv"
    Private Const militaryDischargeTable As String = ""
    Private Const titlesTable As String = ""
    Private Const assumedNamesTable As String = "allAN.csv"
    'Fields
    Private Const instrumentCodeField As String = ""
    Private Const instrumentNameField As String = ""
    Private Const subdivNameField As String = ""
    Private Const subdivCodeField As String = ""
    Private Const subdivDescField As String = ""
    ''' <summary>
    ''' Kept as a string, so the date it becomes depends on how the caller parses it; 1/1/1800 reads
    ''' the same whether month or day comes first.
    ''' </summary>
    Private Const defaultRecordDate As String = "1/1/1800"
    Private Const sDocNumberField As String = "instrumentnumber"
    Private Const DocTypeCodeField As String = ""
    Private Const DocTypeNameField As String = ""
    Private Const docCustomerIdField As String = ""
    Private Const documentDateField As String = ""
    Private Const createDateTimeField As String = ""
    Private Const recordDateField As String = ""
    Private Const recordTimeField As String = ""
    Private Const recordTimeAorP As String = ""
    Private Const receiveFromField As String = ""
    Private Const returnToField As String = ""
    Private Const returnAdd1Field As String = ""
    Private Const returnAdd2Field As String = ""
    Private Const returnAdd3Field As String = ""
    Private Const returnCityField As String = ""
    Private Const returnStateField As String = ""
    Private Const returnZipField As String = ""
    Private Const returnDateField As String = ""
    Private Const uccDescField As String = ""
    Private Const fileNumberField As String = ""
    Private Const docTitleNumberField As String = ""
    Private Const releasedByField As String = ""
    Private Const expirationDateField As String = ""
    Private Const mortgageAmountField As String = ""
    Private Const validatedDateField As String = ""
    Private Const createByField As String = ""
    Private Const considerationField As String = ""
    Private Const docNotesField As String = ""
    Private Const docNote1Field As String = ""
    Private Const docNote2Field As String = ""
    Private Const docNote3Field As String = ""
    Private Const pagesField As String = ""
    Private Const voidField As String = ""
    Private Const sFilingFee As String = ""
    Private Const docInstNameField As String = ""
    Private Const docInstCodeField As String = ""
    Private Const docBookField As String = ""
    Private Const docPageField As String = ""
    Private Const docVolField As String = ""

    'Parties
    Private Const sGrantorNameField As String = ""
    Private Const sGrantorAddress1Field As String = ""
    Private Const sGrantorAddress2Field As String = ""
    Private Const sGrantorAddress3Field As String = ""
    Private Const sGrantorCityField As String = ""
    Private Const sGrantorStateField As String = ""
    Private Const sGrantorZipField As String = ""
    Private Const sGranteeNameField As String = ""
    Private Const sGranteeAddress1Field As String = ""
    Private Const sGranteeAddress2Field As String = ""
    Private Const sGranteeAddress3Field As String = ""
    Private Const sGranteeCityField As String = ""
    Private Const sGranteeStateField As String = ""
    Private Const sGranteeZipField As String = ""

    'Legals 
    Private Const legalDocNumField As String = ""
    Private Const legalCityField As String = ""
    Private Const legalSubdivisionField As String = ""
    Private Const legalBlockField As String = ""
    Private Const legalLotField As String = ""
    Private Const legalTwpField As String = ""
    Private Const legalRgeField As String = ""
    Private Const legalSecField As String = ""
    Private Const legalDescField As String = ""
    Private Const legalNotesField As String = ""
    Private Const legal1Field As String = ""
    Private Const legal2Field As String = ""
    Private Const legal3Field As String = ""
    Private Const legalPageField As String = ""
    Private Const legalAbstractNumberField As String = ""
    Private Const legalSurveyNameField As String = ""

    'Related documents
    Private Const relatedDocField As String = ""
    Private Const relatedBook1Field As String = ""
    Private Const relatedBook2Field As String = ""
    Private Const relatedBook3Field As String = ""
    Private Const relatedPage1Field As String = ""
    Private Const relatedPage2Field As String = ""
    Private Const relatedPage3Field As String = ""
    Private Const relatedVolField As String = ""

    'Images
    Private Const sImageDocumentNumField As String = ""
    Private Const sImageBookField As String = ""
    Private Const sImagePageField As String = ""
    Private Const sImageFileField As String = "publicid"
    ''' <summary>
    ''' The image, marriage and death sections all map to a column named imagedirectory, but each
    ''' one reads it from its own export, so one can change without the others.
    ''' </summary>
    Private Const sImagePathField As String = "imagedirectory"
    Private Const sImagePageNumberField As String = ""
    'MarriageLicenses
    Private Const marriageLicenseNumberField As String = "licensenumber"
    Private Const marriageAppDateField As String = "sworndate"
    Private Const marriageDateField As String = "marriagedate"
    Private Const marriageBookField As String = "bookreel"
    Private Const marriagePageField As String = "pageframe"
    Private Const marriageCeremonyTypeField As String = ""
    Private Const marriageStatusField As String = ""
    Private Const marriageCeremonyCityField As String = ""
    Private Const marriageCeremonyCountyField As String = "county"
    Private Const marriageCeremonyStateField As String = ""
    Private Const marriageReturnedDateField As String = ""
    Private Const marriageReturnedByField As String = ""
    ''' <summary>
    ''' Residence data comes from two places: a street column and a CSZ column, plus separate city,
    ''' state and zip columns below. Keep all of them pointing at the same address in the export.
    ''' </summary>
    Private Const marriageResidenceStreetField As String = "mailaddress1"
    Private Const marriageResidenceCSZField As String = "mailaddress2"
    Private Const marriageResidenceCityField As String = "mailaddress1city"
    Private Const marriageResidenceStateField As String = "mailaddress1state"
    Private Const marriageResidenceZipField As String = "mailaddress1zip"
    Private Const marriageIssueDateField As String = ""
    Private Const marriageIssuedByField As String = "deputy"
    Private Const marriageLocationField As String = ""
    Private Const marriageRecordedDateField As String = ""
    Private Const marriageMailtoStreetField As String = ""
    Private Const marriageMailToCityField As String = ""
    Private Const marriageMailToStateField As String = ""
    Private Const marriageMailToZipField As String = ""
    Private Const marriagePerformedByField As String = ""
    Private Const marriageTypeField As String = "licensetypecode"
    Private Const marriageImagePathField As String = "imagedirectory"
    ''' <summary>
    ''' The marriage image key is marriageid, not the licence number, so images link by the export's
    ''' internal id.
    ''' </summary>
    Private Const marriageImageKeyField As String = "marriageid"

    ''' <summary>
    ''' Party 1 reads the m-prefixed columns and party 2 the w-prefixed ones. The two sets are not
    ''' symmetric (suffix on one side, maiden name on the other), so check each column on its own
    ''' when remapping.
    ''' </summary>
    Private Const marriageParty1LastNameField As String = "mlast"
    Private Const marriageParty1FirstNameField As String = "mfirst"
    Private Const marriageParty1MiddleNameField As String = "mmiddle"
    Private Const marriageParty1NameSuffixField As String = "msuffix"
    Private Const marriageParty1MaidenNameField As String = ""
    Private Const marriageParty1AddressField As String = "maddressstreet"
    Private Const marriageParty1CityField As String = "maddresscity"
    Private Const marriageParty1StateField As String = "maddressstate"
    Private Const marriageParty1ZipField As String = "maddresszip"
    Private Const marriageParty1BirthNameField As String = ""
    Private Const marriageParty1SSNField As String = "msocial"
    ''' <summary>
    ''' Place of birth and birth state both read mbirthstate, so remapping one of them without the
    ''' other makes the two values differ.
    ''' </summary>
    Private Const marriageParty1POBField As String = "mbirthstate"
    Private Const marriageParty1DOBField As String = "mdob"
    Private Const marriageParty1BirthPlaceField As String = "mbirth"
    Private Const marriageParty1BirthCityField As String = "mbirthcity"
    Private Const marriageParty1BirthStateField As String = "mbirthstate"
    Private Const marriageParty1BirthCountyField As String = "mbirthcounty"
    Private Const marriageParty1PhoneField As String = "mphoneno"
    Private Const marriageParty1EmailField As String = "memail"
    Private Const marriageParty1ProofDocumentField As String = "mdocument"
    Private Const marriageParty1FatherField As String = ""
    Private Const marriageParty1MotherField As String = ""
    Private Const marriageParty1GuardianField As String = ""

    Private Const marriageParty2LastNameField As String = "wlast"
    Private Const marriageParty2FirstNameField As String = "wfirst"
    Private Const marriageParty2MiddleNameField As String = "wmiddle"
    Private Const marriageParty2NameSuffixField As String = ""
    Private Const marriageParty2MaidenNameField As String = "wmaiden"
    Private Const marriageParty2AddressField As String = "waddressstreet"
    Private Const marriageParty2CityField As String = "waddresscity"
    Private Const marriageParty2StateField As String = "waddressstate"
    Private Const marriageParty2ZipField As String = "waddresszip"
    Private Const marriageParty2BirthNameField As String = ""
    Private Const marriageParty2SSNField As String = "wsocial"
    ''' <summary>
    ''' As with party 1, place of birth and birth state share the wbirthstate column; keep the two
    ''' constants in step.
    ''' </summary>
    Private Const marriageParty2POBField As String = "wbirthstate"
    Private Const marriageParty2DOBField As String = "wdob"
    Private Const marriageParty2BirthPlaceField As String = "wbirth"
    Private Const marriageParty2BirthCityField As String = "wbirthcity"
    Private Const marriageParty2BirthStateField As String = "wbirthstate"
    Private Const marriageParty2BirthCountyField As String = "wbirthcounty"
    Private Const marriageParty2PhoneField As String = "wphoneno"
    Private Const marriageParty2EmailField As String = "wemail"
    Private Const marriageParty2ProofDocumentField As String = "wdocument"
    Private Const marriageParty2FatherField As String = ""
    Private Const marriageParty2MotherField As String = ""
    Private Const marriageParty2GuardianField As String = ""

    'Hunt Images
    Private Const sHIListingNameFromField As String = ""
    Private Const sHIListingNameToField As String = ""
    Private Const sHIImagePathField As String = ""
    Private Const sHIFileNameField As String = ""
    Private Const sHIPageNumberField As String = ""
    Private Const sHIParentField As String = ""

    'Birth
    Private Const birthKeyField As String = "birthno"
    Private Const birthSurNameField As String = "childlast"
    Private Const birthFirstNameField As String = "childfirst"
    Private Const birthMiddleNameField As String = "childmiddle"
    Private Const birthDOBField As String = "dateofbirth"
    Private Const birthFatherNameField As String = ""
    Private Const birthMotherNameField As String = ""
    Private Const birthSexField As String = "sex"
    Private Const birthRaceField As String = ""
    Private Const birthBookField As String = "bookreel"
    Private Const birthPageField As String = "pageframe"
    Private Const birthVolCertField As String = ""
    Private Const birthAmendmentField As String = ""
    Private Const birthDateEnteredField As String = "filingdate"
    Private Const birthImageKeyField As String = ""
    Private Const birthDODField As String = ""
    Private Const birthCommentsField As String = "comments"
    Private Const birthPrintCountField As String = ""
    Private Const birthStolenField As String = ""
    Private Const birthDocTypeField As String = ""
    Private Const birthImageFlagField As String = ""
    Private Const birthRecNumField As String = ""
    Private Const birthCertNumField As String = "certificateno"
    Private Const birthCountyField As String = "county"
    Private Const birthCityField As String = "city"
    Private Const birthAlertField As String = ""
    Private Const birthAlertMsgField As String = ""
    Private Const FatherFirstNameField As String = "fatherfirst"
    Private Const FatherLastNameField As String = "fatherlast"
    Private Const motherFirstNameField As String = "motherfirst"
    Private Const motherMiddleNameField As String = "mothermiddle"
    Private Const motherLastNameField As String = "motherlast"

    'Death
    Private Const deathKeyField As String = "deathno"
    Private Const deathLastNameField As String = "deceasedlast"
    Private Const deathFirstNameField As String = "deceasedfirst"
    Private Const deathMiddleNameField As String = "deceasedmiddle"
    Private Const deathNameSuffixField As String = "deceasedsuffix"
    Private Const deathDateEnteredField As String = "filingdate"
    Private Const deathSexField As String = ""
    Private Const deathRaceField As String = ""
    Private Const deathFatherNameField As String = ""
    Private Const deathMotherNameField As String = ""
    ''' <summary>
    ''' Marriage and death records both use the bookreel and pageframe column names, each in its own
    ''' export.
    ''' </summary>
    Private Const deathBookField As String = "bookreel"
    Private Const deathPageField As String = "pageframe"
    Private Const deathVolCertField As String = ""
    ''' <summary>
    ''' The death number serves both as the record key and as the image key, so renaming that column
    ''' means changing both constants.
    ''' </summary>
    Private Const deathImageKeyField As String = "deathno"
    Private Const deathImagePathField As String = "imagedirectory"
    Private Const deathAmendmentField As String = ""
    Private Const deathDODField As String = "dateofdeath"
    Private Const deathSSNField As String = "ssn"
    Private Const deathDOBField As String = ""
    Private Const deathCertNumField As String = "certificateno"
    Private Const deathPageCountField As String = "pages"
    Private Const deathCommentsField As String = "comments"
    Private Const deathFullNameField As String = ""
    Private Const deathDocTypeField As String = ""
    Private Const deathImageFlgField As String = ""
    Private Const deathDisinterDateField As String = ""
    Private Const deathImageFlg2Field As String = ""
    Private Const deathImageKey2Field As String = ""
    Private Const deathYearsField As String = ""
    Private Const deathMonthsField As String = ""
    Private Const deathHrsField As String = ""
    Private Const deathMinsField As String = ""
    Private Const deathCityField As String = ""
    Private Const deathPlaceField As String = ""
    Private Const deathCountyField As String = ""
    Private Const deathCemetaryField As String = ""
    Private Const deathPlotField As String = ""
    Private Const deathOccupationField As String = ""
    Private Const deathAddressField As String = ""
    Private Const deathInformantField As String = ""
    Private Const deathMaidenNameField As String = ""

    'AssumedNames
    Private Const assumedNameImageFileField As String = "ImageFileName"
    Private Const assumedNameLicNumberField As String = "LicenseNum"
    ''' <summary>
    ''' Unlike its neighbours, this holds a document type code value ("ASN"), not a column name, so
    ''' it must not be passed where a field name is expected.
    ''' </summary>
    Private Const assumedNameDocTypeCode As String = "ASN"
    Private Const assumedNameLicTypeCode As String = "LicenseTypeCode"
    Private Const assumedNamesRecordDateField As String = "FilingDate"
    Private Const assumedNamesBookReelField As String = "BookReel"
    Private Const assumedNamesPageFrameField As String = "PageFrame"
    Private Const assumedNamesSwornDateField As String = "SwornDate"
    Private Const assumedNamesDeputyField As String = "Deputy"

    Private Const assumedNamesBusNameField As String = "BusName"
    Private Const assumedNamesBusTypeField As String = "BusType"
    Private Const assumedNamesBusOtherField As String = "BusOther"
    Private Const assumedNamesStatusField As String = "Status"
    Private Const assumedNamesBusStreetField As String = "BusStreet"
    Private Const assumedNamesBusCityField As String = "BusCity"
    Private Const assumedNamesBusStateField As String = "BusState"
    Private Const assumedNamesBusZipField As String = "BusZip"
    Private Const assumedNamesBusCommentsField As String = "BusComments"
    Private Const assumedNamesMailStreetField As String = "MailStreet"
    Private Const assumedNamesMailCityField As String = "MailCity"
    Private Const assumedNamesMailStateField As String = "MailState"
    Private Const assumedNamesMailZipField As String = "MailZip"
    Private Const assumedNamesNumPagesField As String = "NumPages"
    Private Const assumedNamesLockedField As String = "Locked"
    Private Const assumedNamesQueueField As String = "Queue"
    Private Const assumedNamesImagePathField As String = "ImagePath"
    Private Const assumedNamesIssueDateField As String = "IssueDate"
    Private Const assumedNamesWithdrawalDateField As String = "WithdrawalDate"

    'structure fields
    Private Const assumedNamesBusEntityField As String = "BusEntity"
    Private Const assumedNamesBusEntityTypeField As String = "BusEntityType"
    Private Const assumedNamesBusPOfficeField As String = "BusPOffice"
    Private Const assumedNamesOwnerIdField As String = "OwnerId"
    Private Const assumedNamesBusNumberField As String = "BusNumber"
    Private Const assumedNamesOwnerFirstField As String = "OwnerFirst"
    Private Const assumedNamesOwnerMiddleField As String = "OwnerMiddle"
    Private Const assumedNamesOwnerLastField As String = "OwnerLast"
    Private Const assumedNamesOwnerStreetField As String = "OwnerStreet"
    Private Const assumedNamesOwnerCityField As String = "OwnerCity"
    Private Const assumedNamesOwnerStateField As String = "OwnerState"
    Private Const assumedNamesOwnerZipField As String = "OwnerZip"

    ''' <summary>
    ''' Public module field, so any code in the program can set it, and its value carries over
    ''' between records until something assigns it again.
    ''' </summary>
    Public bSplitFailed As Boolean = False 'False - then when saved to db the whole name goes into one field

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''BEGIN OF SUBSECTION CONVERSION PROCEDURES BELOW''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

#Region "Declarations"
    ''' <summary>
    ''' These are module-level, so they keep their values across records and across calls for the
    ''' whole run; nothing in this module resets them.
    ''' </summary>
    Private sLastImageFile As Object = ""
    Private sLastDocNum As Object = ""
    Private sLastBusName As Object = ""
    Private iLastDocID As Integer = 0
    Private mWarning As Boolean = False
#End Region

#Region "Instruments"
    ''' <summary>
    ''' Module-level counter that is never reset here, so it keeps counting across repeated
    ''' conversion calls in one run.
    ''' </summary>
    Private docRecCount As Integer = 0

    ''' <summary>
    ''' Instruments must run before documents and instrument numbers, because the module notes say
    ''' the record type on documents depends on them.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand

        ' The instrument list has to be loaded before any row is validated, since the validator's
        ' name matching relies on the mappings the notes describe.
        loadInstrumentList()       'This cascades through to load fileList or docTypeList too.

        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

    ''' <summary>
    ''' Handles one reader row: the validator checks the instrument name and builds the Instrument,
    ''' the result is stored, and then any log entries for the row are written. InsertInstrument
    ''' runs whether or not the validator added log entries, so logged rows are still stored.
    ''' </summary>
    Private Sub ProcessInstruments(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection)
        ' A new list for each call, so each row's log entries are stored separately and never mix
        ' with another row's.
        Dim logList As New List(Of ConversionLog)
        Dim Inst As Instrument

        Dim iVal As New InstrumentsValidator


        Dim InstrumentName As String = GlobalMethods.GetDataField(dr, instrumentNameField)
        ' The validator appends its findings to this caller-owned list, which is why the list is
        ' checked after Validate returns.
        iVal.setInstrumentName(InstrumentName, logList)

        Inst = iVal.Validate()

        ' InsertInstrument catches its own exceptions, so a failed store does not stop the
        ' conversion, and that failure goes straight to the conversion log instead of into
        ' logList.
        InsertInstrument(Inst)

        ' StoreConversionLogs is called only when there is at least one entry, so clean rows cause
        ' no log writes.
        If logList.Any Then
            ConversionLogProvider.StoreConversionLogs(logList)
        End If

    End Sub

    ''' <summary>
    ''' Stores one instrument. Any exception is logged and swallowed, so callers never see a failure
    ''' and carry on with the next row.
    ''' </summary>
    Public Sub InsertInstrument(ByVal i As Instrument)
        Try
            Instruments.StoreInstrument(i)
        Catch ex As Exception
            ' The row keys are passed as 0 and blanks because only the Instrument reaches this
            ' method, not the source row. When there is an inner exception its full text is logged
            ' next to the outer message.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing instrument", GlobalMethods.ConversionSections.Instruments.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try
    End Sub

#End Region

End Module
