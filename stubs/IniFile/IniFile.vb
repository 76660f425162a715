' A stand-in for the IniFile library (ini file reader/writer), written for this project.
' The file is plain UTF-8 text: "[section]" lines, each followed by its "key=value" lines.
' Section and key names are matched without regard to case; keys keep their order in the file.
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace IniFile

    Public Class Key
        Private _name As String
        Private _value As String

        Public Sub New(ByVal name As String, ByVal value As String)
            _name = name
            _value = value
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal v As String)
                _value = v
            End Set
        End Property
    End Class

    Public Class IniFile
        ' Section names in file order, each with its keys in file order.
        Private _sections As New List(Of KeyValuePair(Of String, ArrayList))

        ''' <summary>
        ''' With createNew the object starts empty and path is not read (Save writes the file);
        ''' otherwise the file at path is read.
        ''' </summary>
        Public Sub New(ByVal path As String, ByVal createNew As Boolean)
            If createNew Then
                Return
            End If
            Dim keys As ArrayList = Nothing
            For Each rawLine As String In File.ReadAllLines(path, Encoding.UTF8)
                Dim line As String = rawLine.Trim()
                If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then
                    Continue For
                End If
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim name As String = line.Substring(1, line.Length - 2).Trim()
                    keys = FindSection(name)
                    If keys Is Nothing Then
                        keys = New ArrayList
                        _sections.Add(New KeyValuePair(Of String, ArrayList)(name, keys))
                    End If
                    Continue For
                End If
                ' A line outside any section, or without "=", is not a key.
                Dim eq As Integer = rawLine.IndexOf("="c)
                If keys Is Nothing OrElse eq < 0 Then
                    Continue For
                End If
                keys.Add(New Key(rawLine.Substring(0, eq).Trim(), rawLine.Substring(eq + 1)))
            Next
        End Sub

        ''' <summary>
        ''' The keys of section in file order, as Key objects; empty when the section is missing.
        ''' </summary>
        Public Function GetKeys(ByVal section As String) As ArrayList
            Dim keys As ArrayList = FindSection(section)
            If keys Is Nothing Then
                Return New ArrayList
            End If
            Return New ArrayList(keys)
        End Function

        ''' <summary>
        ''' Sets the value of an existing key; a key or section that is missing is left missing.
        ''' </summary>
        Public Sub ChangeValue(ByVal key As String, ByVal section As String, ByVal value As String)
            Dim k As Key = FindKey(FindSection(section), key)
            If k IsNot Nothing Then
                k.Value = value
            End If
        End Sub

        ''' <summary>
        ''' Adds an empty section at the end. An existing section is kept as it is, or emptied
        ''' when replace is True.
        ''' </summary>
        Public Sub AddSection(ByVal name As String, ByVal replace As Boolean)
            Dim keys As ArrayList = FindSection(name)
            If keys Is Nothing Then
                _sections.Add(New KeyValuePair(Of String, ArrayList)(name, New ArrayList))
            ElseIf replace Then
                keys.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Adds key to section (which must exist), at the end, or right after the key named
        ''' afterKey when that is given and found. An existing key keeps its value, or takes value
        ''' when replace is True.
        ''' </summary>
        Public Sub AddKey(ByVal name As String, ByVal value As String, ByVal section As String, ByVal replace As Boolean, ByVal afterKey As Object)
            Dim keys As ArrayList = FindSection(section)
            Dim k As Key = FindKey(keys, name)
            If k IsNot Nothing Then
                If replace Then
                    k.Value = value
                End If
                Return
            End If
            Dim after As Key = Nothing
            If afterKey IsNot Nothing Then
                after = FindKey(keys, CStr(afterKey))
            End If
            If after Is Nothing Then
                keys.Add(New Key(name, value))
            Else
                keys.Insert(keys.IndexOf(after) + 1, New Key(name, value))
            End If
        End Sub

        ''' <summary>
        ''' Writes every section and key to path as UTF-8, replacing the file.
        ''' </summary>
        Public Sub Save(ByVal path As String)
            Dim sb As New StringBuilder
            For Each sec As KeyValuePair(Of String, ArrayList) In _sections
                sb.Append("[").Append(sec.Key).Append("]").Append(vbCrLf)
                For Each k As Key In sec.Value
                    sb.Append(k.Name).Append("=").Append(k.Value).Append(vbCrLf)
                Next
                sb.Append(vbCrLf)
            Next
            File.WriteAllText(path, sb.ToString(), Encoding.UTF8)
        End Sub

        Private Function FindSection(ByVal name As String) As ArrayList
            For Each sec As KeyValuePair(Of String, ArrayList) In _sections
                If String.Equals(sec.Key, name, StringComparison.OrdinalIgnoreCase) Then
                    Return sec.Value
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function FindKey(ByVal keys As ArrayList, ByVal name As String) As Key
            If keys Is Nothing Then
                Return Nothing
            End If
            For Each k As Key In keys
                If String.Equals(k.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    Return k
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
