Imports solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v02

Namespace CoreAudio

    ''' <summary>
    ''' The file work of the Live run mode: the inbox that AddFiles fills, one folder a DocumentKey,
    ''' and the outbox that GetFiles empties into its archive.
    ''' </summary>
    Public Class Core

        ''' <summary>Makes the folder strRoot/strFolder when it is missing and returns the path of strFileName in it.</summary>
        Public Function CreateDirectory(ByVal strRoot As String, ByVal strFolder As String, ByVal strFileName As String) As String
            Dim strPath As String = Path.Combine(strRoot, strFolder)
            Directory.CreateDirectory(strPath)
            Return Path.Combine(strPath, strFileName)
        End Function

        Public Sub SaveBase64AsAudioFile(ByVal strBase64 As String, ByVal strPath As String)
            File.WriteAllBytes(strPath, Convert.FromBase64String(strBase64))
        End Sub

        ''' <summary>
        ''' Builds an AudioFiles document with one AudioFile a file in the outbox or in one of its
        ''' DocumentKey folders. A failure to read the outbox goes into strXMLErrorMessage.
        ''' </summary>
        Public Function F00150_GetFiles_Server_Remote_CreateAudioFilesXMLFromRemoteOutbox(ByVal strOutbox As String, ByRef strLog As String, ByRef blnAudioFiles As Boolean, ByRef strXMLErrorMessage As String) As xAudioFilesAudioFiles
            Try
                Dim xAudioFiles As New xAudioFilesAudioFiles
                For Each strFile As String In Directory.GetFiles(strOutbox, "*", SearchOption.AllDirectories)
                    With xAudioFiles.eAudioFileCol.AddObject(New xAudioFilesAudioFile, "")
                        .eID.vString = Path.GetFileNameWithoutExtension(strFile)
                        .eFile.vString = Convert.ToBase64String(File.ReadAllBytes(strFile))
                        Dim strFolder As String = Path.GetDirectoryName(strFile)
                        If Path.GetFullPath(strFolder) <> Path.GetFullPath(strOutbox).TrimEnd(Path.DirectorySeparatorChar) Then
                            .eDocumentKey.vString = Path.GetFileName(strFolder)
                        End If
                    End With
                    strLog &= "Added " & strFile & ". "
                    blnAudioFiles = True
                Next
                Return xAudioFiles
            Catch ex As Exception
                strXMLErrorMessage = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Moves the files under strSource to the same folders under strDestination. Only files at
        ''' least intMinimumAgeDays days old (0: all) that fit strSearchPattern (Nothing: all) move.
        ''' </summary>
        Public Sub F0030_CoreAudio_MoveFiles(ByVal strSource As String, ByVal strDestination As String, ByRef strLog As String, ByVal oFileList As ArrayList, ByVal intMinimumAgeDays As Integer, ByVal strSearchPattern As String)
            For Each strFile As String In Directory.GetFiles(strSource, If(strSearchPattern, "*"), SearchOption.AllDirectories)
                If intMinimumAgeDays > 0 AndAlso File.GetLastWriteTime(strFile) > Date.Now.AddDays(-intMinimumAgeDays) Then Continue For
                Dim strTarget As String = Path.Combine(strDestination, strFile.Substring(strSource.Length).TrimStart(Path.DirectorySeparatorChar))
                Directory.CreateDirectory(Path.GetDirectoryName(strTarget))
                If File.Exists(strTarget) Then File.Delete(strTarget)
                File.Move(strFile, strTarget)
                oFileList.Add(strTarget)
                strLog &= "Moved " & strFile & " to " & strTarget & ". "
            Next
        End Sub

        ''' <summary>Deletes the archived files last written more than intDays days ago.</summary>
        Public Sub F0035_CoreAudio_ArchiveCleanUpDays(ByVal strArchive As String, ByVal intDays As Integer, ByVal oFileList As ArrayList)
            If Not Directory.Exists(strArchive) Then Return
            For Each strFile As String In Directory.GetFiles(strArchive, "*", SearchOption.AllDirectories)
                If File.GetLastWriteTime(strFile) < Date.Now.AddDays(-intDays) Then
                    File.Delete(strFile)
                    oFileList.Add(strFile)
                End If
            Next
        End Sub

    End Class

End Namespace
