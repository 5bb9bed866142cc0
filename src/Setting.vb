Public Module Setting

    Private settings As String = "settings.txt"
    Private Config As String = String.Empty

    Public Sub Setings(that As Form, Optional settings As String = "settings.txt")
        Setting.settings = settings
        Load(that, settings)
        ' Settings are restored once when Setings is called and saved when the form closes.
        AddHandler that.FormClosing, AddressOf That_FormClosing
    End Sub

    Private Sub That_FormClosing(sender As Object, e As FormClosingEventArgs)
        Dim mf As Form = TryCast(sender, Form)
        Save(mf)
        ' The handler is removed after saving, so each Setings call produces exactly one save.
        RemoveHandler mf.FormClosing, AddressOf That_FormClosing
    End Sub

    Private Sub Load(that As Control, settings As String)

        If System.IO.File.Exists(settings) Then
            Dim Data = System.IO.File.ReadAllLines(settings)
            For Each Line In Data
                If Line.Contains("=") Then
                    Dim KeyValues As String() = Line.Split("=")
                    Dim Key As String = KeyValues(0)
                    Dim Value As String = KeyValues(1)
                    ' Values may contain "=". The split pieces are joined back, so "Url=a=b" gives
                    ' key "Url" and value "a=b".
                    If KeyValues.Length > 2 Then
                        For e As Integer = 2 To KeyValues.Length - 1
                            Value &= "=" & KeyValues(e)
                        Next
                    End If
                    setValue(that.Controls, Key, Value)
                End If
            Next
        End If


    End Sub

    Public Sub Save(that As Control)
        Config = String.Empty
        InitConfig(that.Controls)
        ' This writes to the file of the last Setings call, "settings.txt" by default, relative to
        ' the working directory.
        System.IO.File.WriteAllText(settings, Config)
    End Sub

    Private Sub InitConfig(controls As Control.ControlCollection)
        For Each c As Control In controls
            If TypeOf c Is TextBox Then
                ' Empty text boxes are not written, so loading leaves those fields unchanged. A
                ' multi-line text is URL-encoded, so it stays on one line.
                If c.Text <> String.Empty Then Config &= String.Format("{0}={1}{2}", c.Name, If(CType(c, TextBox).Multiline, Uri.EscapeDataString(c.Text), c.Text), vbCrLf)
            ElseIf TypeOf c Is ComboBox Then
                ' Combo boxes are saved as their selected index, not their text.
                If CType(c, ComboBox).SelectedIndex > -1 Then Config &= String.Format("{0}={1}{2}", c.Name, CType(c, ComboBox).SelectedIndex, vbCrLf)
            ElseIf TypeOf c Is NumericUpDown Then
                Config &= String.Format("{0}={1}{2}", c.Name, CType(c, NumericUpDown).Value, vbCrLf)
            ElseIf TypeOf c Is TabControl Then ' Check if the control is a tab control
                For Each t As TabPage In CType(c, TabControl).TabPages
                    If t.Controls.Count > 0 Then InitConfig(t.Controls)
                Next
            Else
                If c.Controls.Count > 0 Then InitConfig(c.Controls)
            End If
        Next

    End Sub

    Private Sub setValue(controls As Control.ControlCollection, Name As String, Value As String)
        For Each c As Control In controls
            ' The first control whose name matches ends the search at this level. Only TextBox,
            ' ComboBox and NumericUpDown receive values.
            If c.Name = Name Then
                If TypeOf c Is TextBox Then
                    c.Text = If(CType(c, TextBox).Multiline, Uri.UnescapeDataString(Value), Value)
                ElseIf TypeOf c Is ComboBox Then
                    CType(c, ComboBox).SelectedIndex = Integer.Parse(Value)
                ElseIf TypeOf c Is NumericUpDown Then
                    ' Decimal.Parse throws if the stored value is not a number.
                    CType(c, NumericUpDown).Value = Decimal.Parse(Value)
                End If
                Exit For

            ElseIf TypeOf c Is TabControl Then ' Check if the control is a tab control
                For Each t As TabPage In CType(c, TabControl).TabPages
                    If t.Controls.Count > 0 Then
                        setValue(t.Controls, Name, Value)
                    End If
                Next
            Else
                If c.Controls.Count > 0 Then setValue(c.Controls, Name, Value)
            End If
        Next

    End Sub

End Module
