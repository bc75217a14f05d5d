Imports System.Reflection

''' <summary>
''' 008 LanguageResourceEditor's jobs L1-L5 through Form1, each test run beside a copy of the exe
''' (EditorHost.InEditorFolder). Message boxes are answered and the Add List file is picked by a timer.
''' </summary>
Public Class LanguageResourceEditorTests
    ' The format clsLanguageResources (012) reads: CRLF lines of English, example, French, Spanish,
    ' German, Portuguese, Chinese, each field followed by a tab. An empty line, a second "Close" and a
    ' line without translations.
    Private Const Phrases As String =
        "Open file" & vbTab & "Open file" & vbTab & "Ouvrir le fichier" & vbTab & "Abrir archivo" & vbTab & "Datei öffnen" & vbTab & "Abrir ficheiro" & vbTab & "打开文件" & vbTab & vbCrLf &
        "Close" & vbTab & "Close" & vbTab & "Fermer" & vbTab & "Cerrar" & vbTab & "Schließen" & vbTab & "Fechar" & vbTab & "关闭" & vbTab & vbCrLf &
        vbCrLf &
        "Close" & vbTab & "Close again" & vbTab & vbCrLf &
        "Save {0} files" & vbTab & "Save 3 files" & vbTab & vbCrLf
    Private Const SaveQuestion As String = "Do you want to save the changes you have made?"

    Private ReadOnly messages As New List(Of String)
    Private answer As String = "OK"
    Private listFile As String
    Private answering As Timer

    <Fact>
    Public Sub L1_LoadsThePhraseFileBesideTheExe()
        If Not InEditorFolder(Phrases, admin:=False) Then Return
        Dim f = Open()
        Assert.Equal("Current Language Phrases (Total = 3, Words=6)", f.Controls("Label1").Text)
        ' The headings name the columns clsLanguageResources reads, and a short line leaves the rest empty.
        Assert.Equal({"English", "English Example", "French", "Spanish", "German", "Portuguese", "Chinese"},
                     Grid(f).Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
        Assert.Equal({"Close|Close|Fermer|Cerrar|Schließen|Fechar|关闭",
                      "Open file|Open file|Ouvrir le fichier|Abrir archivo|Datei öffnen|Abrir ficheiro|打开文件",
                      "Save {0} files|Save 3 files|||||"}, Table(f))
        ' Without "admin" the phrases are read-only and Add / Add List are hidden.
        Assert.True(Grid(f).Columns(0).ReadOnly)
        Assert.False(f.Controls("Button4").Visible)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub L1_MissingFileGivesItsMessage()
        If Not InEditorFolder(Nothing, admin:=False) Then Return
        Dim f = Open()
        Assert.Equal({"The file called 'LanguageResources.txt' could not be found in the same directory as this executable"}, messages)
        Assert.Equal(0, Grid(f).Rows.Count)
        f.Close()
        Pump()
        Assert.False(File.Exists(Beside("LanguageResources.txt")))
    End Sub

    <Fact>
    Public Sub L2_EditThenUndoByButtonAndCtrlZ()
        If Not InEditorFolder(Phrases, admin:=False) Then Return
        Dim f = Open()
        Edit(f, 0, 2, "Fermez")
        Edit(f, 0, 3, "Cierre")
        Assert.Equal("Close|Close|Fermez|Cierre|Schließen|Fechar|关闭", Table(f)(0))
        ' Ctrl+Z as key events through Mono's SendKeys, which types into the window named active on the root
        ' window (xvfb-run has no window manager to name it); the form sees them first (KeyPreview).
        Dim d = XOpenDisplay(IntPtr.Zero)
        XChangeProperty(d, XDefaultRootWindow(d), XInternAtom(d, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, f.Handle, 1)
        XCloseDisplay(d)
        SendKeys.SendWait("^z")
        ' Leaving the cell ends any edit the keys opened.
        Grid(f).CurrentCell = Grid(f).Rows(1).Cells(2)
        Click(f, "Button2")
        Click(f, "Button1")
        Assert.StartsWith("Close" & vbTab & "Close" & vbTab & "Fermer" & vbTab & "Cerrar" & vbTab, File.ReadAllText(Beside("LanguageResources.txt")))
        ' A sort by a column's header after the edit moves the row; the undo follows it.
        Edit(f, 0, 2, "Fermez")
        Grid(f).Sort(Grid(f).Columns(2), ComponentModel.ListSortDirection.Descending)
        Click(f, "Button2")
        Assert.Equal({"Close|Close|Fermer|Cerrar|Schließen|Fechar|关闭",
                      "Open file|Open file|Ouvrir le fichier|Abrir archivo|Datei öffnen|Abrir ficheiro|打开文件",
                      "Save {0} files|Save 3 files|||||"}, Table(f).OrderBy(Function(r) r, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub L3_SearchGoesOnFromTheNextRowThenStartsOver()
        If Not InEditorFolder(Phrases, admin:=False) Then Return
        Dim f = Open()
        f.Controls("TextBox1").Text = "FI"
        Click(f, "Button3")
        Assert.Equal(New Drawing.Point(0, 1), Grid(f).CurrentCellAddress)
        ' Enter in the search box searches too.
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.Controls("TextBox1"), {New KeyEventArgs(Keys.Return)})
        Assert.Equal(New Drawing.Point(0, 2), Grid(f).CurrentCellAddress)
        Click(f, "Button3")
        Assert.Equal({"Search complete, couldn't find any more text containing what you searched for"}, messages)
        Click(f, "Button3")
        Assert.Equal(New Drawing.Point(0, 1), Grid(f).CurrentCellAddress)
    End Sub

    <Fact>
    Public Sub L4_AdminAddsAPhraseAndAListOfNewPhrases()
        If Not InEditorFolder(Phrases, admin:=True) Then Return
        listFile = Beside("list.txt")
        File.WriteAllLines(listFile, {"Print", "", "Save {0} files", "Save 3 files"})
        Dim f = Open()
        ' "admin" makes the phrases editable; the grid's row for new entries is no phrase in the count.
        Assert.False(Grid(f).Columns(0).ReadOnly)
        Assert.Equal("Current Language Phrases (Total = 3, Words=6)", f.Controls("Label1").Text)
        f.Controls("TextBox1").Text = "Delete"
        Click(f, "Button4")
        Click(f, "Button4")
        Assert.Equal({"Already exists"}, messages)
        ' A list line is new when no row's English phrase is the same: "Save {0} files" is there (with the
        ' example "Save 3 files"), "Save 3 files" is not.
        Click(f, "Button5")
        Assert.Equal({"Close", "Delete", "Open file", "Print", "Save 3 files", "Save {0} files"},
                     Grid(f).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)).OrderBy(Function(s) s, StringComparer.Ordinal))
        ' An undo after the edited row is deleted changes no other row.
        Edit(f, 0, 2, "Fermez")
        Dim others = Table(f).Skip(1).ToArray()
        Grid(f).Rows.RemoveAt(0)
        Click(f, "Button2")
        Assert.Equal(others, Table(f))
        ' A row added in the grid with its phrase alone has no example, and Save still writes it.
        Grid(f).Rows.Add("Undo")
        Click(f, "Button1")
        Assert.Contains("Undo" & vbTab & vbTab, File.ReadAllText(Beside("LanguageResources.txt")))
    End Sub

    <Fact>
    Public Sub AddAndAddListAskToSaveOnClose()
        If Not InEditorFolder(Phrases, admin:=True) Then Return
        listFile = Beside("list.txt")
        File.WriteAllLines(listFile, {"Print"})
        answer = "Yes"
        Dim f = Open()
        f.Controls("TextBox1").Text = "Delete"
        Click(f, "Button4")
        f.Close()
        Pump()
        f = Open()
        Click(f, "Button5")
        f.Close()
        Pump()
        Assert.Equal({SaveQuestion, SaveQuestion}, messages)
        Assert.Contains("Delete" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf, File.ReadAllText(Beside("LanguageResources.txt")))
        Assert.Contains("Print" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf, File.ReadAllText(Beside("LanguageResources.txt")))
    End Sub

    <Fact>
    Public Sub L5_CloseAsksToSave_SaveWritesTheFileAndItsDebugCopy()
        If Not InEditorFolder(Phrases, admin:=False) Then Return
        answer = "Yes"
        Dim f = Open()
        Edit(f, 0, 2, "Fermez")
        f.Close()
        Pump()
        Assert.Equal({SaveQuestion}, messages)
        Assert.Equal("Close" & vbTab & "Close" & vbTab & "Fermez" & vbTab & "Cerrar" & vbTab & "Schließen" & vbTab & "Fechar" & vbTab & "关闭" & vbTab,
                     File.ReadAllLines(Beside("LanguageResources.txt"))(0))
        Assert.Equal("Close" & vbTab & "Close" & vbTab & String.Concat(Enumerable.Repeat("*CLOSE" & vbTab, 5)),
                     File.ReadAllLines(Beside("LanguageResourcesDebug.txt"))(0))
    End Sub

    <Fact>
    Public Sub SaveThenLoadGivesBackTheSameTableInCrLfLines()
        If Not InEditorFolder(Phrases, admin:=False) Then Return
        Dim f = Open()
        Dim before = Table(f)
        Click(f, "Button1")
        f.Close()
        ' clsLanguageResources (012) splits the file on CRLF.
        Assert.Equal(String.Concat(before.Select(Function(r) r.Replace("|", vbTab) & vbTab & vbCrLf)),
                     File.ReadAllText(Beside("LanguageResources.txt")))
        Assert.Equal(before, Table(Open()))
    End Sub

    Private Function Open() As LanguageResourceEditor.Form1
        If answering Is Nothing Then
            answering = New Timer With {.Interval = 100}
            AddHandler answering.Tick, AddressOf AnswerDialogs
            answering.Start()
        End If
        Dim f As New LanguageResourceEditor.Form1
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>Notes a message box's text and clicks the answer; types listFile into the open dialog.</summary>
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(d) d.Modal).ToArray()
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim button As String = answer
            If text IsNot Nothing Then
                messages.Add(CStr(text.GetValue(dialog)))
            Else
                dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "OpenFileDialog1").Text = listFile
                button = "Open"
            End If
            dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
        Next
    End Sub

    Private Shared Sub Pump()
        Dim watch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < 300
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Sub Click(f As Form, button As String)
        CType(f.Controls(button), Button).PerformClick()
        Pump()
    End Sub

    Private Shared Sub Edit(f As Form, row As Integer, column As Integer, text As String)
        Dim g = Grid(f)
        g.CurrentCell = g.Rows(row).Cells(column)
        g.BeginEdit(True)
        g.EditingControl.Text = text
        g.EndEdit()
        Pump()
    End Sub

    Private Shared Function Grid(f As Form) As DataGridView
        Return CType(f.Controls("Grid"), DataGridView)
    End Function

    ''' <summary>Each row's cells joined by "|".</summary>
    Private Shared Function Table(f As Form) As String()
        Return Grid(f).Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))).ToArray()
    End Function

    Private Shared Function Beside(name As String) As String
        Return Path.Combine(Application.StartupPath, name)
    End Function
End Class
