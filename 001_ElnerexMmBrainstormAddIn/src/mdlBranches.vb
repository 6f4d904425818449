''' <summary>
''' Every public member picks its list by the exact lowercase strings "categorization" and
''' "refinement"; any other spelling selects neither list.
''' </summary>
Module mdlBranches

    ' Data structure containing branchsets and branches
    Public Structure Branchsets
        ''' <summary>
        ''' Branchsets is a value type, so reading it out of a list gives a copy, and changing a
        ''' field needs the whole value written back at the same index.
        ''' </summary>
        Public branchset As String
        ''' <summary>
        ''' Holds the branch names of one set, one per line; newlines are what the save and split
        ''' code treat as separators.
        ''' </summary>
        Public branches As String
    End Structure

    'Arrays to contain categorization and refinement branches
    Private allcategorization As List(Of Branchsets) = New List(Of Branchsets)
    Private allrefinement As List(Of Branchsets) = New List(Of Branchsets)

    ''' <summary>
    '''  Creates a new branchset at a given position in the list of branchsets
    ''' </summary>
    ''' <param name="s_BranchType">Type of branch - Categorization or Refinement</param>
    ''' <param name="i_InsertIndex">Position of branchset  Note: The first branchset would be added at index 1</param>
    ''' <param name="s_Name">Name of the branchset</param>
    Public Sub BranchSetCreate(ByVal s_BranchType As String, ByVal i_InsertIndex As Integer, ByVal s_Name As String, Optional ByVal s_Branches As String = "")

        'Declare local variables
        Dim branches As Branchsets = New Branchsets

        'Variable to store the new branchset and branches
        branches.branchset = s_Name
        branches.branches = s_Branches

        'Add new branchset in the appropriate list at the right place
        If s_BranchType = "categorization" Then

            'Check if the index is greater than the number of branches - if so, set it to the maximum number of branches
            If allcategorization.Count < i_InsertIndex Then
                ' Only the upper end is clamped: an index past the end becomes Count and the set
                ' is appended, e.g. with 3 sets an index of 7 becomes 3. A negative index reaches
                ' Insert unchanged.
                i_InsertIndex = allcategorization.Count

            End If
            ' List indexes start at 0, so index 0 puts the set first.
            allcategorization.Insert(i_InsertIndex, branches)

            'Add the refinement branch at the right place
        ElseIf s_BranchType = "refinement" Then

            'Check if the index is greater than the number of branches - if so, set it to the maximum number of branches
            If allrefinement.Count < i_InsertIndex Then
                i_InsertIndex = allrefinement.Count
            End If

            allrefinement.Insert(i_InsertIndex, branches)

        Else
            'Invalid Type
            MsgBox("Brainstorm: Invalid BranchSet")

        End If

    End Sub


    ''' <summary>
    '''  Retrieves the branchset name at the specified position
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <param name="index">An integer representing the index of the BranchSet that you are updating</param>
    ''' <returns>The name of the branch at the specified location</returns>

    Public Function BranchSetRead(ByVal branchtype As String, ByVal index As Integer) As String

        'Check if the index is valid - if not, exit this function
        If Not indexok(branchtype, index) Then
            ' An empty string comes back both for an index out of range and for an empty name, so
            ' callers cannot tell these apart.
            Return ""
        End If

        'Analyze branchtype
        If branchtype = "categorization" Then
            Return allcategorization.Item(index).branchset
        ElseIf branchtype = "refinement" Then
            Return allrefinement.Item(index).branchset
        Else
            'Invalid Type
            MsgBox("Brainstorm: Invalid BranchSet")
            Return ""
        End If

    End Function

    ''' <summary>
    '''  Update the name of a branchset
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <param name="index">An integer representing the index of the BranchSet that you are updating</param>
    ''' <param name="text">New name of the branchset at the specified location</param>
    Public Sub BranchSetUpdate(ByVal branchtype As String, ByVal index As Integer, ByVal text As String)

        'Create a new variable to store the branchset and branches
        Dim branches As Branchsets = New Branchsets

        'Check if the index is valid - if not, exit this function
        If Not indexok(branchtype, index) Then
            Exit Sub
        End If

        'Analyze branchtype
        'Create the new branchset and branches data structure
        branches.branchset = text

        ' Assigning a field of Item(index) directly would change only a copy, so the stored
        ' branches are copied into a new value that then replaces the old one. An unknown type
        ' passes indexok and changes nothing here.
        If branchtype = "categorization" Then
            branches.branches = allcategorization.Item(index).branches
            allcategorization.Item(index) = branches
        ElseIf branchtype = "refinement" Then
            branches.branches = allrefinement.Item(index).branches
            allrefinement.Item(index) = branches
        End If

    End Sub

    ''' <summary>
    ''' Delete the branchset at the given index
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <param name="index">An integer representing the index of the BranchSet that you are updating</param>
    Public Sub BranchSetDelete(ByVal branchtype As String, ByVal index As Integer)

        'Check if the index is valid - if not, exit this function
        If Not indexok(branchtype, index) Then
            Exit Sub
        End If

        'Analyze branchtype
        If branchtype = "categorization" Then
            ' Removing shifts every later set down by one index.
            allcategorization.RemoveAt(index)
        ElseIf branchtype = "refinement" Then
            allrefinement.RemoveAt(index)
        End If
    End Sub

    ''' <summary>
    ''' Returns all branchsets of the given type 
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <returns>A string containing all the branchsets, one per line</returns>
    Public Function BranchSetGetAll(ByVal branchtype As String) As String

        'Declare local variables
        Dim ret As String = ""
        Dim branches As Branchsets

        'Analyze branchtype
        If branchtype = "categorization" Then

            For Each branches In allcategorization

                ' Every name, the last included, is followed by a newline, so the sets "A" and "B"
                ' give "A" newline "B" newline. An unknown type gives "".
                ret = ret & branches.branchset & vbNewLine

            Next

        ElseIf branchtype = "refinement" Then

            For Each branches In allrefinement

                ret = ret & branches.branchset & vbNewLine

            Next

        End If

        Return ret

    End Function

    ''' <summary>
    ''' Sets all branchsets for a given type 
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <param name="branchstr">A string containing the branchset information from the form</param>
    Public Sub BranchesSetSetAll(ByVal branchtype As String, ByVal branchstr As String)

        'Declare local variables
        Dim content() As String
        Dim branches As Branchsets

        'Extract branchest from branchstr
        content = Split(branchstr, vbLf)

        'Clear out branchsets
        If branchtype = "categorization" Then
            ' The list is replaced rather than merged, so every set loses its branches and keeps
            ' only its name. An unknown type clears nothing and adds nothing.
            allcategorization.Clear()
        ElseIf branchtype = "refinement" Then
            allrefinement.Clear()
        End If

        'Extract data point in the form of the data structure and add to our tree
        Dim j As Integer

        For j = 0 To content.Length - 1

            content(j) = Replace(content(j), vbCr, "")

            ' Blank and whitespace-only lines are dropped and names are trimmed, so "  A
            ' \r\n\r\nB" gives the two sets "A" and "B".
            If Not Trim(content(j)) = "" Then
                branches.branchset = Trim(content(j))
                branches.branches = ""
                If branchtype = "categorization" Then
                    allcategorization.Add(branches)
                ElseIf branchtype = "refinement" Then
                    allrefinement.Add(branches)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the count of the branchsets given a type
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <returns>The number of branchsets</returns>
    Public Function BranchSetCount(ByVal branchtype As String) As Integer

        'Analyze branchtype
        If branchtype = "categorization" Then
            Return allcategorization.Count
        ElseIf branchtype = "refinement" Then
            Return allrefinement.Count
        Else
            ' An unknown type counts as empty instead of raising an error.
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Retrieves the list of branches stored in the selected branST for a branch type
    ''' </summary>
    ''' <param name="branchtype">The type of branch - categorization or refinement</param>
    ''' <param name="setindex">Number identifying the branset</param>
    ''' <returns>A string containing the branches</returns>
    Public Function BranchesRead(ByVal branchtype As String, ByVal setindex As Integer) As String

        'Check if the index is valid - if not, exit this function
        If Not indexok(branchtype, setindex) Then
            Return ""
        End If

        'Analyze branchtype
        If branchtype = "categorization" Then
            'Return the branches contained in the branchset at setindex
            Return allcategorization(setindex).branches
        ElseIf branchtype = "refinement" Then
            'Return the branches contained in the branchset  at setindex
            Return allrefinement(setindex).branches
        Else
            'Invalid Type
            MsgBox("Brainstorm: Invalid BranchSet")
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Update the list of branches stored in a branchset for a branch type
    ''' </summary>
    ''' <param name="branchtype">The type of branch - categorization or refinement</param>
    ''' <param name="index">Number identifying the branset</param>
    ''' <param name="branchstr">A string containing the branches data for the branchset</param>
    Public Sub BranchesUpdate(ByVal branchtype As String, ByVal index As Integer, ByVal branchstr As String)

        'Declare local variables
        Dim branchdata As Branchsets = New Branchsets

        'Check if the index is valid - if not, exit this function
        If Not indexok(branchtype, index) Then
            Exit Sub
        End If

        'Analyze branchtype
        branchdata.branches = branchstr

        ' As in BranchSetUpdate, the name is carried into a new value because the list holds
        ' copies. An unknown type changes nothing.
        If branchtype = "categorization" Then
            'Add branchstr in branchest 
            branchdata.branchset = allcategorization(index).branchset
            allcategorization.Item(index) = branchdata
        ElseIf branchtype = "refinement" Then
            branchdata.branchset = allrefinement.Item(index).branchset
            allrefinement.Item(index) = branchdata
        End If

    End Sub

    ''' <summary>
    ''' Delete the list of branches stored in the branchset identified by setindex
    ''' </summary>
    ''' <param name="branchtype">The type of branch - categorization or refinement</param>
    ''' <param name="setindex">Identifies the branset for which branches are being deleted</param>
    Public Sub BranchesDelete(ByVal branchtype As String, ByVal setindex As Integer)

        'Call the update function - it will take care of everything else
        BranchesUpdate(branchtype, setindex, "")

    End Sub


    ''' <summary>
    ''' Read all branchsets from an XML file
    ''' </summary>
    ''' <param name="filename">The file name from which you are extracting the information</param>
    Public Sub BranchesLoad(ByVal filename As String)

        'Declare the XML reader  
        Dim reader As New Xml.XmlTextReader(filename)
        Try
        ' Without a resolver, no external resource that the file refers to is fetched while it is
        ' read.
        reader.XmlResolver = Nothing

        ' Skips the XML declaration and the leading comment that BranchesSave writes, and stops at
        ' the root element.
        reader.MoveToContent()

        'Set the nodename to a known value 
        Dim nodename As String = ""
        ' Stays "" until a categorization or refinement element is read, and sets read before that
        ' point go into neither list.
        Dim branchtype As String = ""

        'Store the branciset name and branches      
        Dim branchset As Branchsets
        branchset.branchset = ""
        branchset.branches = ""

        'Clear out branchsets
        allcategorization.Clear()
        ' Both lists are emptied before parsing starts, so an exception while reading leaves only
        ' the sets added up to that point.
        allrefinement.Clear()

        'Cycle through the branchdata file and extract branchsets
        While reader.Read()
            Select Case reader.NodeType

                'Nodename is element - which could be the branchsets or the branches
                Case Xml.XmlNodeType.Element
                    ' The name is kept after its element closes, so each text node is credited to
                    ' the element that most recently opened.
                    nodename = reader.Name
                    If nodename = "categorization" Or nodename = "refinement" Then
                        branchtype = nodename
                    End If

                    'An empty branches element has no end tag, so the set is added here
                    If nodename = "branches" AndAlso reader.IsEmptyElement Then
                        BranchesLoadAdd(branchtype, branchset)
                    End If

                    If reader.HasAttributes Then
                    End If

                    'If the nodename is text, extract the text containing branchset and branch
                Case Xml.XmlNodeType.Text

                    If nodename = "SetName" Then
                        ' A set is only added when branches closes, so SetName has to come before
                        ' its branches, which is the order BranchesSave writes.
                        branchset.branchset = reader.Value
                    ElseIf nodename = "Branch" Then

                        'If current value of branches is empty, add branchname else add it with a newline
                        If branchset.branches = "" Then
                            branchset.branches = reader.Value
                        Else
                            ' Joins the branches with newlines, the same separator that
                            ' BranchesSave and BranchesSetSetAll split on.
                            branchset.branches = branchset.branches & vbNewLine & reader.Value
                        End If

                    End If

                    'Check for end of XML file
                Case Xml.XmlNodeType.EndElement
                    ' Other end tags, among them SetName, categorization and refinement, do not
                    ' commit anything.
                    If reader.Name = "branches" Then
                        BranchesLoadAdd(branchtype, branchset)
                    End If
            End Select

        End While

        Finally
            reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Adds a set that BranchesLoad has read to the list of its type, at a branches end tag or an
    ''' empty branches element.
    ''' </summary>
    Private Sub BranchesLoadAdd(ByVal branchtype As String, ByRef branchset As Branchsets)
        'Insert branchset into appropriate list of branchsets and reset variables
        If branchtype = "categorization" Then
            allcategorization.Add(branchset)
        ElseIf branchtype = "refinement" Then
            allrefinement.Add(branchset)
        End If

        'Reset variables for the next set of branches
        branchset.branchset = ""
        branchset.branches = ""
    End Sub

    ''' <summary>
    ''' Write the full branchdata structure to file
    ''' </summary>
    ''' <param name="filename">File to which you are writting the information</param>
    Public Sub BranchesSave(ByRef filename As String)

        'For the list of branchest
        Dim branchset As Branchsets

        'Declare the XML Writer
        Dim writer As Xml.XmlTextWriter

        ' The file at this path is created or overwritten. Encoding and element names have to
        ' match what BranchesLoad expects.
        writer = New Xml.XmlTextWriter(filename, System.Text.Encoding.UTF8)

        writer.Formatting = Xml.Formatting.Indented

        'Write XML data 

        writer.WriteStartDocument()
        ' A comment placed before the root is skipped by MoveToContent when the file is loaded.
        writer.WriteComment(My.Resources.MmBrainstormAddIn.xmlBranchComment)

        'Write the outermost element
        writer.WriteStartElement("branchdata")

        'First write all the branchsets and branches for the categorization branches
        writer.WriteStartElement("categorization")

        'Loop through all the categorization branches
        For Each branchset In allcategorization

            'Output name of the branchset
            writer.WriteStartElement("SetName")
            ' Each set is written as a SetName element followed by a branches element, the order
            ' that BranchesLoad depends on.
            writer.WriteString(branchset.branchset)
            writer.WriteEndElement()

            'For each branchset output the branches
            writer.WriteStartElement("branches")

            'Assume each branch is separated by a newline, split the string
            Dim content1() As String = Split(branchset.branches, vbLf)

            ' Blank lines are left out and branches are trimmed, so saving a list and loading it
            ' again gives back a normalized list, not the exact string.
            For j As Integer = 0 To content1.Length - 1
                content1(j) = Replace(content1(j), vbCr, "")
                If Not Trim(content1(j)) = "" Then
                    writer.WriteStartElement("Branch")
                    writer.WriteString(Trim(content1(j)))
                    writer.WriteEndElement()
                End If
            Next
            ' A full end tag, so that a set without branches is read back by BranchesLoad.
            writer.WriteFullEndElement()

        Next

        ' Closes categorization.
        writer.WriteEndElement()

        'Now write all the branchsets and branches for the refinement branches
        writer.WriteStartElement("refinement")

        'Loop through all the refinement branches
        For Each branchset In allrefinement

            'Output name of the branchset
            writer.WriteStartElement("SetName")
            writer.WriteString(branchset.branchset)
            writer.WriteEndElement()

            'For each branchset output the branches
            writer.WriteStartElement("branches")


            'Assume each branch is separated by a newline, split the string
            Dim content1() As String = Split(branchset.branches, vbLf)

            For j As Integer = 0 To content1.Length - 1
                content1(j) = Replace(content1(j), vbCr, "")
                If Not Trim(content1(j)) = "" Then
                    writer.WriteStartElement("Branch")
                    writer.WriteString(Trim(content1(j)))
                    writer.WriteEndElement()
                End If
            Next

            writer.WriteFullEndElement()

        Next

        ' Closes refinement. The WriteEndElement that follows closes branchdata.
        writer.WriteEndElement()

        'Write the ending element and close the file
        writer.WriteEndElement()
        writer.Close()

    End Sub


    ''' <summary>
    ''' Dispalys branches
    ''' </summary>
    Private Sub DisplayBranches(ByVal b As Branchsets)
        MsgBox(b.branchset & vbNewLine & "-----" & vbNewLine & b.branches)
    End Sub

    ''' <summary>
    ''' Dispalys branchsets
    ''' </summary>
    Private Sub DisplaySets()

        Dim b As Branchsets
        Dim st As String = ""
        ' Lists only the categorization names, each with a newline in front of it.
        For Each b In allcategorization
            st = st & vbNewLine & b.branchset
        Next
        MsgBox(st)

    End Sub


    ''' <summary>
    ''' Tests if the index is valid
    ''' </summary>
    ''' <param name="branchtype">A string containing the branchset type - categorization or refinement</param>
    ''' <param name="index">The index to be tested</param>
    ''' <returns>true or false, depending on whether the index is valid or not </returns>
    Private Function indexok(ByVal branchtype As String, ByVal index As Integer) As Boolean

        ' And and Or do not short-circuit here. Both sides are always evaluated, which is harmless
        ' because Count is always available.
        If branchtype = "categorization" And (index < 0 Or index >= allcategorization.Count) Then
            Return False
        End If

        If branchtype = "refinement" And (index < 0 Or index >= allrefinement.Count) Then
            Return False
        End If

        ' A type that is neither of the two is reported as valid, so callers fall through to their
        ' own branches for an unknown type.
        Return True

    End Function


End Module
