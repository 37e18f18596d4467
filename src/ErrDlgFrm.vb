''' <summary>
''' Error dialog that lists the failures recorded during an update installation and lets the user
''' mail them to support or quit. On load it hides every other visible form, hooks the closing
''' confirmation and hover handlers, and fills the list with one row per error message whose Tag
''' holds the matching dump file path. Clicking a row opens that file with its associated program.
''' SendEMail builds one message carrying every dump file plus a work log prepared through Frm or
''' Frm2, reports the outcome in a message box and returns a failure count. Both buttons end the
''' whole process with End, so nothing runs after them.
''' </summary>
Public Class ErrDlgFrm 'Диалоговое окно с выявленными ошибками. Можно сразу отправлять письма администраторам

    'Кнопка отправки на почту

    Private Sub BtnSendViaEmail_Click(sender As System.Object, e As System.EventArgs) Handles BtnSendViaEmail.Click
        ' A nonzero result means sending failed; only then does the user see message6Text with the
        ' process TEMP folder filled in, since SendEMail has already shown its own success or
        ' error message.
        If SendEMail() > 0 Then
            MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message6Text"), Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process)), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        'Внутри функции есть еще одно сообщение
        End 'Закрываем приложение
    End Sub

    ''' <summary>
    ''' Returns 0 when Send succeeded and 1 when it threw; in both cases a message box has already
    ''' been shown, so callers only need the count to decide what else to tell the user.
    ''' </summary>
    Public Shared Function SendEMail() As Integer 'Функция отправки сообщений об ошибках
        Dim Res As Integer = 0
        Dim mail As New System.Net.Mail.SmtpClient("mail.vendor.example")
        mail.EnableSsl = True
        mail.Credentials = New System.Net.NetworkCredential("installer@vendor.example", System.Configuration.ConfigurationManager.AppSettings("SmtpPassword"))
        Dim MSG = New System.Net.Mail.MailMessage
        With MSG
            .From = New System.Net.Mail.MailAddress("installer@vendor.example", "Update Center")
            .To.Add(New System.Net.Mail.MailAddress("support@vendor.example"))
            .Subject = "Сообщение о наличии ошибки в процессе установки обновления"
            For Each SomeDump As String In MyInfo.GetErrDump()
                .Attachments.Add(New System.Net.Mail.Attachment(SomeDump))
            Next
            ' Invoke runs WorkLogPrepare on the thread that owns the form; Frm is tried first and
            ' Frm2 second, and if both are Nothing the log is simply not attached.
            Dim MyWorkLogName As String = If(Frm IsNot Nothing, Frm.Invoke(Frm.WorkLogPrepare), If(Frm2 IsNot Nothing, Frm2.Invoke(Frm2.WorkLogPrepare), Nothing))
            If MyWorkLogName IsNot Nothing Then .Attachments.Add(New System.Net.Mail.Attachment(MyWorkLogName))
            .IsBodyHtml = True
            .Priority = System.Net.Mail.MailPriority.High
            .Body = "Данное сообщение подготовлено и отправлено центром управления обновлениями Update Center. Отвечать на него не надо." & ControlChars.NewLine & "Информация об возникших ошибках в процессе установки находятся во вложенных файлах."
        End With
        Try
            mail.Send(MSG)
            MessageBox.Show(GlobalizationClass.GetResourceValue("message7Text"), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            IntFunction.WriteDump(ex, True)
            MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message8Text"), ex.Message), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Res += 1
        Finally
            ' Disposing the message also disposes its attachments, which releases the dump and log
            ' files they opened.
            MSG.Dispose()
            mail.Dispose()
        End Try
        Return Res
    End Function

    'Кнопка выхода

    Private Sub BtnExit_Click(sender As System.Object, e As System.EventArgs) Handles BtnExit.Click
        ' Exit shows the same TEMP-folder notice as a failed send, then terminates the process.
        MessageBox.Show(String.Format(GlobalizationClass.GetResourceValue("message6Text"), Environment.GetEnvironmentVariable("TEMP", EnvironmentVariableTarget.Process)), GlobalizationClass.GetResourceValue("frmHeaderText"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End 'Закрываем приложение
    End Sub

    Private Sub ErrDlgFrm_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ' Undoes the AddHandler done in Load, so closing is no longer routed through
        ' ClosingMethod.
        RemoveHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod
    End Sub

    Private Sub ErrDlgFrm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Every other visible open form is hidden so only this dialog stays on screen; any
            ' exception raised while doing so is only written to the console.
            For Each frml As Form In Application.OpenForms()
                If frml.Name <> Me.Name Then
                    If frml.Visible = True Then
                        frml.Hide()
                    End If
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        'Включаем подтверждение при выходе
        AddHandler Me.FormClosing, AddressOf IntFunction.ClosingMethod

        ' Each control in the right-hand panel is treated as a Button and gets the shared hover
        ' handlers.
        For Each bCtrl As Button In Me.SplitContainer1.Panel2.Controls 'Устанавливаем обработчик движения мыши по объектам
            AddHandler bCtrl.MouseMove, AddressOf IntFunction.MouseMoveHandler
            AddHandler bCtrl.MouseLeave, AddressOf IntFunction.MouseLeaveHandler
            System.Threading.Thread.Sleep(1)
        Next
        'Заполняем visual листинг ошибок
        Dim i As Integer = 0
        ' Row i takes its Tag from entry i of GetErrDump, so the two lists must be in the same
        ' order and GetErrDump must hold at least as many entries; for example, the third message
        ' opens the third dump file.
        For Each SomeMSG As String In MyInfo.GetErrMsg() 'Записываем в визуальный список все ошибки и путь до их дампам
            Dim lvi As New ListViewItem
            With lvi
                .Text = SomeMSG
                .ToolTipText = GlobalizationClass.GetResourceValue("DumpListTooltipText")
                .Tag = MyInfo.GetErrDump()(i) 'Путь до файла
            End With
            Me.ListView1.Items.Add(lvi)
            i += 1
        Next
    End Sub

    Private Sub ListView1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        Dim objPSI As New ProcessStartInfo
        With objPSI
            ' The Tag set in Load is the dump path, and Process.Start with that file name opens it
            ' in the program associated with its extension.
            .FileName = Me.ListView1.SelectedItems(0).Tag
            .WindowStyle = ProcessWindowStyle.Normal
        End With
        System.Diagnostics.Process.Start(objPSI)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Localization runs after InitializeComponent because it overwrites the Text of controls
        ' that the designer code creates.
        GlobalizationClass.LocalizeForm(Me)
    End Sub
End Class
