Imports System.Globalization
Imports ConversionStorage.Domain

''' <summary>
''' Tidies exported text and dates before they reach the validators. Every change made to a value
''' is added to the caller's log list as a new entry built from the caller's template.
''' </summary>
Public Class Cleaner

    ''' <summary>
    ''' Date layouts the exports use besides the ones Date.TryParse reads under the invariant
    ''' culture: the en-US month-first forms and the birth export's yyyyMMdd.
    ''' </summary>
    Private Shared ReadOnly sDateFormats() As String = {"M/d/yyyy", "M/d/yyyy h:mm:ss tt", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm", "yyyyMMdd"}

    ''' <summary>
    ''' SQL Server's datetime type starts here, so earlier dates cannot be stored.
    ''' </summary>
    Private Shared ReadOnly dtFirstDate As New Date(1753, 1, 1)

    ''' <summary>
    ''' Trims the value, drops control characters (tabs and line breaks become spaces) and
    ''' collapses runs of spaces inside it to one. Nothing gives String.Empty. When the result
    ''' differs from the value, an Information entry with both values is added to logs.
    ''' </summary>
    Public Shared Function cleanText(ByVal value As String, ByVal logs As List(Of ConversionLog), ByVal template As ConversionLog) As String
        Dim sb As New System.Text.StringBuilder
        Dim result As String

        If value Is Nothing Then Return String.Empty

        For Each c As Char In value
            If c = vbTab OrElse c = vbCr OrElse c = vbLf Then
                sb.Append(" "c)
            ElseIf Not Char.IsControl(c) Then
                sb.Append(c)
            End If
        Next

        result = sb.ToString.Trim
        Do While result.Contains("  ")
            result = result.Replace("  ", " ")
        Loop

        If result <> value Then
            addLog(logs, template, LogType.Information, "Value cleaned", value, result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads a date from exported text. Empty text gives Nothing without a log entry. Text that
    ''' is not a date, or a date before 1/1/1753, gives Nothing and adds a Warning entry to logs.
    ''' </summary>
    Public Shared Function cleanDate(ByVal value As String, ByVal logs As List(Of ConversionLog), ByVal template As ConversionLog) As Date?
        Dim dt As Date
        Dim text As String

        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        text = value.Trim

        If Not Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) AndAlso
           Not Date.TryParseExact(text, sDateFormats, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, dt) Then
            addLog(logs, template, LogType.Warning, "Invalid date", value, String.Empty)
            Return Nothing
        End If

        If dt < dtFirstDate Then
            addLog(logs, template, LogType.Warning, "Invalid date: before 1/1/1753", value, String.Empty)
            Return Nothing
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Adds a new entry that takes DocNumber and ConversionSection from the template; the
    ''' template itself is not changed.
    ''' </summary>
    Private Shared Sub addLog(ByVal logs As List(Of ConversionLog), ByVal template As ConversionLog, ByVal type As String, ByVal comment As String, ByVal originalValue As String, ByVal newValue As String)
        logs.Add(New ConversionLog() With {
                 .DocNumber = template.DocNumber,
                 .ConversionSection = template.ConversionSection,
                 .Type = type,
                 .Comment = comment,
                 .OriginalValue = originalValue,
                 .NewValue = newValue})
    End Sub

End Class
