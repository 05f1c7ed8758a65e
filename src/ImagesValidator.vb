''' <summary>
''' Holds one page image of a document: its document ID, file name, page number and relative path.
''' Validate builds the Image record, or returns Nothing when no document was set.
''' </summary>
Public Class ImagesValidator

    Private iDocID As Integer = 0
    Private sFileName As String = String.Empty
    Private iPageNumber As Integer = 0
    Private sRelativePath As String = String.Empty

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Sub setFileName(ByVal fileName As String)

        If fileName.Length > 50 Then
            Throw New ArgumentOutOfRangeException("File Name", "Image file name must be 50 characters or fewer")
        End If

        sFileName = fileName
    End Sub

    Public Sub setPageNumber(ByVal page As Integer)
        If page <= 0 Then
            Throw New ArgumentOutOfRangeException("PageNumber", "Image page number must be greater than zero")
        End If

        iPageNumber = page
    End Sub

    Public Sub setRelativePath(ByVal path As String)
        If path.Length > 255 Then
            Throw New ArgumentOutOfRangeException("Relative Path", "Image relative path must be 255 characters or fewer")
        End If

        sRelativePath = path
    End Sub

    ''' <summary>
    ''' A DocID of 0 or less yields Nothing instead of an exception, so callers must check the
    ''' result.
    ''' </summary>
    Public Function Validate() As ConversionStorage.Domain.Image
        If iDocID <= 0 Then
            Return Nothing
        End If

        Dim i As New ConversionStorage.Domain.Image() With {
            .DocID = iDocID,
            .PageNumber = iPageNumber,
            .FileName = sFileName,
            .RelativePath = sRelativePath
            }

        Return i
    End Function

End Class
