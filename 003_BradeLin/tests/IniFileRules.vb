''' <summary>
''' Checks IniFile against hand-edited text and against its own Save: sections keep file order,
''' section names are upper-cased, key lookup ignores letter case, missing names give empty results,
''' and adding a name that exists reuses it.
''' </summary>
Public Class IniFileRules
    Private ReadOnly m_path As String = IO.Path.GetTempFileName()

    <Fact>
    Public Sub Load_ReadsAHandEditedCfg()
        IO.File.WriteAllText(m_path, "orphan=1

[Settings]
; a note
 Enable_Detection_Next_Run = 0 

[888_SERIAL_NUMBERS]
2=5001
1=5000
")
        Dim ini As New IniFile
        ini.Load(m_path)
        ' The orphan key before any header makes a section with an empty name, which comes first;
        ' the comment and blank lines add nothing.
        Assert.Equal({"", "SETTINGS", "888_SERIAL_NUMBERS"}, ini.Sections.Select(Function(s) s.Name))
        Assert.Equal("0", ini.GetKeyValue("settings", "ENABLE_DETECTION_NEXT_RUN"))
        ' Keys keep file order, so key 2 comes before key 1.
        Assert.Equal({"5001", "5000"}, ini.GetSection("888_SERIAL_NUMBERS").Keys.Select(Function(k) k.Value))
        Assert.Equal("", ini.GetKeyValue("SETTINGS", "LOGGING_ON_THIS_RUN"))
        Assert.Equal("", ini.GetKeyValue("SERVO_SERIAL_NUMBERS", "1"))
        Assert.Null(ini.GetSection("SERVO_SERIAL_NUMBERS"))
    End Sub

    <Fact>
    Public Sub AddSetAndRemove_KeepOneSectionAndKeyPerName_AndSaveInOrder()
        Dim ini As New IniFile
        ini.AddSection("SETTINGS").AddKey("LOGGING_ON_THIS_RUN").Value = "0"
        ini.AddSection("SETTINGS").AddKey("LOGGING_ON_THIS_RUN").Value = "1"
        ini.SetKeyValue("1616_SERIAL_NUMBERS", "1", "6000")
        ini.SetKeyValue("888_SERIAL_NUMBERS", "1", "5000")
        ini.RemoveSection("1616_SERIAL_NUMBERS")
        ini.Save(m_path)

        Dim loaded As New IniFile
        loaded.Load(m_path)
        Assert.Equal({"SETTINGS", "888_SERIAL_NUMBERS"}, loaded.Sections.Select(Function(s) s.Name))
        Assert.Equal("1", loaded.GetKeyValue("SETTINGS", "LOGGING_ON_THIS_RUN"))
        Assert.Single(loaded.GetSection("SETTINGS").Keys)
        Assert.Equal("5000", loaded.GetKeyValue("888_SERIAL_NUMBERS", "1"))
    End Sub
End Class
