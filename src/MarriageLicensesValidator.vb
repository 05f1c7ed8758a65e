' Fills the private fields one setter at a time and turns them into a MarriageLicense in Validate,
' so each setter call must come before Validate for its value to be included. Most setters either
' store the value or throw on length. setResidenceState is the only one that queries the database,
' through GlobalMethods.GetStateID on the given connection, which must therefore be open. Dates
' and document IDs are stored exactly as given, with no range checks. Validate throws when the
' license number is missing.
Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Collects one marriage license field by field and builds the MarriageLicense in Validate. Text
''' setters enforce column lengths and throw when a value is too long; the residence state is
''' resolved to a state id. Only the license number is required.
''' </summary>
Public Class MarriageLicensesValidator

    Private LicenseNumber As String = String.Empty
    Private DocID As Integer = 0
    Private RecordedDocID As Integer = 0
    ''' <summary>
    ''' The dates are nullable, so a date that is never set goes into the record as Nothing. Unlike
    ''' Cleaner.cleanDate, these setters do not reject dates before 1/1/1753, so any date passed in
    ''' is kept.
    ''' </summary>
    Private ApplicationDate As DateTime? = Nothing
    Private IssueDate As DateTime? = Nothing
    Private RecordedDate As DateTime? = Nothing
    Private MarriageDate As DateTime? = Nothing
    Private IssuedBy As String = String.Empty
    Private IssuedByCounty As String = String.Empty
    Private ResidenceStreet As String = String.Empty
    Private ResidenceCity As String = String.Empty
    ''' <summary>
    ''' Holds a state id looked up from the text, not the text itself. 0 means no state was given or
    ''' none matched.
    ''' </summary>
    Private ResidenceState As Integer = 0
    Private ResidenceZip As String = String.Empty

    Public Sub setLicenseNumber(ByVal sLicenseNumber As String)

        ' Nothing passes this check and is stored, but Validate rejects it later, so the length
        ' limit is the only rule enforced at set time. For example, a 21-character number throws
        ' here.
        If sLicenseNumber Is Nothing Then
            LicenseNumber = sLicenseNumber
        ElseIf sLicenseNumber.Length > 20 Then
            Throw New ArgumentOutOfRangeException("LicenseNumber", "The LicenseNumber has to be 20 characters or less")
        Else
            LicenseNumber = sLicenseNumber
        End If

    End Sub

    Public Sub setApplicationDate(ByVal dApplicationDate As DateTime?)
        ApplicationDate = dApplicationDate
    End Sub

    Public Sub setIssueDate(ByVal dIssueDate As DateTime?)
        IssueDate = dIssueDate
    End Sub

    Public Sub setRecordedDate(ByVal dRecordedDate As DateTime?)
        RecordedDate = dRecordedDate
    End Sub

    ''' <summary>
    ''' There is no range check here, so 0 or a negative ID is stored and goes into the record
    ''' unchanged.
    ''' </summary>
    Public Sub setDocID(ByVal iDocID As Integer)
        DocID = iDocID
    End Sub

    ''' <summary>
    ''' RecordedDocID is unchecked in the same way as DocID.
    ''' </summary>
    Public Sub setRecordedDocID(ByVal iRecordedDocID As Integer)
        RecordedDocID = iRecordedDocID
    End Sub

    Public Sub setMarriageDate(ByVal dMarriageDate As DateTime?)
        MarriageDate = dMarriageDate
    End Sub

    ''' <summary>
    ''' Stores the name as given. The connection is part of the call but no lookup is made with it.
    ''' </summary>
    Public Sub setIssuedBy(ByVal sIssuedBy As String, ByVal con As SqlConnection)

        If sIssuedBy Is Nothing Then
            IssuedBy = sIssuedBy
        ElseIf sIssuedBy.Length > 50 Then
            Throw New ArgumentOutOfRangeException("IssuedBy", "The IssuedBy has to be 50 characters or less")
        Else
            IssuedBy = sIssuedBy
        End If

    End Sub

    Public Sub setIssuedByCounty(ByVal sIssuedByCounty As String)

        If sIssuedByCounty Is Nothing Then
            IssuedByCounty = sIssuedByCounty
        ElseIf sIssuedByCounty.Length > 50 Then
            Throw New ArgumentOutOfRangeException("IssuedByCounty", "The IssuedByCounty has to be 50 characters or less")
        Else
            IssuedByCounty = sIssuedByCounty
        End If

    End Sub

    Public Sub setResidenceStreet(ByVal sResidenceStreet As String)

        If sResidenceStreet Is Nothing Then
            ResidenceStreet = sResidenceStreet
        ElseIf sResidenceStreet.Length > 150 Then
            Throw New ArgumentOutOfRangeException("ResidenceStreet", "The ResidenceStreet has to be 150 characters or less")
        Else
            ResidenceStreet = sResidenceStreet
        End If

    End Sub

    Public Sub setResidenceCity(ByVal sResidenceCity As String)

        If sResidenceCity Is Nothing Then
            ResidenceCity = sResidenceCity
        ElseIf sResidenceCity.Length > 150 Then
            Throw New ArgumentOutOfRangeException("ResidenceCity", "The ResidenceCity has to be 150 characters or less")
        Else
            ResidenceCity = sResidenceCity
        End If

    End Sub

    Public Sub setResidenceState(ByVal sState As String, ByVal con As SqlConnection)
        If sState Is Nothing Then
            ' Nothing & "" gives the empty string and Val of that is 0, so a missing state is
            ' stored as 0 without touching the database.
            ResidenceState = Val(sState & "")
        Else
            ' GetStateID matches either the two-letter code or the full name, ignoring case, so
            ' "tx" and "TX" find the same code. A value with no match gives 0 rather than an
            ' exception.
            ResidenceState = GlobalMethods.GetStateID(con, sState)
        End If

    End Sub

    Public Sub setResidenceZip(ByVal sResidenceZip As String)

        If sResidenceZip Is Nothing Then
            ResidenceZip = sResidenceZip
        ElseIf sResidenceZip.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ResidenceZip", "The ResidenceZip has to be 50 characters or less")
        Else
            ResidenceZip = sResidenceZip
        End If

    End Sub

    ''' <summary>
    ''' Only LicenseNumber is required. Every field that was never set goes into the record with its
    ''' declared default.
    ''' </summary>
    Public Function Validate() As MarriageLicense
        ' IsNullOrEmpty also catches a number that was never set, because the field starts as
        ' String.Empty, as well as one explicitly set to the empty string.
        If String.IsNullOrEmpty(LicenseNumber) Then
            Throw New NullReferenceException("The LicenseNumber cannot be null")
        Else
            Dim m As New MarriageLicense() With {
                .LicenseNumber = LicenseNumber,
                .DocID = DocID,
                .RecordedDocID = RecordedDocID,
                .ApplicationDate = ApplicationDate,
                .IssueDate = IssueDate,
                .RecordedDate = RecordedDate,
                .MarriageDate = MarriageDate,
                .IssuedBy = IssuedBy,
                .IssuedByCounty = IssuedByCounty,
                .ResidenceStreet = ResidenceStreet,
                .ResidenceCity = ResidenceCity,
                .ResidenceState = ResidenceState,
                .ResidenceZip = ResidenceZip
                }
            Return m

        End If
    End Function

End Class
