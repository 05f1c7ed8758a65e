' Collects a link from one document to another, using document IDs and the related document's
' number, book and page, and builds a RelatedDocument from them. A positive document ID is the
' only requirement, and Validate returns Nothing rather than throwing when it is missing.
Imports ConversionStorage.Domain

Public Class RelatedDocsValidator
    Enum Fields
        RelatedDocID
        DocID
        RelationID
        RelatedDocNumber
        RelatedBook
        RelatedPage
        PartialRelease
        FullRelease
        Released
        SortOrder
        RelatedVolCert
    End Enum

    Private iRelatedDocID As Integer = 0
    Private iDocID As Integer = 0
    Private iRelationID As Integer = 0
    Private sRelatedDocNumber As String = String.Empty
    Private sRelatedBook As String = String.Empty
    Private sRelatedPage As String = String.Empty
    Private bPartialRelease As Boolean = False
    Private bFullRelease As Boolean = False
    Private bReleased As Boolean = False
    Private iSortOrder As Integer = 0
    Private sRelatedVolCert As String = String.Empty

    Public Sub setDocID(ByVal docID As Integer)
        ' Zero and negative IDs throw, so iDocID stays 0 until a positive value arrives, which is
        ' exactly what Validate checks.
        If docID > 0 Then
            iDocID = docID
        Else
            Throw New ArgumentOutOfRangeException("DocID", "DocID must be a positive integer")
        End If
    End Sub

    ''' <summary>
    ''' No range check is made, so 0 or a negative related ID is stored and passed through.
    ''' </summary>
    Public Sub setRelatedDocID(ByVal relDoc As Integer)
        iRelatedDocID = relDoc
    End Sub

    Public Sub setRelatedDocNumber(ByVal RelatedDoc As String)
        ' The argument must not be Nothing, because Length is read directly. An empty string is
        ' accepted.
        If RelatedDoc.Length > 20 Then
            Throw New ArgumentOutOfRangeException("RelatedDocNumber", "RelatedDocNumber must be 20 characters or fewer")
        Else
            sRelatedDocNumber = RelatedDoc
        End If
    End Sub

    ''' <summary>
    ''' Book references are limited to 30 characters, and page references to 10.
    ''' </summary>
    Public Sub setRelatedBook(ByVal Book As String)
        If Book.Length > 30 Then
            Throw New ArgumentOutOfRangeException("RelatedBook", "RelatedBook must be 30 characters or fewer")
        Else
            sRelatedBook = Book
        End If
    End Sub

    Public Sub setRelatedPage(ByVal Page As String)
        If Page.Length > 10 Then
            Throw New ArgumentOutOfRangeException("RelatedPage", "RelatedPage must be 10 characters or fewer")
        Else
            sRelatedPage = Page
        End If
    End Sub

    Public Function Validate() As RelatedDocument
        ' Returns Nothing rather than throwing when setDocID was never called successfully, so
        ' callers must check the result.
        If iDocID > 0 Then
            Dim rd As New RelatedDocument
            rd.DocID = iDocID
            rd.RelatedDocID = iRelatedDocID
            rd.RelatedDocNumber = sRelatedDocNumber
            rd.RelatedBook = sRelatedBook
            rd.RelatedPage = sRelatedPage

            Return rd
        Else
            Return Nothing
        End If
    End Function

End Class
