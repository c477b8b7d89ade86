' Stand-in for the outside CommonLib library: only the log call that CVLIntegration makes.
' Each call appends one timestamped line, holding the fields that are not blank, to
' CVLIntegration.log in the running program's base folder; a lock keeps lines whole across threads.
Public Class clsWriteErrorLog
    Private Shared ReadOnly _lock As New Object

    Public Shared Sub WriteLogFilethrd(ByVal message As String, ByVal stackTrace As String, ByVal number As Integer, ByVal details As String, ByVal extra1 As String, ByVal extra2 As String, ByVal extra3 As String)
        Dim fields As New List(Of String) From {DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")}
        For Each field As String In {message, stackTrace, If(number = 0, "", number.ToString()), details, extra1, extra2, extra3}
            If Not String.IsNullOrWhiteSpace(field) Then fields.Add(field.Replace(vbCr, " ").Replace(vbLf, " "))
        Next
        SyncLock _lock
            IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CVLIntegration.log"), String.Join(" | ", fields) & Environment.NewLine)
        End SyncLock
    End Sub
End Class
