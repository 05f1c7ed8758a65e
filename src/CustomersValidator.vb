Imports System.Data.SqlClient
Imports ConversionStorage.Domain

''' <summary>
''' Collects one customer field by field and builds the Customer in Validate. The name is required;
''' every other text setter only enforces its column's length and throws when a value is too long.
''' A Nothing value is kept as Nothing and stored as NULL.
''' </summary>
Public Class CustomersValidator

    Private sName As String = String.Empty
    Private sAddress1 As String = String.Empty
    Private sAddress2 As String = String.Empty
    Private sCity As String = String.Empty
    Private sState As String = String.Empty
    Private sZip As String = String.Empty
    Private sPhone As String = String.Empty
    Private sFax As String = String.Empty
    Private sEMail As String = String.Empty
    Private sContact As String = String.Empty
    Private bCredit As Boolean = False
    Private bDebit As Boolean = False
    Private sExternalID As String = String.Empty

    Public Sub setName(ByVal value As String)

        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("Name", "Customer name is required")
        ElseIf value.Length > 100 Then
            Throw New ArgumentOutOfRangeException("Name", "Name must be 100 characters or fewer")
        Else
            sName = value
        End If

    End Sub

    Public Sub setAddress1(ByVal value As String)

        If value Is Nothing Then
            sAddress1 = value
        ElseIf value.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Address1", "Address1 must be 50 characters or fewer")
        Else
            sAddress1 = value
        End If

    End Sub

    Public Sub setAddress2(ByVal value As String)

        If value Is Nothing Then
            sAddress2 = value
        ElseIf value.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Address2", "Address2 must be 50 characters or fewer")
        Else
            sAddress2 = value
        End If

    End Sub

    Public Sub setCity(ByVal value As String)

        If value Is Nothing Then
            sCity = value
        ElseIf value.Length > 50 Then
            Throw New ArgumentOutOfRangeException("City", "City must be 50 characters or fewer")
        Else
            sCity = value
        End If

    End Sub

    Public Sub setState(ByVal value As String)

        If value Is Nothing Then
            sState = value
        ElseIf value.Length > 2 Then
            Throw New ArgumentOutOfRangeException("State", "State must be 2 characters or fewer")
        Else
            sState = value
        End If

    End Sub

    Public Sub setZip(ByVal value As String)

        If value Is Nothing Then
            sZip = value
        ElseIf value.Length > 10 Then
            Throw New ArgumentOutOfRangeException("Zip", "Zip must be 10 characters or fewer")
        Else
            sZip = value
        End If

    End Sub

    Public Sub setPhone(ByVal value As String)

        If value Is Nothing Then
            sPhone = value
        ElseIf value.Length > 20 Then
            Throw New ArgumentOutOfRangeException("Phone", "Phone must be 20 characters or fewer")
        Else
            sPhone = value
        End If

    End Sub

    Public Sub setFax(ByVal value As String)

        If value Is Nothing Then
            sFax = value
        ElseIf value.Length > 20 Then
            Throw New ArgumentOutOfRangeException("Fax", "Fax must be 20 characters or fewer")
        Else
            sFax = value
        End If

    End Sub

    Public Sub setEMail(ByVal value As String)

        If value Is Nothing Then
            sEMail = value
        ElseIf value.Length > 100 Then
            Throw New ArgumentOutOfRangeException("EMail", "EMail must be 100 characters or fewer")
        Else
            sEMail = value
        End If

    End Sub

    Public Sub setContact(ByVal value As String)

        If value Is Nothing Then
            sContact = value
        ElseIf value.Length > 50 Then
            Throw New ArgumentOutOfRangeException("Contact", "Contact must be 50 characters or fewer")
        Else
            sContact = value
        End If

    End Sub

    ''' <summary>
    ''' "Y", "YES", "TRUE" and "1", in any case and with surrounding spaces ignored, mark a credit
    ''' customer (in setDebit, a debit customer). Anything else, Nothing included, leaves the
    ''' customer without credit.
    ''' </summary>
    Public Sub setCredit(ByVal value As String)
        bCredit = isYes(value)
    End Sub

    Public Sub setDebit(ByVal value As String)
        bDebit = isYes(value)
    End Sub

    Private Shared Function isYes(ByVal value As String) As Boolean
        Select Case Trim(value & "").ToUpper()
            Case "Y", "YES", "TRUE", "1"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Sub setExternalID(ByVal value As String)

        If value Is Nothing Then
            sExternalID = value
        ElseIf value.Length > 20 Then
            Throw New ArgumentOutOfRangeException("ExternalID", "ExternalID must be 20 characters or fewer")
        Else
            sExternalID = value
        End If

    End Sub

    ''' <summary>
    ''' The setters already enforced every limit, so this only copies the fields into a new Customer.
    ''' The connection and the log list are accepted for the caller's sake; no rule here needs them.
    ''' </summary>
    Public Function Validate(ByVal con As SqlConnection, ByVal logs As List(Of ConversionLog)) As Customer
        Dim c As New Customer() With {
            .CustName = sName,
            .Address1 = sAddress1,
            .Address2 = sAddress2,
            .City = sCity,
            .State = sState,
            .Zip = sZip,
            .Phone = sPhone,
            .Fax = sFax,
            .EMail = sEMail,
            .Contact = sContact,
            .Credit = bCredit,
            .Debit = bDebit,
            .ExternalID = sExternalID
            }

        Return c
    End Function

End Class
