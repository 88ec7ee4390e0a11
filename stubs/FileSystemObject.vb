' Stand-in for the COM class Scripting.FileSystemObject, which does not exist without COM.
' CreateObject("Scripting.FileSystemObject") finds this class by its ProgId. Only OpenTextFile and
' the text stream's writeLine and close, as LunaCal calls them, are here; they write the real file.
Namespace Global.Scripting

    <System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ' IOMode 2 writes a new file, 8 appends; Format -1 writes Unicode, otherwise ANSI.
        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As Integer = 1,
                                     Optional ByVal Create As Boolean = False, Optional ByVal Format As Integer = 0) As TextStream
            If Not Create AndAlso Not System.IO.File.Exists(FileName) Then Throw New System.IO.FileNotFoundException(FileName)
            Dim enc As System.Text.Encoding = If(Format = -1, System.Text.Encoding.Unicode, System.Text.Encoding.Default)
            Return New TextStream(New System.IO.StreamWriter(FileName, IOMode = 8, enc))
        End Function

    End Class

    Public Class TextStream

        Private ReadOnly writer As System.IO.StreamWriter

        Friend Sub New(ByVal writer As System.IO.StreamWriter)
            Me.writer = writer
        End Sub

        Public Sub WriteLine(Optional ByVal Text As String = "")
            writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            writer.Close()
        End Sub

    End Class

End Namespace
