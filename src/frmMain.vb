Imports System.Data.Odbc
Imports System.Data.SqlClient

''' <summary>
''' The main window: where the images and data come from, where they go, and which sections to
''' convert. The module reads the image and document options straight from these controls.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The text boxes start with what was typed for the last conversion.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        txtSrcImages.Text = My.Settings.ImageLocation
        txtTiffsSplit.Text = My.Settings.SplitTiffsInAdvance
        txtSourceText.Text = My.Settings.SourceText
        txtDestServer.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
        txtDestUser.Text = My.Settings.DestUser
        txtDestPassword.Text = My.Settings.DestPassword

    End Sub

    ''' <summary>
    ''' Saves the settings, opens the source (an ODBC data source name) and the destination (a SQL
    ''' login, since Mono's SqlClient cannot use Windows authentication), then runs the checked
    ''' sections in the module's order. If either connection will not open, nothing runs.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConvert.Click

        My.Settings.ImageLocation = txtSrcImages.Text
        My.Settings.SplitTiffsInAdvance = txtTiffsSplit.Text
        My.Settings.SourceText = txtSourceText.Text
        My.Settings.DestServer = txtDestServer.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.DestUser = txtDestUser.Text
        My.Settings.DestPassword = txtDestPassword.Text
        My.Settings.Save()

        Dim csb As New SqlConnectionStringBuilder
        csb.DataSource = My.Settings.DestServer
        csb.InitialCatalog = My.Settings.DestDatabase
        csb.UserID = My.Settings.DestUser
        csb.Password = My.Settings.DestPassword
        Dim cs As String = csb.ConnectionString

        Dim conSrc As New OdbcConnection("DSN=" & My.Settings.SourceText)
        Dim conDest As New SqlConnection(cs)
        Dim failures As New List(Of String)


        If OpenConnection(conSrc, "Source") AndAlso OpenConnection(conDest, "Destination") Then
            ' The storage library opens its own connections with the same string.
            ConversionStorage.DataController.Storage.ConnectionString = cs

            RunSection(chkSubdivisions, "Subdivisions", Sub() modMain.ConvertSubdivisions(conSrc, conDest), failures)
            RunSection(chkInstruments, "Instruments", Sub() modMain.ConvertInstruments(conSrc, conDest), failures)
            RunSection(chkCustomers, "Customers", Sub() modMain.ConvertCustomers(conSrc, conDest), failures)
            RunSection(chkDocuments, "Documents", Sub() modMain.ConvertDocuments(conSrc, conDest), failures)
            RunSection(chkLegals, "Legals", Sub() modMain.ConvertLegals(conSrc, conDest), failures)
            ' The historical index takes an OLE DB source, which is not opened here.
            RunSection(chkHistoricalIndex, "Historical Index", Sub() modMain.ConvertHistoricalIndex(Nothing, conDest), failures)
            RunSection(chkAssumedNames, "Assumed Names", Sub() modMain.ConvertAssumedNames(conSrc, conDest), failures)
            RunSection(chkBirth, "Birth", Sub() modMain.ConvertBirth(conSrc, conDest), failures)
            RunSection(chkDeath, "Death", Sub() modMain.ConvertDeath(conSrc, conDest), failures)
            RunSection(chkMarriage, "Marriage Licenses", Sub() modMain.ConvertMarriageLicenses(conSrc, conDest), failures)
            RunSection(chkImages, "Images", Sub() modMain.ConvertImages(conSrc, conDest), failures)

            lblStatus.Text = "Conversion complete"
            If failures.Count > 0 Then
                lblStatus.Text &= ", " & failures.Count & " section(s) failed: " & String.Join("; ", failures)
            End If
        End If

        conSrc.Close()
        conDest.Close()

    End Sub

    ''' <summary>
    ''' Opens one connection; a failure is shown in the status line as name: message.
    ''' </summary>
    Private Function OpenConnection(ByVal con As IDbConnection, ByVal name As String) As Boolean

        Try
            con.Open()
            Return True
        Catch ex As Exception
            lblStatus.Text = name & ": " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs one section when its box is checked. An exception is shown in the status line and
    ''' added to failures, and the caller goes on to the next section.
    ''' </summary>
    Private Sub RunSection(ByVal chk As CheckBox, ByVal name As String, ByVal convert As Action, ByVal failures As List(Of String))

        If Not chk.Checked Then Exit Sub

        Try
            convert()
        Catch ex As Exception
            failures.Add(name & ": " & ex.Message)
            lblStatus.Text = name & ": " & ex.Message
            Application.DoEvents()
        End Try

    End Sub

End Class
