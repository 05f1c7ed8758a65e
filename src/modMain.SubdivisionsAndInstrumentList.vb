' Seeds a fixed list of instrument names and converts distinct subdivision values read over ODBC
' into the ConversionStorage data layer. Data flows from ConvertSubdivisions, which runs the query
' and walks the reader, to ProcessSubdivisions, which builds a fresh SubdivisionsValidator per row
' and gets a Subdivision back from Validate, to InsertSubdivision, which hands it to
' DataController. Storage exceptions are caught and sent to WriteConversionLog with a section name
' and an exception event type, so a failed store is recorded instead of ending the run. Other
' exceptions, such as those raised while reading or validating a row, are not caught here and
' reach the caller. The caller opens and owns both connections, and ConvertCustomers throws on
' every call.
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Data.Common
Imports System.Data.Odbc
Imports DocuProSecUtil
Imports ConversionStorage
Imports ConversionStorage.Domain

''' <summary>
''' The procedures are module-level, so other code in the project calls them without an instance,
''' and no module-level state is kept between calls.
''' </summary>
Module modMain

    ''' <summary>
    ''' Stores every instrument name through DataController.Instruments one after another inside a
    ''' single Try, so the first StoreInstrument call that throws skips all the names after it and
    ''' produces exactly one log entry.
    ''' </summary>
    Public Sub loadInstrumentList()
        Try
            ' Each Instrument is given only a Name and an empty Code, and each name string is
            ' passed exactly as written, including spelling, punctuation and trailing spaces, so
            ' two entries that differ by one character or a space are separate strings.
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Abstract", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Acceptance", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Acknowledgment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Act", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Addendum", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Affiant of Possession", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Affidavit", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Agreement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Amendment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Application", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Appointment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Article", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Assignment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Assignnment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Authorization to Terminate", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Bankruptcy", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Bill of Sale", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Cancellation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Certificate", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Change", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Codicil", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Contract", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Conveyance", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Correction", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Covenant", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Death Certificate", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Declaration", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Decree", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Deed", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Deed of Trust", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Delagation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Delegation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Designation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Directive", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Disclaimer", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Dissolution", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Distribution", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Easement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Extension", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Extention", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Federal Tax Lien", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Final Acct", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Financing Statement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Findings of Facts", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "First Right of Refusal", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Forefeiture", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Inventer, Appraisment & List of Claims", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Inventory, Appraisment, List of Claims", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Judgement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Judgment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Lease", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Letter", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Letters Testamentary", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Lien", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Memorandum", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Merger", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Mineral Deed", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Miscellaneous Easement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Modification", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Mortgage", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Name Change", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Name Change ", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Note", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Notice", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Notification", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Nunc Pro Tune", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Oil & Gas Lease", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Oil and Gas Lease", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Order", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Ordinance", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Ratification", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Petition", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Plat", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Power of Attorney", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Probate", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Proof", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Purchase Money Security Docume", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Quit Claim Deed", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Reassignment", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Recission of Foreclosure Sale", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Reconveyance", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Recording of Facts", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Refusal of Successor and Co-Trustee", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Release", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Relinquishment of Rights", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Removal of Trustee and Appoint", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Renewal", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Resignation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Resolution", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Revenue Distribution Directive", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Revocation Of The Trust Indenture", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Right of Refusal", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Right of Way", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Satisfaction", .Code = String.Empty})
            ' This name is stored through the same call as every other entry; nothing here treats
            ' it differently.
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "SKIPPED", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "State Tax Lien", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Statement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Stipulation", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Substitute", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Supplement", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Tax Closing Letter", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Tax Leasing Letter", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Tax Receipt", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Termination", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Transfer", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Trust", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Waiver", .Code = String.Empty})
            DataController.Instruments.StoreInstrument(New Instrument() With {.Name = "Will", .Code = String.Empty})
        Catch ex As Exception


            ' The If expression passes the inner exception's full ToString text when there is one
            ' and an empty string otherwise. For example, a failure whose InnerException is
            ' Nothing logs ex.Message plus an empty detail field. The section and event type are
            ' passed as enum member names via ToString.
            Call WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing instrument", ConversionSections.Instruments.ToString(), EventType.[Exception].ToString())

        End Try
    End Sub
    ''' <summary>
    ''' Reads the distinct subdivision values from the ODBC source and pushes each row through
    ''' ProcessSubdivisions. conSrc must already be open, because ExecuteReader needs an open
    ''' connection. The caller keeps ownership of both connections, and neither is closed here.
    ''' </summary>
    Public Sub ConvertSubdivisions(ByVal conSrc As System.Data.Odbc.OdbcConnection, ByVal conDest As System.Data.SqlClient.SqlConnection)


        ' One OdbcCommand serves both the adapter fill and the reader below, so its CommandText
        ' and Connection are set once and used twice.
        Dim cmd As New System.Data.Odbc.OdbcCommand
        ' The destination command gets a connection and is disposed, but subdivision rows are
        ' stored through DataController, not through this command.
        Dim cmdins As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.Odbc.OdbcDataAdapter
        Dim rd As System.Data.Odbc.OdbcDataReader
        ' The DataTable is filled by the adapter below, and the rows handed to ProcessSubdivisions
        ' come from the reader, not from this table.
        Dim dt As New DataTable

        ' The command must be bound to conSrc before the adapter fill or ExecuteReader, since both
        ' run against cmd.Connection.
        cmd.Connection = conSrc
        cmdins.Connection = conDest

        'Declare variables
        Dim strSQL As String = "SELECT DISTINCT Subdivision FROM [OPR.csv]"

        ' The bracketed name treats the file as a table under the ODBC source. DISTINCT means each
        ' subdivision value reaches ProcessSubdivisions once per run, no matter how many source
        ' rows share it.
        cmd.CommandText = strSQL
        da.SelectCommand = cmd
        ' Fill runs the query a first time. When the connection is already open, a DataAdapter
        ' leaves it open, and the reader below needs it open.
        da.Fill(dt)
        ' ExecuteReader runs the same query a second time and is called before the Try block, so
        ' the Finally cleanup covers only the read loop that follows.
        rd = cmd.ExecuteReader

        Try
            ' Each Read moves to the next distinct row. The same reader is passed on, so
            ' ProcessSubdivisions reads fields from the current row and must not advance it.
            Do While rd.Read
                ' An exception thrown while reading or validating a row is not caught inside the
                ' loop. It ends the loop, the Finally block runs, and the exception propagates to
                ' the caller. Storage failures, by contrast, are logged inside InsertSubdivision
                ' and the loop continues.
                ProcessSubdivisions(rd, conDest)
            Loop

        Finally
            ' The reader is closed before the commands are disposed, also when a row throws, and
            ' the connections stay open for the caller.
            rd.Close()
            cmdins.Dispose()
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Turns the reader's current row into a Subdivision and stores it. It reads two fields and
    ''' sets them on the validator in name-then-code order before Validate is called.
    ''' </summary>
    Public Sub ProcessSubdivisions(ByVal dr As System.Data.Odbc.OdbcDataReader, ByVal conDest As System.Data.SqlClient.SqlConnection)
        Dim sub_code As String
        Dim sub_name As String
        Dim sub_domain As ConversionStorage.Domain.Subdivision

        ' A new validator is created for each row, so no name or code carries over from a previous
        ' row.
        Dim subs As New SubdivisionsValidator

        ' The field is looked up by the literal "subdivision", while the query selects the column
        ' Subdivision, and the value is passed to the validator as returned.
        sub_name = GetDataField(dr, "subdivision")
        subs.setSubdivisionName(sub_name)

        ' The code field's name comes from subdivCodeField rather than a literal, so the source
        ' column used for codes is set wherever that value is defined.
        sub_code = GetDataField(dr, subdivCodeField)
        subs.setSubdivisionCode(sub_code)

        ' Validate builds the Subdivision object from the name and code set above. Any exception
        ' it throws is not caught here and stops the loop in ConvertSubdivisions.
        sub_domain = subs.Validate


        ' The validated object is stored without checking its result here. Whatever Validate
        ' returns is what reaches the store.
        InsertSubdivision(sub_domain)

    End Sub

    ''' <summary>
    ''' Stores one Subdivision through DataController and logs any exception instead of rethrowing,
    ''' so a single failed row does not stop the remaining rows in ConvertSubdivisions.
    ''' </summary>
    Public Sub InsertSubdivision(s As ConversionStorage.Domain.Subdivision)
        Try
            ' The store goes through the ConversionStorage data layer, not the conDest connection
            ' the callers hold.
            ConversionStorage.DataController.Subdivisions.StoreSubdivision(s)
        Catch ex As Exception
            ' The log call mirrors the instrument one but uses the Subdivisions section and its
            ' own description. When there is no inner exception, an empty string is logged in its
            ' place.
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing subdivision", ConversionSections.Subdivisions.ToString(), EventType.[Exception].ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The parameters are not read, because the body throws straight away.
    ''' </summary>
    Public Sub ConvertCustomers(conSrc As System.Data.Odbc.OdbcConnection, ByVal conDest As System.Data.SqlClient.SqlConnection)
        ' Every call raises InvalidOperationException with the message "No Customers", so a caller
        ' that runs the customer step must catch this exception or not call the method.
        Throw New InvalidOperationException(message:="No Customers")
    End Sub

End Module
