''' <summary>
''' General helpers the pages share: date parsing, client scripts and the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Parses strDate with the given pattern and the invariant culture into dtResult. Text that
    ''' does not fit leaves dtResult as it was.
    ''' </summary>
    Public Sub ConvertToDate(ByVal strDate As String, ByRef dtResult As DateTime, ByVal strFormat As String)
        Dim dtParsed As DateTime
        If DateTime.TryParseExact(strDate, strFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed) Then
            dtResult = dtParsed
        End If
    End Sub

    ''' <summary>
    ''' Puts the script on the page through the ScriptManager, so that it runs in the browser on a
    ''' full load and after an async postback alike. A startup script runs once the page's controls
    ''' exist; otherwise it goes in as a script block at the top of the form.
    ''' </summary>
    Public Sub RunScript(ByVal objPage As Page, ByVal strScript As String, ByVal blnStartup As Boolean)
        If blnStartup Then
            ScriptManager.RegisterStartupScript(objPage, objPage.GetType(), Guid.NewGuid().ToString(), strScript, True)
        Else
            ScriptManager.RegisterClientScriptBlock(objPage, objPage.GetType(), Guid.NewGuid().ToString(), strScript, True)
        End If
    End Sub

    ''' <summary>
    ''' Appends a dated entry to App_Data/ErrorLog.txt under the site, creating the file when
    ''' missing. strUser and strModule go into the entry only when set.
    ''' </summary>
    Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strUser As String, ByVal strModule As String)
        Dim strPath As String = System.Web.Hosting.HostingEnvironment.MapPath("~/App_Data/ErrorLog.txt")
        Dim strEntry As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + " " + strMessage + Environment.NewLine
        If strUser <> "" Then strEntry += "User : " + strUser + Environment.NewLine
        If strModule <> "" Then strEntry += "Module : " + strModule + Environment.NewLine
        strEntry += ex.ToString() + Environment.NewLine + Environment.NewLine
        Directory.CreateDirectory(Path.GetDirectoryName(strPath))
        SyncLock GetType(GenFunction)
            File.AppendAllText(strPath, strEntry)
        End SyncLock
    End Sub

End Class
