Imports ConversionStorage.Domain

''' <summary>
''' Collects one instrument's name and builds the Instrument in Validate. The name is limited to 50
''' characters; a longer name is truncated and the truncation is logged to the caller's list.
''' </summary>
Public Class InstrumentsValidator

    Private sInstrumentName As String = String.Empty
    Private sInstrumentCode As String = String.Empty

    Public Sub setInstrumentName(ByVal InstrumentName As String, ByVal logs As List(Of ConversionLog))

        ' A missing name cannot be stored, so Nothing and the empty string both throw.
        If String.IsNullOrEmpty(InstrumentName) Then
            Throw New ArgumentNullException("InstrumentName", "Instrument name is required")
        End If

        ' An overlong name is cut to its first 50 characters and logged when a list is given.
        ' Without a list there is nowhere to log it, so the call throws instead.
        If InstrumentName.Length > 50 Then
            If logs IsNot Nothing Then
                sInstrumentName = InstrumentName.Substring(0, 50)
                logs.Add(New ConversionLog() With {
                         .ConversionSection = GlobalMethods.ConversionSections.Instruments.ToString,
                         .Type = LogType.Information,
                         .Comment = "Value Too Long",
                         .Exception = "Instrument Name value is longer than 50 characters, truncating it to 50 characters.",
                         .OriginalValue = InstrumentName,
                         .NewValue = sInstrumentName
                         })
            Else
                Throw New ArgumentOutOfRangeException("InstrumentName", "Instrument name must be 50 characters or fewer")
            End If
        Else
            sInstrumentName = InstrumentName
        End If

    End Sub

    ''' <summary>
    ''' The code is never set here, so every instrument is built with an empty code.
    ''' </summary>
    Public Function Validate() As Instrument
        Dim i As New Instrument() With {
            .Name = sInstrumentName,
            .Code = sInstrumentCode
            }

        Return i
    End Function

End Class
