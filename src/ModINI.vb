Option Strict On
Option Explicit On

''' <summary>
''' A plain INI file: [Section] lines, then Name=Value lines. Sections and keys keep the order in
''' which they were added.
''' </summary>
Module ModINI

    Public Class IniFile
        Private Sections As New Dictionary(Of String, IniSection)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Without Merge, what memory holds is replaced by the file.
        ''' </summary>
        Public Sub Load(ByVal FileName As String, ByVal Merge As Boolean)
            If Not Merge Then Sections.Clear()
            Dim Section As IniSection = Nothing
            For Each RawLine As String In IO.File.ReadAllLines(FileName)
                Dim Line As String = RawLine.Trim()
                If Line.StartsWith("[") And Line.EndsWith("]") Then
                    Section = AddSection(Line.Substring(1, Line.Length - 2))
                ElseIf Section IsNot Nothing And Line.Contains("=") Then
                    Section.AddKey(Line.Substring(0, Line.IndexOf("="))).SetValue(Line.Substring(Line.IndexOf("=") + 1).Trim())
                End If
            Next
        End Sub

        Public Sub Save(ByVal FileName As String)
            Dim Lines As New List(Of String)
            For Each Section As IniSection In Sections.Values
                Lines.Add("[" & Section.Name & "]")
                For Each Key As IniKey In Section.Keys.Values
                    Lines.Add(Key.Name & "=" & Key.GetValue())
                Next
            Next
            IO.File.WriteAllLines(FileName, Lines)
        End Sub

        ''' <summary>
        ''' Gives the existing section when there is one.
        ''' </summary>
        Public Function AddSection(ByVal Name As String) As IniSection
            Name = Name.Trim()
            If Not Sections.ContainsKey(Name) Then Sections.Add(Name, New IniSection(Name))
            Return Sections(Name)
        End Function

        ''' <summary>
        ''' Gives Nothing when the section is absent.
        ''' </summary>
        Public Function GetSection(ByVal Name As String) As IniSection
            Dim Section As IniSection = Nothing
            Sections.TryGetValue(Name, Section)
            Return Section
        End Function
    End Class

    Public Class IniSection
        Public ReadOnly Name As String
        Friend Keys As New Dictionary(Of String, IniKey)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' Gives the existing key when there is one.
        ''' </summary>
        Public Function AddKey(ByVal Name As String) As IniKey
            Name = Name.Trim()
            If Not Keys.ContainsKey(Name) Then Keys.Add(Name, New IniKey(Name))
            Return Keys(Name)
        End Function

        ''' <summary>
        ''' Gives Nothing when the key is absent.
        ''' </summary>
        Public Function GetKey(ByVal Name As String) As IniKey
            Dim Key As IniKey = Nothing
            Keys.TryGetValue(Name, Key)
            Return Key
        End Function
    End Class

    Public Class IniKey
        Public ReadOnly Name As String
        Private Value As String = ""

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' A Boolean is kept as "True" or "False", which CBool reads back.
        ''' </summary>
        Public Sub SetValue(ByVal NewValue As String)
            Value = NewValue
        End Sub

        Public Function GetValue() As String
            Return Value
        End Function
    End Class

End Module
