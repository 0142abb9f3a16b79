' Computes SHA1 or MD5 digests of a file or stream and returns the raw hash bytes. The path
' overload opens the file read-only, still allowing other readers, and hands the stream to the
' stream overload. Failures are rewrapped with the file path.
Option Compare Text

Imports System.IO
Imports System.Security.Cryptography

Namespace VALSALOR.Tools
Public Class JF_HashCodes_Rev2015_01

    Public Enum HashcodeAlgorithm
        SHA1 = 0
        MD5 = 1
    End Enum

    Public Shared Function ComputeHashcode(fileDPNE_p As String, Optional algorithm_p As HashcodeAlgorithm? = Nothing) As Byte()
        Try
            Using fileStream As FileStream = File.Open(fileDPNE_p, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return ComputeHashcode(fileStream, algorithm_p)
            End Using
        Catch ex As Exception
            ' Reports the inner exception, when present, as the cause, so the message names the
            ' underlying error rather than the wrapper from the stream overload.
            Dim firstEx = If(ex.InnerException, ex)
            Dim message = String.Format("Error while computing hashcode for file {0}: {1}", fileDPNE_p, firstEx.Message)
            Throw New Exception(message, firstEx)
        End Try
    End Function

    Public Shared Function ComputeHashcode(stream_p As System.IO.Stream, Optional algorithm_p As HashcodeAlgorithm? = Nothing) As Byte()
        ' No algorithm means SHA1, and any value other than MD5 also selects SHA1.
        algorithm_p = If(algorithm_p, HashcodeAlgorithm.SHA1)
        Dim algorithmObj As HashAlgorithm
        Dim hashcode As Byte()
        Try
            Select Case algorithm_p.Value
                Case HashcodeAlgorithm.MD5
                    algorithmObj = New MD5CryptoServiceProvider
                Case Else
                    algorithmObj = New SHA1CryptoServiceProvider
            End Select
            Using algorithmObj
                hashcode = algorithmObj.ComputeHash(stream_p)
            End Using
        Catch ex As Exception
            Dim message = String.Format("Error while computing hashcode for stream: {0}", ex.Message)
            Throw New Exception(message, ex)
        End Try
        Return hashcode
    End Function

End Class
End Namespace
