' Lets the user pick a PST file, attaches it to Outlook through MAPI on a background worker, and
' walks its root folder and every subfolder to list the subject of each mail whose subject passes
' ShouldExcludeSubject. The worker reports progress with ReportProgress and hands each new entry
' to the UI thread with Invoke. EmailItems holds every loaded entry, and ListBox1 shows whatever
' part of it the TextBox1 filter matches. Selecting an entry shows its body wrapped to 100
' characters and its attachment count, and Button2 saves its attachments into a desktop folder
' named after the subject.
Imports Microsoft.Office.Interop.Outlook
Imports System.IO
Imports System.ComponentModel

Public Class Form1

    ''' <summary>
    ''' Full set of loaded entries; TextBox1_TextChanged rebuilds ListBox1 from this list, so an
    ''' entry missing here can never be shown again.
    ''' </summary>
    Private EmailItems As New List(Of EmailItem)()
    ''' <summary>
    ''' Kept in step with EmailItems: each add and removal in this form touches both lists.
    ''' </summary>
    Private AllSubjects As New List(Of String)()
    ''' <summary>
    ''' WithEvents is what lets the bgWorker Handles clauses below bind to the worker's events.
    ''' </summary>
    Dim WithEvents bgWorker As New BackgroundWorker()

    Public Sub New()
        InitializeComponent()
        bgWorker.WorkerReportsProgress = True
        ' With no cancellation, a started read always runs until the whole store has been walked
        ' or an exception ends it.
        bgWorker.WorkerSupportsCancellation = False
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' While a file is still being read, the button opens no other one.
        If bgWorker.IsBusy Then Return
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Filter = "PST Dosyaları|*.pst"
        openFileDialog.Title = "Bir PST Dosyası Seçin"

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            Dim pstFilePath As String = openFileDialog.FileName

            ' All state is reset before the worker starts, so a second file replaces the first
            ' file's list instead of adding to it.
            ProgressBar1.Visible = True
            ProgressBar1.Value = 0
            ListBox1.Items.Clear()
            ListBox2.Items.Clear()
            EmailItems.Clear()
            AllSubjects.Clear()
            Label1.Text = "Eklenti: -"

            bgWorker.RunWorkerAsync(pstFilePath)
        End If
    End Sub

    Private Sub bgWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgWorker.DoWork
        Dim pstFilePath As String = CStr(e.Argument)
        ' Runs on the worker thread; an exception thrown here ends the work and arrives as e.Error
        ' in RunWorkerCompleted.
        ReadPSTFile(pstFilePath)
    End Sub

    Private Sub bgWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub bgWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted
        ProgressBar1.Visible = False
        ' Runs whether or not the read failed, so a partly loaded list is filtered as well.
        RemoveExcludedSubjects()

        If e.Error IsNot Nothing Then
            MessageBox.Show("PST dosyası okunurken hata oluştu: " & e.Error.Message, "Hata", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' This removes the entries from ListBox1, EmailItems and AllSubjects, so the TextBox1
        ' filter never brings them back.
        sil()
    End Sub

    Private Sub ReadPSTFile(pstFilePath As String)
        Dim outlookApp As New Microsoft.Office.Interop.Outlook.Application()
        Dim outlookNamespace As [NameSpace] = outlookApp.GetNamespace("MAPI")

        outlookNamespace.AddStore(pstFilePath)
        ' AddStore does not return the store it opens, so this looks the store up by its file. A
        ' file that was already attached is found the same way.
        Dim pstFolder As MAPIFolder = outlookNamespace.Stores.Cast(Of Store)().
            First(Function(store) String.Equals(store.FilePath, pstFilePath, StringComparison.OrdinalIgnoreCase)).GetRootFolder()
        ' The total counts every item, mail or not, because ListEmailsFromFolder also counts every
        ' item, so processedItems reaches totalItems at the end.
        Dim totalItems As Integer = GetTotalItemCount(pstFolder)
        ' Passed ByRef so that all recursive calls add to one running count.
        Dim processedItems As Integer = 0

        ListEmailsFromFolder(pstFolder, totalItems, processedItems)
        ' Also covers an empty store: with totalItems at 0 the loop never reports, and the bar
        ' still ends at 100.
        bgWorker.ReportProgress(100)
    End Sub

    Private Sub ListEmailsFromFolder(folder As MAPIFolder, totalItems As Integer, ByRef processedItems As Integer)
        For Each item In folder.Items
            ' Items that are not mail, such as contacts or meetings, are skipped but still counted
            ' for progress.
            If TypeOf item Is MailItem Then
                Dim mail As MailItem = CType(item, MailItem)
                ' Only a Nothing or empty subject gets the placeholder; a subject of only spaces
                ' becomes an empty string after Trim.
                Dim subject As String = If(String.IsNullOrEmpty(mail.Subject), "(Konu Yok)", mail.Subject).Trim()

                If Not ShouldExcludeSubject(subject) Then
                    Dim newItem As New EmailItem(subject, mail)
                    ' Invoke blocks the worker until the UI thread has added the entry, so
                    ' ListBox1 and both lists are only ever changed on the UI thread.
                    Me.Invoke(Sub()
                                  ListBox1.Items.Add(newItem)
                                  EmailItems.Add(newItem)
                                  AllSubjects.Add(subject)
                              End Sub)
                End If
            End If

            processedItems += 1
            ' Reports about once per percent: with 250 items, 250 \ 100 = 2, so it reports every
            ' second item; with 50 items, Max turns 0 into 1, so it reports every item. The
            ' equality check always reports the last item.
            If processedItems Mod Math.Max(1, totalItems \ 100) = 0 OrElse processedItems = totalItems Then
                ' The / operator divides as Double, so 125 of 250 gives 0.5 * 100 = 50.
                Dim progressPercentage As Integer = CInt((processedItems / totalItems) * 100)
                bgWorker.ReportProgress(Math.Min(progressPercentage, 100))
            End If
        Next

        ' Depth first: a folder's own items are handled before its subfolders.
        For Each subFolder As MAPIFolder In folder.Folders
            ListEmailsFromFolder(subFolder, totalItems, processedItems)
        Next
    End Sub

    Private Function GetTotalItemCount(folder As MAPIFolder) As Integer
        Dim count As Integer = folder.Items.Count
        For Each subFolder As MAPIFolder In folder.Folders
            count += GetTotalItemCount(subFolder)
        Next
        Return count
    End Function

    ''' <summary>
    ''' Walks backwards so that RemoveAt does not shift the indexes still to be visited; the match
    ''' is on the displayed text, trimmed and lower-cased.
    ''' </summary>
    Sub sil()
        For i As Integer = ListBox1.Items.Count - 1 To 0 Step -1
            Dim itemText As String = ListBox1.Items(i).ToString().Trim().ToLower()
            If itemText.StartsWith("eşitleme") Then
                EmailItems.Remove(TryCast(ListBox1.Items(i), EmailItem))
                ' Removes only the first equal subject, so one of two entries with the same
                ' subject stays in AllSubjects per call.
                AllSubjects.Remove(ListBox1.Items(i).ToString())
                ListBox1.Items.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches the phrase anywhere in the subject, ignoring case by ordinal comparison.
    ''' </summary>
    Private Function ShouldExcludeSubject(subject As String) As Boolean
        Dim trimmedSubject As String = subject.Trim()
        If trimmedSubject.IndexOf("eşitleme günlüğü :", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Debug.WriteLine("Dışlanan Başlık: " & trimmedSubject)
            Return True
        End If
        Return False
    End Function

    Private Sub RemoveExcludedSubjects()
        For i As Integer = ListBox1.Items.Count - 1 To 0 Step -1
            ' TryCast gives Nothing for an entry that is not an EmailItem, and the check after it
            ' skips such entries.
            Dim listedItem = TryCast(ListBox1.Items(i), EmailItem)
            If listedItem IsNot Nothing AndAlso listedItem.Subject.StartsWith("eşitleme günlüğü :", StringComparison.OrdinalIgnoreCase) Then
                Debug.WriteLine("ListBox1'den Kaldırılan Başlık: " & listedItem.Subject)
                ListBox1.Items.RemoveAt(i)
                EmailItems.Remove(listedItem)
                AllSubjects.Remove(listedItem.Subject)
            End If
        Next
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedItem IsNot Nothing Then
            Dim selectedEmail = TryCast(ListBox1.SelectedItem, EmailItem)
            If selectedEmail IsNot Nothing Then
                ' Mail is the live Outlook object, so Body and Attachments are read through COM on
                ' the UI thread.
                Dim mail = selectedEmail.Mail
                ListBox2.Items.Clear()
                Dim wrappedLines = WrapText(mail.Body, 100)
                For Each line As String In wrappedLines
                    ListBox2.Items.Add(line)
                Next

                Label1.Text = If(mail.Attachments.Count > 0,
                                 "Eklenti: Var (" & mail.Attachments.Count.ToString() & ")",
                                 "Eklenti: Yok")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Greedy wrap: with a limit of 10, "aaaa bbbb cccc" gives "aaaa bbbb" (9) and then "cccc",
    ''' since adding cccc makes 14. A word longer than the limit is never split and stands on its
    ''' own line.
    ''' </summary>
    Private Function WrapText(text As String, maxLineLength As Integer) As List(Of String)
        Dim wrappedLines As New List(Of String)()
        If String.IsNullOrEmpty(text) Then
            wrappedLines.Add("(İçerik Yok)")
            Return wrappedLines
        End If

        ' Line breaks are treated as spaces, so paragraphs run together; tabs are not separators
        ' and stay inside words.
        Dim words As String() = text.Split(New Char() {" "c, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
        Dim currentLine As String = ""

        For Each word As String In words
            If (currentLine & word).Trim().Length > maxLineLength Then
                ' Keeps an empty line from being added when the very first word already exceeds
                ' the limit.
                If currentLine.Length > 0 Then
                    wrappedLines.Add(currentLine.Trim())
                End If
                currentLine = word & " "
            Else
                currentLine &= word & " "
            End If
        Next

        If currentLine.Trim().Length > 0 Then
            wrappedLines.Add(currentLine.Trim())
        End If

        Return wrappedLines
    End Function

    ''' <summary>
    ''' An empty search matches every entry, since Contains of an empty string is always True.
    ''' Clearing ListBox1 drops the selection, but ListBox2 and Label1 keep showing the last mail.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim searchText As String = TextBox1.Text.ToLower()
        ListBox1.Items.Clear()

        For Each entry In EmailItems
            If entry.Subject.ToLower().Contains(searchText) Then
                ListBox1.Items.Add(entry)
            End If
        Next
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ListBox1.SelectedItem Is Nothing Then
            MessageBox.Show("Lütfen kaydetmek istediğiniz bir e-posta seçin.", "Uyarı", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectedEmail = TryCast(ListBox1.SelectedItem, EmailItem)
        If selectedEmail IsNot Nothing Then
            Dim mail = selectedEmail.Mail
            If mail.Attachments.Count = 0 Then
                MessageBox.Show("Seçilen e-postada ek bulunmamaktadır.", "Bilgi", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            ' An existing folder with the same name is reused rather than replaced.
            Dim folderName As String = MakeFilenameSafe(mail.Subject)
            Dim folderPath As String = Path.Combine(desktopPath, folderName)

            If Not Directory.Exists(folderPath) Then
                Directory.CreateDirectory(folderPath)
            End If

            ' A name that an earlier attachment of this mail took gets a number, as in "a (2).txt".
            Dim usedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each attachment As Attachment In mail.Attachments
                Dim safeName As String = MakeFilenameSafe(attachment.FileName)
                Dim fileName As String = safeName
                Dim number As Integer = 1
                ' HashSet.Add returns False for a name already taken, so the loop tries higher
                ' numbers; a third "a.txt" ends as "a (3).txt", and the first suffix is 2 because
                ' number is raised before it is used.
                Do Until usedNames.Add(fileName)
                    number += 1
                    fileName = Path.GetFileNameWithoutExtension(safeName) & " (" & number & ")" & Path.GetExtension(safeName)
                Loop
                Dim attachmentPath As String = Path.Combine(folderPath, fileName)
                attachment.SaveAsFile(attachmentPath)
            Next

            MessageBox.Show("Ekler başarıyla '" & folderName & "' klasörüne kaydedildi!", "Bilgi", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Replaces each character that is invalid in a file name with an underscore, so "Re: plan?"
    ''' becomes "Re_ plan_"; Nothing or an empty name gives the fallback name.
    ''' </summary>
    Private Function MakeFilenameSafe(filename As String) As String
        If String.IsNullOrEmpty(filename) Then Return "Belirsiz"
        For Each c As Char In Path.GetInvalidFileNameChars()
            filename = filename.Replace(c, "_")
        Next
        Return filename
    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
End Class

''' <summary>
''' Pairs the trimmed subject with its MailItem; ToString returns Subject, which is what ListBox1
''' displays and what sil compares.
''' </summary>
Public Class EmailItem
    Public Property Subject As String
    Public Property Mail As Microsoft.Office.Interop.Outlook.MailItem

    Public Sub New(subject As String, mail As Microsoft.Office.Interop.Outlook.MailItem)
        Me.Subject = subject
        Me.Mail = mail
    End Sub

    Public Overrides Function ToString() As String
        Return Subject
    End Function
End Class
