' Stands in for the maker's storage library: its entity classes (namespace ConversionStorage.Domain).

Namespace ConversionStorage.Domain

    Public Class Instrument
        Public Property Name As String
        Public Property Code As String
    End Class

    Public Class Subdivision
        Public Property Name As String
        Public Property Code As String
    End Class

    Public Class Customer
        Public Property CustName As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
        Public Property Fax As String
        Public Property EMail As String
        Public Property Contact As String
        Public Property ExternalID As String
        Public Property Credit As Boolean
        Public Property Debit As Boolean
    End Class

    Public Class ConversionLog
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property OriginalValue As String
        Public Property NewValue As String
        Public Property Exception As String
        Public Property InnerException As String
        Public Property Comment As String
        Public Property ConversionSection As String
        Public Property Type As String
    End Class

    Public Class HistoricalIndexListing
        Public Property Name As String
        Public Property ParentID As Integer
    End Class

    Public Class HistoricalIndexImage
        Public Property HistoricalIndexListingID As Integer
        Public Property PageNumber As Integer
        Public Property RelativePath As String
        Public Property FileName As String
    End Class

    Public Class Document
        Public Property DocNum As String
        Public Property DocDate As Date?
        Public Property RecDateTime As Date
        Public Property DeptID As Integer
        Public Property CustID As Integer
        Public Property ReceiptID As Integer
        Public Property CreatorID As Integer
        Public Property LastModID As Integer
        Public Property ReceivedFrom As String
        Public Property ReturnTo As String
        Public Property ReturnAddress1 As String
        Public Property ReturnAddress2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property Notes As String
        Public Property UCCDesc As String
        Public Property ReleasedBy As String
        Public Property FileNumber As String
        Public Property TitleNumber As String
        Public Property DateReturned As Date?
        Public Property Pages As Integer?
        Public Property Consideration As Decimal?
        Public Property DateCreated As Date
        Public Property DateModified As Date
    End Class

    Public Class Receipt
        Public Property ReceiptNumber As String
        Public Property ReceiptDateTime As Date
        Public Property Amount As Decimal
    End Class

    Public Class ConversionKey
        Public Property DocID As Integer
        Public Property DocumentID As String
        Public Property Department As String
        Public Property AttachmentID As String
    End Class

    Public Class DocumentInstrument
        Public Property DocumentId As Integer
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
        Public Property VolCert As String
    End Class

    Public Class Legal
        Public Property DocID As Integer
        Public Property LegalSort As Integer
        Public Property Notes As String
        Public Property Lot As String
        Public Property Block As String
        Public Property Custom1 As String
        Public Property Custom2 As String
    End Class

    Public Class BirthAndDeath
        Public Property DocID As Integer
        Public Property Mother As String
        Public Property Father As String
        Public Property Gender As String
        Public Property SSN As String
        Public Property City As String
        Public Property County As String
        Public Property RecordType As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property PlaceOfDeath As String
        Public Property Cemetery As String
        Public Property Plot As String
        Public Property Informant As String
        Public Property BirthDate As Date?
        Public Property DeathDate As Date?
    End Class

    Public Class MarriageLicense
        Public Property DocID As Integer
        Public Property RecordedDocID As Integer
        Public Property LicenseNumber As String
        Public Property IssuedBy As String
        Public Property IssuedByCounty As String
        Public Property ResidenceStreet As String
        Public Property ResidenceCity As String
        ''' <summary>A state id (States.StateID).</summary>
        Public Property ResidenceState As Integer
        Public Property ResidenceZip As String
        Public Property ApplicationDate As Date?
        Public Property IssueDate As Date?
        Public Property RecordedDate As Date?
        Public Property MarriageDate As Date?
    End Class

    ''' <summary>
    ''' One party of a marriage license. State, POB and AltState are state ids (States.StateID).
    ''' </summary>
    Public Class MarriageParty
        Public Property LicenseID As Integer
        Public Property Type As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property MaidenName As String
        Public Property SSN As String
        Public Property Street As String
        Public Property City As String
        Public Property State As Integer
        Public Property Zip As String
        Public Property POB As Integer
        Public Property DOB As Date?
        Public Property MarrigeCount As Integer
        Public Property DateEnded As Date?
        Public Property Education As Integer
        Public Property College As Integer
        Public Property EndReasonID As Integer
        Public Property RaceID As Integer
        Public Property ProofTypeID As Integer
        Public Property BirthPlace As String
        Public Property CourtType As String
        Public Property PreviousMarriageLocation As String
        Public Property ResidenceCounty As String
        Public Property ProofDescription As String
        Public Property BirthName As String
        Public Property AltFirstName As String
        Public Property AltMiddleName As String
        Public Property AltLastName As String
        Public Property AltStreet As String
        Public Property AltState As Integer
        Public Property AltInCityLimits As Boolean
        Public Property AltCounty As String
        Public Property AltCity As String
        Public Property AltZip As String
        Public Property BirthCity As String
        Public Property BirthCounty As String
        Public Property PrevFirstName As String
        Public Property PrevMiddleName As String
        Public Property PrevLastName As String
        Public Property InCityLimits As Boolean
        Public Property Telephone As String
        Public Property EmailAddress As String
        Public Property DivorcedLast30 As Boolean
        Public Property DelinquentSupport As Boolean
        Public Property RelatedToApplicant As Boolean
        Public Property ProofAge As Integer
        Public Property Gender As Integer
        Public Property Classification As Integer
        Public Property PreviousPartner As String
        Public Property IsFirstMarriage As Boolean
        Public Property EitherMarried As Boolean
        Public Property HasFelonyConviction As Boolean
        Public Property FelonyLocation As String
        Public Property ApproximateEndDate As String
        Public Property Suffix As String
    End Class

    ''' <summary>
    ''' One parent of a marriage party. POB is a state id; State is the state as given.
    ''' </summary>
    Public Class MarriagePartyParent
        Public Property PartyID As Integer
        Public Property Type As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property FullName As String
        Public Property MaidenName As String
        Public Property POB As Integer
        Public Property Location As String
        Public Property Address As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
    End Class

    Public Class Party
        Public Property DocumentID As Integer
        Public Property PartyType As Integer
        Public Property SortOrder As Integer
        Public Property PartyName As String
    End Class

    Public Class PartyAddress
        Public Property PartyID As Integer
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
    End Class

    Public Class RelatedDocument
        Public Property DocID As Integer
        Public Property RelatedDocID As Integer
        Public Property RelatedDocNumber As String
        Public Property RelatedBook As String
        Public Property RelatedPage As String
    End Class

    Public Class Image
        Public Property DocID As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class

End Namespace
