' Converts one row of a birth or death source table, read through ODBC, into rows in the
' destination database. ProcessBirthAndDeath picks a branch from typ, reads each mapped column
' with GetDataField, cleans it through Cleaner and feeds a DocumentsValidator. The validated
' Document is inserted, and when the insert succeeds its new ID is recorded in a conversion key, a
' document-instrument link and an event log. A BirthAndDeathValidator then builds the person
' record tied to that ID, and any linked images go to ProcessBDImages. The logs list is shared
' with the caller; the entries gathered while cleaning are stamped with the record's DocID, stored
' and cleared at set points, including on failure.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.FileIO
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports DocuProSecUtil


Partial Module modMain

    ''' <summary>
    ''' Handles a single source row per call, so the caller advances dr and passes the running count
    ''' for the status line. A typ other than "Birth" or "Death" skips both branches and only
    ''' flushes whatever is already in logs. The caller's logs list is emptied before this method
    ''' returns, unless storing the log entries itself throws.
    ''' </summary>
    Public Sub ProcessBirthAndDeath(ByVal dr As OdbcDataReader, _
                                       ByVal conDest As SqlConnection, _
                                       ByVal currentCount As Integer, _
                                       ByVal TotalCount As Integer, _
                                       ByVal typ As String, _
                                       ByVal logs As List(Of ConversionLog))

        Dim BD As BirthAndDeathValidator
        ' curDoc keeps the source document identifier before cleaning, for the conversion key and
        ' the exception log entry. currentDocNumber is the DocNumber put on each ConversionLog. fn
        ' and sText are reused as scratch for several fields.
        Dim curDoc As String
        ' Stays 0 until a Documents row is inserted. Every later write uses it as the DocID, so a
        ' failed insert leaves those rows and log entries tied to 0.
        Dim newDocId As Integer
        Dim retDoc As Document
        Dim valDoc As DocumentsValidator
        Dim bdRecord As Domain.BirthAndDeath
        Dim currentDocNumber As String
        Dim fn As String
        Dim sText As String
        Dim deptid As Integer
        Dim path As String
        Dim imagedirectory As String
        Dim imageid As String
        Dim dateEnteredText As String
        Dim convLog As ConversionLog


        ' A new validator is made for every row, so no value from an earlier record can carry over
        ' into this one.
        valDoc = New DocumentsValidator
        newDocId = 0
        curDoc = String.Empty
        currentDocNumber = String.Empty
        deptid = 0

        Try

            ' Every source column below is read only when its configured field name is non-empty,
            ' so a column with no mapping leaves that validator property unset instead of failing.
            If typ = "Birth" Then
                ' The department ID is looked up in the destination by name for each row, before
                ' any document value is set.
                deptid = GetDepartmentID(conDest, "Birth")
                valDoc.setDepartmentID(deptid)

                If Not String.IsNullOrEmpty(birthKeyField) Then
                    fn = GetDataField(dr, birthKeyField)
                    curDoc = fn
                    currentDocNumber = fn
                    ' The raw key value, before cleaning, becomes the image subfolder name used by
                    ' ProcessBDImages at the end of this branch.
                    imagedirectory = fn
                    ' A fresh ConversionLog per field gives any entry that the cleaner adds the
                    ' current document number and section. The same pattern repeats for every
                    ' field below.
                    convLog = New ConversionLog() With {.DocNumber = fn, .ConversionSection = ConversionSections.Documents.ToString}
                    fn = Cleaner.cleanText(fn, logs, convLog)
                    valDoc.setDocNumber(fn)
                End If

                Dim sValue = String.Empty
                Dim rDate As DateTime?
                If Not String.IsNullOrEmpty(birthDateEnteredField) Then
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = GetDataField(dr, birthDateEnteredField)
                    ' Only the date-entered value is reformatted by FormatDateString before
                    ' cleanDate. The birth and death dates further down go to cleanDate as read.
                    sValue = FormatDateString(sValue)

                    rDate = Cleaner.cleanDate(sValue, logs, convLog)
                    valDoc.setRecordingDateTime(rDate)
                End If
                If Not String.IsNullOrEmpty(birthCertNumField) Then
                    fn = GetDataField(dr, birthCertNumField)
                    ' The certificate number alone is logged under the BirthAndDeath section; the
                    ' other fields use Documents.
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.BirthAndDeath.ToString}
                    fn = Cleaner.cleanText(fn, logs, convLog)
                    ' setFileNumber also takes the document number and logs, so it can record its
                    ' own problems against this record.
                    valDoc.setFileNumber(fn, currentDocNumber, logs)
                End If
                If Not String.IsNullOrEmpty(birthCommentsField) Then
                    sText = GetDataField(dr, birthCommentsField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    If Not String.IsNullOrEmpty(sText) Then
                        ' setNotes is called once for each non-empty note source, here the
                        ' comments and then the book. How successive calls combine depends on
                        ' DocumentsValidator.
                        valDoc.setNotes(sText)
                    End If
                End If
                If Not String.IsNullOrEmpty(birthBookField) Then
                    sValue = GetDataField(dr, birthBookField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        ' The book column is used twice: once here, with a "DOCUMENT: " prefix for
                        ' the notes, and again below as the book value itself.
                        sValue = "DOCUMENT: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty("") Then
                    sValue = GetDataField(dr, "")
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "CERTIFICATE NUMBER: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                Dim instname = "BIRTH CERTIFICATE"


                ' The instrument name is fixed for each branch. The convLog passed along is
                ' whichever one the last field block built, so its DocNumber is currentDocNumber.
                valDoc.setInstrumentName(conDest, instname, True, logs, convLog)

                If Not String.IsNullOrEmpty(birthBookField) Then
                    sText = GetDataField(dr, birthBookField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setBook(sText)
                End If
                If Not String.IsNullOrEmpty(birthPageField) Then
                    sText = GetDataField(dr, birthPageField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setPage(sText)
                End If
                If Not String.IsNullOrEmpty(birthVolCertField) Then
                    sText = GetDataField(dr, birthVolCertField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setVolume(sText)
                End If

                ' Validate builds the Document from all values set above and may add entries to
                ' logs. Its DocNum is then shown in the progress status with the current and total
                ' counts.
                retDoc = valDoc.Validate(logs)
                UpdateStatus("Converting Birth Cerificates " & retDoc.DocNum, currentCount, TotalCount, False)

                ' newDocId is read only when the insert reports more than zero rows. Otherwise the
                ' conversion key, the instrument link and the event log are skipped, and the
                ' person record below is still stored with DocID 0.
                If InsertDocRecord(conDest, retDoc) > 0 Then
                    newDocId = GetNewRecordID(conDest, "Documents")
                    Dim key As New ConversionKey()
                    key.DocID = newDocId
                    key.DocumentID = curDoc
                    key.Department = "Birth"
                    key.AttachmentID = String.Empty
                    ' The key maps the source identifier, before cleaning, to the new DocID under
                    ' the department name, with no attachment.
                    ConversionKeyProvider.StoreConversionKey(key)

                    'Insert document-instrument
                    Dim docInst As DocumentInstrument = valDoc.ValidateDocInstrument(newDocId)
                    ' The instrument link is built from the same validator after the insert,
                    ' because it needs newDocId.
                    DocumentInstruments.StoreDocumentInstrument(docInst)

                    '-- Update event log date
                    InsertEventLogs(conDest, newDocId, currentDocNumber, 1, 0)
                End If
                ' Flushing here stamps every document-level entry with this record's DocID before
                ' the person fields begin adding their own entries.
                If logs.Any = True Then
                    For Each convLog In logs
                        convLog.DocID = newDocId
                    Next
                    ConversionLogProvider.StoreConversionLogs(logs)
                    logs.Clear()
                End If

                'Insert bd record
                BD = New BirthAndDeathValidator
                ' The person record is linked to the document just inserted through newDocId.
                BD.setDocID(newDocId)
                BD.setRecordType("Birth")
                If Not String.IsNullOrEmpty(birthSurNameField) Then
                    sValue = GetDataField(dr, birthSurNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setLastName(sValue)
                End If
                If Not String.IsNullOrEmpty(birthFirstNameField) Then
                    sValue = GetDataField(dr, birthFirstNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setFirstName(sValue)
                End If
                If Not String.IsNullOrEmpty(birthMiddleNameField) Then
                    sValue = GetDataField(dr, birthMiddleNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setMiddleName(sValue)
                End If
                ' The father's name is read only when both the first-name and last-name fields are
                ' mapped. The two values are joined with a single space before cleaning.
                If Not String.IsNullOrEmpty(FatherFirstNameField) AndAlso Not String.IsNullOrEmpty(FatherLastNameField) Then
                    sValue = GetDataField(dr, FatherFirstNameField) + " " + GetDataField(dr, FatherLastNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setFatherName(sValue)
                End If
                If Not String.IsNullOrEmpty(motherFirstNameField + " " + motherMiddleNameField + " " + motherLastNameField) Then
                    ' The mother's name joins three columns with single spaces, so a blank middle
                    ' name leaves two spaces in a row before cleaning, for example "ANN" + " " +
                    ' "" + " " + "SMITH".
                    sValue = GetDataField(dr, motherFirstNameField) + " " + GetDataField(dr, motherMiddleNameField) + " " + GetDataField(dr, motherLastNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setMotherName(sValue)
                End If
                If Not String.IsNullOrEmpty(birthSexField) Then
                    sValue = GetDataField(dr, birthSexField)
                    sText = String.Empty
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    ' Only a cleaned value of exactly "M" or "F" is mapped, to "male" or "female".
                    ' Any other value leaves sText empty, and that empty string is what setGender
                    ' receives.
                    If sValue = "M" Then sText = "male" Else If sValue = "F" Then sText = "female"
                    BD.setGender(sText)
                End If

                If Not String.IsNullOrEmpty(birthDOBField) Then
                    sValue = GetDataField(dr, birthDOBField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    Dim t As Nullable(Of DateTime) = Nothing
                    ' cleanDate returns a nullable date, so a value it cannot read can reach
                    ' setBirthDate as Nothing; a DateTime would not allow that.
                    t = Cleaner.cleanDate(sValue, logs, convLog)
                    BD.setBirthDate(t)
                End If
                If Not String.IsNullOrEmpty(birthDODField) Then
                    sValue = GetDataField(dr, birthDODField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    Dim t As Nullable(Of DateTime) = Nothing
                    t = Cleaner.cleanDate(sValue, logs, convLog)
                    BD.setDeathDate(t)
                End If
                If Not String.IsNullOrEmpty(birthCityField) Then
                    sValue = GetDataField(dr, birthCityField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setCity(sValue)
                End If
                If Not String.IsNullOrEmpty(birthCountyField) Then
                    sValue = GetDataField(dr, birthCountyField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setCounty(sValue)
                End If
                ' The person record is validated and stored even when the document insert failed,
                ' and in that case it carries DocID 0.
                bdRecord = BD.Validate
                DataController.BirthAndDeath.StoreBirthAndDeath(bdRecord)

                If Not String.IsNullOrEmpty("BirthCert Number") Then
                    fn = GetDataField(dr, "BirthCert Number")
                    If Not String.IsNullOrEmpty(fn) Then
                        ' Birth images are looked up under typ and the raw key value, for example
                        ' "Birth\12345", and the certificate number is passed as the image key.
                        ProcessBDImages(conDest, newDocId, String.Format("{0}\{1}", typ, imagedirectory), fn)
                    End If
                End If
            ElseIf typ = "Death" Then
                ' The death branch follows the same order as the birth branch. The notable
                ' differences are how the document number is formed, the extra labelled notes, the
                ' SSN and the image path taken from the source row.
                deptid = GetDepartmentID(conDest, "Death")
                valDoc.setDepartmentID(deptid)

                Dim sValue As String
                ' The image key is read straight from the reader by column name, without checking
                ' that the field is mapped. Its trimmed value may be needed to build a fallback
                ' document number.
                imageid = Trim(dr(deathImageKeyField))
                dateEnteredText = String.Empty
                Dim dtDateEntered As Nullable(Of DateTime) = Nothing

                If Not String.IsNullOrEmpty(deathDateEnteredField) Then
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    dateEnteredText = GetDataField(dr, deathDateEnteredField)
                    ' The text must match "yyyy-MM-dd HH:mm:ss" exactly, with a 24-hour clock as
                    ' in the other sections. Any other text throws FormatException, and the whole
                    ' record ends in the catch block.
                    dtDateEntered = DateTime.ParseExact(dateEnteredText, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                    valDoc.setRecordingDateTime(dtDateEntered)
                End If

                If Not String.IsNullOrEmpty(deathCertNumField) Then
                    fn = GetDataField(dr, deathCertNumField)
                    If Not String.IsNullOrEmpty(fn) Then
                        ' Keeps characters 0 to 3, drops the character at index 4, and keeps the
                        ' six characters at 5 to 10, joining the two parts with a dash. For
                        ' example "ABCD/123456" becomes "ABCD-123456". Text shorter than 11
                        ' characters throws, and the record ends in the catch block.
                        fn = fn.Substring(0, 4) + "-" + fn.Substring(5, 6)

                        ' Only a certificate number found in the source sets curDoc and
                        ' currentDocNumber. Without one, both stay empty for the conversion key
                        ' and the log entries.
                        curDoc = fn
                        currentDocNumber = fn

                        convLog = New ConversionLog() With {.DocNumber = fn, .ConversionSection = ConversionSections.Documents.ToString}
                        fn = Cleaner.cleanText(fn, logs, convLog)
                    Else
                        ' The fallback number is the date-entered text up to its first space, then
                        ' a dash and the image key. For example, "2001-05-07 13:45:00" with image
                        ' key "77" gives "2001-05-07-77". This needs a space in dateEnteredText;
                        ' empty text makes IndexOf return -1, so Substring throws.
                        fn = Trim(dateEnteredText.Substring(0, dateEnteredText.IndexOf(" "))) + "-" + imageid

                        Dim newLog As ConversionLog = (New ConversionLog With {
                                                       .DocID = 0,
                                                       .DocNumber = fn,
                                                       .Comment = "No certificate number in source data. Made docid from record date and image id",
                                                       .Type = "Invalid data",
                                                       .ConversionSection = "Birth and Death"
                                                   })
                        ' The entry is added to logs with DocID 0, and the flush after the insert
                        ' overwrites that DocID with the new one.
                        logs.Add(newLog)
                    End If
                    valDoc.setDocNumber(fn)
                End If


                If Not String.IsNullOrEmpty(deathCommentsField) Then
                    sText = GetDataField(dr, deathCommentsField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    If Not String.IsNullOrEmpty(sText) Then
                        valDoc.setNotes(sText)
                    End If
                End If

                If Not String.IsNullOrEmpty(deathPageCountField) Then
                    Dim pagecount As String = GetDataField(dr, deathPageCountField)  'This was added after noticing this field contained the page count instead of a date
                    ' Appending "" turns a Nothing value into an empty string before Val. Val
                    ' reads leading digits, so "12 pages" gives 12, and text with no leading
                    ' number gives 0.
                    Dim countAsInt As Integer = Val(pagecount & "")
                    valDoc.setPages(countAsInt)
                End If
                If Not String.IsNullOrEmpty("") Then
                    sValue = GetDataField(dr, "")
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "DOCUMENT: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                ' Each of the following death details is added to the notes only when its cleaned
                ' value is non-empty, with its own label, for example "Plot: " followed by the
                ' value.
                If Not String.IsNullOrEmpty(deathPlaceField) Then
                    sValue = GetDataField(dr, deathPlaceField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Place of Death: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathCemetaryField) Then
                    sValue = GetDataField(dr, deathCemetaryField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Cemetery: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathPlotField) Then
                    sValue = GetDataField(dr, deathPlotField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Plot: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathOccupationField) Then
                    sValue = GetDataField(dr, deathOccupationField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Occupation: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathAddressField) Then
                    sValue = GetDataField(dr, deathAddressField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Address: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathInformantField) Then
                    sValue = GetDataField(dr, deathInformantField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Informant: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If
                If Not String.IsNullOrEmpty(deathMaidenNameField) Then
                    sValue = GetDataField(dr, deathMaidenNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        sValue = "Maiden Name: " & sValue
                        valDoc.setNotes(sValue)
                    End If
                End If

                Dim instname = "DEATH CERTIFICATE"
                ' The convLog passed here is the one the last note block built, or the
                ' date-entered one if none of those columns is mapped.
                valDoc.setInstrumentName(conDest, instname, True, logs, convLog)


                If Not String.IsNullOrEmpty(deathBookField) Then
                    sText = GetDataField(dr, deathBookField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setBook(sText)
                End If
                If Not String.IsNullOrEmpty(deathPageField) Then
                    sText = GetDataField(dr, deathPageField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setPage(sText)
                End If
                If Not String.IsNullOrEmpty(deathVolCertField) Then
                    sText = GetDataField(dr, deathVolCertField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sText = Cleaner.cleanText(sText, logs, convLog)
                    valDoc.setVolume(sText)
                End If

                ' The death document is validated, shown in the status line and inserted the same
                ' way as a birth document.
                retDoc = valDoc.Validate(logs)
                UpdateStatus("Converting Death Certificates" & retDoc.DocNum, currentCount, TotalCount, False)

                If InsertDocRecord(conDest, retDoc) > 0 Then
                    newDocId = GetNewRecordID(conDest, "Documents")
                    Dim key As New ConversionKey()
                    key.DocID = newDocId
                    key.DocumentID = curDoc
                    key.Department = "Death"
                    key.AttachmentID = String.Empty
                    ConversionKeyProvider.StoreConversionKey(key)

                    'Insert document-instrument
                    Dim docInst As DocumentInstrument = valDoc.ValidateDocInstrument(newDocId)
                    DocumentInstruments.StoreDocumentInstrument(docInst)

                    '-- Update event log date
                    InsertEventLogs(conDest, newDocId, currentDocNumber, 1, 0)
                End If
                ' As in the birth branch, the document-level entries get this record's DocID
                ' before the person fields start adding theirs.
                If logs.Any = True Then
                    For Each convLog In logs
                        convLog.DocID = newDocId
                    Next
                    ConversionLogProvider.StoreConversionLogs(logs)
                    logs.Clear()
                End If

                ' A new BirthAndDeathValidator per record, marked as "Death", keeps person values
                ' from one row out of the next.
                BD = New BirthAndDeathValidator
                BD.setDocID(newDocId)
                BD.setRecordType("Death")
                If Not String.IsNullOrEmpty(deathLastNameField) Then
                    sValue = GetDataField(dr, deathLastNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setLastName(sValue)
                End If
                If Not String.IsNullOrEmpty(deathFirstNameField) Then
                    sValue = GetDataField(dr, deathFirstNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setFirstName(sValue)
                End If
                If Not String.IsNullOrEmpty(deathMiddleNameField) Then
                    sValue = GetDataField(dr, deathMiddleNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setMiddleName(sValue)
                End If
                ' Unlike the birth branch, the father's and mother's names each come from a single
                ' column.
                If Not String.IsNullOrEmpty(deathFatherNameField) Then
                    sValue = GetDataField(dr, deathFatherNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setFatherName(sValue)
                End If
                If Not String.IsNullOrEmpty(deathMotherNameField) Then
                    sValue = GetDataField(dr, deathMotherNameField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setMotherName(sValue)
                End If
                If Not String.IsNullOrEmpty(deathSexField) Then
                    sValue = GetDataField(dr, deathSexField)
                    sText = String.Empty
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If sValue = "M" Then sText = "male" Else If sValue = "F" Then sText = "female"
                    BD.setGender(sText)
                End If
                If Not String.IsNullOrEmpty(deathSSNField) Then
                    sValue = GetDataField(dr, deathSSNField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    ' Dashes are removed before cleaning, so "123-45-6789" becomes "123456789". A
                    ' value that is empty after cleaning is not set.
                    sValue = sValue.Replace("-", "")
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    If Not String.IsNullOrEmpty(sValue) Then
                        BD.setSSN(sValue)
                    End If
                End If

                If Not String.IsNullOrEmpty(deathDOBField) Then
                    sValue = GetDataField(dr, deathDOBField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    Dim t As Nullable(Of DateTime) = Nothing
                    t = Cleaner.cleanDate(sValue, logs, convLog)
                    BD.setBirthDate(t)
                End If
                If Not String.IsNullOrEmpty(deathDODField) Then
                    sValue = GetDataField(dr, deathDODField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    Dim t As Nullable(Of DateTime) = Nothing
                    t = Cleaner.cleanDate(sValue, logs, convLog)
                    BD.setDeathDate(t)
                End If
                If Not String.IsNullOrEmpty(deathCityField) Then
                    sValue = GetDataField(dr, deathCityField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setCity(sValue)
                End If
                If Not String.IsNullOrEmpty(deathCountyField) Then
                    sValue = GetDataField(dr, deathCountyField)
                    convLog = New ConversionLog() With {.DocNumber = currentDocNumber, .ConversionSection = ConversionSections.Documents.ToString}
                    sValue = Cleaner.cleanText(sValue, logs, convLog)
                    BD.setCounty(sValue)
                End If
                ' The death person record is stored whatever the outcome of the document insert,
                ' with newDocId or 0.
                bdRecord = BD.Validate
                DataController.BirthAndDeath.StoreBirthAndDeath(bdRecord)

                'Any images
                path = frmMain.txtSrcImages.Text
                ' A trailing backslash is added so that the replacement below joins the folder and
                ' the rest of the stored path with exactly one separator.
                If Not path.EndsWith("\") Then path = path & "\"

                If Not String.IsNullOrEmpty(deathImagePathField) Then
                    imagedirectory = GetDataField(dr, deathImagePathField)
                    ' The fixed share prefix in the stored image path is replaced with the source
                    ' folder given on the main form. For example, with folder "C:\Src\", a
                    ' remainder of "imgs\a" becomes "C:\Src\imgs\a".
                    imagedirectory = imagedirectory.Replace("\\192.168.1.5\", path)
                End If
                If Not String.IsNullOrEmpty(deathImageKeyField) Then
                    sValue = GetDataField(dr, deathImageKeyField)
                    If Not String.IsNullOrEmpty(sValue) Then
                        ' Death images are looked up by the image key inside the directory taken
                        ' from the row, not the one built in the birth branch.
                        ProcessBDImages(conDest, newDocId, imagedirectory, sValue)
                    End If

                End If
            End If
            ' The person fields' log entries, of a birth or a death, are stored with this record's
            ' DocID and cleared, so that the next record does not store them again under its own.
            If logs.Any = True Then
                For Each l As ConversionLog In logs
                    l.DocID = newDocId
                Next
                ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If
        Catch ex As Exception
            ' Any exception ends this record. Rows already stored before the failure stay in
            ' place, and newDocId is 0 if the failure came before the insert. The record's own
            ' pending log entries are stored too and cleared, so the next record does not take them.
            WriteConversionLog(newDocId, curDoc, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred writing " & LCase(typ) & " record", typ, EventType.Exception.ToString)
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End Try

    End Sub

End Module
