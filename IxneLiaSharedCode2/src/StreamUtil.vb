' Copies a stream's bytes in 2048-byte reads, either into a new byte array or into another stream.
' streamToByteArray closes the input stream it was given, while writeInToOut leaves both streams
' open and only flushes the output.
Imports System.IO


Public Class StreamUtil

    Public Shared Function streamToByteArray(ByRef stream As Stream) As Byte()
        Dim bufferSize As Int32 = 2048
        ' A VB array bound is the last index, so this allocates 2049 bytes; each read asks for at
        ' most 2048 of them.
        Dim buffer(bufferSize) As Byte
        Dim bytesRead As Int32
        Dim outStream As New MemoryStream

        bytesRead = stream.Read(buffer, 0, bufferSize)
        ' Read returning 0 marks the end of the stream, and a shorter read only writes the bytes
        ' actually received.
        Do While bytesRead > 0
            outStream.Write(buffer, 0, bytesRead)
            bytesRead = stream.Read(buffer, 0, bufferSize)
        Loop

        stream.Close()
        outStream.Close()
        ' MemoryStream.ToArray still returns the written bytes after the stream has been closed.
        Return outStream.ToArray()
    End Function

    Public Shared Sub writeInToOut(ByRef instream As Stream, ByRef outstream As Stream)
        Dim bufferSize As Int32 = 2048
        Dim buffer(bufferSize) As Byte
        Dim bytesRead As Int32

        bytesRead = instream.Read(buffer, 0, bufferSize)
        Do While bytesRead > 0
            outstream.Write(buffer, 0, bytesRead)
            bytesRead = instream.Read(buffer, 0, bufferSize)
        Loop

        outstream.Flush()
    End Sub
End Class
