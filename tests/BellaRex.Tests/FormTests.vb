Imports System.Data.SqlClient

''' <summary>
''' The main window as a user runs it: the settings typed in, sections checked, Convert pressed.
''' </summary>
Public Class FormTests

    ''' <summary>The window on screen, as a click needs it; its Load has filled in the settings.</summary>
    Private Function Shown() As BellaRex.frmMain
        ' My.Forms hands back one shared frmMain instance, the same one Fresh resets and the
        ' sections read their choices from, so showing it runs its Load against that shared
        ' window.
        Dim form = Global.BellaRex.My.MyProject.Forms.frmMain
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub Convert_runs_the_checked_sections_past_a_refused_one()
        Fresh()
        EnsureInstrument("Deed")
        WriteExport("Instrument Mapping.csv", "old,new", "WD,Deed")
        WriteExport("onyxExport.csv", "publicid,instrumentnumber,instrumentdate,filedate,bookreel,pageframe,accountcode,plus,mailname,address,city,state,zip,style,pages,publicidold",
                    "P1,20151001234,2015-02-02 00:00:00,2015-02-03 14:00:00,B2,P2,AC,,Jane Roe,2 Elm St,Austin,TX,,WD,2,456")
        ' The destination fields are filled from the parts of the test connection string, so
        ' Convert writes to the same database the assertions query.
        Dim dest As New SqlConnectionStringBuilder(DestConnectionString)
        Dim form = Shown()
        form.txtSourceText.Text = SourceDsn
        form.txtDestServer.Text = dest.DataSource
        form.txtDestDatabase.Text = dest.InitialCatalog
        form.txtDestUser.Text = dest.UserID
        form.txtDestPassword.Text = dest.Password
        ' Every other section is cleared so that only Customers and Documents run; Customers is
        ' refused with No Customers, and Documents still converts after it.
        For Each section In {form.chkSubdivisions, form.chkInstruments, form.chkLegals, form.chkHistoricalIndex, form.chkAssumedNames, form.chkBirth, form.chkDeath, form.chkMarriage, form.chkImages}
            section.Checked = False
        Next
        form.chkCustomers.Checked = True
        form.chkDocuments.Checked = True

        form.btnConvert.PerformClick()

        ' Instrument number 20151001234 becomes 2015-001234: the first four digits give the year
        ' and the last six digits are kept.
        Assert.Equal("2015-001234", Scalar("SELECT DocNumber FROM Documents"))
        Assert.Equal("Conversion complete, 1 section(s) failed: Customers: No Customers", form.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub Convert_runs_nothing_when_the_destination_will_not_open()
        Fresh()
        Dim form = Shown()
        form.txtSourceText.Text = SourceDsn
        ' Nothing listens on port 1, so opening the destination fails; the status then starts with
        ' Destination: and no section runs, which leaves Documents empty.
        form.txtDestServer.Text = "127.0.0.1,1"
        form.chkDocuments.Checked = True

        form.btnConvert.PerformClick()

        Assert.StartsWith("Destination: ", form.lblStatus.Text)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM Documents")))
    End Sub

End Class
