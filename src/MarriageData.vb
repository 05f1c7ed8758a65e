' Collects one marriage-license party's values, and separately one party parent's values, through
' individual setter calls, and checks each value against a length or non-zero rule as it arrives.
' Each validator keeps its own state in private fields that start at empty strings, zero or the
' shown defaults, and the setters overwrite those fields in any order. Validate then copies
' whatever is stored into a new MarriageParty or MarriagePartyParent. The license or party ID must
' be set to a non-zero value first, because Validate throws otherwise. The setters that take a
' SqlConnection turn text into a number through GlobalMethods.GetStateID, so that connection must
' be usable when they are called.
Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Gathers a marriage party's details. Most oversized strings raise ArgumentOutOfRangeException
''' naming the field. The phone, email, birth city and birth county setters are the exceptions: they
''' blank or discard oversized input instead of throwing.
''' </summary>
Public Class MarriagePartiesValidator
    Private LicenseID As Integer = 0
    Private Type As Integer = 0
    Private FirstName As String = ""
    Private MiddleName As String = ""
    Private LastName As String = ""
    Private MaidenName As String = ""
    ''' <summary>
    ''' Holds the value produced by setSSN's encryption step, and Validate passes it on as SSN.
    ''' </summary>
    Private socsecnum As String = ""
    Private Street As String = ""
    Private City As String = ""
    ''' <summary>
    ''' Numeric state ID. It is set to 0 when setState receives Nothing; otherwise it holds whatever
    ''' GetStateID returned.
    ''' </summary>
    Private State As Integer = 0
    Private Zip As String = ""
    ''' <summary>
    ''' POB is filled only by the two-argument setPOB overload and POBText only by the one-argument
    ''' overload, so the two fields are set independently of each other.
    ''' </summary>
    Private POB As Integer = 0
    Private POBText As String = String.Empty
    ''' <summary>
    ''' Nullable, so Validate hands on Nothing when setDOB was never called rather than the default
    ''' Date.
    ''' </summary>
    Private DOB As DateTime? = Nothing
    Private DateEnded As DateTime? = Nothing
    Private Education As Integer = 0
    Private ProofTypeID As Integer = 0
    Private College As Integer = 0
    Private Birthplace As String = ""
    Private CourtType As String = ""
    Private EndReasonID As Integer = 0
    Private PrevMarriageLocation As String = ""
    Private ProofDescription As String = ""
    Private BirthName As String = ""
    Private ResidenceCounty As String = ""
    Private RaceID As Integer = 0
    ''' <summary>
    ''' Starts at 1, so a count that is never set reaches Validate as 1.
    ''' </summary>
    Private MarriageCount As Integer = 1
    Private AltFirstName As String = ""
    Private AltMiddleName As String = ""
    Private AltLastName As String = ""
    ''' <summary>
    ''' Starts as True and feeds both AltInCityLimits and InCityLimits in Validate.
    ''' </summary>
    Private AltInCityLimits As Boolean = True
    Private altCounty As String = String.Empty
    Private altCity As String = String.Empty
    Private altStreet As String = String.Empty
    Private altState As Integer = 0
    Private altZip As String = String.Empty
    Private prevFirstName As String = String.Empty
    Private prevMiddleName As String = String.Empty
    Private prevLastName As String = String.Empty
    Private birthCity As String = String.Empty
    Private birthCounty As String = String.Empty
    Private phoneNumber As String = String.Empty
    Private emailAddress As String = String.Empty
    Private divorcedLast30 As Boolean = False
    Private delinquentSupport As Boolean = False
    Private relatedToApplicant As Boolean = False
    Private proofAge As Integer = 0
    Private Gender As Integer = 0
    Private Classification As Integer = 0
    Private previousPartner As String = String.Empty
    Private isFirstMarriage As Boolean = True
    Private eitherMarried As Boolean = False
    Private HasFelonyConviction As Boolean = False
    Private FelonyLocation As String = ""
    Private ApproximateEndDate As String = ""
    Private Suffix As String = ""

    ''' <summary>
    ''' In Visual Basic an Integer compared with Nothing is compared with 0. A license ID of 0
    ''' therefore raises ArgumentNullException, while negative IDs are accepted.
    ''' </summary>
    Public Sub setLicenseID(ByVal iLicenseID As Integer)
        If iLicenseID = Nothing Then
            Throw New ArgumentNullException()
        Else
            LicenseID = iLicenseID
        End If
    End Sub


    ''' <summary>
    '''     1 - Groom
    '''     2- Bride
    ''' </summary>
    ''' <param name="iType">Integer</param>
    Public Sub setType(ByVal iType As Integer)
        ' Only 0 is rejected here. Values outside the documented codes, such as 3 or -1, are
        ' stored unchanged. Validate copies Type into both Type and Gender of the result.
        If iType = Nothing Then
            Throw New ArgumentNullException
        Else
            Type = iType
        End If
    End Sub
    ''' <summary>
    ''' Nothing is stored as given and replaces the empty-string default, so the result can carry a
    ''' Nothing FirstName. An empty string passes. Exactly 250 characters is accepted and 251
    ''' throws. The other string setters in both classes follow this same pattern with their own
    ''' limits.
    ''' </summary>
    Public Sub setFirstName(ByVal sFirstName As String)

        If sFirstName Is Nothing Then
            FirstName = sFirstName
        ElseIf sFirstName.Length > 250 Then
            Throw New ArgumentOutOfRangeException("FirstName", "The FirstName has to be 250 characters or less")
        Else
            FirstName = sFirstName
        End If

    End Sub

    ''' <summary>
    ''' Middle names are capped at 150 characters, lower than the 250 allowed for first and last
    ''' names.
    ''' </summary>
    Public Sub setMiddleName(ByVal sMiddleName As String)

        If sMiddleName Is Nothing Then
            MiddleName = sMiddleName
        ElseIf sMiddleName.Length > 150 Then
            Throw New ArgumentOutOfRangeException("MiddleName", "The MiddleName has to be 150 characters or less")
        Else
            MiddleName = sMiddleName
        End If

    End Sub

    Public Sub setLastName(ByVal sLastName As String)

        If sLastName Is Nothing Then
            LastName = sLastName
        ElseIf sLastName.Length > 250 Then
            Throw New ArgumentOutOfRangeException("LastName", "The LastName has to be 250 characters or less")
        Else
            LastName = sLastName
        End If

    End Sub

    Public Sub setMaidenName(ByVal sMaidenName As String)

        If sMaidenName Is Nothing Then
            MaidenName = sMaidenName
        ElseIf sMaidenName.Length > 250 Then
            Throw New ArgumentOutOfRangeException("MaidenName", "The MaidenName has to be 250 characters or less")
        Else
            MaidenName = sMaidenName
        End If
    End Sub

    ''' <summary>
    ''' Nothing or an empty string leaves the previously stored value untouched rather than clearing
    ''' it, so a later empty call keeps an earlier encrypted number. Non-empty input is encrypted by
    ''' DocuProSecUtil.Security before storage, and no length limit is applied.
    ''' </summary>
    Public Sub setSSN(ByVal SSN As String)
        Dim sec As New DocuProSecUtil.Security()
        If Not String.IsNullOrEmpty(SSN) Then
            socsecnum = sec.Encrypt(SSN, "ENCRYPTION_KEY_PLACEHOLDER")
        End If
    End Sub
    Public Sub setStreet(ByVal sStreet As String)

        If sStreet Is Nothing Then
            Street = sStreet
        ElseIf sStreet.Length > 150 Then
            Throw New ArgumentOutOfRangeException("Street", "The Street has to be 150 characters or less")
        Else
            Street = sStreet
        End If
    End Sub

    Public Sub setCity(ByVal sCity As String)

        If sCity Is Nothing Then
            City = sCity
        ElseIf sCity.Length > 150 Then
            Throw New ArgumentOutOfRangeException("City", "The City has to be 150 characters or less")
        Else
            City = sCity
        End If

    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string through concatenation and Val of that is 0, so State is
    ''' reset to 0 without using the connection. Any other text, including an empty string, is
    ''' looked up with GlobalMethods.GetStateID over the given connection.
    ''' </summary>
    Public Sub setState(ByVal sState As String, ByVal con As SqlConnection)
        If sState Is Nothing Then
            State = Val(sState & "")
        Else
            State = GlobalMethods.GetStateID(con, sState)
        End If

    End Sub
    Public Sub setZip(ByVal sZip As String)

        If sZip Is Nothing Then
            Zip = sZip
        ElseIf sZip.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Zip", "The Zip has to be 50 characters or less")
        Else
            Zip = sZip
        End If

    End Sub
    ''' <summary>
    ''' Keeps only the text in POBText. The numeric POB that Validate hands on is not changed by
    ''' this overload.
    ''' </summary>
    Public Sub setPOB(ByVal sPOB As String)
        POBText = sPOB
    End Sub
    ''' <summary>
    ''' Resolves the text through GlobalMethods.GetStateID and stores the number in POB, leaving
    ''' POBText as it was.
    ''' </summary>
    Public Sub setPOB(ByVal sPOB As String, ByVal con As SqlConnection)
        POB = GlobalMethods.GetStateID(con, sPOB)
    End Sub

    ''' <summary>
    ''' A Date compared with Nothing is compared with the default Date value, so only that exact
    ''' value is rejected and every other date is stored.
    ''' </summary>
    Public Sub setDOB(ByVal dDOB As Date)
        If dDOB = Nothing Then
            Throw New ArgumentNullException
        Else
            DOB = dDOB
        End If
    End Sub
    ''' <summary>
    ''' Sets the Telephone field. Clears the field if the telephone number
    ''' length is greater than 20.
    ''' </summary>
    ''' <param name="telephone">String</param>
    Public Sub setPhoneNumber(ByVal telephone As String)
        ' Oversized input blanks the field instead of throwing, so a 21-character number ends up
        ' as an empty string. The argument must not be Nothing, because Length is read without a
        ' check.
        If telephone.Length > 20 Then phoneNumber = String.Empty : Exit Sub
        phoneNumber = telephone
    End Sub

    ''' <summary>
    ''' Sets the EmailAddress field. Clears the field if the email address
    ''' length is greater than 100.
    ''' </summary>
    ''' <param name="email">String</param>
    Public Sub setEmailAddress(ByVal email As String)
        ' Same pattern as the phone setter but with a 100-character limit: 101 characters leave an
        ' empty string, and Nothing must not be passed.
        If email.Length > 100 Then emailAddress = String.Empty : Exit Sub
        emailAddress = email
    End Sub

    ''' <summary>
    '''     Param must be an integer value
    ''' </summary>
    ''' <param name="iMarriageCount">Integer</param>
    ''' <remarks>1 or more</remarks>
    Public Sub setMarriageCount(ByVal iMarriageCount As Integer)
        ' Only 0 is refused. The field keeps its initial value of 1 when this setter is never
        ' called, and negative counts are stored unchanged.
        If iMarriageCount = Nothing Then
            Throw New ArgumentNullException
        Else
            MarriageCount = iMarriageCount
        End If
    End Sub

    ''' <summary>
    ''' As with setDOB, only the default Date value is refused. DateEnded stays Nothing until this
    ''' is called.
    ''' </summary>
    Public Sub setDateEnded(ByVal dDateEnded As Date)
        If dDateEnded = Nothing Then
            Throw New ArgumentNullException
        Else
            DateEnded = dDateEnded
        End If
    End Sub

    ''' <summary>
    ''' Like every Integer setter in this class, 0 is treated as Nothing and rejected, so none of
    ''' these setters can put a field back to its default of 0 once it has been set.
    ''' </summary>
    Public Sub setEducation(ByVal iEducation As Integer)
        If iEducation = Nothing Then
            Throw New ArgumentNullException
        Else
            Education = iEducation
        End If
    End Sub

    Public Sub setCollege(ByVal iCollege As Integer)
        If iCollege = Nothing Then
            Throw New ArgumentNullException
        Else
            College = iCollege
        End If
    End Sub


    Public Sub setEndReasonID(ByVal iEndReasonID As Integer)
        If iEndReasonID = Nothing Then
            Throw New ArgumentNullException
        Else
            EndReasonID = iEndReasonID
        End If
    End Sub

    Public Sub setRaceID(ByVal iRaceID As Integer)
        If iRaceID = Nothing Then
            Throw New ArgumentNullException
        Else
            RaceID = iRaceID
        End If
    End Sub

    Public Sub setProofTypeID(ByVal iProofTypeID As Integer)
        If iProofTypeID = Nothing Then
            Throw New ArgumentNullException
        Else
            ProofTypeID = iProofTypeID
        End If
    End Sub

    ''' <summary>
    ''' A birthplace over 150 characters throws. The separate birth city and county setters instead
    ''' silently ignore long input.
    ''' </summary>
    Public Sub setBirthplace(ByVal sBirthplace As String)

        If sBirthplace Is Nothing Then
            Birthplace = sBirthplace
        ElseIf sBirthplace.Length > 150 Then
            Throw New ArgumentOutOfRangeException("Birthplace", "The Birthplace has to be 150 characters or less")
        Else
            Birthplace = sBirthplace
        End If

    End Sub
    ''' <summary>
    ''' Court type is limited to 50 characters, and Nothing is kept as Nothing.
    ''' </summary>
    Public Sub setCourtType(ByVal sCourtType As String)

        If sCourtType Is Nothing Then
            CourtType = sCourtType
        ElseIf sCourtType.Length > 50 Then
            Throw New ArgumentOutOfRangeException("CourtType", "The CourtType has to be 50 characters or less")
        Else
            CourtType = sCourtType
        End If

    End Sub

    Public Sub setPrevMarriageLocation(ByVal sPrevMarriageLocation As String)

        If sPrevMarriageLocation Is Nothing Then
            PrevMarriageLocation = sPrevMarriageLocation
        ElseIf sPrevMarriageLocation.Length > 150 Then
            Throw New ArgumentOutOfRangeException("PrevMarriageLocation", "The PrevMarriageLocation has to be 150 characters or less")
        Else
            PrevMarriageLocation = sPrevMarriageLocation
        End If

    End Sub
    Public Sub setResidenceCounty(ByVal sCounty As String)

        If sCounty Is Nothing Then
            ResidenceCounty = sCounty
        ElseIf sCounty.Length > 100 Then
            Throw New ArgumentOutOfRangeException("ResidenceCounty", "The ResidenceCounty has to be 100 characters or less")
        Else
            ResidenceCounty = sCounty
        End If

    End Sub
    Public Sub setProofDescription(ByVal sProofDescription As String)

        If sProofDescription Is Nothing Then
            ProofDescription = sProofDescription
        ElseIf sProofDescription.Length > 250 Then
            Throw New ArgumentOutOfRangeException("ProofDescription", "The ProofDescription has to be 250 characters or less")
        Else
            ProofDescription = sProofDescription
        End If

    End Sub
    Public Sub setBirthName(ByVal sBirthName As String)

        If sBirthName Is Nothing Then
            BirthName = sBirthName
        ElseIf sBirthName.Length > 50 Then
            Throw New ArgumentOutOfRangeException("BirthName", "The BirthName has to be 50 characters or less")
        Else
            BirthName = sBirthName
        End If

    End Sub
    Public Sub setBirthCity(ByVal city As String)
        ' An over-long city is ignored silently and leaves the value stored before, initially an
        ' empty string. No exception is raised. Nothing must not be passed, because Length is read
        ' first.
        If city.Length > 150 Then Exit Sub
        birthCity = city
    End Sub
    Public Sub setBirthCounty(ByVal county As String)
        ' Same silent-ignore rule as setBirthCity, with the same 150-character limit.
        If county.Length > 150 Then Exit Sub
        birthCounty = county
    End Sub
    Public Sub setAltFirstName(ByVal sAltFirstName As String)

        If sAltFirstName Is Nothing Then
            AltFirstName = sAltFirstName
        ElseIf sAltFirstName.Length > 250 Then
            Throw New ArgumentOutOfRangeException("AltFirstName", "The AltFirstName has to be 250 characters or less")
        Else
            AltFirstName = sAltFirstName
        End If

    End Sub

    Public Sub setAltMiddleName(ByVal sAltMiddleName As String)

        If sAltMiddleName Is Nothing Then
            AltMiddleName = sAltMiddleName
        ElseIf sAltMiddleName.Length > 150 Then
            Throw New ArgumentOutOfRangeException("AltMiddleName", "The AltMiddleName has to be 150 characters or less")
        Else
            AltMiddleName = sAltMiddleName
        End If

    End Sub

    ''' <summary>
    ''' The alternate last name is capped at 150 characters, lower than the 250 allowed by
    ''' setLastName.
    ''' </summary>
    Public Sub setAltLastName(ByVal sAltLastName As String)

        If sAltLastName Is Nothing Then
            AltLastName = sAltLastName
        ElseIf sAltLastName.Length > 150 Then
            Throw New ArgumentOutOfRangeException("AltLastName", "The AltLastName has to be 150 characters or less")
        Else
            AltLastName = sAltLastName
        End If

    End Sub
    Public Sub setHasFelonyConviction(ByVal bHasFelonyConviction As Boolean)

        ' A Boolean is never Nothing, so both answers are stored as given.
        HasFelonyConviction = bHasFelonyConviction

    End Sub

    Public Sub setFelonyLocation(ByVal sFelonyLocation As String)

        If sFelonyLocation Is Nothing Then
            FelonyLocation = sFelonyLocation
        ElseIf sFelonyLocation.Length > 250 Then
            Throw New ArgumentOutOfRangeException("FelonyLocation", "The FelonyLocation has to be 250 characters or less")
        Else
            FelonyLocation = sFelonyLocation
        End If

    End Sub
    ''' <summary>
    ''' Stored as free text of up to 50 characters and never parsed as a date, unlike setDateEnded.
    ''' </summary>
    Public Sub setApproximateEndDate(ByVal sApproximateEndDate As String)

        If sApproximateEndDate Is Nothing Then
            ApproximateEndDate = sApproximateEndDate
        ElseIf sApproximateEndDate.Length > 50 Then
            Throw New ArgumentOutOfRangeException("ApproximateEndDate", "The ApproximateEndDate has to be 50 characters or less")
        Else
            ApproximateEndDate = sApproximateEndDate
        End If

    End Sub

    ''' <summary>
    ''' Suffix has the tightest limit in this class: 25 characters.
    ''' </summary>
    Public Sub setSuffix(ByVal sSuffix As String)

        If sSuffix Is Nothing Then
            Suffix = sSuffix
        ElseIf sSuffix.Length > 25 Then
            Throw New ArgumentOutOfRangeException("Suffix", "The Suffix has to be 25 characters or less")
        Else
            Suffix = sSuffix
        End If

    End Sub

    ''' <summary>
    ''' Builds the MarriageParty purely from stored fields, with no cross-field checks. The only
    ''' rule enforced is a non-zero license ID, reported as NullReferenceException. Fields never set
    ''' arrive at their initial values: for example MarriageCount is 1, AltInCityLimits is True and
    ''' the nullable dates are Nothing.
    ''' </summary>
    Public Function Validate() As MarriageParty
        If LicenseID = Nothing Then
            Throw New NullReferenceException("The LicenseID cannot be null")
        Else
            ' Each call creates a new object, so Validate can be called again after further setter
            ' calls. Gender is taken from Type, so setType(2) yields Type 2 and Gender 2, and
            ' InCityLimits is taken from AltInCityLimits.
            Dim m As New MarriageParty() With _
                 {.LicenseID = LicenseID, _
                 .Type = Type, _
                 .FirstName = FirstName, _
                 .MiddleName = MiddleName, _
                 .LastName = LastName, _
                 .MaidenName = MaidenName, _
                 .SSN = socsecnum, _
                 .Street = Street, _
                 .City = City, _
                 .State = State, _
                 .Zip = Zip, _
                 .POB = POB, _
                 .DOB = DOB, _
                 .MarrigeCount = MarriageCount, _
                 .DateEnded = DateEnded, _
                 .Education = Education, _
                 .College = College, _
                 .EndReasonID = EndReasonID, _
                 .RaceID = RaceID, _
                 .ProofTypeID = ProofTypeID, _
                 .BirthPlace = Birthplace, _
                 .CourtType = CourtType, _
                 .PreviousMarriageLocation = PrevMarriageLocation, _
                 .ResidenceCounty = ResidenceCounty, _
                 .ProofDescription = ProofDescription, _
                 .BirthName = BirthName, _
                 .AltFirstName = AltFirstName, _
                 .AltMiddleName = AltMiddleName, _
                 .AltLastName = AltLastName, _
                 .AltStreet = altStreet, _
                 .AltState = altState, _
                 .AltInCityLimits = AltInCityLimits, _
                 .AltCounty = altCounty, _
                 .AltCity = altCity, _
                 .AltZip = altZip, _
                 .BirthCity = birthCity, _
                 .BirthCounty = birthCounty, _
                 .PrevFirstName = prevFirstName, _
                 .PrevMiddleName = prevMiddleName, _
                 .PrevLastName = prevLastName, _
                 .InCityLimits = AltInCityLimits, _
                 .Telephone = phoneNumber, _
                 .EmailAddress = emailAddress, _
                 .DivorcedLast30 = divorcedLast30, _
                 .DelinquentSupport = delinquentSupport, _
                 .RelatedToApplicant = relatedToApplicant, _
                 .ProofAge = proofAge, _
                 .Gender = Type, _
                 .Classification = Classification, _
                 .PreviousPartner = previousPartner, _
                 .IsFirstMarriage = isFirstMarriage, _
                 .EitherMarried = eitherMarried, _
                 .HasFelonyConviction = HasFelonyConviction, _
                 .FelonyLocation = FelonyLocation, _
                 .ApproximateEndDate = ApproximateEndDate, _
                 .Suffix = Suffix}
            Return m

        End If
    End Function
End Class

''' <summary>
''' Gathers one parent's details for a marriage party. Here State is kept as text of up to 10
''' characters, not as a looked-up ID as in MarriagePartiesValidator.
''' </summary>
Public Class MarriagePartyParentsValidator
    Private ParentID As Integer = 0
    Private PartyID As Integer = 0
    Private Type As Integer = 0
    Private FirstName As String = ""
    Private MiddleName As String = ""
    Private LastName As String = ""
    Private FullName As String = ""
    Private MaidenName As String = ""
    Private POB As Integer = 0
    Private POBText As String = String.Empty
    Private Location As String = ""
    Private Address As String = ""
    Private City As String = ""
    Private State As String = ""
    Private Zip As String = ""

    ''' <summary>
    ''' Rejects 0, the same value Validate refuses, so a validator whose setPartyID was never called
    ''' cannot produce a parent.
    ''' </summary>
    Public Sub setPartyID(ByVal iPartyID As Integer)
        If iPartyID = Nothing Then
            Throw New ArgumentNullException
        Else
            PartyID = iPartyID
        End If
    End Sub
    ''' <summary>
    ''' Only 0 is refused. Type is copied to the result without any further range check.
    ''' </summary>
    Public Sub setType(ByVal iType As Integer)
        If iType = Nothing Then
            Throw New ArgumentNullException
        Else
            Type = iType
        End If
    End Sub

    ''' <summary>
    ''' Parent names are limited to 50 characters, tighter than the party's own name limits.
    ''' </summary>
    Public Sub setFirstName(ByVal sFirstName As String)

        If sFirstName Is Nothing Then
            FirstName = sFirstName
        ElseIf sFirstName.Length > 50 Then
            Throw New ArgumentOutOfRangeException("FirstName", "The FirstName has to be 50 characters or less")
        Else
            FirstName = sFirstName
        End If

    End Sub

    Public Sub setMiddleName(ByVal sMiddleName As String)

        If sMiddleName Is Nothing Then
            MiddleName = sMiddleName
        ElseIf sMiddleName.Length > 50 Then
            Throw New ArgumentOutOfRangeException("MiddleName", "The MiddleName has to be 50 characters or less")
        Else
            MiddleName = sMiddleName
        End If

    End Sub

    Public Sub setLastName(ByVal sLastName As String)

        If sLastName Is Nothing Then
            LastName = sLastName
        ElseIf sLastName.Length > 50 Then
            Throw New ArgumentOutOfRangeException("LastName", "The LastName has to be 50 characters or less")
        Else
            LastName = sLastName
        End If

    End Sub

    ''' <summary>
    ''' The full name allows 150 characters, room for more than the 50-character first, middle and
    ''' last parts.
    ''' </summary>
    Public Sub setFullName(ByVal sFullName As String)

        If sFullName Is Nothing Then
            FullName = sFullName
        ElseIf sFullName.Length > 150 Then
            Throw New ArgumentOutOfRangeException("FullName", "The FullName has to be 150 characters or less")
        Else
            FullName = sFullName
        End If

    End Sub

    Public Sub setMaidenName(ByVal sMaidenName As String)

        If sMaidenName Is Nothing Then
            MaidenName = sMaidenName
        ElseIf sMaidenName.Length > 100 Then
            Throw New ArgumentOutOfRangeException("MaidenName", "The MaidenName has to be 100 characters or less")
        Else
            MaidenName = sMaidenName
        End If

    End Sub

    ''' <summary>
    ''' Replaces POBText first and then POB with the ID from GlobalMethods.GetStateID. If that
    ''' lookup fails, POBText has already been changed.
    ''' </summary>
    Public Sub setPOB(ByVal sPOB As String, ByVal con As SqlConnection)
        POBText = sPOB
        POB = GlobalMethods.GetStateID(con, sPOB)
    End Sub

    Public Sub setLocation(ByVal sLocation As String)

        If sLocation Is Nothing Then
            Location = sLocation
        ElseIf sLocation.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Location", "The Location has to be 50 characters or less")
        Else
            Location = sLocation
        End If

    End Sub

    Public Sub setAddress(ByVal sAddress As String)

        If sAddress Is Nothing Then
            Address = sAddress
        ElseIf sAddress.Length > 150 Then
            Throw New ArgumentOutOfRangeException("Address", "The Address has to be 150 characters or less")
        Else
            Address = sAddress
        End If

    End Sub

    Public Sub setCity(ByVal sCity As String)

        If sCity Is Nothing Then
            City = sCity
        ElseIf sCity.Length > 50 Then
            Throw New ArgumentOutOfRangeException("City", "The City has to be 50 characters or less")
        Else
            City = sCity
        End If

    End Sub

    ''' <summary>
    ''' Accepts any text up to 10 characters, and unlike PartyAddressValidator it does not require
    ''' exactly two.
    ''' </summary>
    Public Sub setState(ByVal sState As String)

        If sState Is Nothing Then
            State = sState
        ElseIf sState.Length > 10 Then
            Throw New ArgumentOutOfRangeException("State", "The State has to be 10 characters or less")
        Else
            State = sState
        End If

    End Sub

    Public Sub setZip(ByVal sZip As String)

        If sZip Is Nothing Then
            Zip = sZip
        ElseIf sZip.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Zip", "The Zip has to be 50 characters or less")
        Else
            Zip = sZip
        End If

    End Sub

    ''' <summary>
    ''' Requires a non-zero PartyID, reported as NullReferenceException. Every other field is copied
    ''' as stored, so a parent whose setType was never called carries Type 0.
    ''' </summary>
    Public Function Validate() As MarriagePartyParent
        If PartyID = Nothing Then
            Throw New NullReferenceException("The PartyID cannot be null")
        Else
            Dim m As New MarriagePartyParent() With _
                 {.PartyID = PartyID, _
                 .Type = Type, _
                 .FirstName = FirstName, _
                 .MiddleName = MiddleName, _
                 .LastName = LastName, _
                 .FullName = FullName, _
                 .MaidenName = MaidenName, _
                 .POB = POB, _
                 .Location = Location, _
                 .Address = Address, _
                 .City = City, _
                 .State = State, _
                 .Zip = Zip}

            Return m

        End If
    End Function
End Class
