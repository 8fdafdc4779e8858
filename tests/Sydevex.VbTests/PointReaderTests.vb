Imports Sydevex.WinForm.Controls

Public Class PointReaderTests

    ' The dialog as TopographicPointReader.GetDialog builds it, driven through its own controls
    ' instead of ShowDialog, so no modal window waits for a user.
    Private Shared Function NewDialog() As Form
        Dim t = GetType(TopographicPointReader).Assembly.GetType("Sydevex.WinForm.Controls.PointReaderDialog")
        Return CType(Activator.CreateInstance(t), Form)
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function ReadPoints(path As String, mapping As String()) As List(Of TopographicPoint)
        Using dlg = NewDialog()
            Ctl(Of ComboBox)(dlg, "cmbDelimeter").SelectedIndex = DelimeterSymbols.Comma
            Ctl(Of TextBox)(dlg, "txbFileName").Text = path
            Ctl(Of CheckBox)(dlg, "ckbHeader").Checked = True
            Dim fields = {"cmbFieldName", "cmbFieldX", "cmbFieldY", "cmbFieldZ", "cmbFieldCode"}
            For i = 0 To 4
                Ctl(Of ComboBox)(dlg, fields(i)).SelectedItem = mapping(i)
            Next
            ' OK would stop at a message box on an invalid or repeated name: fail here instead.
            Dim preview = CType(Ctl(Of DataGridView)(dlg, "gridSecondary").DataSource, List(Of FileEntry))
            Assert.All(preview, Sub(e) Assert.True(e.IsValid()))
            Assert.Equal(preview.Count, preview.Select(Function(e) e.Name).Distinct().Count())
            dlg.Show()
            Ctl(Of Button)(dlg, "btnOK").PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Return CType(dlg.GetType().GetField("ReturnList").GetValue(dlg), List(Of TopographicPoint))
        End Using
    End Function

    <Fact>
    Public Sub HeaderFileGivesPointsByChosenColumns()
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllText(path, "Desc,Id,North,East,H" & vbLf & "TR,P1,4205123.10,476123.45,100.5" & vbLf & "OT,P2,4205140.75,476150.20,101.25" & vbLf)
        Dim saved = Thread.CurrentThread.CurrentCulture
        ' The plug-in runs under the Greek culture, where "." groups thousands.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("el-GR")
        Try
            Dim points = ReadPoints(path, {"Id", "East", "North", "H", "Desc"})
            Assert.Equal(2, points.Count)
            Assert.Equal({"P1", "P2"}, points.Select(Function(p) p.Name))
            Assert.Equal({"TR", "OT"}, points.Select(Function(p) p.Code))
            Assert.Equal(476123.45, points(0).X)
            Assert.Equal(4205140.75, points(1).Y)
            Assert.Equal(101.25, points(1).Z)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub LinesOfOtherLengthsKeepTheirFields()
        Dim path = IO.Path.GetTempFileName()
        Try
            ' A shorter last line: the other lines keep their Z and code, the short one reads them empty.
            File.WriteAllText(path, "Id,East,North,H,Desc" & vbLf & "P1,476123.45,4205123.10,100.5,TR" & vbLf & "P2,476150.20,4205140.75" & vbLf)
            Dim points = ReadPoints(path, {"Id", "East", "North", "H", "Desc"})
            Assert.Equal({100.5, 0}, points.Select(Function(p) p.Z))
            Assert.Equal({"TR", ""}, points.Select(Function(p) p.Code))
            ' A header shorter than the lines below it: the columns it doesn't name keep their field names.
            File.WriteAllText(path, "Id,East,North" & vbLf & "P1,476123.45,4205123.10,100.5" & vbLf & "P2,476150.20,4205140.75,101.25" & vbLf)
            points = ReadPoints(path, {"Id", "East", "North", "field_4", "No choice"})
            Assert.Equal({100.5, 101.25}, points.Select(Function(p) p.Z))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub RowWithNonNumericXIsInvalid()
        Dim entry As New FileEntry({"P1", "abc", "4205123.10", "100.5", "TR"})
        Assert.False(entry.IsValid())
        Assert.Equal(0, entry.ToTopographicPoint().X)
        ' Empty coordinates read as 0 and pass.
        Assert.True(New FileEntry({"P1", "476123.45", "4205123.10", "", "TR"}).IsValid())
    End Sub

End Class
