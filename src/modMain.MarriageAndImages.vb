' Converts marriage-license rows from an ODBC export into the destination SQL Server database, and
' converts scanned TIFF images into the resource image folder with matching Images rows.
' ConvertMarriageLicenses and ConvertImages each read their export twice: first into a DataTable
' only for the row total, then row by row through a reader handed to ProcessMarriageLicense or
' ProcessImages. A marriage row becomes a Documents record, a license and two marriage parties,
' plus two index parties when the document insert succeeded, in that order, because later records
' take their IDs from earlier ones. Image work ends in SplitTiffToImages and SetAndMoveImages,
' which number pages after the document's existing ones and file them under department and
' recording date. Settings come from module-level field-name variables and from controls on
' frmMain, and ProcessMarriageLicense and ProcessImages log their exceptions instead of throwing,
' so one bad row does not stop the loop.
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Partial Module modMain

    ''' <summary>
    ''' Reads the marriage export and hands every row to ProcessMarriageLicense with one shared log
    ''' list. The export is read twice: once to count the rows for the progress display, then as a
    ''' reader.
    ''' </summary>
    Public Sub ConvertMarriageLicenses(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        ' The same command feeds both the adapter and the reader, so the total taken from
        ' dSource.Rows.Count describes the same query the loop walks.
        Dim cmdSrc As New Odbc.OdbcCommand("SELECT * FROM " & marriageLicensesTable, conSrc)
        Dim daSource As New Odbc.OdbcDataAdapter(cmdSrc)
        Dim dSource As New DataTable
        Dim drSource As Odbc.OdbcDataReader
        ' One log list serves every row; ProcessMarriageLicense stores and clears it at the end of
        ' each row or in its Catch, so entries do not carry over to the next license.
        Dim logs As New List(Of ConversionLog)
        Dim iCount As Integer = 0

        ' The filled DataTable is used only for its row count; the rows themselves are read again
        ' through the reader.
        daSource.Fill(dSource)
        drSource = cmdSrc.ExecuteReader
        While drSource.Read
            ' iCount starts at 1 for the first row and is the position passed on for the progress
            ' display.
            iCount += 1
            ProcessMarriageLicense(drSource, conDest, iCount, dSource.Rows.Count, logs)
        End While

        drSource.Close()
        daSource.Dispose()
        cmdSrc.Dispose()
    End Sub

    ''' <summary>
    ''' Each call converts one reader row and stores it piece by piece: the document first, then the
    ''' license, party 2, party 1 and the image. The stores run one after another, so an exception
    ''' part-way leaves the records already written in place and skips the rest of the row.
    ''' </summary>
    Public Sub ProcessMarriageLicense(ByVal dr As Odbc.OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal count As Integer, ByVal total As Integer, _
                                      ByVal ls As List(Of ConversionLog))

        Dim licenseValidator As New MarriageLicensesValidator
        Dim docValidator As New DocumentsValidator
        ' varDocID stays 0 until InsertDocRecord returns, and 0 is what the Catch logs when the
        ' failure comes earlier.
        Dim varDocID As Integer = 0
        Dim logtxt As String = String.Empty

        Try

            Dim varDocNumber As String
            Dim partyValidator As MarriagePartiesValidator
            Dim varPartyName As String
            Dim outparty1 As ConversionStorage.Domain.MarriageParty
            Dim varLicenseID As Integer
            Dim partyValidator1 As MarriagePartiesValidator
            Dim varImageRootPath As String
            Dim varSrcPath As String
            Dim outlicense As ConversionStorage.Domain.MarriageLicense
            Dim licenselist As List(Of ConversionStorage.Domain.MarriageLicense)
            Dim partyList As List(Of ConversionStorage.Domain.MarriageParty)
            Dim varIssuedBy As String
            Dim varIssuedByCounty As String
            Dim varResidenceStreet As String
            Dim varResidenceCity As String
            Dim varResidenceState As String
            Dim varResidenceZip As String
            Dim varAppDate As String
            Dim outdateapp As Date?
            Dim varImageKey As String
            Dim varLicenseNumber As String
            Dim varMarriageDate As String
            Dim varDepartment As String
            Dim varBookReel As String
            Dim varPageFrame As String
            Dim varDOB As String
            Dim outdate As Date?
            Dim varSSN As String
            Dim varMaidenName As String
            Dim varMiddleName As String
            Dim varFirstName As String
            Dim varLastName As String
            Dim varBirthPlace As String
            Dim varState As String
            Dim varCity As String
            Dim varBirthCity As String
            Dim varBirthCounty As String
            Dim varStreet As String
            Dim varZip As String
            Dim varPhone As String
            Dim varEmail As String
            Dim varProofDoc As String
            Dim varSuffix As String

            'License Number
            If Not String.IsNullOrEmpty(marriageLicenseNumberField) Then
                ' The log entry carries the uncleaned number as DocNumber and is handed to
                ' Cleaner.cleanText together with the shared list.
                varLicenseNumber = GetDataField(dr, marriageLicenseNumberField)
                Dim varConversionLog As New ConversionLog
                varConversionLog.DocNumber = varLicenseNumber
                varConversionLog.ConversionSection = ConversionSections.Marriage.ToString()
                varLicenseNumber = Cleaner.cleanText(varLicenseNumber, ls, varConversionLog)
                licenseValidator.setLicenseNumber(varLicenseNumber)
                varDocNumber = varLicenseNumber
                ' The document number keeps characters 0-3, adds a dash and takes six characters
                ' from index 5, dropping the character at index 4; for example "2019-000123" gives
                ' "2019" + "-" + "000123". A cleaned number shorter than 11 characters throws
                ' ArgumentOutOfRangeException, which ends the row in the Catch.
                varDocNumber = varDocNumber.Substring(0, 4) + "-" + varDocNumber.Substring(5, 6)
                docValidator.setDocNumber(varDocNumber)
            End If

            'Marriage License Date
            If Not String.IsNullOrEmpty(marriageAppDateField) Then
                varAppDate = GetDataField(dr, marriageAppDateField)
                ' ParseExact accepts only this exact shape, e.g. "2019-06-14 00:00:00"; anything
                ' else throws FormatException. The one parsed date becomes the license's
                ' application, issue and recorded date and the document's recording date.
                outdateapp = Date.ParseExact(varAppDate, "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                licenseValidator.setApplicationDate(outdateapp)
                licenseValidator.setIssueDate(outdateapp)
                licenseValidator.setRecordedDate(outdateapp)
                docValidator.setRecordingDateTime(outdateapp)


            End If

            varDepartment = "Marriage"
            ' The department name is fixed, so every converted license document gets the same
            ' department ID.
            Dim varDeptId As Integer = GetDepartmentID(conDest, varDepartment)
            docValidator.setDepartmentID(varDeptId)

            docValidator.setInstrumentName(conDest, "Marriage License", False, Nothing, Nothing)

            ' The field name is set, so this column is always read and must exist in the
            ' export.
            If Not String.IsNullOrEmpty(marriageBookField) Then
                varBookReel = GetDataField(dr, marriageBookField)
                docValidator.setBook(varBookReel)
            End If
            ' The field name is set, so this column is always read and must exist in the
            ' export.
            If Not String.IsNullOrEmpty(marriagePageField) Then
                varPageFrame = GetDataField(dr, marriagePageField)
                docValidator.setPage(varPageFrame)
            End If
            ' Validate also receives the shared log list, whose entries are stamped with the new
            ' DocID further down.
            Dim doc As Document = docValidator.Validate(ls)

            UpdateStatus("Converting Marriage License" + doc.DocNum, count, total, False)
            ' The return value is taken as the new DocID; only a positive value counts as a
            ' successful insert, and the conversion key, instrument, event log and both index
            ' parties depend on it.
            varDocID = InsertDocRecord(conDest, doc)
            If (varDocID > 0) Then


                ' The key links the new DocID to the document number under the "Marriage"
                ' department, with an empty attachment ID.
                Dim conversionKey As New ConversionKey() With {.DocID = varDocID, .DocumentID = doc.DocNum, .Department = "Marriage", .AttachmentID = String.Empty}
                ConversionKeyProvider.StoreConversionKey(conversionKey)

                ' The instrument is built only after the insert because it needs the DocID.
                Dim docInstrument As DocumentInstrument = docValidator.ValidateDocInstrument(varDocID)
                DocumentInstruments.StoreDocumentInstrument(docInstrument)


                GlobalMethods.InsertEventLogs(conDest, varDocID, logtxt, 1, 0)
            End If

            ' Every pending entry gets this row's DocID, 0 when the insert failed, before it is
            ' stored; clearing afterwards keeps the next row's entries apart.
            If ls.Any Then
                For Each logEntry As ConversionLog In ls
                    logEntry.DocID = varDocID
                Next
                ConversionLogProvider.StoreConversionLogs(ls)
                ls.Clear()
            End If

            ' The license is tied to the document even when varDocID is 0.
            licenseValidator.setDocID(varDocID)
            licenseValidator.setRecordedDocID(varDocID)

            'marriageDate
            If Not String.IsNullOrEmpty(marriageDateField) Then
                varMarriageDate = GetDataField(dr, marriageDateField)
                ' The marriage date uses the date-only pattern, e.g. "2019-06-21", unlike the
                ' application date; outdate is later reused for each party's DOB.
                outdate = Date.ParseExact(varMarriageDate, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                licenseValidator.setMarriageDate(outdate)
            End If

            'IssuedBy
            If Not String.IsNullOrEmpty(marriageIssuedByField) Then
                varIssuedBy = GetDataField(dr, marriageIssuedByField)
                licenseValidator.setIssuedBy(varIssuedBy, conDest)
            End If

            'issued by county
            If Not String.IsNullOrEmpty(marriageCeremonyCountyField) Then
                ' The ceremony-county column is what feeds the license's issued-by county.
                varIssuedByCounty = GetDataField(dr, marriageCeremonyCountyField)
                licenseValidator.setIssuedByCounty(varIssuedByCounty)
            End If

            'Residence Street
            If Not String.IsNullOrEmpty(marriageResidenceStreetField) Then
                varResidenceStreet = GetDataField(dr, marriageResidenceStreetField)
                licenseValidator.setResidenceStreet(varResidenceStreet)
            End If

            'Residence City
            varResidenceCity = String.Empty
            varResidenceState = String.Empty
            varResidenceZip = String.Empty
            ' This column is read with no check on its field name, so it must exist in the export.
            ' When it is null, the three separate columns fill city, state and zip; otherwise the
            ' whole combined value goes into city and state and zip stay empty, e.g. "Austin TX
            ' 78701" gives city "Austin TX 78701", state "" and zip "".
            If IsDBNull(dr(marriageResidenceCSZField)) Then
                varResidenceCity = GetDataField(dr, marriageResidenceCityField)
                varResidenceState = GetDataField(dr, marriageResidenceStateField)
                varResidenceZip = GetDataField(dr, marriageResidenceZipField)
            Else
                varResidenceCity = GetDataField(dr, marriageResidenceCSZField)
            End If
            licenseValidator.setResidenceCity(varResidenceCity)

            'Residence State
            licenseValidator.setResidenceState(varResidenceState, conDest)

            licenseValidator.setResidenceZip(varResidenceZip)

            licenselist = New List(Of ConversionStorage.Domain.MarriageLicense)
            ' Validate reads everything set above, so every setter must run before it; its result
            ' is stored as a one-item list.
            outlicense = licenseValidator.Validate()
            licenselist.Add(outlicense)
            ConversionStorage.DataController.MarriageLicense.StoreLicenses(licenselist)

            ' The ID returned here is set as the license ID on both parties, so this call must
            ' stay directly after StoreLicenses.
            varLicenseID = GetNewRecordID(conDest, "MarriageLicenses")


            partyList = New List(Of ConversionStorage.Domain.MarriageParty)

            'Party 2
            partyValidator = New MarriagePartiesValidator()

            ' Party 2 is built and stored before party 1; type 2, PartyType 2 and SortOrder 2 mark
            ' it throughout.
            partyValidator.setLicenseID(varLicenseID)
            partyValidator.setType(2)
            'LastNameField
            If Not String.IsNullOrEmpty(marriageParty2LastNameField) Then
                varLastName = GetDataField(dr, marriageParty2LastNameField)
                partyValidator.setLastName(varLastName)
            End If
            'FirstNameField
            If Not String.IsNullOrEmpty(marriageParty2FirstNameField) Then
                varFirstName = GetDataField(dr, marriageParty2FirstNameField)
                partyValidator.setFirstName(varFirstName)
            End If
            'Middle Name
            If Not String.IsNullOrEmpty(marriageParty2MiddleNameField) Then
                varMiddleName = GetDataField(dr, marriageParty2MiddleNameField)
                partyValidator.setMiddleName(varMiddleName)
            End If
            'Maiden Name
            If Not String.IsNullOrEmpty(marriageParty2MaidenNameField) Then
                varMaidenName = GetDataField(dr, marriageParty2MaidenNameField)
                partyValidator.setMaidenName(varMaidenName)
            End If

            'SSN
            If Not String.IsNullOrEmpty(marriageParty2SSNField) Then
                varSSN = GetDataField(dr, marriageParty2SSNField)
                partyValidator.setSSN(varSSN)
            End If

            'DOB
            If Not String.IsNullOrEmpty(marriageParty2DOBField) Then
                varDOB = GetDataField(dr, marriageParty2DOBField)
                ' The DOB uses the date-only pattern; a blank or differently shaped value throws
                ' and ends the row in the Catch after the license is already stored.
                outdate = Date.ParseExact(varDOB, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                partyValidator.setDOB(outdate)

            End If

            'BirthPlace
            If Not String.IsNullOrEmpty(marriageParty2BirthPlaceField) Then
                varBirthPlace = GetDataField(dr, marriageParty2BirthPlaceField)
                partyValidator.setBirthplace(varBirthPlace)
            End If

            'B_State
            If Not String.IsNullOrEmpty(marriageParty2POBField) Then
                ' varState is reused here for place of birth and again for the address state; each
                ' use reads its field afresh, so no value carries over.
                varState = GetDataField(dr, marriageParty2POBField)
                partyValidator.setPOB(varState, conDest)
            End If

            'B_City
            If Not String.IsNullOrEmpty(marriageParty2BirthCityField) Then
                varBirthCity = GetDataField(dr, marriageParty2BirthCityField)
                partyValidator.setBirthCity(varBirthCity)
            End If

            'B_County
            If Not String.IsNullOrEmpty(marriageParty2BirthCountyField) Then
                varBirthCounty = GetDataField(dr, marriageParty2BirthCountyField)
                partyValidator.setBirthCounty(varBirthCounty)
            End If

            'Address
            If Not String.IsNullOrEmpty(marriageParty2AddressField) Then
                varStreet = GetDataField(dr, marriageParty2AddressField)
                partyValidator.setStreet(varStreet)
            End If

            'City
            If Not String.IsNullOrEmpty(marriageParty2CityField) Then
                varCity = GetDataField(dr, marriageParty2CityField)
                partyValidator.setCity(varCity)
            End If

            'State
            If Not String.IsNullOrEmpty(marriageParty2StateField) Then
                varState = GetDataField(dr, marriageParty2StateField)
                partyValidator.setState(varState, conDest)
            End If

            'ZipCode
            If Not String.IsNullOrEmpty(marriageParty2ZipField) Then
                varZip = GetDataField(dr, marriageParty2ZipField)
                partyValidator.setZip(varZip)
            End If

            'PhoneNumber
            If Not String.IsNullOrEmpty(marriageParty2PhoneField) Then
                varPhone = GetDataField(dr, marriageParty2PhoneField)
                partyValidator.setPhoneNumber(varPhone)
            End If

            'Email Address
            If Not String.IsNullOrEmpty(marriageParty2EmailField) Then
                varEmail = GetDataField(dr, marriageParty2EmailField)
                partyValidator.setEmailAddress(varEmail)
            End If

            'Proof Doc
            If Not String.IsNullOrEmpty(marriageParty2ProofDocumentField) Then
                varProofDoc = GetDataField(dr, marriageParty2ProofDocumentField)
                partyValidator.setProofDescription(varProofDoc)
            End If

            Dim outparty2 As ConversionStorage.Domain.MarriageParty
            outparty2 = partyValidator.Validate()
            partyList.Add(outparty2)
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(partyList)

            ' Without this clear, the second StoreMarriageParties call would store party 2 again
            ' alongside party 1.
            partyList.Clear()

            'add party records
            If varDocID > 0 Then
                ' The index name is LAST FIRST MIDDLE in upper case, trimmed only at the ends;
                ' "Doe", "Jane", "" gives "DOE JANE " and then "DOE JANE". A Nothing name part
                ' throws here, after the marriage party has been stored.
                varPartyName = outparty2.LastName.ToUpper() + " " + outparty2.FirstName.ToUpper() + " " + outparty2.MiddleName.ToUpper()

                Dim party2 As New Party() With {.DocumentID = varDocID, .PartyName = Trim(varPartyName), .PartyType = 2, .SortOrder = 2}
                Parties.StoreParty(party2)

            End If

            'Party 1
            partyValidator1 = New MarriagePartiesValidator()
            ' Party 1 reads a suffix field and no maiden-name field, unlike party 2.
            partyValidator1.setLicenseID(varLicenseID)
            partyValidator1.setType(1)
            'LastNameField
            If Not String.IsNullOrEmpty(marriageParty1LastNameField) Then
                varLastName = GetDataField(dr, marriageParty1LastNameField)
                partyValidator1.setLastName(varLastName)
            End If
            'FirstNameField
            If Not String.IsNullOrEmpty(marriageParty1FirstNameField) Then
                varFirstName = GetDataField(dr, marriageParty1FirstNameField)
                partyValidator1.setFirstName(varFirstName)
            End If
            'Middle Name
            If Not String.IsNullOrEmpty(marriageParty1MiddleNameField) Then
                varMiddleName = GetDataField(dr, marriageParty1MiddleNameField)
                partyValidator1.setMiddleName(varMiddleName)
            End If

            'Suffix
            If Not String.IsNullOrEmpty(marriageParty1NameSuffixField) Then
                varSuffix = GetDataField(dr, marriageParty1NameSuffixField)
                partyValidator1.setSuffix(varSuffix)
            End If

            'SSN
            If Not String.IsNullOrEmpty(marriageParty1SSNField) Then
                varSSN = GetDataField(dr, marriageParty1SSNField)
                partyValidator1.setSSN(varSSN)
            End If

            'DOB
            If Not String.IsNullOrEmpty(marriageParty1DOBField) Then
                varDOB = GetDataField(dr, marriageParty1DOBField)
                outdate = Date.ParseExact(varDOB, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                partyValidator1.setDOB(outdate)

            End If

            'BirthPlace
            If Not String.IsNullOrEmpty(marriageParty1BirthPlaceField) Then
                varBirthPlace = GetDataField(dr, marriageParty1BirthPlaceField)
                partyValidator1.setBirthplace(varBirthPlace)
            End If

            'B_State
            If Not String.IsNullOrEmpty(marriageParty1POBField) Then
                varState = GetDataField(dr, marriageParty1POBField)
                partyValidator1.setPOB(varState, conDest)
            End If

            'B_City
            If Not String.IsNullOrEmpty(marriageParty1BirthCityField) Then
                varBirthCity = GetDataField(dr, marriageParty1BirthCityField)
                partyValidator1.setBirthCity(varBirthCity)
            End If

            'B_County
            If Not String.IsNullOrEmpty(marriageParty1BirthCountyField) Then
                varBirthCounty = GetDataField(dr, marriageParty1BirthCountyField)
                partyValidator1.setBirthCounty(varBirthCounty)
            End If

            'Address
            If Not String.IsNullOrEmpty(marriageParty1AddressField) Then
                varStreet = GetDataField(dr, marriageParty1AddressField)
                partyValidator1.setStreet(varStreet)
            End If

            'City
            If Not String.IsNullOrEmpty(marriageParty1CityField) Then
                varCity = GetDataField(dr, marriageParty1CityField)
                partyValidator1.setCity(varCity)
            End If

            'State
            If Not String.IsNullOrEmpty(marriageParty1StateField) Then
                varState = GetDataField(dr, marriageParty1StateField)
                partyValidator1.setState(varState, conDest)
            End If

            'ZipCode
            If Not String.IsNullOrEmpty(marriageParty1ZipField) Then
                varZip = GetDataField(dr, marriageParty1ZipField)
                partyValidator1.setZip(varZip)
            End If

            'PhoneNumber
            If Not String.IsNullOrEmpty(marriageParty1PhoneField) Then
                varPhone = GetDataField(dr, marriageParty1PhoneField)
                partyValidator1.setPhoneNumber(varPhone)
            End If

            'Email Address
            If Not String.IsNullOrEmpty(marriageParty1EmailField) Then
                varEmail = GetDataField(dr, marriageParty1EmailField)
                partyValidator1.setEmailAddress(varEmail)
            End If

            'Proof Doc
            If Not String.IsNullOrEmpty(marriageParty1ProofDocumentField) Then
                varProofDoc = GetDataField(dr, marriageParty1ProofDocumentField)
                partyValidator1.setProofDescription(varProofDoc)
            End If

            outparty1 = partyValidator1.Validate()
            partyList.Add(outparty1)
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(partyList)

            If varDocID > 0 Then
                ' MiddleName falls back to an empty string when Nothing. Trim removes only outer
                ' spaces, so an empty middle name with suffix "Jr" gives "DOE JOHN  JR" with two
                ' inner spaces, while an empty middle name and empty suffix give "DOE JOHN".
                varPartyName = outparty1.LastName.ToUpper() + " " + outparty1.FirstName.ToUpper() + " " + If(outparty1.MiddleName, String.Empty).ToUpper() + " " + outparty1.Suffix.ToUpper()

                Dim party1 As New Party() With {.DocumentID = varDocID, .PartyName = Trim(varPartyName), .PartyType = 1, .SortOrder = 1}
                Parties.StoreParty(party1)

            End If


            ' The source root is made to end in a backslash so that the prefix replacement below
            ' yields a joined path.
            varSrcPath = frmMain.txtSrcImages.Text
            If Not varSrcPath.EndsWith("\") Then
                varSrcPath += "\"
            End If

            'Images
            varImageRootPath = GetDataField(dr, marriageImagePathField)
            ' The image path field is read for every row; the fixed UNC prefix in the literal is
            ' replaced by the local source root, and a path without that exact prefix is left as
            ' read.
            varImageRootPath = varImageRootPath.Replace("\\192.168.1.5\", varSrcPath)
            If Not String.IsNullOrEmpty(marriageImageKeyField) Then
                varImageKey = GetDataField(dr, marriageImageKeyField)
                If Not String.IsNullOrEmpty(varImageKey) Then
                    ' ProcessBDImages runs only for a non-empty key and receives varDocID even
                    ' when the insert failed; any exception it raises is handled by the Catch
                    ' below.
                    ProcessBDImages(conDest, varDocID, varImageRootPath, varImageKey)

                End If

            End If

        Catch ex As Exception
            ' The exception is logged against varDocID, 0 if the failure came before the insert;
            ' pending entries are then stored and cleared so they do not attach to the next row.
            WriteConversionLog(varDocID, String.Empty, String.Empty, String.Empty, ex.Message, If(IsNothing(ex.InnerException), String.Empty, ex.InnerException.ToString), _
                                   "Exception occurred writing marriage record", "Marriage", GlobalMethods.EventType.Exception.ToString())
            ConversionLogProvider.StoreConversionLogs(ls)
            ls.Clear()
        End Try

    End Sub

#Region "Images"

    ''' <summary>
    ''' Drives image conversion over the DISTINCT rows of the export, optionally filtered, resolving
    ''' the resource image root and the copy or move mode once and passing both to ProcessImages for
    ''' every row.
    ''' </summary>
    Public Sub ConvertImages(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)

        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As New SqlClient.SqlCommand
        Dim strSQL As String
        Dim cpyMv As GlobalMethods.CopyOrMoveImage
        Dim count As Integer
        Dim da As New Odbc.OdbcDataAdapter
        Dim dr As Odbc.OdbcDataReader
        Dim dtDocs As New DataTable


        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        mWarning = False


        Dim timestr As String
        Dim resPath As String
        Dim srcPath = frmMain.txtSrcImages.Text + ""
        ' addSlash is False for an empty setting, so an empty root stays empty instead of becoming
        ' "\".
        Dim addSlash As Boolean = Not (String.IsNullOrEmpty(srcPath) OrElse srcPath.EndsWith("\"))

        If addSlash = True Then
            srcPath += "\"
        End If

        ' Move wins if checked, then CopySkip; with neither checked the mode is CopyOverwrite.
        If frmMain.radMove.Checked Then
            cpyMv = GlobalMethods.CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            cpyMv = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            cpyMv = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        End If

        Dim strWhere As String = String.Empty
        Dim startdoc As String = frmMain.txtStartDoc.Text
        timestr = frmMain.txtDate.Text

        If Not String.IsNullOrEmpty(timestr) Then
            ' DateValue parses the box with the current culture; the result is reformatted as
            ' midnight, e.g. "2020-03-05" becomes "2020-03-05 00:00:00", the string compared
            ' against filedate.
            timestr = Format(DateValue(timestr), "yyyy-MM-dd") + " 00:00:00"
        End If

        ' A start document number takes precedence over the date, so at most one filter applies.
        ' The ODBC "?" is positional, and because the adapter and the reader share this command,
        ' both run with the same filter.
        If Not String.IsNullOrEmpty(startdoc) Then
            strWhere = " WHERE " & sDocNumberField & " > ?"
            cmdSrc.Parameters.AddWithValue("DocNumber", startdoc)
        ElseIf Not String.IsNullOrEmpty(timestr) Then
            strWhere = " WHERE filedate < '" + timestr + "'"

        End If

        'Get resource path
        strSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = strSQL

        ' The destination root is the resource_path option plus "\Images\"; when no option row
        ' exists the root is just "\Images\".
        resPath = cmdDest.ExecuteScalar & "\Images\"

        ' DISTINCT collapses rows repeated in the export, so each document and image combination
        ' is processed once.
        strSQL = "SELECT DISTINCT publicid, instrumentnumber, bookreel, pageframe, pages, publicidold, imagedirectory FROM [onyxExport.csv]" & strWhere
        cmdSrc.CommandText = strSQL
        da.SelectCommand = cmdSrc
        da.Fill(dtDocs)
        ' totalCount is the row count of the filled table; the reader below reruns the same query
        ' for the actual rows.
        Dim totalCount = dtDocs.Rows.Count

        count = 0

        dr = cmdSrc.ExecuteReader
        Do While (dr.Read())
            count += 1

            ProcessImages(dr, conDest, cmdDest, srcPath, resPath, cpyMv, count, totalCount)
        Loop
        dr.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Handles one export row: builds the document number, finds the DocID, works out source and
    ''' destination folders, then either files already-split pages or splits the multi-page TIFF.
    ''' Exceptions are logged, not thrown.
    ''' </summary>
    Public Sub ProcessImages(ByVal dr As Odbc.OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal cmdDest As SqlClient.SqlCommand, ByVal srcPath As String, ByVal destPath As String, ByVal cpymv As GlobalMethods.CopyOrMoveImage, _
                             ByVal currentCount As Integer, ByVal totalCount As Integer)

        Dim strSQL As String = String.Empty
        Dim ls As New List(Of ConversionLog)
        Dim conversionLogEntry As ConversionLog
        Dim currentDocnumber As String = String.Empty

        Try
            Dim sImageFile As String = GetDataField(dr, sImageFileField)
            Dim docnumber As String = GetDataField(dr, sDocNumberField)

            Dim varDocNumber As String = String.Empty
            Dim varOldDocNumber As String
            ' publicidold is read for every row but used only for numbers ending in seven zeros.
            varOldDocNumber = GetDataField(dr, "publicidold")

            Dim docID As Integer = 0
            Dim varDest As String
            Dim varDeptID As Integer
            Dim varDeptName As String
            Dim varRecDate As Date
            Dim dirLast As IO.DirectoryInfo
            Dim tempNum As Integer
            Dim strNum As String
            Dim valImage As ImagesValidator
            Dim varImage As ConversionStorage.Domain.Image
            Dim ifilename As String

            'vertify the docnumber
            If docnumber.EndsWith("0000000") Then

                ' Such numbers take their six-digit part from publicidold, left-padded:
                ' "201500000000" with publicidold "123" gives "2015-000123". Other numbers keep
                ' characters 0-3 and 5-10, so "2015-000456" stays "2015-000456".
                docnumber = docnumber.Substring(0, 4)
                varOldDocNumber = varOldDocNumber.PadLeft(6, "0")
                varDocNumber = String.Format("{0}-{1}", docnumber, varOldDocNumber)

            Else
                'Create DocNumber
                docnumber = docnumber.Substring(0, 4) + "-" + docnumber.Substring(5, 6)
                varDocNumber = docnumber

            End If


            ' currentDocnumber is set only once the number is built, so errors before this line
            ' are logged with an empty number.
            currentDocnumber = varDocNumber

            'Get the DocID
            docID = GetKeyId(conDest, varDocNumber, sImageFile)

            ' A row with no matching document is logged under "Document not found" and skipped
            ' before any file is touched.
            If docID = 0 Then
                WriteConversionLog(0, varDocNumber, String.Empty, String.Empty, String.Empty, String.Empty, _
                                   "Unable to identify document for image " + sImageFile, _
                                   "Images", "Document not found")
                Exit Sub
            End If

            'create conversionlog entry
            conversionLogEntry = New ConversionLog
            conversionLogEntry.DocID = docID
            conversionLogEntry.DocNumber = varDocNumber
            conversionLogEntry.ConversionSection = ConversionSections.Images.ToString()


            Dim srcImagePath As String = frmMain.txtSrcImages.Text
            If Not srcImagePath.EndsWith("\") Then
                srcImagePath = srcImagePath + "\"
            End If
            Dim varRelativePath As String = GetDataField(dr, sImagePathField)
            ' The same fixed-prefix replacement as for marriage images moves the export path under
            ' the local source root.
            varRelativePath = varRelativePath.Replace("\\192.168.1.5\", srcImagePath)

            Dim varMultiPageTiff As String = String.Empty
            ' In split mode no multi-page file name is needed; otherwise the file is the image key
            ' plus ".tif" inside varRelativePath.
            If Not frmMain.txtTiffsSplit.Text = "Yes" Then
                varMultiPageTiff = sImageFile + ".tif"
            End If

            Dim varDestImagePath As String = String.Empty
            varDestImagePath = varRelativePath
            ' This keeps everything up to and including the last backslash: "D:\img\2015\A"
            ' becomes "D:\img\2015\", a path already ending in "\" is unchanged, and a path with
            ' no backslash becomes empty. In split mode the pages sit in a subfolder named after
            ' the image key.
            varDestImagePath = varDestImagePath.Substring(0, varDestImagePath.LastIndexOf("\") + 1)
            If frmMain.txtTiffsSplit.Text = "Yes" Then
                varDestImagePath += sImageFile + "\"
            End If

            'need to create the path for the new image.
            strSQL = "SELECT DepartmentID FROM Documents WHERE DocID = " & docID
            cmdDest.CommandText = strSQL
            ' Val over the concatenation turns a missing or null department into 0 instead of
            ' throwing.
            varDeptID = Val(cmdDest.ExecuteScalar & "")
            varDeptName = GetDeptName(conDest, varDeptID)
            varRecDate = GetRecordDate(conDest, docID)
            ' In the .NET format "\\" is an escaped backslash, so department "Marriage" and 5
            ' March 2020 give "Marriage\2020\Mar\05" under an English culture.
            varDest = varDeptName + "\" + Format(varRecDate, "yyyy\\MMM\\dd")
            UpdateStatus("Converting images for doc " + varDocNumber, currentCount, totalCount, False)
            Dim newfilename As String = String.Empty

            If frmMain.txtTiffsSplit.Text = "Yes" Then
                'now need to determine the number of pages in the source tiff.
                Dim pages As Integer = Val(dr(deathPageCountField) & "")
                For tempNum = 1 To pages
                    strNum = tempNum
                    'create the image file name
                    newfilename = sImageFile + "-" + strNum.PadLeft(4, "0") + ".tif"
                    ifilename = varDocNumber + "-" + strNum.PadLeft(4, "0") + ".tif"

                    dirLast = New IO.DirectoryInfo(varDestImagePath)
                    ' A missing page file is skipped without a log entry; page numbers still
                    ' follow the loop counter.
                    If IO.File.Exists(String.Concat(varDestImagePath, newfilename)) Then

                        valImage = New ImagesValidator
                        valImage.setDocID(docID)
                        valImage.setFileName(ifilename)
                        valImage.setPageNumber(tempNum)
                        valImage.setRelativePath(varDest)
                        varImage = valImage.Validate()
                        If Not IsNothing(varImage) Then
                            'Move the image.
                            SetAndMoveImages(varImage, varDestImagePath, newfilename, String.Concat(destPath, varDest), conDest, cpymv)
                        End If
                    End If
                    ' Once the split folder holds no files, it is deleted.
                    If dirLast.GetFiles.Count = 0 Then
                        dirLast.Delete()
                    End If
                Next
            Else

                ' In unsplit mode the TIFF is split into varDestImagePath and filed under varDest;
                ' when the file is absent nothing happens and nothing is logged.
                If IO.File.Exists(String.Concat(varRelativePath, varMultiPageTiff)) Then
                    SplitTiffToImages(conDest, docID, String.Concat(varRelativePath, varMultiPageTiff), varDestImagePath, varDocNumber, String.Concat(destPath, varDest), varDest, cpymv)
                End If
            End If
        Catch ex As Exception
            ' The DocID is logged as 0 here, even when the document was found.
            WriteConversionLog(0, currentDocnumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), _
                               "Exception occurred converting images", ConversionSections.Images.ToString, EventType.Exception.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Converts a birth, death, marriage or assumed-name record's multi-page TIFF, folder &amp; key &amp;
    ''' ".tif", as ProcessImages converts a document's. A folder that is not rooted lies under the
    ''' source image root. The pages are split beside the TIFF and filed under the document's
    ''' department and recording date. Nothing happens when the file is missing; errors reach the
    ''' caller.
    ''' </summary>
    Public Sub ProcessBDImages(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer, ByVal folder As String, ByVal key As String)
        ' This one command serves two queries; its parameters are cleared before the second, which
        ' takes none.
        Dim cmd As New SqlClient.SqlCommand("SELECT DepartmentID FROM Documents WHERE DocID = @DocID", con)
        Dim relativeFolder As String
        Dim resourceRoot As String
        Dim cpymv As GlobalMethods.CopyOrMoveImage
        Dim srcRoot As String = frmMain.txtSrcImages.Text

        If Not (srcRoot.EndsWith("\") OrElse srcRoot.EndsWith("/")) Then srcRoot &= "\"
        ' E.g. root "D:\img", folder "2019\ML" and key "K1" give "D:\img\2019\ML\K1.tif"; a rooted
        ' folder is used as given.
        If Not IO.Path.IsPathRooted(folder) Then folder = srcRoot & folder
        If Not (folder.EndsWith("\") OrElse folder.EndsWith("/")) Then folder &= "\"
        If Not IO.File.Exists(folder & key & ".tif") Then Exit Sub

        cmd.Parameters.AddWithValue("@DocID", docID)
        ' The relative folder is built as in ProcessImages: department name, then year, month
        ' abbreviation and day of the recording date.
        relativeFolder = GetDeptName(con, Val(cmd.ExecuteScalar & "")) + "\" + Format(GetRecordDate(con, docID), "yyyy\\MMM\\dd")
        cmd.Parameters.Clear()
        cmd.CommandText = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        ' The resource root is read again on every call, in the same form as in ConvertImages.
        resourceRoot = cmd.ExecuteScalar & "\Images\"
        cmd.Dispose()

        ' The same choice as ConvertImages; only Move matters here, as it deletes the source TIFF.
        If frmMain.radMove.Checked Then
            cpymv = GlobalMethods.CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            cpymv = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            cpymv = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        End If

        ' folder serves both as the TIFF's location and as the split folder, and key becomes the
        ' page file prefix.
        SplitTiffToImages(con, docID, folder & key & ".tif", folder, key, resourceRoot & relativeFolder, relativeFolder, cpymv)
    End Sub

    ''' <summary>
    ''' Splits sourceFile into pages named prefix-NNNN.tif in splitFolder, numbered on from the
    ''' document's existing pages, and moves each page to destFolder with an Images row under
    ''' relativeFolder. The source TIFF is deleted afterwards only in Move mode.
    ''' </summary>
    Private Sub SplitTiffToImages(ByVal conDest As SqlClient.SqlConnection, ByVal docID As Integer, ByVal sourceFile As String, ByVal splitFolder As String, ByVal prefix As String, ByVal destFolder As String, ByVal relativeFolder As String, ByVal cpymv As GlobalMethods.CopyOrMoveImage)
        Dim newImage As Bitmap
        Dim numPages As Integer
        Dim TiffUtility As ZENRATORImaging.TIFFUtility
        Dim varTotalPages As Integer
        Dim varPageNumber As Integer
        Dim ifilename As String
        Dim vimage As ImagesValidator
        Dim outimage As ConversionStorage.Domain.Image

        ' Under Mono, Bitmap.FromFile needs the platform's separators; on Windows this changes
        ' nothing.
        newImage = CType(Bitmap.FromFile(sourceFile.Replace("\", IO.Path.DirectorySeparatorChar)), Bitmap)
        ' The frame count along the page dimension sets how many page files the loop below expects
        ' the split to produce.
        numPages = newImage.GetFrameCount(Imaging.FrameDimension.Page)

        Try
            TiffUtility = New ZENRATORImaging.TIFFUtility
            ' Numbering continues after the pages already recorded: a document with 2 pages and a
            ' 3-frame TIFF gets prefix-0003 to prefix-0005.
            varTotalPages = GlobalMethods.GetDocPages(conDest, docID) + 1
            ' The utility receives the start number and output folder; the names it writes must
            ' match ifilename's pattern below for the moves to find them.
            TiffUtility.SplitMultiPageTiff(sourceFile, prefix, varTotalPages, splitFolder)
            For varPageNumber = varTotalPages To varTotalPages + (numPages - 1)
                ifilename = prefix + "-" + varPageNumber.ToString().PadLeft(4, "0") + ".tif"
                vimage = New ImagesValidator
                vimage.setDocID(docID)
                vimage.setFileName(ifilename)
                vimage.setPageNumber(varPageNumber)
                vimage.setRelativePath(relativeFolder)
                outimage = vimage.Validate()
                ' Every page is moved whatever cpymv is, since the split pages are intermediates
                ' in splitFolder; cpymv decides only the fate of the source TIFF.
                If Not IsNothing(outimage) Then
                    'Move the image.
                    SetAndMoveImages(outimage, splitFolder, ifilename, destFolder, conDest, GlobalMethods.CopyOrMoveImage.Move)
                End If

            Next
        Finally
            ' Bitmap.FromFile keeps the TIFF open until the bitmap is disposed, also when the split
            ' or a move throws. This must therefore run before the File.Delete below, or the
            ' delete fails with an IOException.
            newImage.Dispose()
        End Try

        ' In both copy modes the source TIFF stays in place.
        If cpymv = GlobalMethods.CopyOrMoveImage.Move Then
            IO.File.Delete(sourceFile)
        End If
    End Sub

    ''' <summary>
    ''' Copies (overwriting), copies unless already present, or moves (overwriting)
    ''' sourceFolder &amp; sourceFile to destinationFolder\image.FileName, creating the folder when
    ''' needed, then stores the Images row.
    ''' </summary>
    Public Sub SetAndMoveImages(ByVal image As ConversionStorage.Domain.Image, ByVal sourceFolder As String, ByVal sourceFile As String, ByVal destinationFolder As String, ByVal con As SqlClient.SqlConnection, ByVal mode As GlobalMethods.CopyOrMoveImage)
        ' The destination is always joined with a backslash, while sourceFolder is concatenated
        ' directly and must already end with a separator.
        Dim destination As String = destinationFolder & "\" & image.FileName

        ' CreateDirectory does nothing for an existing folder and also creates missing parent
        ' folders.
        IO.Directory.CreateDirectory(destinationFolder)
        GlobalMethods.CopyOrMoveFile(sourceFolder & sourceFile, destination, mode)
        ' The row is stored only after the file step returns, so an exception from CopyOrMoveFile
        ' leaves no Images row for that page.
        ConversionStorage.DataController.Images.StoreImage(image)
    End Sub


#End Region

End Module
