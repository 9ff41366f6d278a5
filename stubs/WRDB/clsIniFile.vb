' Stand-in for the WRDB library's IniFile.clsIniFile, which cannot be had: reads and writes INI
' text through the ini-parser-netstandard package. Sections and keys keep their order, keys
' match without regard to case and a missing key reads as "".
Imports IniParser
Imports IniParser.Model

Namespace WRDB.IniFile

    Public Class clsIniFile

        Private ReadOnly FileName As String
        Private ReadOnly Parser As New FileIniDataParser
        Private ReadOnly Data As IniData

        ''' <summary>Reads FileName; when CreateIfMissing is set and the file is absent, it is created empty.</summary>
        Public Sub New(FileName As String, CreateIfMissing As Boolean)
            Me.FileName = FileName
            Parser.Parser.Configuration.CaseInsensitive = True
            If IO.File.Exists(FileName) Then
                Data = Parser.ReadFile(FileName)
            Else
                Data = New IniDataCaseInsensitive
                If CreateIfMissing Then IO.File.WriteAllText(FileName, "")
            End If
            Data.Configuration.AssigmentSpacer = ""
        End Sub

        Public Function GetSectionNames() As List(Of String)
            Return Data.Sections.Select(Function(s) s.SectionName).ToList
        End Function

        Public Function GetKeyNames(Section As String) As List(Of String)
            If Not Data.Sections.ContainsSection(Section) Then Return New List(Of String)
            Return Data.Sections(Section).Select(Function(k) k.KeyName).ToList
        End Function

        Public Function GetKeyText(Section As String, Key As String) As String
            If Not Data.Sections.ContainsSection(Section) Then Return ""
            Return If(Data.Sections(Section)(Key), "")
        End Function

        ''' <summary>Sets a key's text; with "alwayscreate" a missing section or key is added,
        ''' otherwise only an existing key is changed.</summary>
        Public Sub SetKeyText(Section As String, Key As String, Value As String, Optional Mode As String = "")
            If Mode.ToLower = "alwayscreate" Then
                AddKey(Key, Value, Section)
            ElseIf Data.Sections.ContainsSection(Section) AndAlso Data.Sections(Section).ContainsKey(Key) Then
                Data.Sections(Section)(Key) = Value
            End If
        End Sub

        Public Sub AddSection(Section As String)
            Data.Sections.AddSection(Section)
        End Sub

        Public Sub AddKey(Key As String, Value As String, Section As String)
            AddSection(Section)
            If Data.Sections(Section).ContainsKey(Key) Then
                Data.Sections(Section)(Key) = Value
            Else
                Data.Sections(Section).AddKey(Key, Value)
            End If
        End Sub

        ''' <summary>Writes the INI text to FileName, or to the file it was read from.</summary>
        Public Sub Save(Optional FileName As String = "")
            Parser.WriteFile(If(FileName = "", Me.FileName, FileName), Data)
        End Sub

    End Class

End Namespace
