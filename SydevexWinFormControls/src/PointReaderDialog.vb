Class PointReaderDialog

    ''' <summary>
    ''' array that holds the sEPARATOR strings
    ''' </summary>
    Private ReadOnly DelimeterStrings() As String = New String() {";", ",", "?", "/", vbTab, " ", ""}
    ''' <summary>
    ''' The setter discards its value, so this is always "No choice"; it is appended as the last
    ''' item of every field combo.
    ''' </summary>
    Private Property ChooseNothingItem As String
        Get
            Return "No choice"
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' array that holds the comboboxes
    ''' </summary>
    Private ReadOnly ComboBoxes() As ComboBox
    ''' <summary>
    ''' holds the number of fields/columns at file
    ''' </summary>
    Private SizeOfGrid As Integer = 0
    ''' <summary>
    ''' holds the number of rows to omit
    ''' </summary>
    Private NumberOfRowsToOmit As Integer = 0
    ''' <summary>
    ''' returns the separator string that was selected from the combobox cmbDELIMETER
    ''' </summary>
    Private ReadOnly Property Delimeter As String
        Get
            ' An index outside the item list yields an empty string, which the closing handler
            ' treats as "no delimiter" and replaces with the Colon name.
            If cmbDelimeter.SelectedIndex < 0 OrElse cmbDelimeter.SelectedIndex >= cmbDelimeter.Items.Count Then
                Return ""
            End If

            ' The combo items are the DelimeterSymbols names added in enum order, so SelectedIndex
            ' is used directly as the position in DelimeterStrings; the two lists must stay in the
            ' same order.
            Return DelimeterStrings(cmbDelimeter.SelectedIndex)
        End Get
    End Property

    Private ListOfEntries As New List(Of FileEntry)
    Private ChosenFile As String = String.Empty


    ''' <summary> Contains a boolean for use as
    ''' cHECKBOX CHECKEDChanged parameter at ckbHEADER
    ''' </summary>
    Private UseFirstLineAsHeader As Boolean = False

    ''' <summary> Contains a boolean for use as
    ''' cHECKBOX CHECKEDChanged parameter at ckbAutoNumber; 
    ''' True:=User will be using AutoNumber for  the name field
    ''' </summary>
    Private AutoNumbering As Boolean = False

    ''' <summary> Contains default CODE
    ''' when user provides one from TXTBOX
    ''' </summary>
    Private DefaultCodeValue As String = String.Empty

    ''' <summary> Holds user inputed value when
    ''' TXTBOX threw  TEXTCHANGED so, i need to
    ''' re-populate the SECONDARY GRID </summary>
    Private DefaultZ As String = String.Empty

    Private SecondaryList As New List(Of FileEntry)

    Public ReturnList As New List(Of TopographicPoint)
    ''' <summary>
    ''' Must match the ';'c that InitializeComboBoxesFromSettings splits on.
    ''' </summary>
    Private Const SELECTED_INDEXES_DELIMITER As String = ";"
#Region "init"
    Public Sub New()
        InitializeComponent()
        ' Assigned before the delimiter combo is set up, because selecting a delimiter there
        ' already runs the grid refresh, which reads this array. The order Name, X, Y, Z, Code is
        ' also the order of the saved selected indexes.
        ComboBoxes = {cmbFieldName, cmbFieldX, cmbFieldY, cmbFieldZ, cmbFieldCode}
        InitializeDelimeterCombobox()
        gridSecondary.DataSource = New List(Of FileEntry)
        gridSecondary.AutoGenerateColumns = False
        gridSecondaryColName.DataPropertyName = "Name"
        gridSecondaryColX.DataPropertyName = "X"
        gridSecondaryColY.DataPropertyName = "Y"
        gridSecondaryColZ.DataPropertyName = "Z"
        gridSecondaryColCode.DataPropertyName = "Code"
        ' Clears the designer's placeholder text until a real duplicate check runs.
        lblUniqueName.Text = String.Empty
    End Sub

#End Region
#Region "gui"
    Private Sub CkbAutoNumber_CheckedChanged(sender As Object, e As EventArgs) Handles ckbAutoNumber.CheckedChanged
        Dim ckb As CheckBox = CType(sender, CheckBox)
        AutoNumbering = ckb.Checked
        ' Passes False so the field combos keep their items and selections; only the name column
        ' changes.
        PopulatePrimaryGridFromFile(ChosenFile, False)
    End Sub
    Private Sub CkbHeader_CheckedChanged(sender As Object, e As EventArgs) Handles ckbHeader.CheckedChanged
        Dim ckb As CheckBox = CType(sender, CheckBox)
        UseFirstLineAsHeader = ckb.Checked
        PopulatePrimaryGridFromFile(ChosenFile)
    End Sub
    Private Sub Nud_ValueChanged(sender As Object, e As EventArgs) Handles nudLinesToOmit.ValueChanged
        Dim nud As NumericUpDown = CType(sender, NumericUpDown)
        ' NumericUpDown.Value is a Decimal, so it is converted here; the control keeps its default
        ' range of 0 to 100.
        NumberOfRowsToOmit = Convert.ToInt32(nud.Value)
        PopulatePrimaryGridFromFile(ChosenFile)
    End Sub
    ''' <summary>
    ''' Runs on every close, including Cancel, so the mapping and delimiter are remembered either
    ''' way. Exceptions are swallowed so a settings failure never blocks closing.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim SelectedIndexes = New List(Of Integer)
            For Each cmb As ComboBox In ComboBoxes
                SelectedIndexes.Add(cmb.SelectedIndex)
            Next
            If SelectedIndexes.Count > 0 Then
                ' Stored as e.g. "0;1;2;-1;4"; -1 means the combo had no selection.
                My.Settings.frmRapportPointsComboBoxes = String.Join(SELECTED_INDEXES_DELIMITER, SelectedIndexes)
            End If
            If (Not (String.IsNullOrEmpty(Delimeter))) Then
                ' The combo text is the enum name, which Enum.TryParse reads back on the next
                ' open.
                My.Settings.frmRaportTwPointDelimeter = cmbDelimeter.Text
            Else
                My.Settings.frmRaportTwPointDelimeter = DelimeterSymbols.Colon.ToString
            End If
            My.Settings.Save()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CmbField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFieldName.SelectedIndexChanged, cmbFieldCode.SelectedIndexChanged, cmbFieldZ.SelectedIndexChanged, cmbFieldY.SelectedIndexChanged, cmbFieldX.SelectedIndexChanged
        PopulateSecondaryGrid(gridPrimary)

    End Sub
    Private Sub CmbDelimeter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDelimeter.SelectedIndexChanged
        Dim item As Object = cmbDelimeter.SelectedItem
        Dim sEnumValue As Integer = CInt(System.Enum.Parse(GetType(DelimeterSymbols), item.ToString, True))
        ' Setting Text raises TextChanged only when the value differs, and that handler saves the
        ' value and reloads the grid itself.
        txbUserDefinedDelimeter.Text = My.Settings.UserDefinedDelimeterSymbol
        If sEnumValue = DelimeterSymbols.UserDefined Then
            txbUserDefinedDelimeter.Visible = True
        Else
            txbUserDefinedDelimeter.Visible = False
        End If

        PopulatePrimaryGridFromFile(ChosenFile)

    End Sub
    Private Sub TxbFileName_TextChanged(sender As Object, e As EventArgs) Handles txbFileName.TextChanged
        Dim txb As TextBox = CType(sender, TextBox)

        Dim message As String = "File was found"
        ChosenFile = txb.Text.Trim()
        If String.IsNullOrEmpty(ChosenFile) Then
            message = "lblMessage.Name"
            ChosenFile = String.Empty
        End If
        Dim invalidPathChars() As Char = System.IO.Path.GetInvalidPathChars
        For Each c As Char In invalidPathChars
            If InStr(ChosenFile, c, CompareMethod.Binary) > 0 Then
                message = String.Format("File {0} contains invalid characters", ChosenFile)
                ChosenFile = String.Empty
            End If
        Next
        ' File.Exists returns False for an empty path, so the cleared value from the checks above
        ' also ends here.
        If Not System.IO.File.Exists(ChosenFile) Then
            message = String.Format("File {0} doesn't exist.", ChosenFile)
            ChosenFile = String.Empty
        End If
        ' Resetting to 0 raises ValueChanged only if it was nonzero, which reloads once more
        ' before the reload below.
        nudLinesToOmit.Value = 0
        PopulatePrimaryGridFromFile(ChosenFile)
        lblMessage.Text = message

    End Sub
    Private Sub TxbDefault_TextChanged(sender As Object, e As EventArgs) Handles txbDefaultZ.TextChanged, txbDefaultCode.TextChanged
        Dim txb As TextBox = CType(sender, TextBox)
        If txb Is txbDefaultCode Then
            DefaultCodeValue = txb.Text
        ElseIf txb Is txbDefaultZ Then
            DefaultZ = txb.Text
        End If
        ' Defaults only affect the preview, so the file is not parsed again.
        PopulateSecondaryGrid(gridPrimary)
    End Sub

    Private Sub TxbUserDefinedDelimeter_TextChanged(sender As Object, e As EventArgs) Handles txbUserDefinedDelimeter.TextChanged
        Dim txb As TextBox = CType(sender, TextBox)
        UpdateDelimeterStringsWithUserDefinedValue(txb.Text)
        PopulatePrimaryGridFromFile(ChosenFile)
    End Sub

    Private Sub BtnBrowseFile_Click(sender As Object, e As EventArgs) Handles btnBrowseFile.Click
        'Using browsing to load filename at txb
        Dim fileDialog As New OpenFileDialog() With
        {
            .Filter = "Text Files (*.txt *.csv *.dat *.wkt *.st)|*.txt;*.csv;*.dat;*.wkt;*.st|All files (*.*)|*.*",
            .Title = "Choose a delimited text file to open ",
            .Multiselect = False
        }
        If fileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The same path would not raise TextChanged, so the handler is called directly to
            ' force a reload of the file.
            If String.Compare(txbFileName.Text, fileDialog.FileName, True) = 0 Then
                TxbFileName_TextChanged(txbFileName, EventArgs.Empty)
            End If
            txbFileName.Text = fileDialog.FileName
        End If
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If SecondaryList.Count = 0 Then
            MsgBox("No data found", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If SecondaryList.Exists(Function(x) x.IsValid() = False) Then
            MsgBox("Error: Name is empty  or coordinates not number", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' OrElse means the confirmation only appears when duplicates exist; any answer except
        ' Cancel accepts them.
        If AreNamesUnique(SecondaryList) OrElse MsgBox(GetDuplicateNameEntriesDialogMessage, MsgBoxStyle.OkCancel, "Non unique names") <> MsgBoxResult.Cancel Then
            ReturnList = SecondaryList.Select(Function(x) x.ToTopographicPoint()).ToList()
            ' ReturnList is filled only on this path; after Cancel it stays as it was.
            DialogResult = DialogResult.OK
            Close()
        End If


    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
#End Region
#Region "supportive"

    Private Sub InitializeDelimeterCombobox()
        ' Update the DelimeterStrings array with the UserDefined Delimeter
        UpdateDelimeterStringsWithUserDefinedValue(My.Settings.UserDefinedDelimeterSymbol)

        ' Add all delimeters to the combobox's Item list
        cmbDelimeter.Items.AddRange([Enum].GetNames(GetType(DelimeterSymbols)))
        Dim savedDelimeter As DelimeterSymbols
        If [Enum].TryParse(My.Settings.frmRaportTwPointDelimeter, savedDelimeter) Then
            'set to value saved on user settings
            cmbDelimeter.SelectedIndex = Convert.ToInt32(savedDelimeter)
        Else
            cmbDelimeter.SelectedIndex = 0
        End If
    End Sub

    Private Sub UpdateDelimeterStringsWithUserDefinedValue(value As String)
        ' Save the users' choice for a UserDefined delimeter
        value = IIf(value Is Nothing, "", value)
        ' The UserDefined enum value doubles as the index of the last slot of DelimeterStrings.
        DelimeterStrings(DelimeterSymbols.UserDefined) = value
        My.Settings.UserDefinedDelimeterSymbol = value
        My.Settings.Save()
    End Sub


    ''' <summary>
    ''' populates PRIMARY GRID  from the data coming from the file
    ''' </summary>
    ''' <param name="filename"></param>
    Private Sub PopulatePrimaryGridFromFile(filename As String, Optional changeComboBoxItems As Boolean = True)
        Me.gridPrimary.Rows.Clear()
        ListOfEntries = ParseFile(filename)

        ' With no entries, SizeOfGrid keeps its previous value; the cleared columns keep it from
        ' being used.
        If ListOfEntries.Count = 0 Then
            gridPrimary.Rows.Clear()
            gridPrimary.Columns.Clear()
        End If
        If ListOfEntries.Count <> 0 Then
            ' (1) Add new PRIMARY GRID columns to grid
            gridPrimary.Columns.Clear()
            ' SizeOfGrid comes from the widest non-empty line parsed, so every line's fields get a
            ' column.
            For counter As Integer = 0 To SizeOfGrid - 1
                Dim col As DataGridViewColumn = New DataGridViewTextBoxColumn() With
                {
                    .Name = "gridPrimaryCol" & CStr(counter),
                    .HeaderText = "field_" & CStr(counter + 1)
                }
                gridPrimary.Columns.Add(col)
            Next
        End If
        ' (2) populate the columns of PRIMARY Grid  with the data from the file
        '      Note: if # of rows to omit >= listOfEntries.COUNT then
        '      none of those rows will be added to the PRIMARY GRID
        If NumberOfRowsToOmit < ListOfEntries.Count Then
            For counterLine As Integer = NumberOfRowsToOmit To ListOfEntries.Count - 1
                Dim values = ListOfEntries.ElementAt(counterLine).Row
                ' A shorter line gets empty fields up to the widest one.
                values.AddRange(Enumerable.Repeat(String.Empty, SizeOfGrid - values.Count))
                gridPrimary.Rows.Add(values.ToArray())
            Next
            HandleVisibilityOfColumns()
        End If
        ' (3)In case user wants to use 1st line as header
        ChangeHeaders(UseFirstLineAsHeader)
        If (changeComboBoxItems) Then
            ' (4)Set  available choices of combos cmbNAME,CMBX,CMBY,cmbZ,
            '    cmbCODE equal to Primary Grid's columns headers
            SetComboBoxFieldLists(ComboBoxes, gridPrimary)
        End If
        '(5) Finally populate SECONDARY GRID    
        PopulateSecondaryGrid(gridPrimary)
        Me.gridPrimary.Refresh()
    End Sub


    Private Sub InitializeComboBoxesFromSettings(ComboBoxes() As ComboBox)
        Dim str = My.Settings.frmRapportPointsComboBoxes

        If (Not String.IsNullOrEmpty(str)) AndAlso ComboBoxes IsNot Nothing AndAlso ComboBoxes.Length = 5 Then
            ' Expects the five ';'-separated integers written in FormClosing, in ComboBoxes order.
            Dim SelectedIndexes() = str.Split(";"c)
            For i As Integer = 0 To ComboBoxes.Length - 1
                Dim cmb As ComboBox = ComboBoxes(i)
                Dim inndex As Integer = Integer.Parse(SelectedIndexes(i))
                ' -1 is accepted and clears the selection; indexes past the current items are
                ' skipped.
                If inndex < cmb.Items.Count Then
                    cmb.SelectedIndex = inndex
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses the FILE user comprised and returns a list of fileEntries; each entry is a row of strings(fields) 
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    Private Function ParseFile(filename As String) As List(Of FileEntry)
        'return a list of entries that each one has one property a LIST of string, COMING FROM THE SPLITTED SOURCE FILE.
        'That IS listOfEntries(i) .row contains the  i-th split line of the file, header line included
        Dim entries As New List(Of FileEntry)
        If String.IsNullOrEmpty(filename) Then
            Return entries
        End If
        Using sr As New System.IO.StreamReader(filename)
            ' The body runs at least once even on an empty file; ReadLine then returns Nothing and
            ' is skipped.
            Do
                Dim line As String = sr.ReadLine()
                ' Blank lines are never added, so the lines-to-omit count and the header line
                ' refer to non-empty lines only.
                If Not (line Is Nothing OrElse line = "") Then
                    Dim parts() As String = line.Split(Delimeter)
                    SizeOfGrid = If(entries.Count = 0, parts.Length, Math.Max(SizeOfGrid, parts.Length))

                    Dim newEntry As FileEntry = New FileEntry(parts)
                    entries.Add(newEntry)

                End If
            Loop Until sr.EndOfStream
        End Using
        Return entries
    End Function


    ''' <summary>makes visible or unvisible the columns of  PRIMARY GRID,according to the size of TXTFILE (SIZEofGRID)</summary>

    Private Sub HandleVisibilityOfColumns()
        'make grid column visible if they fallen in the correct range SIZE ofGRID
        For counter As Integer = 0 To gridPrimary.Columns.Count - 1
            gridPrimary.Columns.Item(counter).Visible = (counter < SizeOfGrid)
        Next
    End Sub

    Private Sub ChangeHeaders(firstLineIsHeader As Boolean)
        'Updates the header of the datagrid and if necessary delete the first row having the header
        Dim removeFirstRow = False
        For counter As Integer = 0 To gridPrimary.Columns.Count - 1
            ' Change only if user wants to 
            ' (i) AND there is a first row
            ' (ii)Is there any line after teh Omitted lines

            If (firstLineIsHeader And ListOfEntries.Count > 0 And NumberOfRowsToOmit < ListOfEntries.Count) Then
                ' Columns past the end of a shorter header line keep their field names.
                gridPrimary.Columns.Item(counter).HeaderText = If(ListOfEntries(NumberOfRowsToOmit).Row.ElementAtOrDefault(counter), "field_" & CStr(counter + 1))
                removeFirstRow = True
            ElseIf (Not (firstLineIsHeader) Or NumberOfRowsToOmit >= ListOfEntries.Count) Then
                gridPrimary.Columns.Item(counter).HeaderText = "field_" & CStr(counter + 1)
                removeFirstRow = False
            End If
        Next

        If removeFirstRow AndAlso gridPrimary.Rows.Count > 0 Then
            gridPrimary.Rows.RemoveAt(0)
        End If
    End Sub


    ' In CMBBoXES, CMBBoXES(0) is CMBNAME
    ''' <summary>
    ''' populates the dropdown lists of desiderata
    ''' </summary>
    ''' <param name="cmBoxes"></param>
    ''' <param name="grid"></param>
    Private Sub SetComboBoxFieldLists(cmBoxes() As ComboBox, grid As DataGridView)
        If cmBoxes Is Nothing Or grid Is Nothing Then
            Exit Sub
        End If
        ' Create a list, named headers that contains all  primaryGrid's COLUMN's headers
        Dim headers As New List(Of String)
        For Each c As DataGridViewColumn In grid.Columns
            If c.Visible Then
                headers.Add(c.HeaderText)
            End If
        Next
        If headers.Count = 0 Then
            For Each box As ComboBox In cmBoxes
                box.SelectedItem = ChooseNothingItem
            Next
            Exit Sub
        End If

        ' Update all comboboxes   dropdown lists with those headers found at primary grid
        ' if  box.SELECTEDINDEX< availableItems
        For Each box As ComboBox In cmBoxes
            ' The position is kept, not the header text. E.g. with 4 headers, "No choice" is index
            ' 4; after a reload with 6 headers, index 4 selects a header instead.
            Dim index As Integer = box.SelectedIndex
            box.Items.Clear()
            box.Items.AddRange(headers.ToArray())
            box.Items.Add(ChooseNothingItem)
            If index <> -1 AndAlso index < box.Items.Count Then
                box.SelectedIndex = index
            Else
                box.SelectedItem = ChooseNothingItem
            End If
        Next

        'forced from code;at 1st time when setting up from user_settings,FOREACHchangeEVENTITRIGGERSTHIS upon settings IT BEEN 
        'loaded, SO ESPECIALLY FOR CMBDELIMETER, it should be called 1st time and after settings have been applied
        If (Me._loadPastUserSettings) Then

            ' Cleared before restoring, so the events raised by the restore do not repeat it. It
            ' runs once, on the first load that produces columns.
            Me._loadPastUserSettings = False
            Dim savedDelimeter As DelimeterSymbols
            ' Set the comboBox to the last used index
            If (cmbDelimeter.SelectedIndex = [Enum].TryParse(My.Settings.frmRaportTwPointDelimeter, savedDelimeter)) Then 'set to value saved on user settings
                cmbDelimeter.SelectedIndex = Convert.ToInt32(savedDelimeter)
            End If

            ' Saved indexes are applied only this once, so later reloads keep the user's current
            ' choices.
            InitializeComboBoxesFromSettings(Me.ComboBoxes)
        End If

    End Sub

    Private _loadPastUserSettings As Boolean = True
#End Region
#Region "secondary  grid stuff"


    Private Sub PopulateSecondaryGrid(grid As DataGridView)
        If grid Is Nothing Then
            Exit Sub
        End If
        ' A fresh list makes the DataSource assignment below a new reference, so the grid binds to
        ' it.
        SecondaryList = New List(Of FileEntry)

        Dim ColumnPlacement() = FileEntry.GetColumnPlacement(FileEntry.GetComboBoxesSelectedItems(Me.ComboBoxes), Me.gridPrimary)
        ' The while loop needs a row -by-row addition rather than a column-by -column 
        For Each row As DataGridViewRow In grid.Rows
            Dim dataGridValues = FileEntry.MapIndexesToGridRowValues(ColumnPlacement, row, AutoNumbering, DefaultZ, DefaultCodeValue)
            SecondaryList.Add(New FileEntry(dataGridValues))

        Next

        gridSecondary.AutoGenerateColumns = False
        gridSecondary.DataSource = SecondaryList
        gridSecondary.Refresh()
        lblUniqueName.Text = String.Empty
        If Not (AreNamesUnique(SecondaryList)) Then
            'warning of user for non unique names 
            lblUniqueName.Text = "Βρέθηκαν εγγραφές με μη-μοναδικό όνομα: " + GetDuplicateNamesLabelMessage()
        End If
    End Sub
    Private Function AreNamesUnique(entries As List(Of FileEntry)) As Boolean
        If (entries IsNot Nothing AndAlso entries.Count > 0) Then
            ' Distinct on strings is case-sensitive, so "P1" and "p1" count as different names.
            Dim numberOfUniqueNames As Integer = entries.Select(Function(x) x.Name).Distinct.Count()

            Return numberOfUniqueNames = entries.Count
        End If

        ' An empty list or Nothing holds no repeated name; BtnOK_Click rules out the empty case
        ' before calling this.
        Return True

    End Function
    Private Function GetDuplicateNamesLabelMessage() As String
        Dim groupedByName = SecondaryList.GroupBy(Function(x) x.Name)
        Dim repeatedNames As List(Of IGrouping(Of String, FileEntry)) = groupedByName.Where(Function(grb) grb.Count > 1).ToList
        If (repeatedNames.Count = 0) Then
            Return String.Empty
        Else
            ' E.g. "P1 - P7" when both names occur more than once.
            Return String.Join(" - ", repeatedNames.Select(Function(x) x.Key).ToArray)
        End If

    End Function
    Private Function GetDuplicateNameEntriesDialogMessage() As String
        Dim groupedByName = SecondaryList.GroupBy(Function(x) x.Name)
        Dim repeatedNames As List(Of IGrouping(Of String, FileEntry)) = groupedByName.Where(Function(grb) grb.Count > 1).ToList()

        If (repeatedNames.Count = 0) Then
            Return String.Empty
        Else
            Dim namesText As String = String.Empty
            For Each namesGroup As IGrouping(Of String, FileEntry) In repeatedNames
                ' Each line reads as the name followed by its count, e.g. "P1  [3]".
                namesText = namesText + Environment.NewLine + namesGroup.Key + String.Format("  [{0}]", namesGroup.Count())
            Next

            Return String.Format("Τα παρακάτω ονόματα βρέθηκαν σε πολλαπλότητα:{0}{1}{2}Proceed?", Environment.NewLine, namesText, Environment.NewLine + Environment.NewLine)
        End If
    End Function

#End Region


End Class
