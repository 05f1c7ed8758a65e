' Collects one document party's document ID, name, grantor-or-grantee role and sort order, then
' builds a Party domain object. Validate returns Nothing instead of throwing when no positive
' document ID was set. An over-long name either throws or, when logging objects are supplied, is
' cut to 70 characters and a truncation entry is recorded.
Imports ConversionStorage.Domain

Public Class PartiesValidator

    Enum PartyType
        Grantor = 1
        Grantee = 2
    End Enum

    Private iDocID As Integer
    Private sPartyName As String
    Private tPartyType As PartyType
    Private iSortOrder As Integer

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Sub setPartyName(ByVal PartyName As String)
        ' Passes no logging objects, so names over 70 characters always throw here.
        setPartyName(PartyName, False, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The template instance itself is modified and added to the list, so a template reused across
    ''' calls appears in logs several times as one shared object. For example, a 75-character name
    ''' keeps its first 70 characters. Nothing must not be passed, because Length is read first.
    ''' </summary>
    Public Sub setPartyName(ByVal pn As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If (pn.Length <= 70) Then
            sPartyName = pn
        ElseIf (logMessage And logs IsNot Nothing And logTemplate IsNot Nothing) Then
            logTemplate.OriginalValue = pn
            logTemplate.NewValue = pn.Substring(0, 70)
            logTemplate.Comment = "Truncating party name"
            logTemplate.Type = GlobalMethods.EventType.Truncation.ToString
            logs.Add(logTemplate)
            pn = pn.Substring(0, 70)
            sPartyName = pn
        Else
            Throw New ArgumentOutOfRangeException("Party Name", "Party name must be 70 characters or fewer")
        End If
    End Sub

    Public Sub setPartyType(ByVal PartyType As PartyType)
        tPartyType = PartyType
    End Sub

    Public Sub setSortOrder(ByVal SortOrder As Integer)
        ' Zero and negative values throw ArgumentException. A validator that never calls this
        ' passes SortOrder 0 to Validate.
        If SortOrder <= 0 Then
            Throw New ArgumentException("SortOrder needs to be positive: " & SortOrder)
        Else
            iSortOrder = SortOrder
        End If
    End Sub

    Public Function Validate() As Party
        Dim p As New Party()
        p.DocumentID = iDocID
        p.PartyName = sPartyName
        p.PartyType = tPartyType
        p.SortOrder = iSortOrder

        ' The party is built first but returned only for a positive document ID, so callers must
        ' handle Nothing.
        If (iDocID > 0) Then
            Return p
        Else
            Return Nothing
        End If
    End Function

End Class
