Namespace solraTra.Logger.Core

    ''' <summary>
    ''' The service's log: one text file a module and a day under the log folder, one line a call
    ''' of WriteToLog. Each line is appended and the file closed again at once, so that the
    ''' service's instances can share a file.
    ''' </summary>
    Public Class cLog

        Public Enum FileFrequency
            Daily
        End Enum

        Public Enum LogLevels
            DetailedInfo
        End Enum

        Public Enum LogOptions
            None
        End Enum

        Private Shared ReadOnly m_oLock As New Object
        Private ReadOnly m_strLogPath As String

        Public Property LogFrequency As FileFrequency
        Public Property LogLevel As LogLevels
        ''' <summary>False: a failure to write the log is swallowed instead of thrown.</summary>
        Public Property RaiseError As Boolean = True

        Public Sub New(ByVal strLogPath As String)
            m_strLogPath = strLogPath
        End Sub

        Public Sub OpenLog(ByVal strModuleName As String)
            Append(strModuleName, "")
        End Sub

        Public Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strMessage As String,
                              ByVal strLevel As String, ByVal strProgress As String, ByVal intOptions As LogOptions,
                              ByVal intCount As Integer, ByVal ParamArray arrDetails() As String)
            Append(strModuleName, Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab & strLevel & vbTab &
                   strModuleName & vbTab & strFunctionName & vbTab & strMessage & Environment.NewLine)
        End Sub

        ''' <summary>Nothing stays open between two lines, so there is nothing to release.</summary>
        Public Sub CloseLog()
        End Sub

        Private Sub Append(ByVal strModuleName As String, ByVal strText As String)
            Try
                SyncLock m_oLock
                    Directory.CreateDirectory(m_strLogPath)
                    File.AppendAllText(Path.Combine(m_strLogPath, strModuleName & "_" & Date.Today.ToString("yyyy_MM_dd") & ".log"), strText)
                End SyncLock
            Catch ex As Exception When Not RaiseError
            End Try
        End Sub

    End Class

End Namespace
