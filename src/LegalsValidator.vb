Imports ConversionStorage.Domain

''' <summary>
''' Collects one legal description of a document and builds the Legal in Validate. The document ID
''' and the sort number must be positive; Notes is limited to 255 characters and Lot, Block,
''' Custom1 and Custom2 to 50 each.
''' </summary>
Public Class LegalsValidator

    Private iDocID As Integer = 0
    Private iLegalSort As Integer = 0
    Private sNotes As String = String.Empty
    Private sLot As String = String.Empty
    Private sBlock As String = String.Empty
    Private sCustom1 As String = String.Empty
    Private sCustom2 As String = String.Empty

    Public Sub setLegalSort(ByVal LegalSort As Integer)
        If LegalSort <= 0 Then
            Throw New ArgumentOutOfRangeException("LegalSort", "LegalSort must be greater than zero")
        End If

        iLegalSort = LegalSort
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        If DocID <= 0 Then
            Throw New ArgumentOutOfRangeException("DocID", "DocID must be greater than zero")
        End If

        iDocID = DocID
    End Sub

    Public Sub setNotes(ByVal Notes As String)

        If Notes Is Nothing Then
            sNotes = Notes
        ElseIf Notes.Length > 255 Then
            Throw New ArgumentOutOfRangeException("Notes", "Notes must be 255 characters or fewer")
        Else
            sNotes = Notes
        End If

    End Sub

    Public Sub setLot(ByVal Lot As String)

        If Lot Is Nothing Then
            sLot = Lot
        ElseIf Lot.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Lot", "Lot must be 50 characters or fewer")
        Else
            sLot = Lot
        End If

    End Sub

    Public Sub setBlock(ByVal Block As String)

        If Block Is Nothing Then
            sBlock = Block
        ElseIf Block.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Block", "Block must be 50 characters or fewer")
        Else
            sBlock = Block
        End If

    End Sub

    Public Sub setCustom1(ByVal Custom1 As String)

        If Custom1 Is Nothing Then
            sCustom1 = Custom1
        ElseIf Custom1.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Custom1", "Custom1 must be 50 characters or fewer")
        Else
            sCustom1 = Custom1
        End If

    End Sub

    Public Sub setCustom2(ByVal Custom2 As String)

        If Custom2 Is Nothing Then
            sCustom2 = Custom2
        ElseIf Custom2.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Custom2", "Custom2 must be 50 characters or fewer")
        Else
            sCustom2 = Custom2
        End If

    End Sub

    ''' <summary>
    ''' No checks run here; the setters already enforced the limits. A DocID or LegalSort that was
    ''' never set goes out as 0.
    ''' </summary>
    Public Function Validate() As Legal
        Dim l As New Legal() With {
            .DocID = iDocID,
            .LegalSort = iLegalSort,
            .Notes = sNotes,
            .Lot = sLot,
            .Block = sBlock,
            .Custom1 = sCustom1,
            .Custom2 = sCustom2
            }

        Return l
    End Function

End Class
