' Collects the fields of a birth or death record through setter calls, checking name lengths and
' encrypting the social security number as each value arrives, then Validate copies everything
' into a new BirthAndDeath object. Setters may be called in any order and any number of times; the
' last value set wins, and fields never set keep their initial empty or Nothing values.
Option Strict On
Imports ConversionStorage.Domain

Public Class BirthAndDeathValidator

    ''' <summary>
    ''' Zero until setDocID is called; Validate passes it through unchanged.
    ''' </summary>
    Private iDocID As Int32 = 0
    Private motherName As String = String.Empty
    Private fatherName As String = String.Empty
    Private gender As String = String.Empty
    Private socSecNum As String = String.Empty
    ''' <summary>
    ''' Both dates are nullable, so an unknown date stays Nothing in the result.
    ''' </summary>
    Private birthDate As Nullable(Of DateTime) = Nothing
    Private deathDate As Nullable(Of DateTime) = Nothing
    Private cityOfBirth As String = String.Empty
    Private countyOfBirth As String = String.Empty
    Private recordType As String = String.Empty
    Private firstName As String = String.Empty
    Private middleName As String = String.Empty
    Private lastName As String = String.Empty
    Private deathPlace As String = String.Empty
    Private cemetary As String = String.Empty
    Private plot As String = String.Empty
    Private informant As String = String.Empty
    Public Sub New()

    End Sub
    Public Sub setDocID(ByVal doc As Int32)
        iDocID = doc
    End Sub
    Public Sub setMotherName(ByVal nm As String)
        ' A 101-character name throws and leaves the previous name in place; nm must not be
        ' Nothing, since its Length is read.
        If nm.Length > 100 Then
            Throw New ArgumentOutOfRangeException("MotherName", "MotherName must be 100 characters or fewer")
        End If
        motherName = nm
    End Sub
    Public Sub setFatherName(ByVal nm As String)
        If nm.Length > 100 Then
            Throw New ArgumentOutOfRangeException("FatherNamer", "FatherName must be 100 characters or fewer")
        End If
        fatherName = nm
    End Sub
    Public Sub setGender(ByVal sx As String)
        gender = sx
    End Sub
    Public Sub setSSN(ByVal ssn As String)
        Dim sec As New DocuProSecUtil.Security
        ' A Nothing or empty SSN is ignored, so any earlier encrypted value stays; only the
        ' encrypted form is ever stored.
        If Not String.IsNullOrEmpty(ssn) Then
            socSecNum = sec.Encrypt(ssn, "ENCRYPTION_KEY_PLACEHOLDER")
        End If
    End Sub
    Public Sub setBirthDate(ByVal dt As Nullable(Of DateTime))
        birthDate = dt
    End Sub
    Public Sub setDeathDate(ByVal dt As Nullable(Of DateTime))
        deathDate = dt
    End Sub
    Public Sub setCity(ByVal cty As String)
        cityOfBirth = cty
    End Sub
    Public Sub setCounty(ByVal cnty As String)
        countyOfBirth = cnty
    End Sub
    Public Sub setRecordType(ByVal typ As String)
        recordType = typ
    End Sub
    Public Sub setFirstName(ByVal fn As String)
        firstName = fn
    End Sub
    Public Sub setMiddleName(ByVal mn As String)
        middleName = mn
    End Sub
    Public Sub setLastName(ByVal ln As String)
        lastName = ln
    End Sub

    ''' <summary>
    ''' Length limits were already enforced by the setters; this only copies the current fields into
    ''' a fresh BirthAndDeath, so each call returns a separate object reflecting the state at that
    ''' moment.
    ''' </summary>
    Public Function Validate() As BirthAndDeath
        Dim retvalue As New BirthAndDeath
        retvalue.DocID = iDocID
        retvalue.Mother = motherName
        retvalue.Father = fatherName
        retvalue.Gender = gender
        retvalue.SSN = socSecNum
        retvalue.BirthDate = birthDate
        retvalue.DeathDate = deathDate
        retvalue.City = cityOfBirth
        retvalue.County = countyOfBirth
        retvalue.RecordType = recordType
        retvalue.FirstName = firstName
        retvalue.MiddleName = middleName
        retvalue.LastName = lastName
        retvalue.PlaceOfDeath = deathPlace
        retvalue.Cemetery = cemetary
        retvalue.Plot = plot
        retvalue.Informant = informant
        Return retvalue
    End Function
End Class
