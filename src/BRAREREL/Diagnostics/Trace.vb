' Appends diagnostic lines to trace.log beside the executing assembly. The shared constructor
' opens the file once and writes a start banner with the current time; WriteLine then appends and
' flushes each line, ignoring any write error.
Namespace BRAREREL.Diagnostics
Public Class Trace
    Private Shared mTraceLogPath As String = String.Empty
    Private Shared mTS As System.IO.StreamWriter

    Shared Sub New()
        mTraceLogPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\trace.log"
        mTS = System.IO.File.AppendText(mTraceLogPath)

        mTS.WriteLine("============================")
        mTS.WriteLine("Log started: " & Now)
        mTS.Flush()
    End Sub

    Public Shared Sub WriteLine(ByVal line As String)
        Try
            mTS.WriteLine(line)
            mTS.Flush()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
