Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports WindowsApplication6
Imports Xunit

' Drives Form1 as a user would, under a display, on the Outlook stand-in's sample store.
Public Class Form1Tests
    ''' <summary>
    ''' Starts from the test binary's folder and goes four levels up to the stubs folder. The
    ''' Application keeps one shared profile for the whole process, so a store attached here stays
    ''' attached for later tests, and AddStore matches this same full path as already attached.
    ''' </summary>
    Private Shared ReadOnly SamplePath As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "sample.pst"))
    ''' <summary>
    ''' These are the expected ListBox1 entries, in order, for the sample and its subfolders. Later
    ''' tests select index 1 as a mail without attachments and index 3 as the one with two
    ''' same-named attachments.
    ''' </summary>
    Private Shared ReadOnly SampleSubjects As String() = {"Toplantı notları", "(Konu Yok)", "Haftalık rapor", "Fatura"}

    ' Creates Form1 as the program does, shows it and reads the file through the form's own worker,
    ' running whileReading, if given, before the reading ends.
    Private Shared Function OpenStore(path As String, Optional whileReading As Action(Of Form1) = Nothing) As Form1
        ' BackgroundWorker captures the current synchronization context when it starts. With a
        ' WinForms context, its completion is posted back to this thread, where DoEvents runs it.
        ' Without one, the completion would run on a pool thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim form As New Form1()
        form.Show()
        ' The worker is private, so it is read by reflection. If the _bgWorker field is renamed,
        ' GetValue here fails for every test.
        Dim worker = CType(GetType(Form1).GetField("_bgWorker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), BackgroundWorker)
        worker.RunWorkerAsync(path)
        ' The completion is still waiting to be posted, so IsBusy stays true. Anything done by
        ' whileReading happens while the form is still reading.
        whileReading?.Invoke(form)
        ' DoEvents delivers the posted completion, which clears IsBusy and ends the loop. The 10
        ' ms sleep keeps the loop from spinning.
        Do While worker.IsBusy
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return form
    End Function

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        ' Looks up only the form's direct children by Name. A control nested in a container, or a
        ' wrong name, gives Nothing.
        Return CType(form.Controls(name), T)
    End Function

    Private Shared Function Entries(list As ListBox) As String()
        ' Entries are compared through ToString, so items of any type can be matched against plain
        ' strings.
        Return list.Items.Cast(Of Object)().Select(Function(entry) entry.ToString()).ToArray()
    End Function

    ' Runs the action, closes the modal box it shows and returns the box's caption and text.
    Private Shared Function CloseBoxDuring(action As Action) As String
        Dim shown As String = Nothing
        ' A Windows Forms timer ticks only while this thread pumps messages. The modal box's own
        ' loop, or the DoEvents in OpenStore, gives it that chance while the action is blocked.
        Using timer As New System.Windows.Forms.Timer() With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms
                        If Not TypeOf box Is Form1 Then
                            ' The box's text is read from string fields declared on its own type
                            ' and joined after the caption. This produces results like "Bilgi:
                            ' Ekler..." as the tests expect.
                            Dim texts = box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).
                                Where(Function(field) field.FieldType Is GetType(String)).Select(Function(field) field.GetValue(box))
                            shown = box.Text & ": " & String.Join(" ", texts)
                            box.Close()
                            Exit For
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        ' Stays Nothing if no form other than Form1 opened during the action.
        Return shown
    End Function

    <Fact>
    Public Sub OpeningAStoreListsTheMailsOfEveryFolderWithoutSyncEntries()
        ' "Aç" opens no dialog while a file is still being read.
        Dim shownWhileReading As String = "not clicked"
        ' shownWhileReading starts non-null, so a null here shows that the click during reading
        ' ran and opened no box.
        Using form = OpenStore(SamplePath, Sub(reading) shownWhileReading = CloseBoxDuring(Sub() Find(Of Button)(reading, "Button1").PerformClick()))
            Assert.Null(shownWhileReading)
            Assert.Equal(SampleSubjects, Entries(Find(Of ListBox)(form, "ListBox1")))
        End Using
        ' A file that is already attached, opened again after another one, lists its own mails.
        OpenStore(Path.Combine(SamplePath & ".sbd", "Arsiv")).Dispose()
        Using form = OpenStore(SamplePath)
            Assert.Equal(SampleSubjects, Entries(Find(Of ListBox)(form, "ListBox1")))
        End Using
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNotAMailboxShowsTheErrorBox()
        ' GetTempFileName creates the file, which is then filled with text that the mbox parser in
        ' MAPIFolder rejects with a FormatException.
        Dim notMbox = Path.GetTempFileName()
        File.WriteAllText(notMbox, "not a mailbox")
        Dim form As Form1 = Nothing
        ' The error box appears while OpenStore pumps messages, so the timer can close it. form is
        ' assigned only after reading ends.
        Dim shown = CloseBoxDuring(Sub() form = OpenStore(notMbox))
        form.Dispose()
        File.Delete(notMbox)
        Assert.StartsWith("Hata: PST dosyası okunurken hata oluştu", shown)
    End Sub

    <Fact>
    Public Sub SelectingAMailShowsItsWrappedBodyAndAttachments()
        Using form = OpenStore(SamplePath)
            Dim mails = Find(Of ListBox)(form, "ListBox1")
            Dim body = Find(Of ListBox)(form, "ListBox2")
            ' Setting SelectedIndex raises the selection events at once, so ListBox2 and Label1
            ' are already updated when the asserts run.
            mails.SelectedIndex = 0
            Assert.Equal({"Merhaba ekip, yarınki toplantıda bütçe, takvim ve yeni müşteri talepleri konuşulacak; lütfen önceden",
                          "hazırlanın. Notlar ektedir."}, Entries(body))
            Assert.Equal("Eklenti: Var (1)", Find(Of Label)(form, "Label1").Text)
            mails.SelectedIndex = 1
            Assert.Equal({"(İçerik Yok)"}, Entries(body))
            Assert.Equal("Eklenti: Yok", Find(Of Label)(form, "Label1").Text)
        End Using
    End Sub

    <Fact>
    Public Sub TypingFiltersSubjectsAndClearingRestoresThemWithoutSyncEntries()
        Using form = OpenStore(SamplePath)
            Dim filter = Find(Of TextBox)(form, "TextBox1")
            Dim mails = Find(Of ListBox)(form, "ListBox1")
            ' "RAPOR" matching "Haftalık rapor" shows that the filter ignores case.
            filter.Text = "RAPOR"
            Assert.Equal({"Haftalık rapor"}, Entries(mails))
            filter.Text = "eşit"
            Assert.Empty(Entries(mails))
            filter.Text = ""
            Assert.Equal(SampleSubjects, Entries(mails))
        End Using
    End Sub

    ' Points the Desktop at a temporary home folder, so that no test writes to the real one.
    Private Shared Function TemporaryDesktop() As String
        Dim home = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(home, ".config"))
        ' On Unix, .NET resolves the Desktop folder from user-dirs.dirs under XDG_CONFIG_HOME. The
        ' Desktop folder itself is not created, which lets the warning test check that nothing was
        ' made.
        File.WriteAllText(Path.Combine(home, ".config", "user-dirs.dirs"), "XDG_DESKTOP_DIR=""" & home & "/Desktop""" & vbLf)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(home, ".config"))
        Return Path.Combine(home, "Desktop")
    End Function

    <Fact>
    Public Sub SavingWritesTheAttachmentsIntoADesktopFolderNamedAfterTheSubject()
        Dim desktop = TemporaryDesktop()
        Using form = OpenStore(SamplePath)
            Find(Of ListBox)(form, "ListBox1").SelectedIndex = 0
            Dim shown = CloseBoxDuring(Sub() Find(Of Button)(form, "Button2").PerformClick())
            Assert.StartsWith("Bilgi: Ekler başarıyla 'Toplantı notları'", shown)
            Assert.Equal("Toplantı notları:" & vbLf & "1. Bütçe" & vbLf & "2. Takvim" & vbLf,
                         File.ReadAllText(Path.Combine(desktop, "Toplantı notları", "notlar.txt")))
            ' Two attachments with the same name are both kept.
            Find(Of ListBox)(form, "ListBox1").SelectedIndex = 3
            CloseBoxDuring(Sub() Find(Of Button)(form, "Button2").PerformClick())
            ' Both contents are read so the test can confirm that the second same-named attachment
            ' went to "fatura (2).txt" and did not overwrite the first.
            Assert.Equal({"Kasım", "Aralık"}, {"fatura.txt", "fatura (2).txt"}.Select(Function(name) File.ReadAllText(Path.Combine(desktop, "Fatura", name))))
        End Using
    End Sub

    <Fact>
    Public Sub SavingWarnsWithoutASelectionOrWithoutAttachments()
        Dim desktop = TemporaryDesktop()
        Using form = OpenStore(SamplePath)
            Dim save = Find(Of Button)(form, "Button2")
            Assert.StartsWith("Uyarı: Lütfen", CloseBoxDuring(Sub() save.PerformClick()))
            Find(Of ListBox)(form, "ListBox1").SelectedIndex = 1
            Assert.StartsWith("Bilgi: Seçilen e-postada ek bulunmamaktadır.", CloseBoxDuring(Sub() save.PerformClick()))
        End Using
        ' The Desktop folder was never created, which shows that neither warning path writes a
        ' subject folder.
        Assert.False(Directory.Exists(desktop))
    End Sub
End Class
