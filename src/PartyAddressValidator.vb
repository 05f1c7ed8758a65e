' Collects a party's mailing address field by field and builds a PartyAddress, but refuses to do
' so until a non-zero party ID has been set. Each text setter throws on oversized input. The state
' setter has a second overload that instead cuts the value to two characters and adds a truncation
' record to a log list supplied by the caller.
Imports ConversionStorage.Domain
Public Class PartyAddressValidator

    Enum Field
        PartyID
        Address1
        Address2
        City
        State
        Zip

    End Enum


    Private iPartyID As Integer = 0
    Private sAddress1 As String = ""
    Private sAddress2 As String = ""
    Private sCity As String = ""
    Private sState As String = ""
    Private sZip As String = ""

    ''' <summary>
    ''' An Integer compared with Nothing is compared with 0, so only 0 is rejected and any other
    ''' value is kept.
    ''' </summary>
    Public Sub setPartyID(ByVal PartyID As Integer)
        If PartyID = Nothing Then
            Throw New ArgumentNullException
        Else
            iPartyID = PartyID
        End If
    End Sub

    Public Sub setAddress1(ByVal Address1 As String)

        If Address1 Is Nothing Then
            sAddress1 = Address1
        ElseIf Address1.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Address1", "The Address1 has to be 50 characters or less")
        Else
            sAddress1 = Address1
        End If

    End Sub

    Public Sub setAddress2(ByVal Address2 As String)

        If Address2 Is Nothing Then
            sAddress2 = Address2
        ElseIf Address2.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Address2", "The Address2 has to be 50 characters or less")
        Else
            sAddress2 = Address2
        End If

    End Sub

    Public Sub setCity(ByVal City As String)

        If City Is Nothing Then
            sCity = City
        ElseIf City.Length > 50 Then
            Throw New ArgumentOutOfRangeException("City", "The City has to be 50 characters or less")
        Else
            sCity = City
        End If

    End Sub

    ''' <summary>
    ''' The state must be exactly two characters, so an empty string or a single letter such as "T"
    ''' throws, while Nothing is stored.
    ''' </summary>
    Public Sub setState(ByVal State As String)

        If State Is Nothing Then
            sState = State
        ElseIf State.Length <> 2 Then
            Throw New ArgumentOutOfRangeException("State", "The State has to be 2 characters")
        Else
            sState = State
        End If

    End Sub

    ''' <summary>
    ''' Unlike the one-argument overload, this one accepts values of two characters or fewer,
    ''' including an empty string, as they are. Nothing cannot be passed, because Length is read
    ''' first. Longer values are cut to their first two characters only when logging is enabled, so
    ''' "TEX" becomes "TE"; otherwise they throw.
    ''' </summary>
    Public Sub setState(ByVal State As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)

        If State.Length > 2 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sState = State.Substring(0, 2)
                ' A new ConversionLog is added, copying only DocNumber and ConversionSection from
                ' the template, so the template itself is left unchanged. Underscores in the event
                ' type name become spaces.
                logs.Add(New ConversionLog() With _
                         {.DocNumber = logTemplate.DocNumber, _
                         .ConversionSection = logTemplate.ConversionSection, _
                         .Type = GlobalMethods.EventType.Truncation.ToString.Replace("_", " "), _
                         .Comment = "Value Too Long", _
                         .Exception = "Received From value is longer than 2 characters, truncating it to 2 characters.", _
                         .OriginalValue = State, _
                         .NewValue = sState})
            Else
                Throw New ArgumentOutOfRangeException("ReceivedFrom", "ReceivedFrom must be 2 charaters or fewer")
            End If
        Else
            sState = State
        End If

    End Sub


    ''' <summary>
    ''' The ZIP code allows up to 10 characters.
    ''' </summary>
    Public Sub setZip(ByVal Zip As String)

        If Zip Is Nothing Then
            sZip = Zip
        ElseIf Zip.Length > 10 Then
            Throw New ArgumentOutOfRangeException("Zip", "The Zip has to be 10 characters or less")
        Else
            sZip = Zip
        End If

    End Sub

    Public Function Validate(ByVal docID As Integer, ByVal docNum As String) As PartyAddress
        ' Only a zero party ID is refused. All address fields may still be empty or Nothing.
        If iPartyID = Nothing Then
            Throw New NullReferenceException("The PartyID cannot be null")
        Else
            Dim PA As New PartyAddress() With _
                                 {.PartyID = iPartyID, _
                                 .Address1 = sAddress1, _
                                 .Address2 = sAddress2, _
                                 .City = sCity, _
                                 .State = sState, _
                                 .Zip = sZip}

            Return PA
        End If
    End Function

End Class
