' Stand-in for the kernel32 calls that Mono can't load (no Windows DLLs here): a millisecond counter
' and the file search over one folder and its wildcard, as Windows does it.
Option Strict Off

Module Kernel32
    Private Searches As New Dictionary(Of Integer, Queue(Of String))
    Private LastHandle As Integer = 0

    Public Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function

    ''' <summary>
    ''' "\" and "/" both separate folders, and names match without regard to case. Example:
    ''' "/app\Bitmap\Map\plain\PLAIN*.bmp" finds plain0000.bmp in /app/Bitmap/Map/plain.
    ''' </summary>
    Public Function FindFirstFile(ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
        Dim sep As Integer = Math.Max(InStrRev(lpFileName, "\"), InStrRev(lpFileName, "/"))
        Dim folder As String = Replace(Left(lpFileName, Math.Max(sep - 1, 0)), "\", "/")
        Dim pattern As String = LCase(Mid(lpFileName, sep + 1))
        Dim found As New Queue(Of String)

        If Not System.IO.Directory.Exists(folder) Then Return INVALID_HANDLE_VALUE
        For Each file As String In System.IO.Directory.GetFiles(folder)
            If LCase(System.IO.Path.GetFileName(file)) Like pattern Then found.Enqueue(System.IO.Path.GetFileName(file))
        Next
        If found.Count = 0 Then Return INVALID_HANDLE_VALUE

        LastHandle = LastHandle + 1
        Searches.Add(LastHandle, found)
        FindNextFile(LastHandle, lpFindFileData)
        Return LastHandle
    End Function

    ''' <summary>
    ''' Gives 0 after the last name.
    ''' </summary>
    Public Function FindNextFile(ByVal hFindFile As Integer, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
        If Searches(hFindFile).Count = 0 Then Return 0
        lpFindFileData.cFileName = (Searches(hFindFile).Dequeue() & Chr(0)).ToCharArray()
        Return 1
    End Function

    Public Function FindClose(ByVal hFindFile As Integer) As Integer
        Return If(Searches.Remove(hFindFile), 1, 0)
    End Function
End Module
