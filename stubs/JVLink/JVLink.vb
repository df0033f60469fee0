' Stand-in for JV-Link (COM class JVDTLabLib.JVLink), the client of JRA-VAN's data service, which
' cannot be had here. It does the service's work from local files.
' Set-up:
' - Data folder: the environment variable JVLINK_DATA names it; unset, it is the folder JVData beside
'   the program. It holds one subfolder per data spec (RACE, RCOV, TOKU, TCOV, YSCH ...), each with
'   record files as JV-Link delivers them: one record a line, in Encoding.Default; blank lines skipped.
' - JVOpen selects the files of the asked spec whose last write time is later than FromDate
'   (yyyyMMddHHmmss), in order of file name, and gives their count as read and download count
'   (-1: no data). The option is not used. JVStatus reports the download as done.
' - JVRead hands out the records in file order, each ending in CR LF, and returns its length in
'   characters; -1 after the last record of each file; 0 at the end. JVFiledelete deletes the named
'   file of the selection.
' - Subscription: JVOpen and JVRTOpen answer -301 (not a Data Lab user) unless Paid is True. Only a
'   test sets Paid, by its own call in its own process; no setting, key or file sets it. When paid,
'   JVRTOpen selects every file of its spec's folder (the key is not used).
' - JVSetUIProperties shows these settings in a message box. JVFukuFile writes a blank bitmap.
Namespace JVDTLabLib
    Public Class JVLink
        ''' <summary>True answers as a paid Data Lab subscription. Set by tests alone.</summary>
        Public Shared Property Paid As Boolean

        Public m_savepath As String = DataPath()
        Public m_JVLinkVersion As String = "stand-in"

        Private inited As Boolean
        Private files As List(Of String)
        Private fileNo As Integer
        Private lines As String()
        Private lineNo As Integer

        Public Shared Function DataPath() As String
            Dim p As String = Environment.GetEnvironmentVariable("JVLINK_DATA")
            If String.IsNullOrEmpty(p) Then p = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JVData")
            Return p
        End Function

        Public Function JVInit(ByVal sid As String) As Integer
            inited = True
            m_savepath = DataPath()
            Return 0
        End Function

        Public Function JVOpen(ByVal dataspec As String, ByVal fromtime As String, ByVal opt As Integer, ByRef readcount As Integer, ByRef downloadcount As Integer, ByRef lastfiletimestamp As String) As Integer
            Dim from As DateTime
            If Not DateTime.TryParseExact(Left(fromtime, 14), "yyyyMMddHHmmss", Nothing, Globalization.DateTimeStyles.None, from) Then Return -112
            Dim ret As Integer = SelectFiles(dataspec, from)
            If ret <> 0 Then Return ret
            readcount = files.Count
            downloadcount = files.Count
            lastfiletimestamp = files.Max(Function(f) IO.File.GetLastWriteTime(f)).ToString("yyyyMMddHHmmss")
            Return 0
        End Function

        Public Function JVRTOpen(ByVal dataspec As String, ByVal key As String) As Integer
            Return SelectFiles(dataspec, DateTime.MinValue)
        End Function

        Private Function SelectFiles(ByVal dataspec As String, ByVal from As DateTime) As Integer
            If Not inited Then Return -201
            If Not Paid Then Return -301
            Dim dir As String = IO.Path.Combine(DataPath(), dataspec)
            files = New List(Of String)
            If IO.Directory.Exists(dir) Then
                files.AddRange(IO.Directory.GetFiles(dir).Where(Function(f) IO.File.GetLastWriteTime(f) > from).OrderBy(Function(f) f, StringComparer.Ordinal))
            End If
            fileNo = 0
            lines = Nothing
            If files.Count = 0 Then
                files = Nothing
                Return -1
            End If
            Return 0
        End Function

        Public Function JVStatus() As Integer
            If files Is Nothing Then Return -203
            Return files.Count
        End Function

        Public Function JVRead(ByRef buff As String, ByRef size As Integer, ByRef filename As String) As Integer
            If files Is Nothing Then Return -203
            Do
                If fileNo >= files.Count Then Return 0
                filename = IO.Path.GetFileName(files(fileNo))
                If lines Is Nothing Then
                    lines = IO.File.ReadAllLines(files(fileNo), Text.Encoding.Default)
                    lineNo = 0
                End If
                If lineNo >= lines.Length Then
                    fileNo += 1
                    lines = Nothing
                    Return -1
                End If
                lineNo += 1
                If lines(lineNo - 1) <> "" Then
                    buff = lines(lineNo - 1) & vbCrLf
                    Return buff.Length
                End If
            Loop
        End Function

        Public Function JVClose() As Integer
            files = Nothing
            lines = Nothing
            Return 0
        End Function

        Public Function JVFiledelete(ByVal filename As String) As Integer
            Dim f As String = If(files Is Nothing, Nothing, files.Find(Function(x) IO.Path.GetFileName(x) = filename))
            If f Is Nothing Then Return -1
            IO.File.Delete(f)
            Return 0
        End Function

        Public Function JVFukuFile(ByVal pattern As String, ByVal filepath As String) As Integer
            Using bmp As New Drawing.Bitmap(50, 50), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp), s As New IO.FileStream(filepath, IO.FileMode.Create)
                g.Clear(Drawing.Color.White)
                bmp.Save(s, Drawing.Imaging.ImageFormat.Bmp)
            End Using
            Return 0
        End Function

        Public Function JVSetUIProperties() As Integer
            Windows.Forms.MessageBox.Show("JV-Link stand-in" & vbCrLf & "JVLINK_DATA: " & DataPath() & vbCrLf &
                                          "Data Lab: " & If(Paid, "paid (set by a test)", "not paid"), "JV-Link")
            Return 0
        End Function
    End Class
End Namespace
