Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO

' The sections share one destination and one export folder, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the section tests share: the export folder that the text source serves, the destination
''' behind the SQL Server stand-in, and the main window the module reads its choices from. The
''' README's test command starts both stand-ins and sets the variables read here.
''' </summary>
Friend Module TestEnv

    Friend ReadOnly DestConnectionString As String = Environment.GetEnvironmentVariable("BELLAREX_DEST")
    Friend ReadOnly ExportFolder As String = Environment.GetEnvironmentVariable("BELLAREX_EXPORT")
    Friend Const SourceDsn As String = "BellaRexText;UID=sa;PWD=x"

    ''' <summary>
    ''' Writes one export file: the header, then one line per row, as the county system exports
    ''' them (fields holding a comma are quoted).
    ''' </summary>
    Friend Sub WriteExport(fileName As String, header As String, ParamArray rows() As String)
        File.WriteAllLines(Path.Combine(ExportFolder, fileName), {header}.Concat(rows))
    End Sub

    ''' <summary>
    ''' Empties the destination's converted rows (the rows the county system holds stay) and the
    ''' resource folder, and resets the main window, so that each test starts from the same state.
    ''' </summary>
    Friend Function Fresh() As String
        Using con As New SqlConnection(DestConnectionString)
            con.Open()
            For Each t In {"Documents", "DocumentInstruments", "ConversionKeys", "EventLogs", "ConversionLogs", "Legals",
                           "Subdivisions", "BirthAndDeath", "MarriageLicenses", "MarriageParties", "Parties", "PartyAddresses", "Images"}
                Using cmd As New SqlCommand("DELETE FROM " & t, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim resources As String = Path.Combine(Path.GetTempPath(), "bellarex-res-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(resources)
        Exec("UPDATE Options SET OptionValue = @v WHERE OptionKey = 'resource_path'", "@v", resources)
        ConversionStorage.DataController.Storage.ConnectionString = DestConnectionString
        Dim f = Global.BellaRex.My.MyProject.Forms.frmMain
        f.txtSrcImages.Text = String.Empty
        f.txtStartDoc.Text = String.Empty
        f.txtDate.Text = String.Empty
        f.txtTiffsSplit.Text = String.Empty
        f.cboDepartments.Text = String.Empty
        f.radCopy.Checked = True
        Return resources
    End Function

    ''' <summary>
    ''' A fresh source image root, set as the main window's txtSrcImages, holding a copy of the
    ''' three-page test TIFF at each relative path given.
    ''' </summary>
    Friend Function SourceImages(ParamArray relativeFiles() As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "bellarex-src-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(root)
        For Each f In relativeFiles
            Dim target As String = Path.Combine(root, f)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "three.tif"), target)
        Next
        Global.BellaRex.My.MyProject.Forms.frmMain.txtSrcImages.Text = root
        Return root
    End Function

    ''' <summary>Adds an instrument the county system holds, unless it is there already.</summary>
    Friend Sub EnsureInstrument(name As String)
        If CInt(Scalar("SELECT COUNT(*) FROM Instruments WHERE Name = @n", "@n", name)) = 0 Then
            Exec("INSERT INTO Instruments (Name, Code) VALUES (@n, '')", "@n", name)
        End If
    End Sub

    ''' <summary>Runs one section sub over fresh connections, as frmMain does.</summary>
    Friend Sub RunSection(section As Action(Of OdbcConnection, SqlConnection))
        Using src As New OdbcConnection("DSN=" & SourceDsn), dest As New SqlConnection(DestConnectionString)
            src.Open()
            dest.Open()
            section(src, dest)
        End Using
    End Sub

    Friend Function Exec(sql As String, ParamArray nameValues() As Object) As Integer
        Using con As New SqlConnection(DestConnectionString), cmd As New SqlCommand(sql, con)
            For i As Integer = 0 To nameValues.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
            con.Open()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Friend Function Scalar(sql As String, ParamArray nameValues() As Object) As Object
        Return Rows(sql, nameValues).Select(Function(r) r(0)).FirstOrDefault()
    End Function

    ''' <summary>Every row of a query against the destination, each as its column values.</summary>
    Friend Function Rows(sql As String, ParamArray nameValues() As Object) As List(Of Object())
        Dim result As New List(Of Object())
        Using con As New SqlConnection(DestConnectionString), cmd As New SqlCommand(sql, con)
            For i As Integer = 0 To nameValues.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
            con.Open()
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    Dim values(dr.FieldCount - 1) As Object
                    dr.GetValues(values)
                    result.Add(values)
                End While
            End Using
        End Using
        Return result
    End Function

End Module
