' Stands in for the Microsoft Text Driver (used in CSV mode of the Microsoft SQL Server stand-in) for
' testing here: loads each *.csv file of an export folder into a table named like the file.
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite
Imports Microsoft.VisualBasic.FileIO

Public Module CsvFolder

    ''' <summary>
    ''' Opens a new in-memory database holding one table per *.csv file of the folder, read afresh.
    ''' The header row names the columns; every value is text and an empty field is NULL.
    ''' </summary>
    Public Function Load(folder As String) As SqliteConnection
        Dim con As New SqliteConnection("Data Source=:memory:")
        con.Open()
        Dim options As New EnumerationOptions With {.MatchCasing = MatchCasing.CaseInsensitive}
        For Each fileName As String In Directory.GetFiles(folder, "*.csv", options)
            LoadFile(con, fileName)
        Next
        Return con
    End Function

    Private Sub LoadFile(con As SqliteConnection, fileName As String)
        Using parser As New TextFieldParser(New StringReader(ReadText(fileName)))
            parser.TextFieldType = FieldType.Delimited
            parser.SetDelimiters(",")
            parser.HasFieldsEnclosedInQuotes = True
            parser.TrimWhiteSpace = False
            If parser.EndOfData Then Return

            Dim names As New List(Of String)
            For Each header As String In parser.ReadFields()
                Dim name As String = header.Trim()
                If name = "" OrElse names.Contains(name, StringComparer.OrdinalIgnoreCase) Then name = "F" & (names.Count + 1)
                names.Add(name)
            Next

            Dim columns As String = String.Join(", ", names.Select(Function(n) Quote(n)))
            Using tx As SqliteTransaction = con.BeginTransaction()
                Using cmd As SqliteCommand = con.CreateCommand()
                    cmd.Transaction = tx
                    cmd.CommandText = "CREATE TABLE " & Quote(Path.GetFileName(fileName)) & " (" &
                        String.Join(", ", names.Select(Function(n) Quote(n) & " TEXT")) & ")"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "INSERT INTO " & Quote(Path.GetFileName(fileName)) & " (" & columns & ") VALUES (" &
                        String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")"
                    For i As Integer = 0 To names.Count - 1
                        cmd.Parameters.Add(New SqliteParameter("@p" & i, DBNull.Value))
                    Next
                    While Not parser.EndOfData
                        Dim fields As String() = parser.ReadFields()
                        For i As Integer = 0 To names.Count - 1
                            Dim value As String = If(i < fields.Length, fields(i), "")
                            cmd.Parameters(i).Value = If(value = "", CObj(DBNull.Value), value)
                        Next
                        cmd.ExecuteNonQuery()
                    End While
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The file's text: UTF-8 when it is valid UTF-8, otherwise Latin-1 (an ANSI export).
    ''' </summary>
    Private Function ReadText(fileName As String) As String
        Dim bytes As Byte() = File.ReadAllBytes(fileName)
        Try
            Dim text As String = New UTF8Encoding(False, True).GetString(bytes)
            Return text.TrimStart(ChrW(&HFEFF))
        Catch ex As DecoderFallbackException
            Return Encoding.Latin1.GetString(bytes)
        End Try
    End Function

    Private Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

End Module
