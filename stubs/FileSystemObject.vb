' Stand-in for the Windows scripting runtime's FileSystemObject (ProgId "Scripting.FileSystemObject"),
' which has no COM server outside Windows. CreateObject finds this class by its ProgId. It holds only
' what Gen.WriteToFile calls: OpenTextFile, and WriteLine and Close on the stream that it returns.
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ''' <summary>
    ''' Opens path for writing. Gen calls it with iomode 2 (for writing, replacing the content) and
    ''' create True, so a missing file is created.
    ''' </summary>
    Public Function OpenTextFile(path As String, iomode As Integer, create As Boolean) As TextStream
        OpenTextFile = New TextStream(New IO.StreamWriter(path, False))
    End Function
End Class

Public Class TextStream
    Private writer As IO.StreamWriter

    Public Sub New(writer As IO.StreamWriter)
        Me.writer = writer
        ' The scripting runtime ends each line with CR LF.
        Me.writer.NewLine = vbCrLf
    End Sub

    Public Sub WriteLine(text As String)
        writer.WriteLine(text)
    End Sub

    Public Sub Close()
        writer.Close()
    End Sub
End Class
