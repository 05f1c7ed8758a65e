''' <summary>
''' Kinds of conversion log entry written by the validators and the cleaner. The values are the
''' names themselves, so a log's Type column holds "Warning" or "Information".
''' </summary>
Public Class LogType
    Public Const Warning As String = "Warning"
    Public Const Information As String = "Information"
End Class

''' <summary>
''' Kinds of conversion log entry written when a record fails. As with LogType, each value is its
''' own name.
''' </summary>
Public Class ConversionLogType
    Public Const [Error] As String = "Error"
    Public Const Exception As String = "Exception"
End Class
