Option Strict Off
Option Explicit On

Imports TELRORIA.FSASystem
Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Module Autosave

    ''' <summary>
    ''' Writes the current file name and then the system to the autosave file, both through a SHA-1
    ''' hashing stream, and then appends the digest length and the digest as an unhashed trailer;
    ''' LoadAutoSave checks this layout.
    ''' </summary>
    Friend Sub MakeAutoSave(ByVal TargetSystem As FSASystem, ByVal CurrentFilename As String)

        Dim AppStream As FileStream = Nothing
        Try
            AppStream = New FileStream(GenerateAutosaveFilename(), FileMode.Create)
            Dim BinaryFormatter As New BinaryFormatter()
            Dim SHA1Manager As New SHA1Managed()
            Dim SHA1Stream As New CryptoStream(AppStream, SHA1Manager, CryptoStreamMode.Write)
            Dim s = CurrentFilename 'Make a copy of the filename so the Serialize function works properly (this is just stupid, really, why can't you serialize something that's in a nonshared property?)
            BinaryFormatter.Serialize(SHA1Stream, s)
            BinaryFormatter.Serialize(SHA1Stream, TargetSystem)


            ' The final block must be flushed before SHA1Manager.Hash can be read; closing the
            ' CryptoStream also closes AppStream.
            SHA1Stream.FlushFinalBlock()
            SHA1Stream.Close()
            ' The file is reopened in append mode because the earlier stream is already closed, so
            ' the trailer lands after the hashed data.
            AppStream = New FileStream(GenerateAutosaveFilename(), FileMode.Append, FileAccess.Write)
            Dim BinaryAppend As New BinaryWriter(AppStream)
            ' For SHA-1, 160 bits divided by 8 gives 20, so the trailer is a 4-byte Int32 of 20
            ' followed by 20 hash bytes.
            BinaryAppend.Write(CType(SHA1Manager.HashSize / 8, Integer))
            BinaryAppend.Write(SHA1Manager.Hash)
            BinaryAppend.Close()
            AppStream.Close()
            AppStream = Nothing
        Catch ex As Exception
            ' Every error is swallowed, so a failed autosave gives the caller no signal.
            Try
                If Not AppStream Is Nothing Then AppStream.Close()
            Catch exinside As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing if the file is missing, if the stored length differs from the SHA-1 size, if
    ''' any stored byte differs from the computed hash, or if any exception is thrown.
    ''' </summary>
    Friend Function LoadAutoSave() As FSASystem
        Dim TheSystem As FSASystem
        Try
            Dim AfilePath As String = GenerateAutosaveFilename()
            If Not File.Exists(AfilePath) Then
                Return Nothing
            End If
            Dim AppStream As New FileStream(AfilePath, FileMode.Open)
            Dim SHA1Manager As New SHA1Managed()
            Dim SHA1Stream As New CryptoStream(AppStream, SHA1Manager, CryptoStreamMode.Read)
            Dim BinaryFormatter As New BinaryFormatter

            Dim BinaryReaderStream As New BinaryReader(AppStream)
            Dim Filename As String
            Dim HashLen As Integer
            Dim StoredHash(), ComputedHash() As Byte
            Try
                ' Both objects are read through the CryptoStream, so exactly the bytes that were
                ' hashed on write are hashed again here.
                Filename = CStr(BinaryFormatter.Deserialize(SHA1Stream))
                TheSystem = CType(BinaryFormatter.Deserialize(SHA1Stream), FSASystem)


                'Read the hash length and the stored hash.
                HashLen = BinaryReaderStream.ReadInt32
                ' The trailer is read straight from AppStream, so it stays out of the computed
                ' hash.
                StoredHash = BinaryReaderStream.ReadBytes(HashLen)
                SHA1Stream.FlushFinalBlock()
                SHA1Stream.Close()
                BinaryReaderStream.Close()


                ' A stored length of 20 passes, since 20 times 8 equals 160.
                If HashLen * 8 <> SHA1Manager.HashSize Then
                    Return Nothing
                End If
                'Compare the stored hash with the computed one.
                ComputedHash = SHA1Manager.Hash
                For i As Integer = 0 To HashLen - 1
                    If StoredHash(i) <> ComputedHash(i) Then
                        Return Nothing
                    End If
                Next
                Return TheSystem
            Finally
                AppStream.Close()
            End Try
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads only the first serialized object, the file name, with no hash check. It returns "NONE"
    ''' when there is no file or on any error, returns "NEW" for an empty or Nothing name, and
    ''' otherwise returns the name.
    ''' </summary>
    Friend Function CheckForValidAutoSaveFile() As String
        Try
            Dim AFilePath As String = GenerateAutosaveFilename()

            Dim BinaryFormatter As New BinaryFormatter

            If Not File.Exists(AFilePath) Then
                Return "NONE"
            End If
            Dim AppStream As New FileStream(AFilePath, FileMode.Open)
            Try
                Dim Filename As String
                Filename = CStr(BinaryFormatter.Deserialize(AppStream))
                If Filename <> "" And Not Filename Is Nothing Then Return Filename Else Return "NEW"
            Finally
                AppStream.Close()
            End Try

        Catch ex As Exception
            Return "NONE"
        End Try
    End Function

    Friend Sub RemoveAutoSaveFile()
        Try
            Dim AFilePath As String = GenerateAutosaveFilename()
            If File.Exists(AFilePath) Then
                File.Delete(AFilePath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The name is fixed inside the user temp folder, so every method here works on the same single
    ''' file.
    ''' </summary>
    Private Function GenerateAutosaveFilename() As String
        Dim fname As String
        fname = System.IO.Path.GetTempPath
        fname = System.IO.Path.Combine(fname, "UDS2009.ASF")
        Return fname
    End Function

End Module
