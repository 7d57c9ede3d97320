' Keeps scores as text in the file scores.scr in the application's isolated storage. WriteScore
' appends each string's UTF-16 bytes with nothing between them, so any separator must be part of
' the string passed in. ReadScores reads every byte back and decodes the whole file as one string.
Imports System.Text
Imports System.IO
Imports System.IO.IsolatedStorage

Module Scores

    'Stores high scores for the game.
    Public Sub WriteScore(ByVal strScore As String)

        ' Create the File and store it .

        Dim ise As New IsolatedStorageException

        Dim file As IsolatedStorageFile
        Dim uec As New UnicodeEncoding()

        file = IsolatedStorageFile.GetUserStoreForApplication
        Dim strmdata As New _
           IsolatedStorageFileStream("scores.scr", FileMode.Append, file)

        Console.WriteLine(ise.Message)

        ' UnicodeEncoding writes two bytes per UTF-16 unit, so "120;" adds 8 bytes.
        strmdata.Write(uec.GetBytes(strScore), 0, uec.GetByteCount(strScore))
        strmdata.Close()
    End Sub

    Public Function ReadScores() As String

        ' Create and read the file stored in the file.
        Dim bytedata As Byte()
        Dim ise As New IsolatedStorageException

        Dim file As IsolatedStorageFile
        file = IsolatedStorageFile.GetUserStoreForApplication
        ' OpenOrCreate makes an empty file on the first read, so before any write the result is an
        ' empty string.
        Dim strmdata As New _
           IsolatedStorageFileStream("scores.scr", FileMode.OpenOrCreate, file)

        Console.WriteLine(ise.Message)

        'The following code reads the file. 

        ReDim bytedata(strmdata.Length - 1)

        Dim length As Integer = strmdata.Length
        Dim NewIndex As Integer = 0

        ' Read may return fewer bytes than asked for. The loop therefore advances NewIndex until
        ' the full length is in or Read returns 0.
        Do While length > 0
            Dim bytesRead As Integer = strmdata.Read(bytedata, NewIndex, length)

            If bytesRead = 0 Then
                Exit Do
            End If

            NewIndex = NewIndex + bytesRead
            length -= bytesRead
        Loop

        length = bytedata.Length
        strmdata.Close()

        If Not file.FileExists("scores.scr") Then
            Return "file doesnt exist!"
        End If
        Return System.Text.Encoding.Unicode.GetString(bytedata, 0, bytedata.Count)

    End Function

End Module
