' Copies legal descriptions, birth rows and death rows from an ODBC source into destination
' storage reached through a SQL Server connection. Each Convert routine runs its query twice. The
' first run fills a DataTable only to count rows for the progress display. The second run uses a
' data reader that passes one row at a time to a per-record processor. Legal rows are turned into
' one stored legal per lot, while birth and death rows go to ProcessBirthAndDeath with a label and
' a log list.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports System.Deployment.Application


Partial Module modMain

#Region "LEGALS"
   Public Sub ConvertLegals(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

       Dim cmdSrc As New Odbc.OdbcCommand
       Dim cmdDest As New SqlCommand
       Dim lCur As Int32 = 0
       Dim sSQL As String
       Dim daSource As New Odbc.OdbcDataAdapter
       Dim drSource As Odbc.OdbcDataReader
       Dim dSource As New DataTable
       Dim lTotalRecords As Int32 = 0

       'connect
       cmdSrc.Connection = conSrc
       cmdDest.Connection = conDest

       ' DISTINCT across all selected columns collapses duplicate export rows, and the WHERE keeps
       ' a row if at least one of subdivision, lot, block, unit or track is non-empty.
       sSQL = "SELECT DISTINCT publicid, instrumentnumber, bookreel, pageframe, publicidold, subdivision, lot, block, unit, track FROM [onyxExport.csv] WHERE subdivision <> '' or lot <> '' OR block <> '' OR unit <> '' or track <> ''"
       cmdSrc.CommandText = sSQL
       daSource.SelectCommand = cmdSrc
       ' The filled table is used only for its row count, which becomes the progress total; the
       ' reader below runs the same query again.
       daSource.Fill(dSource)
       lTotalRecords = dSource.Rows.Count
       drSource = cmdSrc.ExecuteReader

       While drSource.Read
           lCur += 1
           ProcessLegalRecords(drSource, conDest, lCur, lTotalRecords)
       End While

       drSource.Close()
       cmdSrc.Dispose()
       cmdDest.Dispose()

   End Sub

   Public Sub ProcessLegalRecords(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, ByVal cur As Integer, ByVal tot As Integer)

       Dim newLegal As ConversionStorage.Domain.Legal
       Dim legalValidator As LegalsValidator
       Dim currentlog As New ConversionStorage.Domain.ConversionLog
       currentlog.DocNumber = "Unknown"
       currentlog.ConversionSection = CStr(6)

       Try
           ' get doc number
           Dim imagefile As String = GetDataField(dr, sImageFileField)
           Dim docNumber As String = GetDataField(dr, sDocNumberField)
           Dim book As String = GetDataField(dr, "bookreel")
           Dim page As String = GetDataField(dr, "pageframe")
           Dim subdiv As String = GetDataField(dr, "subdivision")
           Dim lot As String = GetDataField(dr, "lot")
           ' Ampersands become commas so both act as lot separators, e.g. "1 & 2,3" splits into "1
           ' ", " 2" and "3", each trimmed when set.
           lot = lot.Replace("&", ",")
           Dim block As String = GetDataField(dr, "block")
           Dim unit As String = GetDataField(dr, "unit")
           Dim track As String = GetDataField(dr, "track")
           Dim oldpublicid As String = GetDataField(dr, "publicidold")

           Dim lots() As String

           lots = lot.Split(","c)

           Dim myDocNumber As String
           ' doc number
           myDocNumber = String.Empty


           ' A number ending in seven zeros keeps its first four characters and appends the old
           ' public id padded to six, so "20120000000" with id "45" gives "2012-000045".
           If docNumber.EndsWith("0000000") Then
               docNumber = docNumber.Substring(0, 4)
               oldpublicid = oldpublicid.PadLeft(6, "0"c)
               myDocNumber = String.Format("{0}-{1}", docNumber, oldpublicid)
           Else

               ' Otherwise the fifth character is dropped: "20120123456" becomes "2012-123456".
               ' Numbers shorter than eleven characters throw here, and the Catch logs them.
               docNumber = docNumber.Substring(0, 4) & "-" & docNumber.Substring(5, 6)
               myDocNumber = docNumber
           End If
           currentlog.DocNumber = myDocNumber

           Dim docID As Integer
           ' An all-zero raw number is looked up by book and page instead; the formatted number
           ' above is still used for logging.
           If GetDataField(dr, sDocNumberField).Equals("00000000000") Then
               docID = GetDocID(conDest, book, page)
           Else

               docID = GetKeyId(conDest, myDocNumber, imagefile)
           End If

           Dim aLot As String
           For Each aLot In lots

               legalValidator = New LegalsValidator()
               ' The sort value is fetched for every lot and set one past the value returned for
               ' this document.
               Dim legalSort As Integer = getLegalSort(conDest, docID) + 1
               legalValidator.setLegalSort(legalSort)
               ' A docID of 0 means no match. The row is logged as an error and then thrown, so
               ' the Catch also logs an exception and no legal is stored for the row.
               If docID = 0 Then
                   WriteConversionLog(currentlog.DocID, currentlog.DocNumber, String.Empty, String.Empty, "The given document number or book and page could not be found in the instrument table.", "", "Unknown Instrument", currentlog.ConversionSection, ConversionLogType.Error)
                   Throw New System.InvalidOperationException
               Else

                   legalValidator.setDocID(docID)
                   currentlog.DocID = docID
               End If

               legalValidator.setNotes(subdiv)
               legalValidator.setLot(aLot.Trim)
               legalValidator.setBlock(block)
               legalValidator.setCustom1(unit)
               legalValidator.setCustom2(track)
               newLegal = legalValidator.Validate()
               ' Progress is reported once per lot, so a multi-lot row updates the status several
               ' times with the same counter.
               UpdateStatus("Converting legals for doc " & currentlog.DocNumber, cur, tot, False)
               'save
               legals.StoreLegal(newLegal)
           Next
       Catch ex As Exception
           ' Exceptions are logged and not rethrown, so the caller's reader loop continues with
           ' the next row.
           WriteConversionLog(currentlog.DocID, currentlog.DocNumber, String.Empty, String.Empty, ex.Message, String.Empty, "Exception occurred writing legal record", currentlog.ConversionSection, ConversionLogType.Exception)
       End Try

   End Sub

#End Region

#Region "BIRTH"
   Public Sub ConvertBirth(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
       Dim cmdSrc As New Odbc.OdbcCommand
       Dim cmdDest As New SqlCommand
       Dim iCount As Integer
       Dim daSource As New Odbc.OdbcDataAdapter
       Dim drSource As Odbc.OdbcDataReader
       Dim dSource As New DataTable
       Dim conversionLogsList As New List(Of ConversionLog)

       cmdSrc.Connection = conSrc
       cmdDest.Connection = conDest

       iCount = 0

       Dim sSQL As String
       Dim lTotalRecords As Integer = 0

       ' The table name comes from birthTable and is concatenated directly into the query.
       sSQL = "SELECT * FROM " & birthTable
       cmdSrc.CommandText = sSQL
       daSource.SelectCommand = cmdSrc
       daSource.Fill(dSource)
       lTotalRecords = dSource.Rows.Count
       drSource = cmdSrc.ExecuteReader

       While drSource.Read
           iCount += 1
           ' The log list is created per call and shared by every row of this run; "Birth" tells
           ' the shared processor which record type it is handling.
           ProcessBirthAndDeath(drSource, conDest, iCount, lTotalRecords, "Birth", conversionLogsList)
       End While

       drSource.Close()
       cmdSrc.Dispose()
       cmdDest.Dispose()

   End Sub
#End Region
#Region "DEATH"
   Public Sub ConvertDeath(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
       Dim cmdSrc As New Odbc.OdbcCommand
       Dim cmdDest As New SqlCommand
       Dim iCount As Integer
       Dim daSource As New Odbc.OdbcDataAdapter
       Dim drSource As Odbc.OdbcDataReader
       Dim dSource As New DataTable
       Dim conversionLogsList As New List(Of ConversionLog)

       cmdSrc.Connection = conSrc
       cmdDest.Connection = conDest

       iCount = 0

       Dim sSQL As String
       Dim lTotalRecords As Integer = 0

       sSQL = "SELECT * FROM " & deathTable
       cmdSrc.CommandText = sSQL
       daSource.SelectCommand = cmdSrc
       daSource.Fill(dSource)
       lTotalRecords = dSource.Rows.Count
       drSource = cmdSrc.ExecuteReader

       While drSource.Read
           iCount += 1
           ' This mirrors ConvertBirth but reads deathTable and passes the "Death" label with its
           ' own per-call log list.
           ProcessBirthAndDeath(drSource, conDest, iCount, lTotalRecords, "Death", conversionLogsList)
       End While

       drSource.Close()
       cmdSrc.Dispose()
       cmdDest.Dispose()

   End Sub
#End Region

End Module
