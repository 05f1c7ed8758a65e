Imports System.Data.SqlClient
Imports System.IO
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

''' <summary>
''' Helpers shared by the conversion sections: reading source fields, writing conversion logs,
''' showing progress on frmMain, and looking up or adding rows in the destination database.
''' Lookups that find nothing return 0 or String.Empty.
''' </summary>
Module GlobalMethods

    ''' <summary>
    ''' The conversion sections, used (by name) as the ConversionSection of log entries.
    ''' </summary>
    Public Enum ConversionSections
        Subdivisions
        Instruments
        Customers
        Documents
        Legals
        BirthAndDeath
        Marriage
        Images
        AssumedNames
    End Enum

    ''' <summary>
    ''' Kinds of event written to the conversion log, used by name as the log's Type.
    ''' </summary>
    Public Enum EventType
        Exception
        Truncation
    End Enum

    Public Enum CopyOrMoveImage
        CopyOverwrite
        CopySkip
        Move
    End Enum

    ''' <summary>
    ''' Returns the trimmed text of the named column of the current row. A DBNull value or an empty
    ''' field name gives String.Empty; a name the row does not have throws.
    ''' </summary>
    Public Function GetDataField(ByVal dr As IDataRecord, ByVal field As String) As String
        If String.IsNullOrEmpty(field) Then Return String.Empty

        Dim value As Object = dr(field)
        If IsDBNull(value) Then Return String.Empty

        Return Trim(value.ToString)
    End Function

    ''' <summary>
    ''' Stores one conversion log entry built from the arguments.
    ''' </summary>
    Public Sub WriteConversionLog(ByVal docID As Integer, ByVal docNumber As String, ByVal originalValue As String, ByVal newValue As String,
                                  ByVal exception As String, ByVal innerException As String, ByVal comment As String,
                                  ByVal section As String, ByVal type As String)
        Dim logs As New List(Of ConversionLog)

        logs.Add(New ConversionLog() With {
                 .DocID = docID,
                 .DocNumber = docNumber,
                 .OriginalValue = originalValue,
                 .NewValue = newValue,
                 .Exception = exception,
                 .InnerException = innerException,
                 .Comment = comment,
                 .ConversionSection = section,
                 .Type = type})

        ConversionLogProvider.StoreConversionLogs(logs)
    End Sub

    ''' <summary>
    ''' Shows the message on frmMain and, when total is above 0, the progress current of total.
    ''' The form is repainted before this returns. flag is not used.
    ''' </summary>
    Public Sub UpdateStatus(ByVal message As String, ByVal current As Integer, ByVal total As Integer, ByVal flag As Boolean)
        My.Forms.frmMain.lblStatus.Text = message
        If total > 0 Then
            My.Forms.frmMain.pbProgress.Maximum = total
            My.Forms.frmMain.pbProgress.Value = current
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the message on frmMain without touching the progress bar. flag is not used.
    ''' </summary>
    Public Sub UpdateStatus(ByVal message As String, ByVal flag As Boolean)
        My.Forms.frmMain.lblStatus.Text = message
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The last identity value created in the table, on any connection (0 when none). The table
    ''' name comes from the program, never from source data.
    ''' </summary>
    Public Function GetNewRecordID(ByVal con As SqlConnection, ByVal table As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT IDENT_CURRENT('" & table & "')") & ""))
    End Function

    Public Function GetDepartmentID(ByVal con As SqlConnection, ByVal name As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT DepartmentID FROM Departments WHERE UPPER(Name) = UPPER(@p0)", name) & ""))
    End Function

    Public Function GetDeptName(ByVal con As SqlConnection, ByVal id As Integer) As String
        Return execScalar(con, "SELECT Name FROM Departments WHERE DepartmentID = @p0", id) & ""
    End Function

    Public Function GetInstID(ByVal con As SqlConnection, ByVal name As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT InstrumentID FROM Instruments WHERE UPPER(Name) = UPPER(@p0)", name) & ""))
    End Function

    Public Function GetInstIDByCode(ByVal con As SqlConnection, ByVal code As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT InstrumentID FROM Instruments WHERE UPPER(Code) = UPPER(@p0)", code) & ""))
    End Function

    ''' <summary>
    ''' The state id for a state name or its two-letter code.
    ''' </summary>
    Public Function GetStateID(ByVal con As SqlConnection, ByVal state As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT StateID FROM States WHERE UPPER(Code) = UPPER(@p0) OR UPPER(Name) = UPPER(@p0)", state) & ""))
    End Function

    ''' <summary>
    ''' The DocID that the Documents section recorded for this document number and attachment
    ''' (the export's publicid; empty for the vital-records sections).
    ''' </summary>
    Public Function GetKeyId(ByVal con As SqlConnection, ByVal documentNumber As String, ByVal attachmentID As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT DocID FROM ConversionKeys WHERE DocumentID = @p0 AND AttachmentID = @p1", documentNumber, attachmentID) & ""))
    End Function

    Public Function GetDocID(ByVal con As SqlConnection, ByVal book As String, ByVal page As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT DocID FROM DocumentInstruments WHERE Book = @p0 AND Page = @p1", book, page) & ""))
    End Function

    ''' <summary>
    ''' The highest LegalSort among the document's legals, 0 when it has none.
    ''' </summary>
    Public Function getLegalSort(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return CInt(Val(execScalar(con, "SELECT MAX(LegalSort) FROM Legals WHERE DocID = @p0", docID) & ""))
    End Function

    ''' <summary>
    ''' The document's recording date and time; Nothing (Date.MinValue) for an unknown document.
    ''' </summary>
    Public Function GetRecordDate(ByVal con As SqlConnection, ByVal docID As Integer) As Date
        Dim value As Object = execScalar(con, "SELECT RecordDateTime FROM Documents WHERE DocID = @p0", docID)
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return CDate(value)
    End Function

    ''' <summary>
    ''' The number of image pages the document already has; new pages are numbered after them.
    ''' </summary>
    Public Function GetDocPages(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return CInt(Val(execScalar(con, "SELECT COUNT(*) FROM Images WHERE DocID = @p0", docID) & ""))
    End Function

    Public Function GetReceiptCount(ByVal con As SqlConnection) As Integer
        Return CInt(Val(execScalar(con, "SELECT COUNT(*) FROM Receipts") & ""))
    End Function

    ''' <summary>
    ''' A top-level historical index folder (one with no parent) by name.
    ''' </summary>
    Public Function GetHistoricalFolderID(ByVal con As SqlConnection, ByVal name As String) As Integer
        Return CInt(Val(execScalar(con, "SELECT HistoricalIndexListingID FROM HistoricalIndexListings WHERE UPPER(Name) = UPPER(@p0) AND (ParentID IS NULL OR ParentID = 0)", name) & ""))
    End Function

    ''' <summary>
    ''' A historical index folder by name under the given parent folder.
    ''' </summary>
    Public Function GetHistoricalFolderID(ByVal con As SqlConnection, ByVal name As String, ByVal parentID As Integer) As Integer
        Return CInt(Val(execScalar(con, "SELECT HistoricalIndexListingID FROM HistoricalIndexListings WHERE UPPER(Name) = UPPER(@p0) AND ParentID = @p1", name, parentID) & ""))
    End Function

    ''' <summary>
    ''' Records the document's event, dated at the document's recording date and time.
    ''' </summary>
    Public Sub InsertEventLogs(ByVal con As SqlConnection, ByVal docID As Integer, ByVal text As String, ByVal eventType As Integer, ByVal user As Integer)
        Dim eventDate As Date = GetRecordDate(con, docID)

        execScalar(con, "INSERT INTO EventLogs (DocID, EventType, UserID, Description, EventDate) VALUES (@p0, @p1, @p2, @p3, @p4)",
                   docID, eventType, user, text, eventDate)
    End Sub

    Public Sub InsertFees(ByVal con As SqlConnection, ByVal receiptID As Integer, ByVal docID As Integer, ByVal feeType As Integer, ByVal amount As Decimal)
        execScalar(con, "INSERT INTO Fees (ReceiptID, DocID, FeeType, Amount) VALUES (@p0, @p1, @p2, @p3)",
                   receiptID, docID, feeType, amount)
    End Sub

    ''' <summary>
    ''' Copies (replacing or keeping an existing destination file) or moves (replacing it) one image
    ''' file.
    ''' </summary>
    Public Sub CopyOrMoveFile(ByVal source As String, ByVal destination As String, ByVal mode As CopyOrMoveImage)
        Select Case mode
            Case CopyOrMoveImage.CopyOverwrite
                File.Copy(source, destination, True)
            Case CopyOrMoveImage.CopySkip
                If Not File.Exists(destination) Then File.Copy(source, destination)
            Case CopyOrMoveImage.Move
                If File.Exists(destination) Then File.Delete(destination)
                File.Move(source, destination)
        End Select
    End Sub

    ''' <summary>
    ''' Turns the birth export's eight-digit yyyyMMdd dates (19650314) into yyyy-MM-dd
    ''' (1965-03-14) for Cleaner.cleanDate. Any other text, such as 3/14/1965, is returned as is.
    ''' </summary>
    Public Function FormatDateString(ByVal text As String) As String
        If text IsNot Nothing AndAlso text.Length = 8 AndAlso text.All(AddressOf Char.IsDigit) Then
            Return text.Substring(0, 4) & "-" & text.Substring(4, 2) & "-" & text.Substring(6, 2)
        End If
        Return text
    End Function

    ''' <summary>
    ''' Runs one statement on con with the values as parameters @p0, @p1, ... (Nothing goes in as
    ''' NULL) and returns the first column of the first row, or Nothing.
    ''' </summary>
    Private Function execScalar(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd As New SqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i.ToString, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
