''' <summary>
''' The PhidgetsIO.cfg file in memory: [SECTION] headers, each followed by key=value lines, kept in
''' file order. Section names are held in upper case, so [Settings] written on a first run is the
''' SETTINGS section that ClassMain looks for; key names match in any letter case. Keys that stand
''' before any header belong to a section whose name is empty. Lines without "=" and lines starting
''' with ";" are skipped.
''' </summary>
Public Class IniFile
    Private ReadOnly m_sections As New List(Of IniSection)

    Public ReadOnly Property Sections As IEnumerable(Of IniSection)
        Get
            Return m_sections
        End Get
    End Property

    Public Sub Load(path As String)
        m_sections.Clear()
        Dim section As IniSection = Nothing
        For Each rawLine In IO.File.ReadAllLines(path)
            Dim line = rawLine.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                section = AddSection(line.Substring(1, line.Length - 2))
            ElseIf line.Contains("=") AndAlso Not line.StartsWith(";") Then
                Dim split = line.IndexOf("="c)
                If section Is Nothing Then section = AddSection("")
                section.AddKey(line.Substring(0, split)).Value = line.Substring(split + 1).Trim()
            End If
        Next
    End Sub

    Public Sub Save(path As String)
        Dim lines As New List(Of String)
        For Each section In m_sections
            If section.Name <> "" Then lines.Add("[" & section.Name & "]")
            For Each key In section.Keys
                lines.Add(key.Name & "=" & key.Value)
            Next
            lines.Add("")
        Next
        IO.File.WriteAllLines(path, lines)
    End Sub

    ''' <summary>
    ''' The section of that name, Nothing when there is none.
    ''' </summary>
    Public Function GetSection(name As String) As IniSection
        Return m_sections.Find(Function(s) s.Name = name.Trim().ToUpperInvariant())
    End Function

    ''' <summary>
    ''' The section of that name, added at the end when there is none yet.
    ''' </summary>
    Public Function AddSection(name As String) As IniSection
        Dim section = GetSection(name)
        If section Is Nothing Then
            section = New IniSection(name.Trim().ToUpperInvariant())
            m_sections.Add(section)
        End If
        Return section
    End Function

    Public Sub RemoveSection(name As String)
        m_sections.Remove(GetSection(name))
    End Sub

    ''' <summary>
    ''' The key's value, empty when the section or the key is missing.
    ''' </summary>
    Public Function GetKeyValue(sectionName As String, keyName As String) As String
        Dim section = GetSection(sectionName)
        Dim key = If(section Is Nothing, Nothing, section.GetKey(keyName))
        Return If(key Is Nothing, "", key.Value)
    End Function

    ''' <summary>
    ''' Sets the key's value, adding the section or the key when missing.
    ''' </summary>
    Public Sub SetKeyValue(sectionName As String, keyName As String, value As String)
        AddSection(sectionName).AddKey(keyName).Value = value
    End Sub

    Public Class IniSection
        Private ReadOnly m_keys As New List(Of IniKey)

        Public ReadOnly Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Keys As IEnumerable(Of IniKey)
            Get
                Return m_keys
            End Get
        End Property

        Public Function GetKey(name As String) As IniKey
            Return m_keys.Find(Function(k) String.Equals(k.Name, name.Trim(), StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The key of that name, added after the others when there is none yet.
        ''' </summary>
        Public Function AddKey(name As String) As IniKey
            Dim key = GetKey(name)
            If key Is Nothing Then
                key = New IniKey(name.Trim())
                m_keys.Add(key)
            End If
            Return key
        End Function
    End Class

    Public Class IniKey
        Public ReadOnly Property Name As String
        Public Property Value As String = ""

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class
End Class
