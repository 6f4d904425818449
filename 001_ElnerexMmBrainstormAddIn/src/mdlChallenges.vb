' Holds the list of challenge strings and converts it to and from a CRLF-separated text block and
' an XML file. ChallengesSet and ChallengesImport each replace the whole list, while ChallengesGet
' and ChallengesExport only read it. Round trips through the file depend on the export writing
' blank entries as a single space.
Imports System.Xml

Module mdlChallenges
    'challenge globals
    Private allchallenges As New List(Of String)
    '
    Public Function ChallengesGet() As String
        Dim mychl As String = ""
        Dim i As Integer = 0
        Dim tmp As String = ""
        For Each mychl In allchallenges
            i += 1
            ' Entries are separated by CRLF. Passing ["a","b"] back through ChallengesSet gives "a"
            ' and "b".
            If i > 1 Then tmp = tmp & vbCrLf
            tmp = tmp & mychl
        Next
        Return tmp
    End Function
    '
    Public Sub ChallengesSet(ByVal chlstr As String)
        ' Splitting on LF and then removing CR accepts both CRLF and LF text. A trailing line
        ' break adds an empty last entry, so "a" CRLF "b" CRLF gives "a", "b", "".
        Dim chl() As String = Split(chlstr, vbLf)
        Dim i1 As Integer = -1
        allchallenges.Clear()
        For i As Integer = 0 To chl.Length - 1
            chl(i) = Replace(chl(i), vbCr, "")
            allchallenges.Add(Trim(chl(i)))
        Next
    End Sub
    '
    Public Sub ChallengesImport(ByVal filename As String)
        Dim reader As New XmlTextReader(filename)
        Try
        reader.XmlResolver = Nothing
        reader.MoveToContent()
        Dim tmp As String = ""
        Dim element As String = ""
        allchallenges.Clear()
        Do While (reader.Read())
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    element = reader.Name
                    If (reader.HasAttributes) Then
                        Do While (reader.MoveToNextAttribute())
                            'handle attributes here
                        Loop
                    End If
                Case XmlNodeType.Text
                    ' Only text directly under a Challenge element is kept; tmp is cleared after
                    ' each entry.
                    If element = "Challenge" Then tmp = reader.Value
                Case XmlNodeType.EndElement
                    ' A self-closing Challenge element produces no EndElement node and adds
                    ' nothing. Imported text is not trimmed, so an exported single space comes
                    ' back as a single space.
                    If reader.Name = "Challenge" Then 'end of one item
                        allchallenges.Add(tmp)
                        tmp = ""
                    End If
            End Select
        Loop
        Finally
            reader.Close()
        End Try
    End Sub
    '
    Public Sub ChallengesExport(ByRef filename As String)
        Dim i As Integer = 0
        Dim tmpstr As String
        Dim writer As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented
        writer.WriteStartDocument()
        writer.WriteComment(My.Resources.MmBrainstormAddIn.xmlBranchComment)
        writer.WriteStartElement("challenges")
        For Each tmpstr In allchallenges
            i += 1
            writer.WriteStartElement("Challenge")
            If tmpstr = "" Then tmpstr = " " 'blank leaves empty tag which leads import errors
            writer.WriteString(tmpstr)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement() 'challenges
        writer.Close()
    End Sub
    '
    Private Sub DisplayChallenges()
        Dim tmpstr As String = ""
        Dim i As Integer = 0
        Dim sd As String = ""
        For Each tmpstr In allchallenges
            i += 1
            sd = sd & i & ":" & tmpstr & vbCrLf
        Next
        MsgBox(sd)
    End Sub
    '
End Module
