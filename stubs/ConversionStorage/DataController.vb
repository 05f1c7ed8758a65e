' Stands in for the maker's storage library: its stores (namespace ConversionStorage.DataController).
' Each store writes its entity as one INSERT into the table of db/destination.sql.

Imports System.Data.SqlClient

Namespace ConversionStorage.DataController

    ''' <summary>
    ''' The destination connection string the stores open. The program sets it once, to the string
    ''' it opens the destination with.
    ''' </summary>
    Public Class Storage
        Public Shared Property ConnectionString As String

        ''' <summary>
        ''' Runs one parameterized INSERT of the given column/value pairs on a connection of its
        ''' own. Nothing goes in as NULL. Exceptions pass through to the caller.
        ''' </summary>
        Friend Shared Sub Insert(ByVal table As String, ByVal ParamArray columns() As (Name As String, Value As Object))
            Dim names As New List(Of String)
            Dim marks As New List(Of String)

            Using con As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand()
                    cmd.Connection = con
                    For i As Integer = 0 To columns.Length - 1
                        names.Add(columns(i).Name)
                        marks.Add("@p" & i.ToString())
                        cmd.Parameters.AddWithValue("@p" & i.ToString(), If(columns(i).Value, DBNull.Value))
                    Next
                    cmd.CommandText = "INSERT INTO " & table & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", marks) & ")"
                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub
    End Class

    Public Class Instruments
        Public Shared Sub StoreInstrument(ByVal i As Domain.Instrument)
            Storage.Insert("Instruments", ("Name", i.Name), ("Code", i.Code))
        End Sub
    End Class

    Public Class Subdivisions
        Public Shared Sub StoreSubdivision(ByVal s As Domain.Subdivision)
            Storage.Insert("Subdivisions", ("Name", s.Name), ("Code", s.Code))
        End Sub
    End Class

    Public Class Customers
        Public Shared Sub StoreCustomer(ByVal c As Domain.Customer)
            Storage.Insert("Customers", ("CustName", c.CustName), ("Address1", c.Address1), ("Address2", c.Address2),
                           ("City", c.City), ("State", c.State), ("Zip", c.Zip), ("Phone", c.Phone), ("Fax", c.Fax),
                           ("EMail", c.EMail), ("Contact", c.Contact), ("ExternalID", c.ExternalID),
                           ("Credit", c.Credit), ("Debit", c.Debit))
        End Sub
    End Class

    Public Class HistoricalIndexListings
        Public Shared Sub StoreHistoricalIndexListing(ByVal l As Domain.HistoricalIndexListing)
            Storage.Insert("HistoricalIndexListings", ("Name", l.Name), ("ParentID", l.ParentID))
        End Sub
    End Class

    Public Class HistoricalIndexImages
        Public Shared Sub StoreHistoricalIndexImage(ByVal i As Domain.HistoricalIndexImage)
            Storage.Insert("HistoricalIndexImages", ("HistoricalIndexListingID", i.HistoricalIndexListingID),
                           ("PageNumber", i.PageNumber), ("RelativePath", i.RelativePath), ("FileName", i.FileName))
        End Sub
    End Class

    Public Class Receipt
        Public Shared Sub StoreReceipt(ByVal r As Domain.Receipt)
            Storage.Insert("Receipts", ("ReceiptNumber", r.ReceiptNumber), ("ReceiptDateTime", r.ReceiptDateTime), ("Amount", r.Amount))
        End Sub
    End Class

    Public Class ConversionKeyProvider
        Public Shared Sub StoreConversionKey(ByVal k As Domain.ConversionKey)
            Storage.Insert("ConversionKeys", ("DocID", k.DocID), ("DocumentID", k.DocumentID),
                           ("Department", k.Department), ("AttachmentID", k.AttachmentID))
        End Sub
    End Class

    Public Class DocumentInstruments
        Public Shared Sub StoreDocumentInstrument(ByVal d As Domain.DocumentInstrument)
            Storage.Insert("DocumentInstruments", ("DocID", d.DocumentId), ("InstrumentID", d.InstrumentId),
                           ("Book", d.Book), ("Page", d.Page), ("VolCert", d.VolCert))
        End Sub
    End Class

    Public Class Documents
        Public Shared Sub StoreDocument(ByVal d As Domain.Document)
            Storage.Insert("Documents", ("DocNumber", d.DocNum), ("DocumentDate", d.DocDate), ("RecordDateTime", d.RecDateTime),
                           ("DepartmentID", d.DeptID), ("CustomerID", d.CustID), ("ReceiptID", d.ReceiptID),
                           ("ReceivedFrom", d.ReceivedFrom), ("ReturnTo", d.ReturnTo), ("ReturnAdd1", d.ReturnAddress1),
                           ("ReturnAdd2", d.ReturnAddress2), ("ReturnCity", d.ReturnCity), ("ReturnState", d.ReturnState),
                           ("ReturnZip", d.ReturnZip), ("DateReturned", d.DateReturned), ("Pages", d.Pages), ("Notes", d.Notes),
                           ("Consideration", d.Consideration), ("UCCDesc", d.UCCDesc), ("ReleasedBy", d.ReleasedBy),
                           ("FileNumber", d.FileNumber), ("TitleNumber", d.TitleNumber), ("CreateDate", d.DateCreated),
                           ("CreatorID", d.CreatorID), ("LastModDateTime", d.DateModified), ("LastModID", d.LastModID))
        End Sub
    End Class

    Public Class ConversionLogProvider
        Public Shared Sub StoreConversionLogs(ByVal logs As List(Of Domain.ConversionLog))
            For Each l As Domain.ConversionLog In logs
                Storage.Insert("ConversionLogs", ("DocID", l.DocID), ("DocNumber", l.DocNumber), ("OriginalValue", l.OriginalValue),
                               ("NewValue", l.NewValue), ("Exception", l.Exception), ("InnerException", l.InnerException),
                               ("Comment", l.Comment), ("ConversionSection", l.ConversionSection), ("Type", l.Type))
            Next
        End Sub
    End Class

    Public Class Legals
        Public Shared Sub StoreLegal(ByVal l As Domain.Legal)
            Storage.Insert("Legals", ("DocID", l.DocID), ("LegalSort", l.LegalSort), ("Notes", l.Notes), ("Lot", l.Lot),
                           ("Block", l.Block), ("Custom1", l.Custom1), ("Custom2", l.Custom2))
        End Sub
    End Class

    Public Class BirthAndDeath
        Public Shared Sub StoreBirthAndDeath(ByVal b As Domain.BirthAndDeath)
            Storage.Insert("BirthAndDeath", ("DocID", b.DocID), ("Mother", b.Mother), ("Father", b.Father), ("Gender", b.Gender),
                           ("SSN", b.SSN), ("City", b.City), ("County", b.County), ("RecordType", b.RecordType),
                           ("FirstName", b.FirstName), ("MiddleName", b.MiddleName), ("LastName", b.LastName),
                           ("PlaceOfDeath", b.PlaceOfDeath), ("Cemetery", b.Cemetery), ("Plot", b.Plot),
                           ("Informant", b.Informant), ("BirthDate", b.BirthDate), ("DeathDate", b.DeathDate))
        End Sub
    End Class

    Public Class MarriageLicense
        Public Shared Sub StoreLicenses(ByVal licenses As List(Of Domain.MarriageLicense))
            For Each m As Domain.MarriageLicense In licenses
                Storage.Insert("MarriageLicenses", ("DocID", m.DocID), ("RecordedDocID", m.RecordedDocID),
                               ("LicenseNumber", m.LicenseNumber), ("IssuedBy", m.IssuedBy), ("IssuedByCounty", m.IssuedByCounty),
                               ("ResidenceStreet", m.ResidenceStreet), ("ResidenceCity", m.ResidenceCity),
                               ("ResidenceState", m.ResidenceState), ("ResidenceZip", m.ResidenceZip),
                               ("ApplicationDate", m.ApplicationDate), ("IssueDate", m.IssueDate),
                               ("RecordedDate", m.RecordedDate), ("MarriageDate", m.MarriageDate))
            Next
        End Sub
    End Class

    Public Class MarriageParty
        Public Shared Sub StoreMarriageParties(ByVal parties As List(Of Domain.MarriageParty))
            For Each p As Domain.MarriageParty In parties
                Storage.Insert("MarriageParties", ("LicenseID", p.LicenseID), ("Type", p.Type), ("FirstName", p.FirstName),
                               ("MiddleName", p.MiddleName), ("LastName", p.LastName), ("MaidenName", p.MaidenName),
                               ("SSN", p.SSN), ("Street", p.Street), ("City", p.City), ("State", p.State), ("Zip", p.Zip),
                               ("POB", p.POB), ("DOB", p.DOB), ("MarriageCount", p.MarrigeCount), ("DateEnded", p.DateEnded),
                               ("Education", p.Education), ("College", p.College), ("EndReasonID", p.EndReasonID),
                               ("RaceID", p.RaceID), ("ProofTypeID", p.ProofTypeID), ("BirthPlace", p.BirthPlace),
                               ("CourtType", p.CourtType), ("PreviousMarriageLocation", p.PreviousMarriageLocation),
                               ("ResidenceCounty", p.ResidenceCounty), ("ProofDescription", p.ProofDescription),
                               ("BirthName", p.BirthName), ("AltFirstName", p.AltFirstName), ("AltMiddleName", p.AltMiddleName),
                               ("AltLastName", p.AltLastName), ("AltStreet", p.AltStreet), ("AltState", p.AltState),
                               ("AltInCityLimits", p.AltInCityLimits), ("AltCounty", p.AltCounty), ("AltCity", p.AltCity),
                               ("AltZip", p.AltZip), ("BirthCity", p.BirthCity), ("BirthCounty", p.BirthCounty),
                               ("PrevFirstName", p.PrevFirstName), ("PrevMiddleName", p.PrevMiddleName),
                               ("PrevLastName", p.PrevLastName), ("InCityLimits", p.InCityLimits), ("Telephone", p.Telephone),
                               ("EmailAddress", p.EmailAddress), ("DivorcedLast30", p.DivorcedLast30),
                               ("DelinquentSupport", p.DelinquentSupport), ("RelatedToApplicant", p.RelatedToApplicant),
                               ("ProofAge", p.ProofAge), ("Gender", p.Gender), ("Classification", p.Classification),
                               ("PreviousPartner", p.PreviousPartner), ("IsFirstMarriage", p.IsFirstMarriage),
                               ("EitherMarried", p.EitherMarried), ("HasFelonyConviction", p.HasFelonyConviction),
                               ("FelonyLocation", p.FelonyLocation), ("ApproximateEndDate", p.ApproximateEndDate),
                               ("Suffix", p.Suffix))
            Next
        End Sub
    End Class

    Public Class Parties
        Public Shared Sub StoreParty(ByVal p As Domain.Party)
            Storage.Insert("Parties", ("DocID", p.DocumentID), ("PartyType", p.PartyType), ("SortOrder", p.SortOrder), ("PartyName", p.PartyName))
        End Sub
    End Class

    Public Class PartyAddresses
        Public Shared Sub StorePartyAddress(ByVal a As Domain.PartyAddress)
            Storage.Insert("PartyAddresses", ("PartyID", a.PartyID), ("Address1", a.Address1), ("Address2", a.Address2),
                           ("City", a.City), ("State", a.State), ("Zip", a.Zip))
        End Sub
    End Class

    Public Class Images
        Public Shared Sub StoreImage(ByVal i As Domain.Image)
            Storage.Insert("Images", ("DocID", i.DocID), ("PageNumber", i.PageNumber), ("FileName", i.FileName), ("RelativePath", i.RelativePath))
        End Sub
    End Class

End Namespace
