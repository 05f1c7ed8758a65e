''' <summary>
''' Each section run through the module's own Convert sub, from export files made for the test, into
''' the destination behind the SQL Server stand-in.
''' </summary>
Public Class SectionTests

    <Fact>
    Public Sub Subdivisions_become_one_row_each()
        Fresh()
        ' Oak Hills appears on two lots and River Bend on one, and they give two rows, so each
        ' subdivision name is stored once.
        WriteExport("OPR.csv", "Subdivision,Lot", "Oak Hills,1", "Oak Hills,2", "River Bend,3")

        ' RunSection opens the ODBC source over the export folder and the destination, then hands
        ' both to the section.
        RunSection(AddressOf modMain.ConvertSubdivisions)

        Assert.Equal({"Oak Hills", "River Bend"}, Rows("SELECT Name FROM Subdivisions ORDER BY Name").Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub Instruments_store_the_fixed_list()
        Fresh()
        ' Counting first lets the test hold whatever instruments the destination already has; the
        ' section adds 108 of them and stores an empty Code.
        Dim before As Integer = CInt(Scalar("SELECT COUNT(*) FROM Instruments"))

        RunSection(AddressOf modMain.ConvertInstruments)

        Assert.Equal(before + 108, CInt(Scalar("SELECT COUNT(*) FROM Instruments")))
        Assert.Equal("", Scalar("SELECT Code FROM Instruments WHERE Name = 'Deed of Trust'"))
    End Sub

    <Fact>
    Public Sub Customer_row_keeps_its_credit_and_debit_answers()
        Fresh()
        ' Fresh leaves Customers alone, so the table is emptied here before the one customer is
        ' written.
        Exec("DELETE FROM Customers")
        WriteExport("customers.csv", "Name,Address1,Address2,City,State,Zip,Phone,Fax,EMail,Contact,CreditCustomer,DebitCustomer,CustomerCode", "Acme,,,,TX,,,,,,N,Y,AC1")

        ' ProcessCustomers handles one reader row at a time, so the lambda reads the first row of
        ' customers.csv and passes it with 1 and 1 as the numeric arguments.
        RunSection(Sub(src, dest)
                       Using cmd As New Odbc.OdbcCommand("SELECT * FROM customers.csv", src), dr = cmd.ExecuteReader()
                           dr.Read()
                           modMain.ProcessCustomers(dr, dest, 1, 1, New List(Of ConversionStorage.Domain.ConversionLog))
                       End Using
                   End Sub)

        ' CreditCustomer N and DebitCustomer Y become False and True in the Credit and Debit
        ' columns.
        Assert.Equal(New Object() {"Acme", False, True}, Rows("SELECT CustName, Credit, Debit FROM Customers").Single())
    End Sub

    ''' <summary>
    ''' Four exported documents: an old-style number rebuilt from publicidold, a new-style number,
    ''' and two with a style that Instrument Mapping.csv does not list, one of them numbered all
    ''' zeros with the second one's book and page.
    ''' </summary>
    Private Sub ExportDocuments()
        ' Deed is added if missing so that the WD style, which the mapping sends to Deed,
        ' resolves; the XX style has no mapping.
        EnsureInstrument("Deed")
        WriteExport("Instrument Mapping.csv", "old,new", "WD,Deed")
        WriteExport("onyxExport.csv", "publicid,instrumentnumber,instrumentdate,filedate,bookreel,pageframe,accountcode,plus,mailname,address,city,state,zip,style,pages,publicidold,imagedirectory,subdivision,lot,block,unit,track",
                    "P1,20150000000,2015-01-02 00:00:00,2015-01-05 10:30:00,B1,P1,AC,,John Doe,1 Main St,Houston,TX,77001,WD,3,123,\\192.168.1.5\img\,Oak Hills,""1 & 2, 3"",A,U1,T1",
                    "P2,20151001234,2015-02-02 00:00:00,2015-02-03 14:00:00,B2,P2,AC,,Jane Roe,2 Elm St,Austin,TX,,WD,2,456,\\192.168.1.5\img\,,,,,",
                    "P3,20151009999,2015-03-02 00:00:00,2015-03-03 09:00:00,B3,P3,AC,,Ann Poe,3 Oak St,Dallas,TX,75001,XX,1,789,\\192.168.1.5\img\,,7,,,",
                    "P4,00000000000,2015-04-02 00:00:00,2015-04-03 09:00:00,B2,P2,AC,,Al Fox,4 Ash St,Waco,TX,76701,XX,1,4,\\192.168.1.5\img\,,9,,,")
    End Sub

    <Fact>
    Public Sub Documents_become_records_with_key_instrument_and_event()
        Fresh()
        ExportDocuments()
        ' ConvertDocuments reads the department from the main window's combo box, and the
        ' DepartmentID checked below comes from Marriage.
        Global.BellaRex.My.MyProject.Forms.frmMain.cboDepartments.Text = "Marriage"

        RunSection(AddressOf modMain.ConvertDocuments)

        Dim docs = Rows("SELECT DocID, DocNumber, DocumentDate, RecordDateTime, DepartmentID, ReturnTo, ReturnAdd1, ReturnCity, ReturnState, ReturnZip, Pages FROM Documents ORDER BY DocNumber")
        ' Two of the four rows convert. P1's 20150000000 has only zeros after the year, so it is
        ' rebuilt from publicidold 123 as 2015-000123, and P2 gives 2015-001234; the two XX rows
        ' are absent.
        Assert.Equal({"2015-000123", "2015-001234"}, docs.Select(Function(r) CStr(r(1))))
        Dim first = docs(0)
        ' DocumentDate keeps only the instrument date, and RecordDateTime takes the file date
        ' together with its time.
        Assert.Equal({#1/2/2015#, #1/5/2015 10:30:00 AM#}, {CDate(first(2)), CDate(first(3))})
        Assert.Equal(Scalar("SELECT DepartmentID FROM Departments WHERE Name = 'Marriage'"), first(4))
        ' From ReturnTo onward the columns hold the mail name, address, city, state, zip and page
        ' count, compared as text.
        Assert.Equal({"John Doe", "1 Main St", "Houston", "TX", "77001", "3"}, first.Skip(5).Select(Function(v) CStr(v)))
        Dim docID = first(0)
        ' The mapped instrument is linked to the document, with bookreel and pageframe stored as
        ' Book and Page.
        Assert.Equal({Scalar("SELECT InstrumentID FROM Instruments WHERE Name = 'Deed'"), "B1", "P1"}, Rows("SELECT InstrumentID, Book, Page FROM DocumentInstruments WHERE DocID = @d", "@d", docID).Single())
        ' ConversionKeys ties the new DocID to the document number, the Recorder department and
        ' the publicid.
        Assert.Equal({"2015-000123", "Recorder", "P1"}, Rows("SELECT DocumentID, Department, AttachmentID FROM ConversionKeys WHERE DocID = @d", "@d", docID).Single())
        ' An event is logged at the recording date and time.
        Assert.Equal(#1/5/2015 10:30:00 AM#, CDate(Scalar("SELECT EventDate FROM EventLogs WHERE DocID = @d", "@d", docID)))
        ' The style missing from the mapping is logged, and that row is skipped.
        Assert.Equal("Exception occurred creating document record", Scalar("SELECT Comment FROM ConversionLogs WHERE DocNumber = '2015-009999'"))
    End Sub

    <Fact>
    Public Sub Legals_store_each_lot_and_log_an_unconverted_document()
        Fresh()
        ExportDocuments()
        RunSection(AddressOf modMain.ConvertDocuments)

        RunSection(AddressOf modMain.ConvertLegals)

        ' Legals find their document through ConversionKeys, so ConvertDocuments has to run before
        ' ConvertLegals.
        Dim docID = Scalar("SELECT DocID FROM ConversionKeys WHERE DocumentID = '2015-000123'")
        Dim legals = Rows("SELECT LegalSort, Lot, Block, Notes, Custom1, Custom2 FROM Legals WHERE DocID = @d ORDER BY LegalSort", "@d", docID)
        ' The lot field 1 & 2, 3 is split into three lots, which are numbered 1 to 3 in LegalSort.
        Assert.Equal({"1 1", "2 2", "3 3"}, legals.Select(Function(r) r(0) & " " & r(1)))
        ' The block, subdivision, unit and track are stored as Block, Notes, Custom1 and Custom2
        ' on each lot.
        Assert.Equal({"A", "Oak Hills", "U1", "T1"}, legals(2).Skip(2).Select(Function(v) CStr(v)))
        ' Four rows in all: three lots for the first document and lot 9 from the all-zero row.
        Assert.Equal(4, CInt(Scalar("SELECT COUNT(*) FROM Legals")))
        ' The XX document was never converted, so it gets an Unknown Instrument error instead of
        ' legals.
        Assert.Equal("Unknown Instrument", Scalar("SELECT Comment FROM ConversionLogs WHERE DocNumber = '2015-009999' AND Type = 'Error'"))
        ' An all-zero number is found by its book and page.
        Assert.Equal("9", Scalar("SELECT l.Lot FROM Legals l JOIN ConversionKeys k ON k.DocID = l.DocID WHERE k.DocumentID = '2015-001234'"))
    End Sub


    ''' <summary>
    ''' The section writes a document's pages under resources, Images, the department, then the
    ''' year, abbreviated month and day of the recording date.
    ''' </summary>
    Private Function PageFolder(resources As String, department As String, recorded As Date) As String
        Return IO.Path.Combine(resources, "Images", department, Format(recorded, "yyyy"), Format(recorded, "MMM"), Format(recorded, "dd"))
    End Function

    <Fact>
    Public Sub Images_split_a_multipage_tiff_into_pages_and_log_a_missing_document()
        Dim resources As String = Fresh()
        ExportDocuments()
        RunSection(AddressOf modMain.ConvertDocuments)
        ' P1 and P3 get the three-page test TIFF, while P2's file is plain text, so its conversion
        ' fails.
        Dim root As String = SourceImages("img/P1.tif", "img/P3.tif")
        IO.File.WriteAllText(IO.Path.Combine(root, "img", "P2.tif"), "not a TIFF")
        ' radMove makes the section move the source files instead of copying them, and Fresh sets
        ' radCopy back.
        Global.BellaRex.My.MyProject.Forms.frmMain.radMove.Checked = True

        RunSection(AddressOf modMain.ConvertImages)

        Dim docID = Scalar("SELECT DocID FROM ConversionKeys WHERE DocumentID = '2015-000123'")
        ' The stored path is relative to the Images folder, and the escaped backslashes in the
        ' format give the year, month abbreviation and day as folders.
        Dim relative As String = "Recorder\" & Format(#1/5/2015#, "yyyy\\MMM\\dd")
        ' Each page is named with the document number and a four-digit page index that starts at
        ' 0001.
        Assert.Equal({"1 2015-000123-0001.tif " & relative, "2 2015-000123-0002.tif " & relative, "3 2015-000123-0003.tif " & relative},
                     Rows("SELECT PageNumber, FileName, RelativePath FROM Images WHERE DocID = @d ORDER BY PageNumber", "@d", docID).Select(Function(r) String.Join(" ", r)))
        Dim folder As String = PageFolder(resources, "Recorder", #1/5/2015#)
        Dim pages As String() = IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        Assert.Equal({"2015-000123-0001.tif", "2015-000123-0002.tif", "2015-000123-0003.tif"}, pages)
        Using page = Image.FromFile(IO.Path.Combine(folder, pages(2)))
            ' The written page holds one frame, which shows the three-page source was split.
            Assert.Equal(1, page.GetFrameCount(Imaging.FrameDimension.Page))
        End Using
        ' Moved: the multi-page source is gone; the row without a converted document is logged.
        Assert.False(IO.File.Exists(IO.Path.Combine(root, "img", "P1.tif")))
        ' P3 has no converted document, so its image is logged as Document not found instead of
        ' being stored.
        Assert.Equal("Document not found", Scalar("SELECT Type FROM ConversionLogs WHERE Comment = 'Unable to identify document for image P3'"))
        ' An image that fails to convert is logged against its document.
        Assert.Equal("Exception", Scalar("SELECT Type FROM ConversionLogs WHERE DocNumber = '2015-001234' AND ConversionSection = 'Images'"))
    End Sub

    <Fact>
    Public Sub Images_pick_up_presplit_pages_after_the_start_document()
        Dim resources As String = Fresh()
        ExportDocuments()
        RunSection(AddressOf modMain.ConvertDocuments)
        Dim root As String = SourceImages("img/P1/P1-0001.tif", "img/P2/P2-0001.tif", "img/P2/P2-0002.tif")
        Dim form = Global.BellaRex.My.MyProject.Forms.frmMain
        ' With Yes, pages are read as already split from a folder per publicid. With 20150000000
        ' as the start, P1's pages are skipped and only P2's two pages are converted.
        form.txtTiffsSplit.Text = "Yes"
        form.txtStartDoc.Text = "20150000000"

        RunSection(AddressOf modMain.ConvertImages)

        Assert.Equal({"2015-001234-0001.tif", "2015-001234-0002.tif"}, Rows("SELECT FileName FROM Images ORDER BY FileName").Select(Function(r) CStr(r(0))))
        ' Both pages land in the folder for P2's recording day.
        Assert.Equal(2, IO.Directory.GetFiles(PageFolder(resources, "Recorder", #2/3/2015#)).Length)
        ' Copied: the source pages stay.
        Assert.True(IO.File.Exists(IO.Path.Combine(root, "img", "P2", "P2-0002.tif")))
    End Sub

End Class
