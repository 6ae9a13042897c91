' Finds every .zip file under a folder tree, extracts each one into the folder that holds it, and
' deletes the archive once extraction succeeds. ScanZipsAsync gives a count and total size up
' front. StartExtractionAsync does the work on a thread-pool thread, raising ProgressChanged
' before each archive and ExtractionCompleted once at the end, so handlers run off the UI thread.
' Each method lists the files on its own, so the counts can differ if the tree changes between
' calls.
Imports System.IO
Imports System.IO.Compression

Public Class ExtractionEngine
    Public Event ProgressChanged(ByVal current As Integer, ByVal total As Integer, ByVal fileName As String, ByVal startTime As Date)
    Public Event ExtractionCompleted(ByVal okCount As Integer, ByVal errCount As Integer, ByVal totalFiles As Integer, ByVal freedSpace As Long, ByVal elapsedSeconds As Integer)

    Public Shared Function FormatFileSize(ByVal bytes As Long) As String
        ' Uses binary units; for example, 1572864 bytes fails the GB test, passes the MB test, and
        ' formats as "1.5 MB".
        If bytes >= 1073741824 Then
            Return String.Format("{0:N2} GB", bytes / 1073741824.0)
        ElseIf bytes >= 1048576 Then
            Return String.Format("{0:N1} MB", bytes / 1048576.0)
        ElseIf bytes >= 1024 Then
            Return String.Format("{0:N0} KB", bytes / 1024.0)
        Else
            Return String.Format("{0} B", bytes)
        End If
    End Function

    Public Shared Function FormatDuration(ByVal seconds As Integer) As String
        ' Negative input is clamped to zero.
        If seconds < 0 Then seconds = 0
        Dim ts As TimeSpan = TimeSpan.FromSeconds(seconds)
        ' Hours is only the hours component and the format has no days field, so 3725 becomes
        ' "01:02:05" and 125 becomes "02:05".
        If ts.Hours > 0 Then
            Return ts.ToString("hh\:mm\:ss")
        Else
            Return ts.ToString("mm\:ss")
        End If
    End Function

    Public Async Function ScanZipsAsync(ByVal directory As String) As Task(Of (Integer, Long))
        Return Await Task.Run(Function()
                                  ' Searches subfolders too, and sizes are summed from each file's
                                  ' current length.
                                  Dim zipFiles As String() = IO.Directory.GetFiles(directory, "*.zip", SearchOption.AllDirectories)
                                  Dim totalSize As Long = zipFiles.Sum(Function(f) New FileInfo(f).Length)
                                  Return (zipFiles.Length, totalSize)
                              End Function)
    End Function

    Public Async Function StartExtractionAsync(ByVal directory As String) As Task
        Await Task.Run(Sub()
                           Dim zipFiles As String() = IO.Directory.GetFiles(directory, "*.zip", SearchOption.AllDirectories)
                           Dim totalFiles As Integer = zipFiles.Length
                           Dim startTime As Date = Date.Now
                           Dim processed As Integer = 0
                           Dim successCount As Integer = 0
                           Dim errorCount As Integer = 0
                           Dim totalFreedSpace As Long = 0

                           For Each zipPath In zipFiles
                               processed += 1
                               Dim fileInfo As New FileInfo(zipPath)
                               Dim originalZipSize As Long = fileInfo.Length

                               ' Raised before extraction, so current is the 1-based index of the
                               ' archive about to be processed, and startTime stays the same for
                               ' every event.
                               RaiseEvent ProgressChanged(processed, totalFiles, fileInfo.Name, startTime)

                               Try
                                   Dim extractPath As String = fileInfo.DirectoryName

                                   ' Estraiamo direttamente nella directory originale (senza creare sottocartelle extra)
                                   Using archive As ZipArchive = ZipFile.OpenRead(zipPath)
                                       For Each entry As ZipArchiveEntry In archive.Entries
                                           ' FullName keeps the entry's relative folders, so the
                                           ' archive's internal structure is recreated next to the
                                           ' zip.
                                           Dim targetPath As String = Path.Combine(extractPath, entry.FullName)
                                           IO.Directory.CreateDirectory(Path.GetDirectoryName(targetPath))
                                           ' Folder entries have an empty Name, so only their
                                           ' directory is created; existing files are overwritten.
                                           If entry.Name <> "" Then entry.ExtractToFile(targetPath, True)
                                       Next
                                   End Using

                                   ' The archive is deleted only after every entry has been
                                   ' extracted; any exception skips this step, leaves the zip and
                                   ' any already extracted files in place, and counts an error.
                                   File.Delete(zipPath)
                                   successCount += 1
                                   ' Uses the size read before deletion.
                                   totalFreedSpace += originalZipSize
                               Catch ex As Exception

                                   errorCount += 1
                               End Try
                           Next

                           ' CInt rounds the elapsed seconds to the nearest whole number.
                           Dim elapsed As Integer = CInt((Date.Now - startTime).TotalSeconds)
                           RaiseEvent ExtractionCompleted(successCount, errorCount, totalFiles, totalFreedSpace, elapsed)
                       End Sub)
    End Function
End Class
