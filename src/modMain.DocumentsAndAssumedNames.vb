' Converts legacy records into the destination database: customer rows, historical index folders
' and their images, recorder documents read from CSV files through ODBC, and assumed-name filings.
' ConvertDocuments and ConvertAssumedNames run their source query twice, once into a DataTable
' only to count rows for progress and once as a reader, and hand each row to a Process routine.
' Each Process routine reads fields, cleans them, feeds them to a validator, stores the validated
' object through the ConversionStorage DataController and gets the new record's ID from
' GetNewRecordID. Conversion log entries build up in a shared list per record and are stored and
' cleared at the end of that record, or after an exception entry when it fails. Assumed-name rows
' share state through module fields, so one document spans consecutive rows with the same license
' number.
Imports ConversionStorage
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports DocuProSecUtil
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Module modMain

#Region " Customers Table "

    ''' <summary>
    ''' Converts one customer row. Each field is read, cleaned and passed to the validator, and each
    ''' field gets its own new log template so entries raised by cleaning one field stay separate
    ''' from the next. The record is stored, and any log entries are flushed so they do not carry
    ''' over to the next row.
    ''' </summary>
    Public Sub ProcessCustomers(ByVal dr As Data.Odbc.OdbcDataReader, ByVal con As SqlConnection, ByVal curr As Integer, ByVal ttl As Integer, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog))

        Dim validator As New CustomersValidator
        Dim clog As Domain.ConversionLog
        Dim custName As String = String.Empty

        Try

            '.Name
            Dim cust_name As String = GlobalMethods.GetDataField(dr, "Name")
            ' The raw, uncleaned name is kept so the exception message in the Catch can still name
            ' the customer when a later step fails.
            custName = cust_name
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_name = Cleaner.cleanText(cust_name, logs, clog)
            validator.setName(cust_name)

            '.Address1
            Dim cust_address1 As String = GlobalMethods.GetDataField(dr, "Address1")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_address1 = Cleaner.cleanText(cust_address1, logs, clog)
            validator.setAddress1(cust_address1)

            '.Address2
            Dim cust_address2 As String = GlobalMethods.GetDataField(dr, "Address2")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_address2 = Cleaner.cleanText(cust_address2, logs, clog)
            validator.setAddress2(cust_address2)

            '.City
            Dim cust_city As String = GlobalMethods.GetDataField(dr, "City")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_city = Cleaner.cleanText(cust_city, logs, clog)
            validator.setCity(cust_city)

            '.State
            Dim cust_state As String = GlobalMethods.GetDataField(dr, "State")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_state = Cleaner.cleanText(cust_state, logs, clog)
            validator.setState(cust_state)

            '.Zip
            Dim cust_zip As String = GlobalMethods.GetDataField(dr, "Zip")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_zip = Cleaner.cleanText(cust_zip, logs, clog)
            validator.setZip(cust_zip)

            '.Phone
            Dim cust_phone As String = GlobalMethods.GetDataField(dr, "Phone")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_phone = Cleaner.cleanText(cust_phone, logs, clog)
            validator.setPhone(cust_phone)

            '.Fax
            Dim cust_fax As String = GlobalMethods.GetDataField(dr, "Fax")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_fax = Cleaner.cleanText(cust_fax, logs, clog)
            validator.setFax(cust_fax)

            '.EMail
            Dim cust_email As String = GlobalMethods.GetDataField(dr, "EMail")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_email = Cleaner.cleanText(cust_email, logs, clog)
            validator.setEMail(cust_email)

            '.Contact
            Dim cust_contact As String = GlobalMethods.GetDataField(dr, "Contact")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_contact = Cleaner.cleanText(cust_contact, logs, clog)
            validator.setContact(cust_contact)

            '.Credit
            Dim cust_credit As String = GlobalMethods.GetDataField(dr, "CreditCustomer")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_credit = Cleaner.cleanText(cust_credit, logs, clog)
            validator.setCredit(cust_credit)

            '.Debit
            Dim cust_debit As String = GlobalMethods.GetDataField(dr, "DebitCustomer")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_debit = Cleaner.cleanText(cust_debit, logs, clog)
            validator.setDebit(cust_debit)

            '.ExternalID
            Dim cust_extID As String = GlobalMethods.GetDataField(dr, "CustomerCode")
            clog = New Domain.ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Customers.ToString}
            cust_extID = Cleaner.cleanText(cust_extID, logs, clog)
            validator.setExternalID(cust_extID)

            ' Validate builds the Customer from the values set above. It receives the connection
            ' and the shared log list, so lookups and log entries can happen at this point.
            Dim extracted As Domain.Customer = validator.Validate(con, logs)
            Dim msg As String = "Converting customer " & extracted.CustName
            ' Padding to 75 characters lets a short status message fully overwrite a longer
            ' earlier one in the status display.
            UpdateStatus(msg.PadRight(75, " "c), curr, ttl, False)

            ' The returned ID is not used here; when the store fails, InsertCustomer logs the
            ' error itself and returns 0.
            InsertCustomer(con, extracted)

            ' Entries are stored per record and the list is cleared, so the next row starts with
            ' an empty list.
            If logs.Any Then
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            ' The exception is logged with document ID 0 because a customer has none. The pending
            ' field logs are stored afterwards so they are not lost.
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred processing customer record for " & custName, ConversionSections.Customers.ToString, EventType.Exception.ToString)
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Stores the customer and returns the new row's ID from GetNewRecordID for the Customers
    ''' table. Any failure is logged and returns 0 rather than propagating.
    ''' </summary>
    Public Function InsertCustomer(ByVal con As SqlConnection, ByVal c As Domain.Customer) As Integer

        Try

            ConversionStorage.DataController.Customers.StoreCustomer(c)
            Return GetNewRecordID(con, "Customers")

        Catch ex As Exception
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing customer record", ConversionSections.Customers.ToString, EventType.Exception.ToString)
            Return 0
        End Try

    End Function

