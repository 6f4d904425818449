Imports Elnerex.MindManager.Interop
Imports System.IO

''' <summary>
''' Module state is shared by every caller for the life of the add-in. Cache entries are only
''' ever added or overwritten, never removed.
''' </summary>
Module MarkerProfileCache

	' Values and types used to store a marker profile in a topic.
	Private Const T_NamespaceUri As String = "http://elnerex.com/addins/analysisview/storedmarkerprofile"
	''' <summary>
	''' Maps already saved store their markers under this namespace and attribute name. Renaming
	''' either means those markers can no longer be found or removed.
	''' </summary>
	Private Const T_MarkerProfileAttr As String = "MarkerProfile"
	Private Const T_Sep As String = "|"
	''' <summary>
	''' These titles are written into the stored string. Changing one makes existing stored
	''' profiles fail to deserialise, so their markers stay on the topic.
	''' </summary>
	Private Const T_MarkerType As String = "MarkerType"
	Private Const T_TaskPriority As String = "TaskPriority"
	Private Const T_PercentComplete As String = "PercentComplete"
	Private Const T_IconType As String = "IconType"
	Private Const T_StockIcon As String = "StockIcon"
	Private Const T_CustomIconSig As String = "CustomIconSig"
	Private Const T_Filename As String = "Filename"

	' An array to convert the old conditional filter icon values used in older versions of MindManager into the new values.
	Private s_IconNameConversion() As String = New String() {"3-1.jpg", "TaskPriorityIcon-1.jpg", "3-2.jpg", "TaskPriorityIcon-2.jpg", "3-3.jpg", "TaskPriorityIcon-3.jpg", "3-4.jpg", "TaskPriorityIcon-4.jpg", "3-5.jpg", "TaskPriorityIcon-5.jpg", _
		"4-1.jpg", "TaskCompleteIcon-0.jpg", "4-2.jpg", "TaskCompleteIcon-2.jpg", "4-3.jpg", "TaskCompleteIcon-4.jpg", "4-4.jpg", "TaskCompleteIcon-6.jpg", "4-5.jpg", "TaskCompleteIcon-8.jpg", _
		"5-1.jpg", "StockIcon-46.jpg", "5-2.jpg", "StockIcon-64.jpg", "5-3.jpg", "StockIcon-45.jpg", "5-4.jpg", "StockIcon-44.jpg", "5-5.jpg", "StockIcon-54.jpg", _
		"5-6.jpg", "StockIcon-8.jpg", "5-7.jpg", "StockIcon-15.jpg", "5-8.jpg", "StockIcon-49.jpg", _
		"6-1.jpg", "StockIcon-19.jpg", "6-2.jpg", "StockIcon-22.jpg", "6-3.jpg", "StockIcon-21.jpg", "6-4.jpg", "StockIcon-17.jpg", "6-5.jpg", "StockIcon-23.jpg", _
		"6-6.jpg", "StockIcon-18.jpg", "6-7.jpg", "StockIcon-20.jpg", _
		"7-1.jpg", "StockIcon-36.jpg", "7-2.jpg", "StockIcon-66.jpg", "7-3.jpg", "StockIcon-65.jpg", "7-4.jpg", "StockIcon-37.jpg", _
		"8-1.jpg", "StockIcon-2.jpg", "8-2.jpg", "StockIcon-3.jpg", "8-3.jpg", "StockIcon-4.jpg"}

	' An array of structures to represent markers that are in use in user's specifications and profiles. This is a
	' cache of all of the markers that are needed to use the current filter - if the marker is not one of the markers
	' that is in the list then it will not be used to set up the filter.
	Public Structure structMarkerProfile
		Public e_MarkerType As MmMapMarkerGroupType
		Public e_TaskPriority As MmTaskPriority
		''' <summary>
		''' A value of -1 means no percentage, which clears Task.Complete when applied.
		''' </summary>
		Public i_PercentComplete As Integer
		Public e_IconType As MmIconType
		Public e_StockIcon As MmStockIcon
		Public s_CustomIconSig As String
		Public s_FileName As String
	End Structure
	Private v__MarkerProfiles() As structMarkerProfile
	''' <summary>
	''' Count of valid entries in v__MarkerProfiles. Only indices 0 to i__MarkerProfiles - 1 are
	''' searched.
	''' </summary>
	Private i__MarkerProfiles As Integer

	' Lists of the progress and priority values with the icon names that go with them.
	Private i__PercentValues() As Integer = New Integer() {0, 10, 25, 35, 50, 65, 75, 90, 100}
	''' <summary>
	''' Kept parallel to i__PercentValues by index, e.g. index 4 pairs 50 with
	''' "TaskCompleteIcon-4". Both arrays must keep the same length and order.
	''' </summary>
	Private s__PercentIconNames() As String = New String() {"TaskCompleteIcon-0", "TaskCompleteIcon-1", "TaskCompleteIcon-2", "TaskCompleteIcon-3", "TaskCompleteIcon-4", _
		"TaskCompleteIcon-5", "TaskCompleteIcon-6", "TaskCompleteIcon-7", "TaskCompleteIcon-8"}
	''' <summary>
	''' Kept parallel to s__PriorityIconNames by index. Both arrays must keep the same length.
	''' </summary>
	Private e__PriorityLevels() As MmTaskPriority = New MmTaskPriority() {MmTaskPriority.mmTaskPriority1, MmTaskPriority.mmTaskPriority2, MmTaskPriority.mmTaskPriority3, MmTaskPriority.mmTaskPriority4, MmTaskPriority.mmTaskPriority5, _
		MmTaskPriority.mmTaskPriority6, MmTaskPriority.mmTaskPriority7, MmTaskPriority.mmTaskPriority8, MmTaskPriority.mmTaskPriority9}
	Private s__PriorityIconNames() As String = New String() {"TaskPriorityIcon-1", "TaskPriorityIcon-2", "TaskPriorityIcon-3", "TaskPriorityIcon-4", "TaskPriorityIcon-5", _
		"TaskPriorityIcon-6", "TaskPriorityIcon-7", "TaskPriorityIcon-8", "TaskPriorityIcon-9"}


	''' <summary>Put the supplied icon into the profile cache.</summary>
	Friend Function f_CacheMarker(ByVal m_Marker As MapMarker, ByVal s_FileName As String) As Integer

		' Find the marker in the list, or extend the list.
		f_CacheMarker = f_FindMarkerByFilename(s_FileName)
		' The lookup also tries the converted name, so an old file name can reuse the entry
		' cached under its new name.
		If (f_CacheMarker < 0) Then f_CacheMarker = f_ExtendMarkerProfileCache()

		' Put the relevant marker information into the profile.
		With v__MarkerProfiles(f_CacheMarker)
			.e_MarkerType = m_Marker.Type
			Select Case .e_MarkerType
				' An icon name not in the list gives -1 (no percentage) rather than an error.
				Case MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete : .i_PercentComplete = f_PercentIconNameToPercent(m_Marker.Icon.Name)
				' An unrecognised icon name gives mmTaskPriorityNone.
				Case MmMapMarkerGroupType.mmMapMarkerGroupTypePriority : .e_TaskPriority = f_PriorityIconNameToPriority(m_Marker.Icon.Name)
				Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
					.e_IconType = m_Marker.Icon.Type
					Select Case .e_IconType
						Case MmIconType.mmIconTypeStock : .e_StockIcon = m_Marker.Icon.StockIcon
						Case MmIconType.mmIconTypeCustom : .s_CustomIconSig = m_Marker.Icon.CustomIconSignature
					End Select
			End Select
			' The file name is set after the fields above, so a reused entry ends up keyed by
			' the name just supplied.
			.s_FileName = s_FileName
		End With

	End Function

	''' <summary>Put the supplied filename into the profile cache.</summary>
	Friend Function f_CacheFilename(ByVal s_Filename As String) As Integer

		' Find the marker in the list, or extend the list.
		f_CacheFilename = f_FindMarkerByFilename(s_Filename)
		If f_CacheFilename < 0 Then f_CacheFilename = f_ExtendMarkerProfileCache()

		' Fill in the fields with the supplied information
		With v__MarkerProfiles(f_CacheFilename)
			.e_MarkerType = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
			.s_FileName = s_Filename
			.e_IconType = MmIconType.mmIconTypeCustom

			' Get the signature of the file for muiltiple user support (someone might have replaced the file). If any error
			' happens in this process then it must just mean we can't find the file, so there is no marker.
			Try
				' An empty signature marks the file as unusable. Apply and remove both skip
				' custom icons whose signature is empty.
				.s_CustomIconSig = mdlUtil.m_ApplicationObject.Utilities.GetCustomIconSignature(s_Filename)
			Catch ex As Exception
				.s_CustomIconSig = ""
			End Try

		End With

	End Function

	''' <summary>Extends the array storing the marker profiles by a single cell and returns the index.</summary>
	Private Function f_ExtendMarkerProfileCache() As Integer

		' Just add a new space in the array and return the index of the new space. We don't need to initialise any of the
		' values as the caller will only call it directly before filling in the new entry anyway.
		ReDim Preserve v__MarkerProfiles(i__MarkerProfiles)
		f_ExtendMarkerProfileCache = i__MarkerProfiles
		i__MarkerProfiles += 1

	End Function

	''' <summary>Remove the supplied marker from the supplied topic using a file name.</summary>
	Friend Sub p_RemoveMarkerByFilename(ByVal m_Topic As Topic, ByVal s_FileName As String)

		Dim i_Index As Integer

		' Find the marker in the cache.
		i_Index = f_FindMarkerByFilename(s_FileName)
		' Unknown names are cached as custom icons, so an index is always available for the
		' lookup below.
		If i_Index < 0 Then i_Index = f_CacheFilename(s_FileName)

		' Remove the marker.
		p_RemoveMarkerByProfile(m_Topic, v__MarkerProfiles(i_Index))

	End Sub

	''' <summary>Remove the supplied marker from the supplied topic using a profile (ByRef is used for efficiency).</summary>
	Friend Sub p_RemoveMarkerByProfile(ByVal m_Topic As Topic, ByRef v_MarkerProfile As structMarkerProfile)

		Select Case v_MarkerProfile.e_MarkerType
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypePriority
				m_Topic.Task.Priority = MmTaskPriority.mmTaskPriorityNone		' Set to None
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete
				' Setting -1 removes the percent complete value; 0 would show 0%.
				m_Topic.Task.Complete = -1		' Set it to having no Percent Complete value
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
				Select Case v_MarkerProfile.e_IconType
					Case MmIconType.mmIconTypeStock
						If m_Topic.AllIcons.HasStockIcon(v_MarkerProfile.e_StockIcon) Then m_Topic.AllIcons.RemoveStockIcon(v_MarkerProfile.e_StockIcon)
					Case MmIconType.mmIconTypeCustom
						' Item is used as a Boolean presence test. The removal only happens
						' when the signature is non-empty and the icon is on the topic.
						If v_MarkerProfile.s_CustomIconSig.Length > 0 Then If m_Topic.AllIcons.Item(v_MarkerProfile.s_CustomIconSig) Then m_Topic.AllIcons.RemoveCustomIcon(v_MarkerProfile.s_CustomIconSig)
				End Select
		End Select

	End Sub

	''' <summary>Remove the supplied marker from the supplied topic using one previously stored on the topic.</summary>
	Friend Sub p_RemoveMarkerByStoredProfile(ByVal m_Topic As Topic)

		Dim s_Serialised As String
		Dim v_MarkerProfile As structMarkerProfile

		' Only bother removing it if the topic has the namespace and attribute.
		If m_Topic.HasAttributesNamespace(T_NamespaceUri) AndAlso m_Topic(T_NamespaceUri).HasAttribute(T_MarkerProfileAttr) Then
			s_Serialised = m_Topic(T_NamespaceUri).GetAttributeValue(T_MarkerProfileAttr)
			If s_Serialised.Length > 0 Then
				' Resets every field so only values parsed from this topic are used.
				v_MarkerProfile = Nothing
				If f_DeserialiseMarkerProfile(s_Serialised, v_MarkerProfile) Then p_RemoveMarkerByProfile(m_Topic, v_MarkerProfile)
				' The attribute is deleted even when parsing failed, so an unreadable value is
				' discarded rather than tried again on every apply.
				m_Topic(T_NamespaceUri).DeleteAttribute(T_MarkerProfileAttr)
			End If
		End If

	End Sub

	''' <summary>Apply the marker to the supplied topic using a file name.</summary>
	Friend Sub p_ApplyMarkerByFilename(ByVal m_Topic As Topic, ByVal s_FileName As String)

		Dim i_Index As Integer

		' Find the marker in the cache.
		i_Index = f_FindMarkerByFilename(s_FileName)
		If i_Index < 0 Then i_Index = f_CacheFilename(s_FileName)

		' Apply the marker.
		p_ApplyMarkerByProfile(m_Topic, v__MarkerProfiles(i_Index))

	End Sub

	''' <summary>Apply the supplied marker to the supplied topic using a profile (ByRef is used for efficiency).</summary>
	Friend Sub p_ApplyMarkerByProfile(ByVal m_Topic As Topic, ByRef v_MarkerProfile As structMarkerProfile)

		Dim b_SavePropertyValue As Boolean = False

		' First remove any stored marker just in case we've already applied one to the topic.
		p_RemoveMarkerByStoredProfile(m_Topic)

		Select Case v_MarkerProfile.e_MarkerType
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypePriority
				m_Topic.Task.Priority = v_MarkerProfile.e_TaskPriority
				b_SavePropertyValue = True
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete
				m_Topic.Task.Complete = v_MarkerProfile.i_PercentComplete
				b_SavePropertyValue = True
			Case MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
				Select Case v_MarkerProfile.e_IconType
					Case MmIconType.mmIconTypeStock
						' The flag is set in the Then branch, so it is set only when this call
						' added the icon. An icon the user already had is not recorded, and so
						' is never removed by this module.
						If Not m_Topic.AllIcons.HasStockIcon(v_MarkerProfile.e_StockIcon) Then m_Topic.AllIcons.AddStockIcon(v_MarkerProfile.e_StockIcon, True) : b_SavePropertyValue = True
					Case MmIconType.mmIconTypeCustom
						' Same rule as for stock icons: only a custom icon this call added is
						' recorded. An empty signature applies nothing.
						If v_MarkerProfile.s_CustomIconSig.Length > 0 Then If Not m_Topic.AllIcons.Item(v_MarkerProfile.s_CustomIconSig) Then m_Topic.AllIcons.AddCustomIconFromMap(v_MarkerProfile.s_CustomIconSig, True) : b_SavePropertyValue = True
				End Select
		End Select

		' Only save the property value if we've actually applied a marker to the topic.
		If b_SavePropertyValue Then m_Topic(T_NamespaceUri).SetAttributeValue(T_MarkerProfileAttr, f_SerialiseMarkerProfile(v_MarkerProfile))

	End Sub

	''' <summary>Finds the marker profile with the corresponding filename and returns it.</summary>
	Private Function f_FindMarkerByFilename(ByVal s_Filename As String) As Integer

		' Try with the supplied file name, and if it can't be found then do a conversion if necessary to the latest icon name.
		f_FindMarkerByFilename = f_SearchForFilename(s_Filename)
		' With no document, the conversion uses only the table, e.g. "3-1.jpg" is searched
		' again as "TaskPriorityIcon-1.jpg".
		If f_FindMarkerByFilename = -1 Then f_FindMarkerByFilename = f_SearchForFilename(f_IconNameConversion(s_Filename))

	End Function

	''' <summary>Returns the index of the marker with the supplied filename.</summary>
	Private Function f_SearchForFilename(ByVal s_Filename As String) As Integer

		Dim i As Integer

		f_SearchForFilename = -1

		For i = 0 To i__MarkerProfiles - 1
			' File names match case-insensitively.
			If String.Compare(s_Filename, v__MarkerProfiles(i).s_FileName, True) = 0 Then
				f_SearchForFilename = i
				Exit For
			End If
		Next i

	End Function

	''' <summary>Create a string showing the supplied marker profile (ByRef is used for efficiency).</summary>
	Private Function f_SerialiseMarkerProfile(ByRef v_MarkerProfile As structMarkerProfile) As String

		' Put the values into printable strings separated by the separator character. This is necessary as we
		' can't save boolean or integer values as strings on the topic.
		f_SerialiseMarkerProfile = ""
		' The result looks like "MarkerType|n|TaskPriority|n|...|Filename|name". The reader
		' pairs tokens purely by position, so no value may contain T_Sep.
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_MarkerType, CInt(v_MarkerProfile.e_MarkerType).ToString)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_TaskPriority, CInt(v_MarkerProfile.e_TaskPriority).ToString)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_PercentComplete, v_MarkerProfile.i_PercentComplete.ToString)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_IconType, CInt(v_MarkerProfile.e_IconType).ToString)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_StockIcon, CInt(v_MarkerProfile.e_StockIcon).ToString)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_CustomIconSig, v_MarkerProfile.s_CustomIconSig)
		p_AppendToSerialisation(f_SerialiseMarkerProfile, T_Filename, v_MarkerProfile.s_FileName)

	End Function

	''' <summary>Add a title/value pair from the marker profile to the serialised string.</summary>
	Private Sub p_AppendToSerialisation(ByRef s_Serialised As String, ByVal s_Title As String, ByVal s_Value As String)

		' Add a separator if we are not the first.
		If s_Serialised.Length > 0 Then s_Serialised &= T_Sep

		' Add them both with the separator in between them.
		s_Serialised &= s_Title & T_Sep & s_Value

	End Sub

	''' <summary>Convert the supplied serialised marker profile into a full marker profile (ByRef is used for efficiency).</summary>
	Private Function f_DeserialiseMarkerProfile(ByVal s_Serialised As String, ByRef v_MarkerProfile As structMarkerProfile) As Boolean

		Dim b_Continue As Boolean
		Dim b_Success As Boolean
		Dim s_Splits() As String
		Dim s_Value As String


		s_Value = ""
		b_Continue = True
		b_Success = False

		' All failures will be handled by a single error catch - anything that goes wrong means the profile is not valid.
		Try

			' Put the deserialised information back into the fields.
			s_Splits = Split(s_Serialised, T_Sep)
			' Each field is read only if every earlier one was found. A missing title stops
			' parsing and returns False, and a non-numeric value throws into the Catch below.
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_MarkerType, s_Value)
			If b_Continue Then v_MarkerProfile.e_MarkerType = CType(CInt(s_Value), MmMapMarkerGroupType)
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_TaskPriority, s_Value)
			If b_Continue Then v_MarkerProfile.e_TaskPriority = CType(CInt(s_Value), MmTaskPriority)
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_PercentComplete, s_Value)
			If b_Continue Then v_MarkerProfile.i_PercentComplete = CInt(s_Value)
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_IconType, s_Value)
			If b_Continue Then v_MarkerProfile.e_IconType = CType(CInt(s_Value), MmIconType)
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_StockIcon, s_Value)
			If b_Continue Then v_MarkerProfile.e_StockIcon = CType(CInt(s_Value), MmStockIcon)
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_CustomIconSig, s_Value)
			If b_Continue Then v_MarkerProfile.s_CustomIconSig = s_Value
			If b_Continue Then b_Continue = f_FindSerialisedValue(s_Splits, T_Filename, s_Value)
			If b_Continue Then v_MarkerProfile.s_FileName = s_Value
			If b_Continue Then b_Success = True

		Catch ex As Exception

			' Do nothing, just fall through with fail - the marker profile is not valid.
			b_Success = False

		End Try

		' Return whether the conversion was successful.
		Return b_Success

	End Function

	''' <summary>Finds the value in a split array of serialised values matching the supplied title. If it was found 
	''' then it returns True, otherwise False (ByRef is used for efficiency).</summary>
	Private Function f_FindSerialisedValue(ByRef s_Split() As String, ByVal s_Title As String, ByRef s_Value As String) As Boolean

		Dim i As Integer

		f_FindSerialisedValue = False

		' Titles sit at even indices with their values at the next index. Stopping at Count -
		' 2 keeps i + 1 in range and ignores an unpaired last token.
		For i = 0 To s_Split.Count - 2 Step 2
			' The first matching title wins.
			If s_Split(i) = s_Title Then s_Value = s_Split(i + 1) : f_FindSerialisedValue = True : Exit For
		Next i

	End Function

	''' <summary>Takes the supplied priority icon name and returns the priority.</summary>
	Private Function f_PriorityIconNameToPriority(ByVal s_IconName As String) As MmTaskPriority

		Dim i_Index As Integer


		' Start with no priority.
		f_PriorityIconNameToPriority = MmTaskPriority.mmTaskPriorityNone

		For i_Index = 0 To e__PriorityLevels.Count - 1
			' Unlike the file name search, this match is case-sensitive.
			If s_IconName = s__PriorityIconNames(i_Index) Then f_PriorityIconNameToPriority = e__PriorityLevels(i_Index) : Exit For
		Next i_Index

	End Function

	''' <summary>Takes the supplied percent complete icon name and returns the value, or -1 if it can't be found.</summary>
	Private Function f_PercentIconNameToPercent(ByVal s_IconName As String) As Integer

		Dim i_Index As Integer

		' Start with not in the list.
		f_PercentIconNameToPercent = -1

		For i_Index = 0 To i__PercentValues.Count - 1
			If s_IconName = s__PercentIconNames(i_Index) Then f_PercentIconNameToPercent = i__PercentValues(i_Index) : Exit For
		Next i_Index

	End Function

	''' <summary>Takes the supplied path and file name and returns a value that uses the new icon names if the original is one of the older icon names, or the
	'''	supplied path+filename otherwise.</summary>
	Friend Function f_IconNameConversion(ByVal s_FilePath As String, Optional ByVal m_Document As Document = Nothing) As String

		Dim b_LabelFound As Boolean
		Dim i_Index As Integer
		Dim s_CurrentFileName As String
		Dim s_NewLabel As String
		Dim s_SplitFileName() As String
		Dim s_SplitLabel() As String

		' First just get the filename from the path.
		s_CurrentFileName = Path.GetFileName(s_FilePath)

		' We are currently failing to find it.
		b_LabelFound = False

		' Start with the same value we already have.
		f_IconNameConversion = s_FilePath

		' No point in even looking for the thing if we can't find the filename.
		If s_CurrentFileName.Length > 0 Then

			' Try to get the information out of it using the labels in the current language if we have been supplied with the current document.
			If m_Document IsNot Nothing Then
				Try

					' It should be in the form 3-1.jpg: the part before the dot holds the marker type and the marker number,
					' separated by a dash. We need to work out what marker name goes with them.
					s_SplitFileName = Split(s_CurrentFileName, ".")
					s_SplitLabel = Split(s_SplitFileName(0), "-")

					' Get the marker name from the label parts.
					s_NewLabel = f_GetMapMarkerName(CInt(s_SplitLabel(0)), CInt(s_SplitLabel(1)))

					' Replace the value in the filename.
					f_IconNameConversion = s_FilePath.Substring(0, s_FilePath.Length - s_CurrentFileName.Length) & s_NewLabel & s_CurrentFileName.Substring(s_SplitFileName(0).Length)

					' We have now found the marker name.
					b_LabelFound = True

				Catch ex As Exception

					' Any errors mean we haven't been able to find the marker.
					b_LabelFound = False

				End Try
			End If

			' Do the conversion here if it wasn't able to be done earlier.
			If Not b_LabelFound Then

				' View each element of the conversion table and see if we can get the job done.
				For i_Index = 0 To s_IconNameConversion.Length - 2 Step 2

					' Do the match and either quit or move on to the next check.
					If String.Compare(s_CurrentFileName, s_IconNameConversion(i_Index), True) = 0 Then
						' As above, the directory part of the path is kept and only the
						' matched name is swapped.
						f_IconNameConversion = s_FilePath.Replace(s_CurrentFileName, s_IconNameConversion(i_Index + 1))
						Exit For
					End If
				Next i_Index
			End If
		End If

	End Function

End Module
