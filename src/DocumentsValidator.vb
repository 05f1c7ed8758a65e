' Collects one document's field values through setter calls, checks each against a length or date
' limit, and builds domain records from whatever the fields then hold. The overloads taking a
' logging flag, a log list and a template handle a bad value by truncating, substituting or
' skipping it and adding a ConversionLog entry copied from the template. When logging is off or
' either object is missing, the string and instrument setters throw instead, while the date
' setters skip or substitute silently. The setters write private fields that two builders read.
' Validate returns the Document or Nothing, and ValidateDocInstrument returns the instrument link
' for a document ID the caller supplies.
Imports System.Data.SqlClient

Public Class DocumentsValidator

    ''' <summary>
    ''' Stays empty until setDocNumber succeeds, and Validate builds nothing while it is empty or
    ''' Nothing.
    ''' </summary>
    Private sDocNumber As String = String.Empty
    Private iDeptID As Integer = 0
    Private sDocDate As String = String.Empty
    ''' <summary>
    ''' Nullable, so a document date that was never set or was rejected reaches Validate as Nothing
    ''' rather than as a default date.
    ''' </summary>
    Private dtDocDate As Nullable(Of DateTime) = Nothing
    Private sRecDate As String = String.Empty
    Private sRecTime As String = String.Empty
    Private sRecTimeSuffix As String = String.Empty
    ''' <summary>
    ''' Not Nullable: until setRecordingDateTime runs it holds DateTime's default value, which is
    ''' exactly what Validate tests for.
    ''' </summary>
    Private dtRecordDateTime As DateTime
    Private iCustID As Integer = 0
    Private iReceiptID As Integer = 0
    Private sReceivedFrom As String = String.Empty
    Private sReturnTo As String = String.Empty
    Private sReturnAdd1 As String = String.Empty
    Private sReturnAdd2 As String = String.Empty
    Private sReturnCity As String = String.Empty
    Private sReturnState As String = String.Empty
    Private sReturnZip As String = String.Empty
    Private dtDateReturned As Nullable(Of DateTime) = Nothing
    ''' <summary>
    ''' Starts at 0 rather than Nothing, so a document whose page count is never set is built with
    ''' Pages 0.
    ''' </summary>
    Private iPages As Nullable(Of Integer) = 0
    Private dPaid As Nullable(Of Decimal) = Nothing
    ''' <summary>
    ''' Accumulates text across calls, because setNotes appends rather than replaces.
    ''' </summary>
    Private sNotes As String = String.Empty
    Private dConsideration As Nullable(Of Decimal) = Nothing
    Private sUCCDesc As String = String.Empty
    Private sReleasedBy As String = String.Empty
    Private sFileNumber As String = String.Empty
    Private bExempt As Boolean = False
    Private bCharged As Boolean = False
    Private sTitleNumber As String = String.Empty
    ''' <summary>
    ''' Evaluated when the validator is constructed. Validate copies this construction time as
    ''' DateCreated and DateModified, and CreatorID and LastModID default to 1.
    ''' </summary>
    Private dtCreateDateTime As DateTime = DateTime.Now
    Private iCreatorID As Integer = 1
    Private dtLastModDateTime As DateTime = DateTime.Now
    Private iLastModID As Integer = 1
    Private dtValidatedDate As Nullable(Of DateTime) = Nothing
    Private eVendorID As Integer = 0
    Private NewDeptID As Integer = 0
    Private dtExpirationDate As Nullable(Of DateTime) = Nothing
    Private dMortgageAmount As Nullable(Of Decimal) = Nothing
    Private sBook As String = String.Empty
    Private sPage As String = String.Empty
    Private sVolCert As String = String.Empty
    Private sInstName As String = String.Empty
    Private sInstCode As String = String.Empty
    ''' <summary>
    ''' Instrument ID shared by setInstrumentName and setInstrumentCode, so whichever runs last
    ''' decides it. A value of 0 means no match was found or neither setter was called.
    ''' </summary>
    Private iInst As Integer = 0

    ''' <summary>
    ''' Members are declared without values, so each takes its position counted from zero: DocNumber
    ''' is 0 and MortgageAmount is 35.
    ''' </summary>
    Public Enum Field
        DocNumber
        DepartmentID
        DocumentDate
        RecordDateTime
        CustomerID
        ReceiptID
        ReceivedFrom
        ReturnTo
        ReturnAdd1
        ReturnAdd2
        ReturnCity
        ReturnState
        ReturnZip
        DateReturned
        Pages
        Paid
        Notes
        Consideration
        UCCDesc
        ReleasedBy
        FileNumber
        Exempt
        Charged
        TitleNumber
        CreateDate
        CreatorID
        LastModDateTime
        LastModID
        ValidatedDate
        PrintReturnLabel
        eRecorded
        eVendorID
        NewDeptID
        DocNumberPadded
        ExpirationDate
        MortgageAmount
    End Enum

    Public Sub setDocNumber(ByVal DocNum As String)
        ' Length is read before any check, so Nothing throws NullReferenceException. A
        ' 21-character number throws ArgumentOutOfRangeException and leaves the previous number in
        ' place.
        If DocNum.Length > 20 Then
            Throw New ArgumentOutOfRangeException("DocNumber", "Docnumber must be 20 characters or fewer")
        End If

        sDocNumber = DocNum
    End Sub

    Public Sub setDepartmentID(ByVal DepartmentID As Integer)

        ' Stored as given, with no range check, and copied to DeptID by Validate.
        iDeptID = DepartmentID
    End Sub

    Public Sub setDocumentDate(ByVal DocumentDate As DateTime)

        ' Delegates with logging off, so a date on or before 1/1/1753 is dropped with no log entry
        ' and no exception.
        setDocumentDate(DocumentDate, False, Nothing, Nothing)

    End Sub

    Public Sub setDocumentDate(ByVal DocumentDate As DateTime,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' The bound matches the earliest value that SQL Server's datetime type accepts. The test
        ' is strict, so midnight on 1/1/1753 is rejected while 1/2/1753 is kept.
        If DocumentDate > DateValue("1/1/1753") Then
            dtDocDate = DocumentDate
        Else
            ' A rejected date leaves dtDocDate unchanged, so it is Nothing if never set, or else
            ' the last accepted date. A Warning entry is added only when logging is on and both
            ' the list and the template are given.
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Warning,
                         .Comment = "Prehistoric Date Value",
                         .Exception = "Document Date value is before 1/1/1753, skipping this value",
                         .OriginalValue = DocumentDate,
                         .NewValue = ""
                         })
            End If

        End If
    End Sub

    Public Sub setRecordingDateTime(ByVal RecordingDate As DateTime)

        ' Delegates with logging off, so an early date is still replaced by 1/1/1800 but nothing
        ' is logged.
        setRecordingDateTime(RecordingDate, False, Nothing, Nothing)

    End Sub

    Public Sub setRecordingDateTime(ByVal RecordingDate As DateTime,
                                    ByVal logMessage As Boolean,
                                    ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                                    ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If RecordingDate > DateValue("1/1/1753") Then
            dtRecordDateTime = RecordingDate
        Else
            ' Unlike the document date, an early recording date is replaced rather than skipped,
            ' so the field leaves its default value and Validate's recording-date check passes.
            ' For example, 6/1/1700 becomes 1/1/1800.
            dtRecordDateTime = DateValue("1/1/1800")

            ' The substitution above happens whether or not an entry is logged.
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Warning,
                         .Comment = "Prehistoric Date Value",
                         .Exception = "Recording Date value is before 1/1/1753, setting RecordingDate to 1/1/1800",
                         .OriginalValue = RecordingDate,
                         .NewValue = ""
                         })
            End If

        End If


    End Sub

    Public Sub setCustomerID(ByVal CustomerID As Integer, ByVal value As String, con As SqlConnection, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))
        ' Stores the ID as given, with no range check.
        iCustID = CustomerID
    End Sub

    Public Sub setReceiptID(ByVal ReceiptID As Integer, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' Stores the ID as given, with no range check.
        iReceiptID = ReceiptID
    End Sub

    Public Sub setReceivedFrom(ByVal ReceivedFrom As String)

        ' Delegates with logging off, which makes the four-argument overload throw for any value
        ' over 50 characters instead of truncating it.
        setReceivedFrom(ReceivedFrom, False, Nothing, Nothing)

    End Sub

    Public Sub setReceivedFrom(ByVal ReceivedFrom As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' With logging on and both the list and the template given, a value over 50 characters is
        ' cut to its first 50. For example, a 64-character name keeps characters 1 to 50. The
        ' stored text is set before the entry is built, so NewValue shows what was kept. Otherwise
        ' the method throws and the previous value stays.
        If ReceivedFrom.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sReceivedFrom = ReceivedFrom.Substring(0, 50)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Received From value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = ReceivedFrom,
                         .NewValue = sReceivedFrom
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReceivedFrom", "ReceivedFrom must be 50 charaters or fewer")
            End If
        Else
            sReceivedFrom = ReceivedFrom
        End If

    End Sub

    Public Sub setReturnTo(ByVal ReturnTo As String)

        ' Strict form: throws for anything over 50 characters, the same limit to which the logging
        ' overload below truncates.
        If ReturnTo.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ReturnTo", "ReturnTo must be 50 characters or fewer")
        End If

        sReturnTo = ReturnTo


    End Sub

    Public Sub setReturnTo(ByVal ReturnTo As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same truncate-or-throw rule as setReceivedFrom, with the same 50-character limit.
        If ReturnTo.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sReturnTo = ReturnTo.Substring(0, 50)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return To value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = ReturnTo,
                         .NewValue = sReturnTo
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnTo", "ReturnTo must be 50 charaters or fewer")
            End If
        Else
            sReturnTo = ReturnTo
        End If

    End Sub

    Public Sub setReturnAdd1(ByVal returnAdd1 As String)

        ' Strict form of the 50-character limit. The logging overload below truncates instead.
        If returnAdd1.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ReturnAdd1", "ReturnAddress1 must be 50 characters or fewer")
        End If

        sReturnAdd1 = returnAdd1
    End Sub

    Public Sub setReturnAdd1(ByVal returnAdd1 As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Truncates and logs, or throws, exactly as setReceivedFrom does.
        If returnAdd1.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sReturnAdd1 = returnAdd1.Substring(0, 50)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return Address 1 value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = returnAdd1,
                         .NewValue = sReturnAdd1
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnAdd1", "ReturnAddress1 must be 50 charaters or fewer")
            End If
        Else
            sReturnAdd1 = returnAdd1
        End If

    End Sub

    Public Sub setReturnAdd2(ByVal ReturnAdd2 As String)

        ' Strict form of the 50-character limit. The logging overload below truncates instead.
        If ReturnAdd2.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ReturnAdd2", "ReturnAddress2 must be 50 characters or fewer")
        End If

        sReturnAdd2 = ReturnAdd2
    End Sub

    Public Sub setReturnAdd2(ByVal ReturnAdd2 As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Truncates and logs, or throws, exactly as setReceivedFrom does.
        If ReturnAdd2.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sReturnAdd2 = ReturnAdd2.Substring(0, 50)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return Address 2 value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = ReturnAdd2,
                         .NewValue = sReturnAdd2
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnAdd2", "ReturnAddress2 must be 50 charaters or fewer")
            End If
        Else
            sReturnAdd2 = ReturnAdd2
        End If

    End Sub

    Public Sub setReturnCity(ByVal ReturnCity As String)

        ' Strict form of the 50-character limit. The logging overload below truncates instead.
        If ReturnCity.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ReturnCity", "ReturnCity must be 50 charaters or fewer")
        End If

        sReturnCity = ReturnCity
    End Sub

    Public Sub setReturnCity(ByVal ReturnCity As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Truncates and logs, or throws, exactly as setReceivedFrom does.
        If ReturnCity.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sReturnCity = ReturnCity.Substring(0, 50)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return City value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = ReturnCity,
                         .NewValue = sReturnCity
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnCity", "ReturnCity must be 50 charaters or fewer")
            End If
        Else
            sReturnCity = ReturnCity
        End If

    End Sub

    Public Sub setReturnState(ByVal ReturnState As String)

        ' Only longer values fail, so an empty or one-character state such as "T" is stored as
        ' given.
        If ReturnState.Length > 2 Then
            Throw New ArgumentOutOfRangeException("ReturnState", "ReturnState must be 2 characters")
        End If


        sReturnState = ReturnState

    End Sub

    Public Sub setReturnState(ByVal ReturnState As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If ReturnState.Length > 2 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                ' Keeps the first two characters, so "TEX" becomes "TE".
                sReturnState = ReturnState.Substring(0, 2)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return State value is not 2 characters, truncating it to 2 characters.",
                         .OriginalValue = ReturnState,
                         .NewValue = sReturnState
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnState", "ReturnState must be 2 charaters")
            End If
        Else
            sReturnState = ReturnState
        End If


    End Sub

    Public Sub setReturnZip(ByVal ReturnZip As String)

        ' A value throws only when it is neither 5 nor 10 characters long. So an empty string
        ' fails, and so does the 9-character "12345-678".
        If ReturnZip.Length <> 5 And ReturnZip.Length <> 10 Then
            Throw New ArgumentOutOfRangeException("ReturnZip", "ReturnZip must be 5 or 10 characters")
        End If

        sReturnZip = ReturnZip
    End Sub

    Public Sub setReturnZip(ByVal ReturnZip As String,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Five characters is a plain ZIP code, and ten characters is ZIP+4 with its hyphen. With
        ' logging enabled, any other length is cut to at most its first five characters. For
        ' example, an 11-character value keeps only its first five, and a 4-digit one stays whole.
        If ReturnZip.Length <> 5 And ReturnZip.Length <> 10 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                ' Left is used rather than Substring because the value may be shorter than five
                ' characters, where Substring(0, 5) would throw.
                sReturnZip = Left(ReturnZip, 5)
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Return Zip value is not 5 or 10 characters, truncating it to 5 characters.",
                         .OriginalValue = ReturnZip,
                         .NewValue = sReturnZip
                         })
            Else
                Throw New ArgumentOutOfRangeException("ReturnZip", "ReturnZip must be 5 or 10 characters")
            End If
        Else
            sReturnZip = ReturnZip
        End If


    End Sub

    Public Sub setDateReturned(ByVal DateReturned As DateTime)
        ' Delegates with logging off, so an early date is dropped silently.
        setDateReturned(DateReturned, False, Nothing, Nothing)
    End Sub

    Public Sub setDateReturned(ByVal DateReturned As DateTime,
                               ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same strict 1/1/1753 bound as setDocumentDate. A rejected value leaves dtDateReturned as
        ' it was, which is Nothing if it was never set.
        If DateReturned > DateValue("1/1/1753") Then
            dtDateReturned = DateReturned
        Else
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Warning,
                         .Comment = "Prehistoric Date Value",
                         .Exception = "Date Returned value is before 1/1/1753, skipping this value",
                         .OriginalValue = DateReturned,
                         .NewValue = ""
                         })
            End If

        End If

    End Sub

    Public Sub setPages(ByVal Pages As Integer)

        ' The Integer widens into the Nullable field, so once this runs Pages is never Nothing. No
        ' range check is made, so negatives are stored too.
        iPages = Pages

    End Sub
    Public Sub setPaid(Paid As Decimal, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException

    End Sub

    Public Sub setNotes(ByVal Notes As String)

        ' The first non-empty note is stored as is, and each later one is appended on a new line,
        ' so "A" then "B" yields "A", a newline, then "B". An empty first call leaves the field
        ' empty, so the next note still starts it.
        If String.IsNullOrEmpty(sNotes) Then
            sNotes = Notes
        Else
            sNotes = sNotes & Environment.NewLine & Notes
        End If

    End Sub

    Public Sub setConsideration(ByVal Consideration As Decimal, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' A default (zero) amount means the consideration comes as text in value.
        If Consideration <> Nothing Then
            dConsideration = Consideration
        Else
            If Not String.IsNullOrEmpty(value) Then
                ' Only text that IsNumeric accepts is converted, through Val to Double and then
                ' CDec to Decimal, so "250.75" stores 250.75. Non-numeric text leaves
                ' dConsideration as it was.
                If IsNumeric(value) Then
                    dConsideration = CDec(Val(value & ""))
                End If
            End If
        End If

    End Sub

    Public Sub setUCCDesc(ByVal UCCDesc As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' Anything over 40 characters throws and keeps the previous description. This field has no
        ' truncating overload.
        If UCCDesc.Length > 40 Then
            Throw New ArgumentOutOfRangeException("UCCDesc", "UCCDesc must be 40 characters or fewer")
        End If

        sUCCDesc = UCCDesc
    End Sub

    Public Sub setReleasedBy(ByVal ReleasedBy As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' Anything over 20 characters throws and keeps the previous value. There is no truncating
        ' overload.
        If ReleasedBy.Length > 20 Then
            Throw New ArgumentOutOfRangeException("ReleasedBy", "ReleasedBy must be 20 characters or fewer")
        End If

        sReleasedBy = ReleasedBy
    End Sub

    Public Sub setFileNumber(ByVal FileNumber As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' Anything over 20 characters throws and keeps the previous value. There is no truncating
        ' overload.
        If FileNumber.Length > 20 Then
            Throw New ArgumentOutOfRangeException("FileNumber", "FileNumber must be 20 characters or fewer")
        End If

        sFileNumber = FileNumber
    End Sub

    Public Sub setExempt(ByVal Exempt As Boolean, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException

    End Sub

    Public Sub setCharged(ByVal Charged As Boolean, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))


        Throw New NotImplementedException

    End Sub

    Public Sub setTitleNumber(ByVal TitleNumber As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' Anything over 10 characters throws and keeps the previous value. There is no truncating
        ' overload.
        If TitleNumber.Length > 10 Then
            Throw New ArgumentOutOfRangeException("TitleNumber", "TitleNumber must be 10 characters or fewer")
        End If

        sTitleNumber = TitleNumber
    End Sub

    Public Sub setCreateDateTime(CreateDateTime As Nullable(Of DateTime), ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))
        Throw New NotImplementedException

    End Sub

    Public Sub setCreatorID(ByVal CreatorID As String, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        ' A numeric string such as "7" is converted through Val and CInt to 7. Until that happens,
        ' the creator stays at its default of 1.
        If IsNumeric(CreatorID) Then
            iCreatorID = CInt(Val(CreatorID & ""))
        Else
            Throw New NotImplementedException

        End If

    End Sub

    Public Sub setLastModDateTime(LastModDateTime As Nullable(Of DateTime), ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException
    End Sub

    Public Sub setLastModID(ByVal LastModID As Integer, value As String, ByVal con As SqlConnection, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException
    End Sub

    Public Sub setValidatedDate(ValidatedDate As Nullable(Of DateTime), ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException

    End Sub

    Public Sub setGetReturnLabel(GetReturnLabel As Boolean, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException
    End Sub

    Public Sub seteRecorded(eRecorded As Boolean, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))

        Throw New NotImplementedException


    End Sub

    Public Sub seteVendorID(eVendorID As Integer, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))
        Throw New NotImplementedException
    End Sub


    Public Sub setExpirationDate(ExpirationDate As Nullable(Of DateTime), ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))
        Throw New NotImplementedException
    End Sub

    Public Sub setMortgageAmount(MortgageAmount As Decimal, ByVal value As String, d As String, l As List(Of ConversionStorage.Domain.ConversionLog))
        Throw New NotImplementedException
    End Sub

    Public Sub setInstrumentName(ByVal con As SqlConnection, InstrumentName As String, ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        sInstName = InstrumentName
        ' A returned 0 is taken to mean no match. The name is stored before the lookup, so it is
        ' kept even when no ID is found.
        iInst = GlobalMethods.GetInstID(con, InstrumentName)

        If iInst = 0 Then
            ' With logging on, the ID stays 0 and ValidateDocInstrument will carry 0 as the
            ' instrument. Otherwise ArgumentException is thrown, after both fields have already
            ' been written.
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Warning,
                         .Comment = "Unknown Instrument",
                         .Exception = "The given instrument name could not be found in the instrument table.",
                         .OriginalValue = InstrumentName,
                         .NewValue = "Unknown (ID: 0)"
                         })
            Else
                Throw New ArgumentException("Unknown Instrument: The given instrument name could not be found in the instrument table.", "Instrument")
            End If
        End If
    End Sub

    Public Sub setInstrumentCode(ByVal con As SqlConnection, InstrumentCode As String, ByVal logMessage As Boolean,
                               ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                               ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        sInstCode = InstrumentCode
        ' Overwrites any ID set by setInstrumentName. The same rule follows, where 0 means
        ' unknown.
        iInst = GlobalMethods.GetInstIDByCode(con, InstrumentCode)

        If iInst = 0 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                logs.Add(New ConversionStorage.Domain.ConversionLog() With {
                         .DocNumber = logTemplate.DocNumber,
                         .ConversionSection = logTemplate.ConversionSection,
                         .Type = LogType.Warning,
                         .Comment = "Unknown Instrument",
                         .Exception = "The given instrument code could not be found in the instrument table.",
                         .OriginalValue = InstrumentCode,
                         .NewValue = "Unknown (ID: 0)"
                         })
            Else
                Throw New ArgumentException("Unknown Instrument: The given instrument code could not be found in the instrument table.", "Instrument")
            End If
        End If
    End Sub
    Public Sub setBook(ByVal Book As String)

        ' Anything over 30 characters throws and keeps the previous book. Nothing throws
        ' NullReferenceException when Length is read.
        If Book.Length > 30 Then
            Throw New ArgumentOutOfRangeException("Book", "Book must be 30 characters or fewer")
        End If

        sBook = Book
    End Sub

    Public Sub setPage(ByVal Page As String)

        ' Anything over 10 characters throws and keeps the previous page.
        If Page.Length > 10 Then
            Throw New ArgumentOutOfRangeException("Page", "Page must be 10 charaters or fewer")
        End If

        sPage = Page
    End Sub

    Public Sub setVolume(ByVal Vol As String)

        ' Anything over 10 characters throws. The value is stored in the field that
        ' ValidateDocInstrument copies as VolCert.
        If Vol.Length > 10 Then
            Throw New ArgumentOutOfRangeException("Volume", "Volume must be 10 characters or fewer")
        End If

        sVolCert = Vol
    End Sub

    Public Function Validate(ByVal l As List(Of ConversionStorage.Domain.ConversionLog)) As ConversionStorage.Domain.Document
        ' A document without a number, or whose recording date was never set (still
        ' Date.MinValue), is not built. The caller gets Nothing and must check for it.
        ' Only the fields listed below are copied. The instrument, book, page and volume are built
        ' separately by ValidateDocInstrument.
        If Not String.IsNullOrEmpty(sDocNumber) AndAlso dtRecordDateTime <> Nothing Then

            Dim dReturn As ConversionStorage.Domain.Document

            ' Each property takes its field's value as last set. A setter that threw or skipped
            ' leaves its field at the previous value or the declared default, such as an empty
            ' ReturnZip or Pages 0.
            dReturn = New ConversionStorage.Domain.Document With {
                .DocNum = sDocNumber,
                .DocDate = dtDocDate,
                .RecDateTime = dtRecordDateTime,
                .DeptID = iDeptID,
                .CustID = iCustID,
                .ReceivedFrom = sReceivedFrom,
                .ReturnTo = sReturnTo,
                .ReturnAddress1 = sReturnAdd1,
                .ReturnAddress2 = sReturnAdd2,
                .ReturnCity = sReturnCity,
                .ReturnState = sReturnState,
                .ReturnZip = sReturnZip,
                .DateReturned = dtDateReturned,
                .Pages = iPages,
                .Notes = sNotes,
                .Consideration = dConsideration,
                .UCCDesc = sUCCDesc,
                .ReleasedBy = sReleasedBy,
                .FileNumber = sFileNumber,
                .TitleNumber = sTitleNumber,
                .DateCreated = dtCreateDateTime,
                .CreatorID = iCreatorID,
                .DateModified = dtLastModDateTime,
                .LastModID = iLastModID}

            Return dReturn
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Builds the link unconditionally from the caller's document ID and the instrument, book, page
    ''' and volume fields. Nothing is checked here, so an unset instrument yields InstrumentId 0 and
    ''' empty strings.
    ''' </summary>
    Public Function ValidateDocInstrument(ByVal d As Integer) As ConversionStorage.Domain.DocumentInstrument

        Dim dReturn As New ConversionStorage.Domain.DocumentInstrument With {
            .DocumentId = d,
            .InstrumentId = iInst,
            .Book = sBook,
            .Page = sPage,
            .VolCert = sVolCert}

        Return dReturn
    End Function
End Class
