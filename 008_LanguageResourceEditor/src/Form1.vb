''' <summary>
''' Edits a tab-separated table of seven columns: an English phrase, an English example and five
''' translations. LoadResFile reads the table from LanguageResources.txt beside the executable into
''' the grid when the form is first shown. CellBeginEdit records each cell's value before an edit in
''' the changes list, and UndoChange pops those records one at a time for Ctrl+Z or Button2. Button1
''' writes the grid back to that file and to a debug companion, then clears the madeChanges flag
''' that the closing handler checks before offering to save. A text-box search walks forward from a
''' remembered row, and the command-line argument admin also lets phrases be typed, added singly or
''' imported.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Set by cell edits, phrase adds and imports, cleared by a save, and read only when the form
    ''' closes.
    ''' </summary>
    Private madeChanges As Boolean = False
    Private loadingControl As Boolean = False
    Private dgHitTest As DataGridView.HitTestInfo
    ''' <summary>
    ''' Row where the next search starts: one past the last hit, or 0 after a miss, an error or a
    ''' change of search text.
    ''' </summary>
    Private currentSearchRow As Integer = 0
    ''' <summary>
    ''' Every English phrase loaded so far, used to drop later file lines that repeat one, and
    ''' counted for the total shown in Label1.
    ''' </summary>
    Private addedPhrases As New List(Of String)

    Private Sub AddChange(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_Text As String)
        ' Keeps the row object as well as its index, so UndoChange can find the row after the grid
        ' has been re-sorted.
        changes.Add(New clsChanges(p_RowIndex, p_ColumnIndex, p_Text) With {.row = Grid.Rows(p_RowIndex)})
    End Sub

    ''' <summary>
    ''' Restores the newest recorded value, so repeated calls walk back through edits newest first.
    ''' Every edit start pushes one entry, even an edit that leaves the text unchanged, so such an
    ''' undo puts back the same text.
    ''' </summary>
    Private Sub UndoChange()
        If changes.Count = 0 Then Exit Sub
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim Text As String
        Dim selectedCells = Grid.SelectedCells
        ' Clears the old selection so that only the restored cell ends up selected.
        For count = 0 To selectedCells.Count - 1
            selectedCells(count).Selected = False
        Next
        ' The row is looked up again, so a sort since the edit doesn't matter; a row deleted since
        ' is no longer there (-1) and has nothing to restore.
        rowIndex = Grid.Rows.IndexOf(changes(changes.Count - 1).row)
        columnIndex = changes(changes.Count - 1).columnIndex
        Text = changes(changes.Count - 1).Text

        If rowIndex >= 0 Then
            Grid.Rows(rowIndex).Cells(columnIndex).Value = Text
            Grid.Rows(rowIndex).Cells(columnIndex).Selected = True
        End If

        changes.RemoveAt(changes.Count - 1)
    End Sub

    Public Class clsChanges
        Public rowIndex As Integer
        Public row As DataGridViewRow
        Public columnIndex As Integer
        Public Text As String
        Public Sub New(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_Text As String)
            rowIndex = p_RowIndex
            columnIndex = p_ColumnIndex
            Text = p_Text
        End Sub
        Public Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' Undo stack, with the newest entry at the end; UndoChange removes from there.
    ''' </summary>
    Private changes As New List(Of clsChanges)

    ''' <summary>
    ''' Rebuilds the columns, sets which ones may be edited, then fills rows from the resource file,
    ''' keeping only the first line for each English phrase.
    ''' </summary>
    Private Sub LoadResFile()
        Dim wordCount As Integer = 0
        Dim English As String = ""
        Dim EnglishExample As String = ""
        Dim French As String = ""
        Dim Chinese As String = ""
        Dim Spanish As String = ""
        Dim German As String = ""
        Dim Portuguese As String = ""


        Grid.EnableHeadersVisualStyles = True

        Grid.Rows.Clear()
        Grid.Columns.Clear()
        Grid.Columns.Add("English", "English")
        Grid.Columns.Add("English Example", "English Example")
        Grid.Columns.Add("French", "French")
        Grid.Columns.Add("Spanish", "Spanish")
        Grid.Columns.Add("German", "German")
        Grid.Columns.Add("Portuguese", "Portuguese")
        Grid.Columns.Add("Chinese", "Chinese")

        '''' Phrases must not be editable, and blank cells
        Grid.Columns(0).ReadOnly = True
        Grid.Columns(1).ReadOnly = True
        Grid.AllowDrop = False
        ' Command() is the whole argument string, so admin mode needs exactly "admin" and nothing
        ' more.
        If Command() <> "admin" Then
            Grid.AllowUserToAddRows = False
            Grid.AllowUserToDeleteRows = False
            Button4.Visible = False
            Button5.Visible = False
        Else
            'Allow phrase editing and blank cells if admin mode
            Grid.Columns(0).ReadOnly = False
            Grid.Columns(1).ReadOnly = False
            Button4.Visible = True
            Button5.Visible = True
        End If
        ResizeGridColumns()

        If Not IO.File.Exists(Application.StartupPath & "\LanguageResources.txt") Then
            MsgBox("The file called 'LanguageResources.txt' could not be found in the same directory as this executable", MsgBoxStyle.Critical, "Taltetra - Language Resources Editor")
            Exit Sub
        End If

        Dim rowAdded As Boolean = False
        Dim lines() As String = IO.File.ReadAllLines(Application.StartupPath & "\LanguageResources.txt")
        For Each line In lines
            If String.IsNullOrEmpty(line) Then Continue For
            ' A line with fewer than seven fields leaves the missing languages blank, and fields
            ' past the seventh are dropped. Lines saved by Button1 end in a tab, which gives an
            ' eighth empty field that is ignored.
            Dim split() As String = line.Split(vbTab)
            English = "" : EnglishExample = "" : French = "" : Spanish = "" : German = "" : Portuguese = "" : Chinese = ""
            For x = 0 To split.Length - 1
                Select Case x
                    Case 0 : English = split(0)
                    Case 1 : EnglishExample = split(1)
                    Case 2 : French = split(2)
                    Case 3 : Spanish = split(3)
                    Case 4 : German = split(4)
                    Case 5 : Portuguese = split(5)
                    Case 6 : Chinese = split(6)
                End Select
            Next
            rowAdded = False
            For count = 0 To addedPhrases.Count - 1
                If addedPhrases(count) = English Then
                    rowAdded = True
                End If
            Next
            If rowAdded Then Continue For
            ' Words are counted by single spaces, so "Save  file" with two spaces counts 3, and an
            ' empty phrase still counts 1.
            Dim words() As String = English.Split(CChar(" "))
            wordCount = wordCount + words.Length

            Grid.Rows.Add(New Object() {English, EnglishExample, French, Spanish, German, Portuguese, Chinese})

            addedPhrases.Add(English)
        Next
        ' Rows end up ordered by the English Example column, not by the phrase.
        Grid.Sort(Grid.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
        ResizeGridColumns()
        Label1.Text = "Current Language Phrases (Total = " & addedPhrases.Count & ", Words=" & wordCount & ")"
    End Sub

    Private Sub ResizeGridColumns()
        For Each column As DataGridViewColumn In Grid.Columns
            ' The grid width is split over one fewer than the column count, minus 20. For example,
            ' 800 pixels and 7 columns give 800/6 - 20 = 113.3, stored as 113, so the seven
            ' columns span 791 pixels.
            column.Width = ((Grid.ClientSize.Width / (Grid.Columns.Count - 1)) - 20)
        Next
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If madeChanges Then
            ' Yes saves through the Save button's handler, and No closes without saving; there is
            ' no choice that keeps the form open.
            If MsgBox("Do you want to save the changes you have made?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Taltetra - Language Resource Editor") = MsgBoxResult.Yes Then Button1_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The form sees Ctrl+Z first because KeyPreview is on; handled, it doesn't open the grid's cell editor.
        If e.KeyData = (Keys.Control Or Keys.Z) Then UndoChange() : e.Handled = True
    End Sub

    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Mono's grid opens the cell editor on a letter key's release too, so the Z let go after Ctrl+Z is kept from it.
        If e.KeyCode = Keys.Z Then e.Handled = True
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeGridColumns()
    End Sub

    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
        ' Runs before the editor opens, so the value recorded is the text as it was before this
        ' edit.
        AddChange(e.RowIndex, e.ColumnIndex, Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        UndoChange()
    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        LoadResFile()
    End Sub

    ''' <summary>
    ''' Builds one line per grid row, each cell followed by a tab. A row whose English cell is
    ''' empty, including the new-row placeholder in admin mode, becomes an empty line that
    ''' LoadResFile skips.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim newRows As New List(Of String)
        Dim newRowsFormat As New List(Of String)
        Dim newRow As String = ""
        Dim newRowFormat As String = ""
        For row As Integer = 0 To Grid.Rows.Count - 1
            newRow = ""
            newRowFormat = ""
            For cell As Integer = 0 To Grid.Columns.Count - 1
                If CStr(Grid.Rows(row).Cells(0).Value) = "" Then Continue For
                newRow += Grid.Rows(row).Cells(cell).Value & vbTab
                ' In the debug copy every language column holds "*" plus the uppercased example,
                ' so an example of Open gives *OPEN in all five language columns.
                If cell > 1 Then
                    newRowFormat += "*" & UCase(CStr(Grid.Rows(row).Cells(1).Value)) & vbTab
                Else
                    newRowFormat += Grid.Rows(row).Cells(cell).Value & vbTab
                End If
            Next
            newRows.Add(newRow)
            newRowsFormat.Add(newRowFormat)
        Next

        ' Overwrites the whole resource file with the grid contents, in the CRLF lines clsLanguageResources splits on.
        IO.File.WriteAllText(Application.StartupPath & "\LanguageResources.txt", String.Join(vbCrLf, newRows) & vbCrLf)
        IO.File.WriteAllText(Application.StartupPath & "\LanguageResourcesDebug.txt", String.Join(vbCrLf, newRowsFormat) & vbCrLf)
        madeChanges = False
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellContentClick

    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        madeChanges = True
        ' An empty phrase is replaced by NO, so the row is not written as an empty line and lost
        ' on the next save.
        If String.IsNullOrEmpty(Grid.Rows(e.RowIndex).Cells(0).Value) Then Grid.Rows(e.RowIndex).Cells(0).Value = "NO"
    End Sub

    Private Sub Grid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid.MouseUp

    End Sub

    ''' <summary>
    ''' Searches case-insensitively, row by row and then across columns, from currentSearchRow.
    ''' After a hit the next search starts on the following row, so further matches in the same row
    ''' are passed over.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            Dim row As Integer
            Dim column As Integer
            For row = currentSearchRow To Grid.Rows.Count - 1
                For column = 0 To Grid.Columns.Count - 1
                    If InStr(Grid.Rows(row).Cells(column).Value, TextBox1.Text, CompareMethod.Text) > 0 Then
                        Grid.CurrentCell = Grid.Rows(row).Cells(column)
                        currentSearchRow = row + 1
                        Exit Sub
                    End If
                Next
            Next
            ' Zero here means the scan started at the top and found nothing. Otherwise earlier
            ' hits existed, and the reset makes the next search start again from the top.
            If currentSearchRow = 0 Then
                MsgBox("Search complete, couldn't find any text containing what you searched for", MsgBoxStyle.Information, "Taltetra - Language Resource Editor")
            Else
                MsgBox("Search complete, couldn't find any more text containing what you searched for", MsgBoxStyle.Information, "Taltetra - Language Resource Editor")
                currentSearchRow = 0
            End If
        Catch ex As Exception
            currentSearchRow = 0
        End Try
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

    End Sub
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Enter repeats the search, continuing after the last hit.
        If e.KeyCode = Keys.Return Then Button3_Click(Nothing, Nothing)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        currentSearchRow = 0
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Adds the text box contents as a new phrase with blank translations, unless a row already has
    ''' that exact English text, with case counted. The new row goes at the end and is not
    ''' re-sorted.
    ''' </summary>
    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        For i = 0 To Grid.Rows.Count - 1
            If CStr(Grid.Rows(i).Cells(0).Value) = TextBox1.Text Then
                MsgBox("Already exists")
                Exit Sub
            End If
        Next
        Grid.Rows.Add(New Object() {TextBox1.Text, "", "", "", "", "", ""})
        madeChanges = True

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Adds each non-empty line of the chosen file as a new phrase. Because new rows join the grid
    ''' at once, a line repeated within the file is added only once.
    ''' </summary>
    Private Sub Button5_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim lines() As String = IO.File.ReadAllLines(OpenFileDialog1.FileName)

            Dim dupFound As Boolean = False
            Try
                For lineNo As Integer = 0 To lines.Length - 1
                    If lines(lineNo).Length = 0 Then Continue For
                    dupFound = False
                    For rowNo As Integer = 0 To Grid.Rows.Count - 1
                        ' A list line is added only when no row's English cell equals it exactly.
                        If CStr(Grid.Rows(rowNo).Cells(0).Value) = lines(lineNo) Then
                            dupFound = True
                            Exit For
                        End If
                    Next
                    If Not dupFound Then Grid.Rows.Add(New Object() {lines(lineNo), "", "", "", "", "", ""}) : madeChanges = True
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Line i of the fixed text file goes into the Spanish column of row i in current grid
        ' order. The grid must have at least as many rows as the file has lines.
        Dim lines() As String = IO.File.ReadAllLines("C:\chink.txt")
        For i = 0 To lines.Length - 1
            Grid.Rows(i).Cells(3).Value = lines(i)
        Next

    End Sub
End Class