#End Region

#Region "Historical Index"

    Public Sub ConvertHistoricalIndex(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Throw New InvalidOperationException("No Historical Index")
    End Sub

    ''' <summary>
    ''' Converts one historical index row. It builds the folder chain from the image path and the
    ''' from/to listing names, finds or creates a listing for each level under its parent, then
    ''' copies or moves the image into the destination and records it against the deepest listing.
    ''' </summary>
    Public Sub ProcessHistoricalIndex(ByVal dr As OleDbDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal currentCount As Integer, ByVal totalCount As Integer, ByVal file As Integer, ByVal fld As Integer, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog))

        Dim copyMode As GlobalMethods.CopyOrMoveImage
        Dim folders As List(Of String)
        Dim level As Integer
        Dim folderID As Integer
        Dim imgValidator As HistoricalIndexImageValidator
        Dim pageNumber As Integer
        Dim parentID As Integer
        Dim destPath As String
        Dim imageName As String
        Dim listValidator As New HistoricalIndexListingValidator
        Dim folderPath As String = String.Empty
        ' The destination subfolder comes from the fld number and the file name from the file
        ' number, so fld 12 and file 7 give "Historical Index\000012" and "0007.tif".
        Dim relativePath As String = "Historical Index\" & fld.ToString.PadLeft(6, "0"c)
        Dim newFileName As String = file.ToString.PadLeft(4, "0"c) & ".tif"
        Dim folder1 As String = String.Empty
        Dim folder2 As String
        Dim srcFolder As String
        Dim SQL As String
        Dim srcRoot As String
        Dim remaining As String
        Dim part As String
        Dim listing As Domain.HistoricalIndexListing
        Dim childListing As Domain.HistoricalIndexListing
        Dim img As Domain.HistoricalIndexImage

        ' Each listing-name field is used only when its setting names a column and the row's value
        ' is not null; otherwise it stays empty.
        If Not String.IsNullOrEmpty(sHIListingNameFromField) Then
            If Not IsDBNull(dr(sHIListingNameFromField)) Then folder1 = Trim(CStr(dr(sHIListingNameFromField)))
        End If

        folder2 = String.Empty
        If Not String.IsNullOrEmpty(sHIListingNameToField) Then
            If Not IsDBNull(dr(sHIListingNameToField)) Then folder2 = Trim(CStr(dr(sHIListingNameToField)))
        End If

        ' Equal names give one folder, for example "Smith" and "Smith" give "Smith", while "Smith"
        ' and "Jones" give "Smith - Jones". If only one of the two is filled, the names differ and
        ' the second test fails, so folderPath stays empty.
        If folder1 = folder2 Then
            folderPath = folder1
        ElseIf Not String.IsNullOrEmpty(folder1) AndAlso Not String.IsNullOrEmpty(folder2) Then
            folderPath = folder1 & " - " & folder2
        End If

        srcFolder = String.Empty
        If Not IsDBNull(dr(sHIImagePathField)) Then srcFolder = Trim(CStr(dr(sHIImagePathField)))
        If Not srcFolder.EndsWith("\") Then srcFolder &= "\"

        folders = New List(Of String)

        ' Splits the path at each backslash into folder names. For example "Deeds\1990\" plus
        ' "Smith - Jones" yields "Deeds", "1990" and then the remainder "Smith - Jones".
        If Not String.IsNullOrEmpty(srcFolder) Then
            remaining = srcFolder & folderPath
            If remaining.Contains("\") Then
                Do While remaining.Contains("\")
                    part = remaining.Substring(0, remaining.IndexOf("\") + 1)
                    remaining = remaining.Substring(part.Length, remaining.Length - part.Length)
                    If part.EndsWith("\") Then part = part.Substring(0, part.Length - 1)
                    folders.Add(part)
                Loop
                folders.Add(remaining)
            End If
        End If

        folderID = 0
        parentID = 0
        level = 0

        GlobalMethods.UpdateStatus("Converting Historical Index records from " & srcFolder & folderPath, False)

        ' The first name is looked up as a top-level listing. Each later name is looked up under
        ' the previous folder's ID. A missing listing is created and its ID read back, so after
        ' the loop folderID holds the deepest folder, which the image is attached to.
        For Each folderName As String In folders
            level += 1
            If level = 1 Then
                folderID = GlobalMethods.GetHistoricalFolderID(conDest, folderName)
                If folderID = 0 Then
                    listValidator.setName(folderName)
                    listing = listValidator.Validate()
                    If Not IsNothing(listing) Then ConversionStorage.DataController.HistoricalIndexListings.StoreHistoricalIndexListing(listing)
                    folderID = GlobalMethods.GetNewRecordID(conDest, "HistoricalIndexListings")
                End If
            Else
                parentID = folderID
                folderID = GlobalMethods.GetHistoricalFolderID(conDest, folderName, parentID)
                If folderID = 0 Then
                    listValidator.setName(folderName)
                    listValidator.setParentID(parentID)
                    childListing = listValidator.Validate()
                    If Not IsNothing(childListing) Then ConversionStorage.DataController.HistoricalIndexListings.StoreHistoricalIndexListing(childListing)
                    folderID = GlobalMethods.GetNewRecordID(conDest, "HistoricalIndexListings")
                End If
            End If
        Next

        srcRoot = My.Forms.frmMain.txtSrcImages.Text
        If Not srcRoot.EndsWith("\") Then srcRoot &= "\"

        imgValidator = New HistoricalIndexImageValidator

        ' The copy mode follows the form's radio buttons: overwrite, skip existing, or move when
        ' neither copy option is checked.
        If My.Forms.frmMain.radCopy.Checked Then
            copyMode = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        ElseIf My.Forms.frmMain.radCopySkip.Checked Then
            copyMode = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            copyMode = GlobalMethods.CopyOrMoveImage.Move
        End If

        SQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = SQL
        ' The destination root comes from the resource_path option in the target database, with
        ' "\Images\" appended.
        destPath = cmdDest.ExecuteScalar() & "\Images\"

        imageName = String.Empty
        If Not IsDBNull(dr(sHIFileNameField)) Then imageName = Trim(CStr(dr(sHIFileNameField)))

        pageNumber = 0
        ' Val reads only the leading number, so "12a" gives 12 and a non-numeric value gives 0.
        If Not IsDBNull(dr(sHIPageNumberField)) Then pageNumber = CInt(Val(dr(sHIPageNumberField) & ""))

        destPath &= relativePath
        ' The destination folder is created on demand before any file is placed in it.
        If Not Directory.Exists(destPath) Then Directory.CreateDirectory(destPath)

        ' The image file and its record are written only when the source file exists. A missing
        ' file produces neither a record nor a log entry.
        If IO.File.Exists(srcRoot & srcFolder & imageName) Then
            GlobalMethods.CopyOrMoveFile(srcRoot & srcFolder & imageName, destPath & "\" & newFileName, copyMode)
            imgValidator.setIndexListingID(folderID)
            imgValidator.setFileName(newFileName)
            imgValidator.setRelativePath(relativePath)
            imgValidator.setPageNumber(pageNumber)
            img = imgValidator.Validate()
            ConversionStorage.DataController.HistoricalIndexImages.StoreHistoricalIndexImage(img)
        End If

    End Sub

#End Region

#Region " Process Documents "

    ''' <summary>
    ''' Loads the instrument name mapping, then streams the document export and converts each row
    ''' with ProcessDocumentRecords. The map and the log list are shared across all rows.
    ''' </summary>
    Public Sub ConvertDocuments(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand
        Dim currentCount As Integer
        Dim ttlRecs As Integer
        Dim drCnt As New OdbcDataAdapter
        Dim SQL As String
        Dim dr As OdbcDataReader
        Dim dt As New DataTable
        Dim instMap As Dictionary(Of String, String)
        Dim logs As New List(Of Domain.ConversionLog)

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        instMap = New Dictionary(Of String, String)

        SQL = "SELECT old, new FROM [Instrument Mapping.csv]"
        cmdSrc.CommandText = SQL
        dr = cmdSrc.ExecuteReader

        While dr.Read
            Dim oldName As String = GetDataField(dr, "old")
            Dim newName As String = GetDataField(dr, "new")
            ' Dictionary.Add throws on a repeated old name. Nothing here catches that, so a
            ' duplicate in the mapping file stops the whole conversion before any document is
            ' processed.
            instMap.Add(oldName, newName)
        End While

        dr.Close()

        ' DISTINCT drops duplicate export lines. The publicid filter skips any row whose value
        ' equals its own column header, such as a header line read as data.
        SQL = "SELECT DISTINCT publicid, instrumentnumber, instrumentdate, filedate, bookreel, pageframe, accountcode, plus, mailname, address, city, state, zip, style, pages, publicidold FROM [onyxExport.csv] WHERE publicid <> 'publicid' ORDER BY instrumentnumber"

        cmdSrc.CommandText = SQL

        drCnt.SelectCommand = cmdSrc

        ' The first execution fills a table only to count rows for the progress total. The reader
        ' below runs the same query again to process the rows.
        drCnt.Fill(dt)
        ttlRecs = dt.Rows.Count
        currentCount = 0

        dr = cmdSrc.ExecuteReader

        While dr.Read

            currentCount += 1  'This represents the current row being processed...
            ProcessDocumentRecords(dr, conDest, cmdDest, currentCount, ttlRecs, logs, instMap)

        End While

        dr.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Converts one exported document row: it derives the new document number, validates dates,
    ''' return address, pages, mapped instrument and book/page, stores the document, then its
    ''' conversion key, instrument link and event log, and finally stores the row's log entries.
    ''' </summary>
    Public Sub ProcessDocumentRecords(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal currentCount As Integer, ByVal totalCount As Integer, ByVal logs As List(Of Domain.ConversionLog), ByVal instMap As Dictionary(Of String, String))

        Dim validator As New DocumentsValidator
        Dim docId As Integer = 0
        Dim oldPublicID As String
        Dim book As String
        Dim returnCity As String
        Dim returnName As String
        Dim returnAdd As String
        Dim sDocNumber As String
        Dim instrumentDate As String
        Dim fileDate As String
        Dim dtInstrumentDate As Date
        Dim dtDateFiled As Date
        Dim sPage As String
        Dim instrumentname As String
        Dim imgFileName As String
        Dim newDocNumber As String

        Dim sPages As String
        Dim returnState As String
        Dim returnZip As String

        ' The log template's number stays "Unknown" until the document number is derived, so
        ' failures before that point are logged under "Unknown".
        Dim clog As New Domain.ConversionLog With {.DocNumber = "Unknown", .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString}
        Dim total_due As Decimal = 0

        Try

            imgFileName = GetDataField(dr, sImageFileField)
            sDocNumber = GetDataField(dr, sDocNumberField)
            instrumentDate = GetDataField(dr, "instrumentdate")
            fileDate = GetDataField(dr, "filedate")
            returnName = GetDataField(dr, "mailname")
            returnAdd = GetDataField(dr, "address")
            returnCity = GetDataField(dr, "city")
            returnState = GetDataField(dr, "state")
            returnZip = GetDataField(dr, "zip")
            sPages = GetDataField(dr, deathPageCountField)
            instrumentname = GetDataField(dr, "style")
            book = GetDataField(dr, "bookreel")
            sPage = GetDataField(dr, "pageframe")
            oldPublicID = GetDataField(dr, "publicidold")

            setDepartmentID(validator, conDest)

            newDocNumber = String.Empty

            ' A number ending in seven zeros is rebuilt from its first four characters and the old
            ' public ID padded to six digits. For example "20190000000" with publicidold "512"
            ' gives "2019-000512".
            If sDocNumber.EndsWith("0000000") Then
                sDocNumber = sDocNumber.Substring(0, 4)
                oldPublicID = oldPublicID.PadLeft(6, "0"c)
                newDocNumber = String.Format("{0}-{1}", sDocNumber, oldPublicID)
            Else
                ' Otherwise the number is split as its first four characters, a dash, then the six
                ' characters starting at index 5, so the character at index 4 is dropped. A number
                ' shorter than eleven characters throws and is caught below.
                sDocNumber = sDocNumber.Substring(0, 4) + "-" + sDocNumber.Substring(5, 6)
                newDocNumber = sDocNumber
            End If

            clog.DocNumber = newDocNumber

            validator.setDocNumber(newDocNumber)
            ' Both dates must match "yyyy-MM-dd HH:mm:ss" exactly. Any other form throws
            ' FormatException, and the Catch logs it and skips the row.
            dtInstrumentDate = Date.ParseExact(instrumentDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            validator.setDocumentDate(dtInstrumentDate, True, logs, clog) 'set Date
            dtDateFiled = Date.ParseExact(fileDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            validator.setRecordingDateTime(dtDateFiled, True, logs, clog) 'set Date
            validator.setReturnTo(returnName)
            validator.setReturnAdd1(returnAdd)
            validator.setReturnCity(returnCity)
            validator.setReturnState(returnState)

            ' The zip is passed only when present, so an empty value never reaches setReturnZip.
            If Not String.IsNullOrEmpty(returnZip) Then
                validator.setReturnZip(returnZip)
            End If

            ' Val turns a blank or non-numeric page count into 0.
            Dim pgs As Integer = CInt(Val(sPages & ""))
            validator.setPages(pgs)

            ' Item throws KeyNotFoundException when the style has no entry in the mapping file, so
            ' such a row is logged as an exception and not stored.
            Dim docName As String = instMap.Item(instrumentname)
            validator.setInstrumentName(conDest, docName, True, logs, clog)

            validator.setBook(book)
            validator.setPage(sPage)


            Dim d As Domain.Document = validator.Validate(logs)
            Dim rcptId As Integer = 0
            Dim rcptNbr As String = String.Empty

            If total_due > 0 Then

                Dim newcount As Integer = GetReceiptCount(conDest) + 1   ''''Did not hit the data table as yet, but will when inserted
                rcptNbr = "CO" & newcount.ToString.PadLeft(6, "0"c)

                Dim r As New Domain.Receipt With {.ReceiptNumber = rcptNbr, .ReceiptDateTime = d.RecDateTime, .Amount = total_due}
                ConversionStorage.DataController.receipt.StoreReceipt(r)
                rcptId = GetNewRecordID(conDest, "Receipts")
                d.ReceiptID = rcptId
            End If

            UpdateStatus("Converting doc " & d.DocNum, currentCount, totalCount, False)

            ' InsertDocRecord returns 0 when the store failed. In that case the key, instrument
            ' and event log are skipped, and the row's log entries are stored with DocID 0.
            If InsertDocRecord(conDest, d) > 0 Then

                docId = GetNewRecordID(conDest, "Documents")

                ' The conversion key links the new database ID to the derived document number and
                ' the source image file, under the department "Recorder".
                Dim ck As New Domain.ConversionKey With {.DocID = docId, .DocumentID = newDocNumber, .Department = "Recorder", .AttachmentID = imgFileName}
                ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(ck)

                Dim di As Domain.DocumentInstrument = validator.ValidateDocInstrument(docId)
                ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(di)

                InsertEventLogs(conDest, docId, clog.DocNumber, 1, 0)

                If total_due > 0 Then
                    InsertFees(conDest, rcptId, docId, 1, total_due)
                End If
            End If

            If logs.Any Then
                'Quick hack to be sure that all log entries have a doc id attached
                For Each log As Domain.ConversionLog In logs
                    log.DocID = docId
                Next
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            WriteConversionLog(docId, clog.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred creating document record", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Exception.ToString)
            ' The failed record's own entries are stored too, with DocID 0, and cleared, so that
            ' the next record does not store them under its ID.
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Stores the document and returns the new row's ID from GetNewRecordID for the Documents
    ''' table. Any exception is logged with the document number and returns 0.
    ''' </summary>
    Public Function InsertDocRecord(ByVal con As SqlConnection, ByVal d As Domain.Document) As Integer

        Try

            ConversionStorage.DataController.Documents.StoreDocument(d)
            Return GetNewRecordID(con, "Documents")

        Catch ex As Exception
            WriteConversionLog(0, d.DocNum, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Takes the department from the main form's combo box and looks up its ID. An empty selection
    ''' leaves the default ID of 1.
    ''' </summary>
    Public Sub setDepartmentID(ByRef validator As DocumentsValidator, ByVal conDest As SqlConnection)

        Dim dept As String = My.Forms.frmMain.cboDepartments.Text, deptID As Integer = 1

        If Not String.IsNullOrEmpty(dept) Then
            deptID = GetDepartmentID(conDest, dept)
        End If

        validator.setDepartmentID(deptID)

    End Sub

#End Region

#Region " Process Assumed Names "

    ''' <summary>
    ''' Streams every row of the assumed-names table through ProcessAssumedNames. The sentinel set
    ''' below makes sure the first row always starts a new document.
    ''' </summary>
    Public Sub ConvertAssumedNames(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand
        Dim currentCount As Integer
        Dim drCnt As New OdbcDataAdapter
        Dim dr As OdbcDataReader
        Dim dt As New DataTable
        Dim logs As New List(Of Domain.ConversionLog)

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        currentCount = 0
        Dim SQL As String
        Dim ttlRecs As Integer = 0

        SQL = "SELECT * FROM " & assumedNamesTable

        cmdSrc.CommandText = SQL

        drCnt.SelectCommand = cmdSrc

        drCnt.Fill(dt)
        ttlRecs = dt.Rows.Count

        dr = cmdSrc.ExecuteReader

        ' ProcessAssumedNames compares each license number only with the previous row's, and this
        ' query sets no order. Rows of one license therefore end up on one document only when they
        ' are adjacent in the source.
        sLastDocNum = "-9999999999"
        While dr.Read()
            currentCount += 1  'This represents the current row being processed...
            ProcessAssumedNames(dr, conDest, currentCount, ttlRecs, "AssumedNames", logs)
        End While

        dr.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Sort order of the last party stored for the current assumed-name document.
    ''' </summary>
    Private iPartySort As Integer = 0

    ''' <summary>
    ''' Converts one assumed-name row. A license number that differs from the previous row's starts a
    ''' new document, with the business as its first party and its image; every row then adds its
    ''' owner as a further party of the current document. The license is remembered before its
    ''' document is stored, so when that fails the license's later rows are skipped rather than
    ''' attached to the previous document.
    ''' </summary>
    Public Sub ProcessAssumedNames(ByVal dr As OdbcDataReader, ByVal con As SqlConnection, ByVal currentCount As Integer, ByVal totalCount As Integer, ByVal typ As String, ByVal logs As List(Of Domain.ConversionLog))

        Dim validator As DocumentsValidator
        Dim docNumber As String = String.Empty
        Dim newDoc As Boolean
        Dim recDate As Date?
        Dim folder As String
        Dim srcRoot As String
        ' A fresh log template, for the current license number, for each field.
        Dim clog As Func(Of Domain.ConversionLog) = Function() New Domain.ConversionLog With {.DocNumber = docNumber, .ConversionSection = ConversionSections.AssumedNames.ToString}
        ' Reads a field and cleans it. The template lambda captures docNumber by reference, so
        ' entries made after the license is read carry its number, while the license field's own
        ' entries carry an empty number.
        Dim txt As Func(Of String, String) = Function(field) Cleaner.cleanText(GetDataField(dr, field), logs, clog())

        Try
            docNumber = txt(assumedNameLicNumberField)
            UpdateStatus("Converting assumed name " & docNumber, currentCount, totalCount, False)
            newDoc = (docNumber <> sLastDocNum)

            If newDoc Then
                sLastDocNum = docNumber
                iLastDocID = 0
                ' The image file name and the business name are kept in module fields for the life
                ' of the current document.
                sLastImageFile = txt(assumedNameImageFileField)
                ' A leading "A" or "The" is dropped from the business name, as the notes ask.
                sLastBusName = Regex.Replace(txt(assumedNamesBusNameField), "^(A|The)\s+", String.Empty, RegexOptions.IgnoreCase)

                validator = New DocumentsValidator
                validator.setDepartmentID(GetDepartmentID(con, "Assumed Names"))
                validator.setDocNumber(docNumber)
                recDate = Cleaner.cleanDate(GetDataField(dr, assumedNamesRecordDateField), logs, clog())
                ' A record date that fails to clean comes back as Nothing, and the configured
                ' default record date is used instead.
                validator.setRecordingDateTime(If(recDate, DateValue(defaultRecordDate)), True, logs, clog())
                validator.setInstrumentCode(con, assumedNameDocTypeCode, True, logs, clog())
                validator.setBook(txt(assumedNamesBookReelField))
                validator.setPage(txt(assumedNamesPageFrameField))
                ' Val gives 0 for a blank or non-numeric page count.
                validator.setPages(CInt(Val(txt(assumedNamesNumPagesField) & "")))

                If InsertDocRecord(con, validator.Validate(logs)) > 0 Then
                    iLastDocID = GetNewRecordID(con, "Documents")
                    ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(New Domain.ConversionKey With {.DocID = iLastDocID, .DocumentID = docNumber, .Department = "Assumed Names", .AttachmentID = sLastImageFile})
                    ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(validator.ValidateDocInstrument(iLastDocID))
                    InsertEventLogs(con, iLastDocID, docNumber, 1, 0)

                    ' The sort counter restarts for each document, so the business is party 1 and
                    ' the owners follow as 2, 3 and so on.
                    iPartySort = 0
                    StoreAssumedNameParty(con, sLastBusName, PartiesValidator.PartyType.Grantor, txt(assumedNamesBusStreetField), txt(assumedNamesBusCityField), txt(assumedNamesBusStateField), txt(assumedNamesBusZipField), logs, clog)
                End If
            End If

            ' This is skipped whenever the current license's document was not stored, because
            ' iLastDocID was reset to 0 before the store.
            If iLastDocID > 0 Then
                ' The owner's name parts are joined and runs of whitespace collapsed, so "John",
                ' "" and "Smith" give "John Smith". An all-blank name is dropped inside
                ' StoreAssumedNameParty.
                StoreAssumedNameParty(con, Trim(Regex.Replace(txt(assumedNamesOwnerFirstField) & " " & txt(assumedNamesOwnerMiddleField) & " " & txt(assumedNamesOwnerLastField), "\s+", " ")), _
                                      PartiesValidator.PartyType.Grantee, txt(assumedNamesOwnerStreetField), txt(assumedNamesOwnerCityField), txt(assumedNamesOwnerStateField), txt(assumedNamesOwnerZipField), logs, clog)

                ' The image is converted once, with the row that started the document.
                If newDoc AndAlso Not String.IsNullOrEmpty(sLastImageFile) Then
                    srcRoot = My.Forms.frmMain.txtSrcImages.Text
                    If Not srcRoot.EndsWith("\") Then srcRoot &= "\"
                    ' The network share prefix in the stored image path is replaced by the source
                    ' image root chosen on the form.
                    folder = GetDataField(dr, assumedNamesImagePathField).Replace("\\192.168.1.5\", srcRoot)
                    ' The ".tif" extension is removed without regard to case, so "AB123.TIF" is
                    ' passed as "AB123".
                    ProcessBDImages(con, iLastDocID, folder, Regex.Replace(sLastImageFile, "\.tif$", String.Empty, RegexOptions.IgnoreCase))
                End If
            End If

            ' Every pending entry is stamped with the current document's ID, which is 0 when the
            ' license's document failed to store.
            If logs.Any Then
                For Each log As Domain.ConversionLog In logs
                    log.DocID = iLastDocID
                Next
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            ' On failure the exception is logged under the current document ID and license number,
            ' and the pending entries are flushed so they do not attach to a later row.
            WriteConversionLog(iLastDocID, docNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred writing assumed name record", ConversionSections.AssumedNames.ToString, EventType.Exception.ToString)
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Stores a named party of the current assumed-name document, with the next sort order, and
    ''' its address. A zip code at the end of the city ("Houston 77001-9999") is taken out, as the
    ''' notes ask: the city becomes "Houston" and the zip "77001", in place of the zip column.
    ''' </summary>
    Private Sub StoreAssumedNameParty(ByVal con As SqlConnection, ByVal name As String, ByVal type As PartiesValidator.PartyType, ByVal street As String, ByVal city As String, ByVal state As String, ByVal zip As String, ByVal logs As List(Of Domain.ConversionLog), ByVal clog As Func(Of Domain.ConversionLog))

        Dim party As New PartiesValidator
        Dim address As New PartyAddressValidator
        ' The pattern takes the last five digits, with an optional four-digit extension, off the
        ' end of the city, along with any spaces or commas before them. A null city is turned into
        ' an empty string first so the match cannot fail on Nothing.
        Dim cityZip As Match = Regex.Match(city & "", "^(.*?)[\s,]*(\d{5})(-\d{4})?$")

        ' A blank name stores nothing and does not advance the sort order, so later parties keep
        ' consecutive numbers.
        If String.IsNullOrEmpty(name) Then Exit Sub
        iPartySort += 1
        party.setDocID(iLastDocID)
        party.setPartyName(name, True, logs, clog())
        party.setPartyType(type)
        party.setSortOrder(iPartySort)
        ConversionStorage.DataController.Parties.StoreParty(party.Validate())

        If cityZip.Success Then
            city = cityZip.Groups(1).Value
            zip = cityZip.Groups(2).Value
        End If
        ' The address is linked to the party just stored through GetNewRecordID for Parties, so it
        ' must follow StoreParty directly.
        address.setPartyID(GetNewRecordID(con, "Parties"))
        address.setAddress1(street)
        address.setCity(city)
        address.setState(state, True, logs, clog())
        address.setZip(zip)
        ' The address is validated against the current document's ID and license number, the
        ' number coming from a fresh log template.
        ConversionStorage.DataController.PartyAddresses.StorePartyAddress(address.Validate(iLastDocID, clog().DocNumber))

    End Sub


#End Region

End Module
