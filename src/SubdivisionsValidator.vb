Imports ConversionStorage.Domain

''' <summary>
''' Collects one subdivision's name and code and builds the Subdivision in Validate. The name is
''' required and limited to 100 characters; the code is limited to 20.
''' </summary>
Public Class SubdivisionsValidator

    Private sSubdivisionName As String = String.Empty
    Private sSubdivisionCode As String = String.Empty

    Public Sub setSubdivisionName(ByVal SubdivisionName As String)

        ' The caller stores whatever Validate returns without checking it, so a missing name is
        ' refused here rather than built into an empty subdivision.
        If String.IsNullOrEmpty(SubdivisionName) Then
            Throw New ArgumentNullException("SubdivisionName", "Subdivision name is required")
        End If

        If SubdivisionName.Length > 100 Then
            Throw New ArgumentOutOfRangeException("SubdivisionName", "Subdivision name must be 100 characters or fewer")
        End If

        sSubdivisionName = SubdivisionName
    End Sub

    Public Sub setSubdivisionCode(ByVal SubdivisionCode As String)

        If SubdivisionCode Is Nothing Then
            sSubdivisionCode = SubdivisionCode
        ElseIf SubdivisionCode.Length > 20 Then
            Throw New ArgumentOutOfRangeException("SubdivisionCode", "Subdivision code must be 20 characters or fewer")
        Else
            sSubdivisionCode = SubdivisionCode
        End If

    End Sub

    ''' <summary>
    ''' No checks run here; the setters already enforced the limits.
    ''' </summary>
    Public Function Validate() As Subdivision
        Dim s As New Subdivision() With {
            .Name = sSubdivisionName,
            .Code = sSubdivisionCode
            }

        Return s
    End Function

End Class
