Public Class JobTests
    Inherits WorkingDirectory

    Private Function Window(Zips As String, State As String) As MainForm
        Dim Form As New MainForm
        Form.Show()
        Form.ZipCodes.Text = Zips
        Form.State.Text = State
        Return Form
    End Function

    Private Function Owners(Zip As String) As String()
        Return ExcelFile.Read($"Cache/Owners/TX/{Zip}.sqlite3").Select(Function(R) R.owner).ToArray
    End Function

    <Fact>
    Sub FindOwnersCachesTheOwnersOnce()
        Dim Form = Window("78701, 78702", "TX")
        Form.FindOwners_Click(Nothing, Nothing)
        ' The LLC and the Oregon parcel at the same address are left out.
        Assert.Equal({"smith john a"}, Owners("78701"))
        Assert.Equal({"garcia maria"}, Owners("78702"))
        Form.FindOwners_Click(Nothing, Nothing)
        Assert.Equal(1, Owners("78701").Length)
    End Sub

    <Fact>
    Sub FindPeopleWritesTheCsvAndShowsIt()
        Dim Form = Window("78701", "TX")
        Form.FindOwners_Click(Nothing, Nothing)
        Form.FindPeople_Click(Nothing, Nothing)
        Dim Lines = IO.File.ReadAllLines("Output/TX/78701.csv")
        Assert.Equal(2, Lines.Length)
        Assert.Equal("John A Smith,1204 Oak St,austin,78701,TX,54,Jane Smith,Paul Smith,5125550101,5125550102,5125550103,,,,3,2,1.850,2004,$350.000,Owner Occupied,Individual,Single Family,Oak Hills  Section 2,7.405,/find/john-a-smith", Lines(1))
        Assert.Equal("John A Smith", Form.Results.Rows(0).Cells("owner").Value)
    End Sub

    <Fact>
    Sub WrongFieldsRunNoJob()
        For Each Fields In {({"none", "TX"}), ({"78701", "T1"})}
            Dim Form = Window(Fields(0), Fields(1))
            Form.FindOwners_Click(Nothing, Nothing)
            Form.FindPeople_Click(Nothing, Nothing)
        Next
        Assert.False(IO.Directory.Exists("Cache"))
        Assert.False(IO.Directory.Exists("Output"))
    End Sub

    <Fact>
    Sub SettingsComeBackInANewWindow()
        Window("78701, 78702", "TX").Close()
        Dim Form As New MainForm
        Form.Show()
        Assert.Equal({"78701, 78702", "TX"}, {Form.ZipCodes.Text, Form.State.Text})
    End Sub

    Private Function Notes() As Form
        Dim Form As New Form
        Form.Controls.Add(New TextBox With {.Name = "Notes", .Multiline = True})
        Dim Pick As New ComboBox With {.Name = "Pick"}
        Pick.Items.AddRange({"TX", "OR"})
        Form.Controls.Add(Pick)
        Setting.Setings(Form, "notes.txt")
        Form.Show()
        Return Form
    End Function

    <Fact>
    Sub SettingsComeBackFromTheirOwnFile()
        Dim Form = Notes()
        Form.Controls("Notes").Text = "78701" & vbCrLf & "78702"
        CType(Form.Controls("Pick"), ComboBox).SelectedIndex = 1
        Dim Text = Form.Controls("Notes").Text
        Form.Close()
        Form = Notes()
        Assert.Equal({Text, "1"}, {Form.Controls("Notes").Text, CType(Form.Controls("Pick"), ComboBox).SelectedIndex.ToString})
        Assert.False(IO.File.Exists("settings.txt"))
    End Sub
End Class
