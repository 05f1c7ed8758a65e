''' <summary>
''' Collects a historical index image's listing ID, relative path, file name and page number through
''' setters that reject negative numbers or text over 30 characters; Validate then copies whatever
''' values are held into a HistoricalIndexImage.
''' </summary>
Public Class HistoricalIndexImageValidator

    Private iHistoricalIndexListingID As Integer = 0
    Private sRelativePath As String = String.Empty
    Private sFileName As String = String.Empty
    Private iPageNumber As Integer = 0


    Public Sub setIndexListingID(ByVal listingID As Integer)
        ' Only negative IDs throw, so 0 is accepted, and 0 is also the value when this setter is
        ' never called.
        If listingID < 0 Then
            Throw New ArgumentOutOfRangeException("HistoricalIndexListingID", "Historical Index Listing ID must be greater than zero")
        End If

        iHistoricalIndexListingID = listingID
    End Sub

    Public Sub setRelativePath(ByVal path As String)
        ' A 31-character path throws and the previous path stays. Nothing throws
        ' NullReferenceException when Length is read.
        If path.Length > 30 Then
            Throw New ArgumentOutOfRangeException("Relative Path", "Historical Index Image relative path must be 30 characters or fewer")
        End If

        sRelativePath = path
    End Sub

    Public Sub setFileName(ByVal fileName As String)

        ' Same 30-character limit as the relative path. A longer name throws and leaves the
        ' previous name.
        If fileName.Length > 30 Then
            Throw New ArgumentOutOfRangeException("File Name", "Historical Index Image file name must be 30 characters or fewer")
        End If

        sFileName = fileName
    End Sub

    Public Sub setPageNumber(ByVal page As Integer)
        ' Only negatives throw, so page 0 is stored.
        If page < 0 Then
            Throw New ArgumentOutOfRangeException("PageNumber", "Historical Index Image page number must be greater than zero")
        End If

        iPageNumber = page
    End Sub

    Public Function Validate() As ConversionStorage.Domain.HistoricalIndexImage
        ' Builds the record with no further checks, so unset fields keep their defaults of 0 and
        ' empty strings.
        Dim d As New ConversionStorage.Domain.HistoricalIndexImage With {
            .HistoricalIndexListingID = iHistoricalIndexListingID,
            .RelativePath = sRelativePath,
            .FileName = sFileName,
            .PageNumber = iPageNumber
            }

        Return d
    End Function

End Class
