' Lets the user pick the JRA-VAN data folder and the Excel output folder, and test which Excel is
' installed. On load, the shared DenPath, xlsPath and appSettings.ExcelStart values are copied
' into the controls, and the browse buttons change only the text boxes. Button4 writes the paths
' back and creates the folders. Button5 closes without saving the paths, but the checkbox handler
' writes appSettings.ExcelStart as soon as the box changes, so that value persists either way.
Imports Microsoft.Office.Interop

Public Class frmSET

    Private Sub frmSET_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "初期設定"
        GroupBox1.Text = "JRA-VANデータ保存先"
        GroupBox2.Text = "Excelファイル保存先"

        TextBox1.Text = DenPath
        TextBox2.Text = xlsPath
        CheckBox2.Checked = appSettings.ExcelStart

        CheckBox2.Text = "エクセル旧版（～2003）がインストールされている方"
        Button3.Text = "エクセル チェック（全てのエクセルを閉じてから再起動させます）"

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim fd As New FolderBrowserDialog()
        'フォルダを選択するダイアログのタイトルを指定する
        fd.ShowNewFolderButton = True
        fd.Description = "JRA-VANファイル保存先を選択してください。"
        'デフォルトのフォルダを指定する
        If IO.Directory.Exists(DenPath) Then
            fd.SelectedPath = DenPath
        End If
        'ダイアログを表示する
        If fd.ShowDialog() = DialogResult.OK Then
            ' The chosen folder goes through chkPath, the same call Button4 applies to typed text.
            TextBox1.Text = chkPath(fd.SelectedPath)
        End If

        fd.Dispose()

    End Sub
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click

        Dim fd As New FolderBrowserDialog()

        'フォルダを選択するダイアログのタイトルを指定する
        fd.ShowNewFolderButton = True
        fd.Description = "xlsXファイル保存先を選択してください。"

        'デフォルトのフォルダを指定する
        If IO.Directory.Exists(xlsPath) Then
            fd.SelectedPath = xlsPath
        End If


        'ダイアログを表示する
        If fd.ShowDialog() = DialogResult.OK Then
            TextBox2.Text = chkPath(fd.SelectedPath)
        End If

        fd.Dispose()

    End Sub
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click

        Dim xls As Excel.Application
        Dim xlsVersion As Double
        Dim xmsg As String
        ' Every process named Excel is killed without asking, so workbooks open in it close
        ' unsaved, as the button caption warns.
        If Process.GetProcessesByName("Excel").Length > 0 Then
            For Each p As Process In Process.GetProcessesByName("Excel")
                DoEvents()
                p.Kill()
                p.Close()
                p.Dispose()
            Next
        End If

        xls = New Excel.Application()
        DoEvents()
        xls.Application.Visible = True

        xlsVersion = cVal(xls.Application.Version)
        xmsg = "自動起動で使用できます"
        ' Example: a version of "11.0" gives 11, which is below 12, so the box is ticked and
        ' CheckBox2_CheckedChanged sets appSettings.ExcelStart to True.
        If cVal(xls.Application.Version) < 12 Then
            xmsg = "自動起動は 旧版 ver " & xls.Application.Version & "使用不可"
            CheckBox2.Checked = True
        End If

        For Each p As Process In Diagnostics.Process.GetProcessesByName("Excel")
            DoEvents()
            p.Kill()
            p.Close()
            p.Dispose()
        Next p

        ' For an old version, Excel is started as a plain process. If シートエクセル.Excel_Start_Check
        ' returns True, the running instance is fetched with GetObject and its version is checked
        ' again.
        If xlsVersion < 12 Then
            Process.Start("Excel")
            If シートエクセル.Excel_Start_Check() Then
                xls = CType(GetObject(, "Excel.Application"), Excel.Application)
                If cVal(xls.Application.Version) < 12 Then
                    xmsg = " 旧版のため使用できません。 Excel2007 以上が必要です。"
                Else
                    xmsg = "関連付け起動で使用できます"
                End If
                Runtime.InteropServices.Marshal.ReleaseComObject(xls)
            End If
        End If
        ' The result replaces the button caption.
        Button3.Text = xmsg

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click

        DenPath = chkPath(TextBox1.Text)
        xlsPath = chkPath(TextBox2.Text)
        MakePathAux(DenPath)
        MakePathAux(xlsPath)




        appSettings.dirJra = DenPath
        appSettings.dirXLS = xlsPath

        ' Subfolder names are appended directly to DenPath. Subfolders are created only when
        ' DenPath itself exists.
        If IO.Directory.Exists(DenPath) Then
            Dim xFolder As String = DenPath & "Den" & "\"
            If Not (IO.Directory.Exists(xFolder)) Then MakePathAux(xFolder)
            xFolder = DenPath & "Master" & "\"
            xFolder = DenPath & "Odds" & "\"
            xFolder = DenPath & "RCOV" & "\"
            If Not (IO.Directory.Exists(xFolder)) Then MakePathAux(xFolder)
            xFolder = DenPath & "TCOV" & "\"
            If Not (IO.Directory.Exists(xFolder)) Then MakePathAux(xFolder)
        End If

        Me.Close()

    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click

        Me.Close()

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox2.CheckedChanged
        ' This runs on every change, including the one Button3 triggers.
        appSettings.ExcelStart = CheckBox2.Checked
    End Sub
End Class
