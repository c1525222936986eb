' Stand-in for the radio, which these machines lack: its memory lives in a file, row after row.
Public Class Radio
    Public Shared File As String = "radio.bin"

    ' Fills data from the file, or with 255 throughout (a blank radio) while there is no file.
    Public Shared Sub Read(ByVal data As Byte(,))
        Dim bytes(data.Length - 1) As Byte
        If IO.File.Exists(File) Then
            bytes = IO.File.ReadAllBytes(File)
        Else
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = 255
            Next
        End If
        Buffer.BlockCopy(bytes, 0, data, 0, data.Length)
    End Sub

    Public Shared Sub Write(ByVal data As Byte(,))
        Dim bytes(data.Length - 1) As Byte
        Buffer.BlockCopy(data, 0, bytes, 0, data.Length)
        IO.File.WriteAllBytes(File, bytes)
    End Sub
End Class
