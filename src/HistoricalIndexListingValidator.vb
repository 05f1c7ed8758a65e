Imports ConversionStorage.Domain

''' <summary>
''' Holds one historical index folder's name and parent listing ID and builds the
''' HistoricalIndexListing in Validate. A top-level folder keeps the parent ID 0.
''' </summary>
Public Class HistoricalIndexListingValidator

    Private sName As String = String.Empty
    Private iParentID As Integer = 0

    Public Sub setName(ByVal name As String)

        If name Is Nothing Then
            sName = name
        ElseIf name.Length > 100 Then
            Throw New ArgumentOutOfRangeException("Name", "Historical Index Listing name must be 100 characters or fewer")
        Else
            sName = name
        End If

    End Sub

    Public Sub setParentID(ByVal parentID As Integer)
        ' Only negative IDs are rejected; 0 means the listing has no parent.
        If parentID < 0 Then
            Throw New ArgumentOutOfRangeException("ParentID", "Historical Index Listing parent ID must be zero or greater")
        End If

        iParentID = parentID
    End Sub

    ''' <summary>
    ''' A listing without a name yields Nothing instead of an exception, so callers must check the
    ''' result.
    ''' </summary>
    Public Function Validate() As HistoricalIndexListing
        If String.IsNullOrEmpty(sName) Then
            Return Nothing
        End If

        Dim l As New HistoricalIndexListing() With {
            .Name = sName,
            .ParentID = iParentID
            }

        Return l
    End Function

End Class
