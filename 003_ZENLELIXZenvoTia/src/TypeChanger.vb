Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Linq

''' --------------------------------------------------------------------------------------------------
''' <summary>   Passed an cModelBase object and allows the main object to be changed to one of several types.
''' 			Replaces the object in its container collection or a property accessed thru GetChangePropertyInfo.
''' </summary>
''' --------------------------------------------------------------------------------------------------
Public Class cTypeChanger(Of K As cModelBase)
	Inherits cTypeChangerBase(Of K)

	' list of types that can be changed to:
	Private m_typeInfoList As New cTypeInfoList          ' type maintain at the model class level

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal myObject As K)
		MyBase.New(myObject)

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Adds a type object to the available types the the main object can be changed to. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' --------------------------------------------------------------------------------------------------
	Public Sub AddType(Of T As K)()
		m_typeInfoList.Add(GetType(T))

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Adds a Type to the TypeChanger. This may be used when creating cTypeChanger objects for 
	''' 			custom properties (see Modify member of Inputs objects). </summary>
	''' <param name="changeType">	Type to be added to TypeChanger. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub AddType(ByVal changeType As System.Type)
		' Types not assignable to K are silently ignored; the generic overload enforces this at
		' compile time instead.
		If GetType(K).IsAssignableFrom(changeType) Then
			m_typeInfoList.Add(changeType)
		End If
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Clear all subtypes from the list of available types that the main object can be changed to.
	''' 		 </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Sub ClearTypes()
		m_typeInfoList = New cTypeInfoList

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Current type of the main object, as a string. </summary>
	''' <returns>   The current type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetCurrentType() As String

		' search on base classes to find the correct text, short circuit search time:
		GetCurrentType = ""
		' m_CurrentType is Nothing only when the changer was built for a Nothing object, and the
		' result is then empty.
		If m_CurrentType IsNot Nothing Then
			' The exact type is tried first; the base-class walk is slower and returns the first
			' listed ancestor.
			GetCurrentType = m_typeInfoList.GetClassText(m_CurrentType)
			If GetCurrentType = "" Then
				GetCurrentType = m_typeInfoList.GetClassBaseText(m_CurrentType)
			End If
		End If

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Change the main object to the type of the incoming string. </summary>
	''' <param name="value">    String to use for determining which type the main  object should change to. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub SetCurrentType(ByVal value As String)

		Dim type As System.Type

		' The text is matched ignoring case, and an abstract match is then replaced by its default
		' type. An unmatched text gives Nothing, which GetDefaultType rejects with a cException.
		type = cTypeInfoList.GetDefaultType(m_typeInfoList.GetClassType(value))
		If type IsNot Nothing Then
			m_CurrentType = type
			ChangeType()
		End If

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of types that the main object can change to. </summary>
	''' <returns>   The description list.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetDescriptionList() As String()

		Return m_typeInfoList.GetDescriptionList()

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class type. </summary>
	''' <param name="classText">    Text used to determine the class type. </param>
	''' <returns>   The class type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassType(ByVal classText As String) As System.Type

		Return m_typeInfoList.GetClassType(classText)

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class text for the classs of the passed object type. </summary>
	''' <param name="myType">   Object type used to determine the class text. </param>
	''' <returns>   The class text.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassText(ByVal myType As System.Type) As String
		Return m_typeInfoList.GetClassText(myType)
	End Function

End Class

''' --------------------------------------------------------------------------------------------------
''' <summary>   Passed an cModelBase object and allows the main object to be changed to one of an automatically
''' 			derived type list. Replaces the object in its container collection.
''' </summary>
''' --------------------------------------------------------------------------------------------------
Public Class cTypeChangerAuto(Of K As cModelBase)
	Inherits cTypeChangerBase(Of K)

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal myObject As K)
		MyBase.New(myObject)

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Current type of the main object, as a string. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' <returns>   The current type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetCurrentType(Of T As K)() As String
		Return GetCurrentType(GetType(T))
	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Current type of the main object, as a string. </summary>
	''' <param name="myType">   Type of the current object. </param>
	''' <returns>   The current type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Private Function GetCurrentType(ByVal myType As Type) As String

		Dim typeInfoList As cTypeInfoListAuto

		' The list is found by using myType as the BaseType named in the class attributes. T must
		' therefore be that family base, not the object's own type.
		typeInfoList = cTypeInfoListAuto.OfType(myType)
		GetCurrentType = typeInfoList.GetClassText(m_CurrentType)

		' search on base classes to find the correct text, short circuit search time:
		If GetCurrentType = "" Then
			GetCurrentType = typeInfoList.GetClassBaseText(m_CurrentType)
		End If

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Change the main object to the type of the incoming string. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' <param name="value">    String to use for determining which type the main  object should change to. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub SetCurrentType(Of T As K)(ByVal value As String)

		Dim type As System.Type
		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		' As in cTypeChanger, the text is matched ignoring case and an abstract result is replaced
		' by its default. An unknown text is rejected by GetDefaultType.
		type = cTypeInfoList.GetDefaultType(typeInfoList.GetClassType(value))
		If type IsNot Nothing Then
			m_CurrentType = type
			ChangeType()
		End If

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of types that the main object can change to. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' <returns>   The description list.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDescriptionList(Of T As K)() As String()

		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		' The result is Nothing when T has no listed types.
		Return typeInfoList.GetDescriptionList()

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of types that the main object can change to. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to.</typeparam>
	''' <param name="excludedTypes">   Array of types that all of their typeText should be excluded from output. </param>
	''' <returns>   The string array with the typesTexts corresponding to the typedescriptions contained everywhere in the type hierarchy of the incoming excludedTypes except for any inherited types from T</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDescriptionList(Of T As K)(ByVal excludedTypes As System.Type()) As String()

		Dim typeInfoList As cTypeInfoListAuto
		Dim descriptions As List(Of String)
		Dim currentTypeInfoList As cTypeInfoListAuto
		Dim currentDescriptionList As String()
		Dim currentDescription As String

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		' GetDescriptionList returns Nothing when T has no listed types, and the List constructor
		' then throws ArgumentNullException.
		descriptions = New List(Of String)(typeInfoList.GetDescriptionList())
		' excludedTypes must not be Nothing. Each entry is treated as a family base, and every
		' text listed under it is removed. Example: T lists A, B and C, and an excluded type lists
		' B, giving A and C.
		For Each objType As System.Type In excludedTypes
			currentTypeInfoList = cTypeInfoListAuto.OfType(objType)
			currentDescriptionList = currentTypeInfoList.GetDescriptionList()
			If currentDescriptionList IsNot Nothing Then
				For Each currentDescription In currentDescriptionList
					descriptions.Remove(currentDescription)
				Next
			End If
		Next

		Return descriptions.ToArray()

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of types that the main object can change to.
	''' 			All types that have the incoming classTextForExcludedTypes will be removed from the list.
	''' 		 </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to.</typeparam>
	''' <param name="classTextForExcludedTypes">   Array of class strings that should be excluded from output. </param>
	''' <returns>   The string array of all classTexts corresponding with typetexts in everywhere in the type hierarchy except for the incoming classTextForExcludedTypes</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDescriptionList(Of T As K)(ByVal classTextForExcludedTypes As String()) As String()

		Dim typeInfoList As cTypeInfoListAuto
		Dim descriptions As List(Of String)

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		descriptions = New List(Of String)(typeInfoList.GetDescriptionList())
		' Nothing means no texts are excluded.
		If classTextForExcludedTypes IsNot Nothing Then
			For Each description As String In classTextForExcludedTypes
				' List.Remove compares exactly, so "beam" does not remove "Beam", even though
				' lookups by text ignore case. A text that is not present is skipped.
				descriptions.Remove(description)
			Next
		End If

		Return descriptions.ToArray()

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of all types that can be used for classes of the incoming type. </summary>
	''' <param name="myType">   The type of the class to find corresponding subclasses for, such as cColorFmt.</param>
	''' <returns>   The string array of all classTexts to subclasses of myType</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDescriptionList(ByVal myType As System.Type) As String()

		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(myType)
		Return typeInfoList.GetDescriptionList()

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class type. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' <param name="classText">    Text used to determine the class type. </param>
	''' <returns>   The class type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetClassType(Of T As K)(ByVal classText As String) As System.Type

		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		Return typeInfoList.GetClassType(classText)

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class type. </summary>
	''' <param name="myType">   Type of the object whose class type is being retrieved. </param>
	''' <param name="classText">    Classtext or description of particular type to be found. </param>
	''' <returns>   The class type.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetClassType(ByVal myType As System.Type, ByVal classText As String) As System.Type

		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(myType)
		Return typeInfoList.GetClassType(classText)

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class text for the classs of the passed object type. </summary>
	''' <typeparam name="T">    Generic type, inherited type that the object can be changed to. </typeparam>
	''' <param name="myType">   Object type used to determine the class text. </param>
	''' <returns>   The class text.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetClassText(Of T As K)(ByVal myType As System.Type) As String

		Dim typeInfoList As cTypeInfoListAuto

		typeInfoList = cTypeInfoListAuto.OfType(GetType(T))
		Return typeInfoList.GetClassText(myType)

	End Function

End Class

''' --------------------------------------------------------------------------------------------------
''' <summary>   Passed an cModelBase object and allows the main object to be changed to one of several types.
''' 			Replaces the object in its container collection or a property accessed thru GetChangePropertyInfo.
''' </summary>
''' --------------------------------------------------------------------------------------------------
Public Class cTypeChangerBase(Of K As cModelBase)

	''' <summary>
	''' Only one target is set at a time, because SetChangeProperty and SetChangeCollection each
	''' clear the other's fields. m_CurrentType starts as the object's runtime type, or Nothing for
	''' a Nothing object.
	''' </summary>
	Protected m_CurrentType As Type
	Protected m_Object As K
	Protected m_ChangePropertyName As String
	Protected m_Collection As IBaseCollection
	Protected m_ParentObj As Object

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal myObject As K)

		If myObject IsNot Nothing Then
			m_CurrentType = myObject.GetType()
		Else
			m_CurrentType = Nothing
		End If
		m_Object = myObject
		m_ChangePropertyName = Nothing
		m_Collection = Nothing
		m_ParentObj = Nothing

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Sets the change property name. </summary>
	''' <param name="changePropertyName">   Name of the change property. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub SetChangeProperty(ByVal changePropertyName As String)
		m_ChangePropertyName = changePropertyName
		m_Collection = Nothing
		m_ParentObj = Nothing
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Sets the change property name. </summary>
	''' <param name="changePropertyName">   Name of the change property. </param>
	''' <param name="parentObj">   Object containing the property to be changed. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub SetChangeProperty(ByVal changePropertyName As String, ByVal parentObj As Object)
		m_ChangePropertyName = changePropertyName
		m_Collection = Nothing
		m_ParentObj = parentObj
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Sets the change collection. </summary>
	''' <param name="collection">   Name of the change property. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub SetChangeCollection(ByVal collection As IBaseCollection)
		m_ChangePropertyName = Nothing
		m_Collection = collection
		m_ParentObj = Nothing
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the default type as text. </summary>
	''' <typeparam name="T">    Generic type, inherited type for which the default type is to be set. </typeparam>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDefaultType(Of T As K)() As String

		Dim defaultType As System.Type

		' The result is the FullName of the type to create for T.
		defaultType = cTypeInfoList.GetDefaultType(GetType(T))
		If defaultType Is Nothing Then
			defaultType = GetType(T)
			If defaultType.IsAbstract Then
				Throw New cException(cException.eType.NullPointer, "Abstract type " & _
									 defaultType.FullName & " does not have a default type set")
			End If
		End If

		Return defaultType.FullName

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Change the object to m_CurrentType if they are different and if the object has a container. </summary>
	''' --------------------------------------------------------------------------------------------------
	Protected Sub ChangeType()

		Dim objCollection As Object
		Dim index As Integer
		Dim propInfo As PropertyInfo

		If m_CurrentType IsNot Nothing Then
			' Nothing happens when the object already has the chosen type or when no target has
			' been set.
			If Not (m_Object.GetType().Equals(m_CurrentType)) Then
				' A property name takes precedence over a collection.
				If m_ChangePropertyName IsNot Nothing Then
					' When m_ParentObj is given, it is used instead of the object's own Container
					' as the owner of the property.
					objCollection = If(m_ParentObj, m_Object.Container)
					If objCollection IsNot Nothing Then
						' change the object via the property with the name m_ChangePropertyName:
						propInfo = objCollection.GetType.GetProperty(m_ChangePropertyName)
						' The property is found by name on the owner's runtime type. If the owner
						' has no such property, nothing is replaced.
						If propInfo IsNot Nothing Then
							m_Object = GetNewObject()
							propInfo.SetValue(objCollection, m_Object, Nothing)
						End If
					End If
				ElseIf m_Collection IsNot Nothing Then
					' change the type of the object at the current index:
					index = m_Collection(m_Object)
					' The collection's default property maps the object to its index. Only a
					' non-negative index is replaced, at the same position.
					If index >= 0 Then
						m_Object = GetNewObject()
						m_Collection(index) = m_Object
					End If
				End If
			End If
		End If

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets a new object of m_CurrentType or returns null if the object does not have a container. </summary>
	''' <returns>   The new object.</returns>
	''' --------------------------------------------------------------------------------------------------
	Private Function GetNewObject() As K

		Dim myNewObject As K

		GetNewObject = Nothing
		If m_CurrentType IsNot Nothing Then
			' The factory creates the object from the type's FullName. The result must be a K, or
			' the cast throws InvalidCastException.
			myNewObject = CType(cObjectFactory.NewModelObject(m_CurrentType.FullName), K)
			' Container is assigned before InitializeFrom runs, so the new object already belongs
			' to the old one's container while it copies from it.
			myNewObject.Container = m_Object.Container
			myNewObject.InitializeFrom(m_Object)
			GetNewObject = myNewObject
		End If

	End Function

End Class

''' --------------------------------------------------------------------------------------------------
''' <summary>   Contains all of the type texts and types that can be used in the class hierarchy. </summary>
''' --------------------------------------------------------------------------------------------------
Public Class cTypeInfoList
	Inherits Dictionary(Of String, System.Type)

	''' <summary>
	''' Keys are TypeText display strings and values are the types. s_DefaultTypes is shared by
	''' every list and maps a type's FullName to the type to create in its place.
	''' </summary>
	Private Shared s_DefaultTypes As New Dictionary(Of String, Type)

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New()
		MyBase.New()

		' Each instance is refilled when the language changes, so its keys follow the TypeText the
		' attributes return after the change.
		AddHandler xApplication.LanguageChanged, AddressOf LanguageChanged

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' <param name="typeInfoList">   Type info list object. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal typeInfoList As cTypeInfoList)

		' This constructor does not chain to New(), so the copy is not subscribed to
		' LanguageChanged. Each type goes through Add again, so the copy's keys are read again
		' from the attributes.
		Dim collection As ValueCollection

		collection = typeInfoList.Values
		Me.Clear()
		For Each aType As System.Type In collection
			Me.Add(aType)
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Add aType to the dictionary if aType is not abstract and if it has a valid type text. </summary>
	''' <param name="aType">    Type to be added to the dictionary. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Overridable Overloads Sub Add(ByVal aType As Type)
		Dim attr As System.Attribute
		Dim myClassTypeTextAttribute As cClassTypeTextAttributeBase
		Dim addType As Boolean
		Dim progAttr As System.Attribute
		Dim myProgAttribute As cProgAttribute

		If aType Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If

		' find my cClassTypeTextAttributeBase attribute:
		For Each attr In aType.GetCustomAttributes(False)
			myClassTypeTextAttribute = TryCast(attr, cClassTypeTextAttributeBase)
			If myClassTypeTextAttribute IsNot Nothing Then
				' Only the first cClassTypeTextAttributeBase counts. A Nothing or blank TypeText
				' leaves the type out of the list.
				If myClassTypeTextAttribute.TypeText Is Nothing OrElse _
				  Trim(myClassTypeTextAttribute.TypeText) = "" Then
					Exit For
				End If
				' add type if class is not abstract and if does not already exist in the collection:
				addType = True
				' The first cProgAttribute found decides. If it reports the class as not exposed,
				' the type is left out. A type without any cProgAttribute is added.
				For Each progAttr In aType.GetCustomAttributes(False)
					myProgAttribute = TryCast(progAttr, cProgAttribute)
					If myProgAttribute IsNot Nothing Then
						If myProgAttribute.ClassIsExposedInProgram() Then
							Exit For
						Else
							addType = False
							Exit For
						End If
					End If
				Next
				If addType Then
					' ContainsKey uses the dictionary's default case-sensitive comparer, while
					' lookups by text ignore case. Texts such as "Beam" and "BEAM" can both be
					' stored, and GetClassType then returns whichever is enumerated first.
					If Not (Me.ContainsKey(myClassTypeTextAttribute.TypeText)) Then
						Me.Add(myClassTypeTextAttribute.TypeText, aType)
					End If
				End If
				Exit For
			End If
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Fill the list with values. </summary>
	''' --------------------------------------------------------------------------------------------------
	Protected Overridable Sub FillTypeInfoList()

		Dim collection As List(Of System.Type)

		collection = New List(Of System.Type)(Me.Values)
		Me.Clear()
		For Each aType As System.Type In collection
			Me.Add(aType)
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class text. </summary>
	''' <param name="myType">   Type of the object. </param>
	''' <returns>   The class text or an empty string if the type is not found.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassText(ByVal myType As Type) As String

		Dim TKey As String

		TKey = ""
		' Only the exact type matches; ancestors are handled by GetClassBaseText.
		If TryGetKey(TKey, myType) Then
			Return TKey
		Else
			Return ""
		End If

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class type. </summary>
	''' <param name="myText">   Text used to determine the class type. </param>
	''' <returns>   The class type or Nothing if the type is not found.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassType(ByVal myText As String) As Type

		Dim TValue As Type

		TValue = Nothing
		If Me.TryGetValue(myText, TValue) Then
			Return TValue
		Else
			Return Nothing
		End If

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the string list of types that the main object can change to. </summary>
	''' <returns>   The description list.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetDescriptionList() As String()

		Dim i As Integer
		Dim descriptions As String()
		Dim pair As KeyValuePair(Of String, System.Type)

		descriptions = Nothing
		' An empty list yields Nothing, not an empty array.
		If Count > 0 Then
			ReDim descriptions(Count - 1)
			i = -1
			' Keys come out in the dictionary's enumeration order.
			For Each pair In Me
				i = i + 1
				descriptions(i) = pair.Key
			Next
		End If

		Return descriptions

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Special TryGetValue which uses a case insensitive compare. </summary>
	''' <param name="TKey">    Text used to check if a type is in the list. </param>
	''' <param name="TValue">   Type to be returned. </param>
	''' <returns>   True if the type is in the findString list, false otherwise.</returns>
	''' --------------------------------------------------------------------------------------------------
	Private Function TryGetValue(ByVal TKey As String, ByRef TValue As Type) As Boolean

		TValue = Nothing

		For Each pair As KeyValuePair(Of String, System.Type) In Me
			' This has the same signature as Dictionary.TryGetValue, and inside this class the
			' call binds to this version. It ignores case, scans in enumeration order, and its
			' lookup time grows with the list.
			If StrComp(pair.Key, TKey, CompareMethod.Text) = 0 Then
				TValue = pair.Value
				Return True
			End If
		Next
		Return False

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Special TryGetKey which uses a case insensitive compare. </summary>
	''' <param name="TKey">    Text to be returned. </param>
	''' <param name="TValue">   Type used to determine if the type is in the list. </param>
	''' <returns>   True if the type is in the list, false otherwise.</returns>
	''' --------------------------------------------------------------------------------------------------
	Private Function TryGetKey(ByRef TKey As String, ByVal TValue As Type) As Boolean

		TKey = ""

		For Each pair As KeyValuePair(Of String, System.Type) In Me
			If pair.Value.Equals(TValue) Then
				TKey = pair.Key
				Return True
			End If
		Next

		Return False

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class base type. </summary>
	''' <param name="myType">   Type used to determine the base type. </param>
	''' <returns>   The class base type or throws an exeption if the type is not found.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassBaseType(ByVal myType As System.Type) As System.Type

		For Each pair As KeyValuePair(Of String, System.Type) In Me
			Dim objType As Type = myType

			' The outer loop runs over the listed entries, so the first listed entry that is the
			' type itself or any of its ancestors wins, not the nearest ancestor. Example: Base is
			' listed before Mid, and the type derives from Mid; the result is Base.
			Do While objType IsNot Nothing
				If objType.Equals(pair.Value) Then
					Return pair.Value
				End If
				objType = objType.BaseType
			Loop
		Next

		' This is reached when neither myType nor any of its ancestors is listed.
		Throw New cException(cException.eType.NullPointer, "myType not found in the list")

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the class base type text or an empty string if the type is not found. </summary>
	''' <param name="myType">   Type used to determine the base type. </param>
	''' <returns>   the class base type text.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Function GetClassBaseText(ByVal myType As System.Type) As String

		For Each pair As KeyValuePair(Of String, System.Type) In Me
			Dim objType As Type = myType

			' Same rule as GetClassBaseType: the first listed match among the type and its
			' ancestors wins, not the closest one. An empty string means neither the type nor any
			' ancestor is listed.
			Do While objType IsNot Nothing
				If objType.Equals(pair.Value) Then
					Return pair.Key
				End If
				objType = objType.BaseType
			Loop
		Next

		Return ""

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the default type. </summary>
	''' <typeparam name="T">    Generic type, inherited type for which the default type is to be set. </typeparam>
	''' <returns>   The default type or throws an exception if the type is not found.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDefaultType(Of T As cModelBase)() As Type

		Return GetDefaultType(GetType(T))

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the default type. </summary>
	''' <param name="aType">    Type used to determine the base type. </param>
	''' <returns>   The default type or throws an exeption if the type is not found.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Function GetDefaultType(ByVal aType As System.Type) As Type

		If aType Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If

		' Defaults are collected on first use. If none are found, the scan repeats on every call.
		If s_DefaultTypes.Count = 0 Then
			InitializeDefaultTypes()
		End If

		' check the type to see if it is there:
		If s_DefaultTypes.ContainsKey(aType.FullName) Then
			Dim defaultType As Type = s_DefaultTypes(aType.FullName)
			' An abstract default is resolved again through its own default, so every chain of
			' defaults has to end at a concrete type.
			If defaultType.IsAbstract Then
				Return GetDefaultType(defaultType)
			Else
				Return defaultType
			End If
		Else
			' should only happen if abstract.  If it is not abstract,
			' Initialize should catch it and return a default type:
			If aType.IsAbstract Then
				Throw New cException(cException.eType.InitializationFailure, "Default type not set for " & aType.FullName)
			End If
			Return aType
		End If

	End Function

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Set all the default types for the objects in the class hierarchy. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Sub InitializeDefaultTypes()

		Dim baseType As Type
		Dim descendents As IEnumerable(Of Type)
		Dim e As System.Exception
		Dim descendent As Type
		Dim currType As Type

		s_DefaultTypes.Clear()
		baseType = GetType(cModelBase)
		For Each assemblyType As Type In cObjectFactory.AssemblyList
			Try
				descendents = cReflectionHelper.GetSubClasses(baseType, assemblyType)
			Catch e
				' no descendents of baseType in this assembly
			End Try
			If descendents IsNot Nothing Then
				For Each descendent In descendents
					If cReflectionHelper.ClassIsExposedInProgram(descendent) Then
						' IsDefaultType returns the type this descendent is the default for, and
						' the map is keyed by that type's FullName.
						currType = cReflectionHelper.IsDefaultType(descendent)
						If currType IsNot Nothing Then
							Try
								' When two descendents claim the same type, Add throws and the
								' first one found in AssemblyList order is kept. Keys are
								' FullNames, so same-named types from different assemblies share
								' one entry.
								s_DefaultTypes.Add(currType.FullName, descendent)
							Catch e
								' object type is already in defaultClassTypes
							End Try
						End If
					End If
				Next
			End If
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>Used to refill the list if a language change occurs</summary>
	''' --------------------------------------------------------------------------------------------------
	Private Sub LanguageChanged()
		Me.FillTypeInfoList()
	End Sub

End Class

''' --------------------------------------------------------------------------------------------------
''' <summary>   Contains all of the type texts and types that can be used in the class hierarchy. </summary>
''' --------------------------------------------------------------------------------------------------
Public Class cTypeInfoListAuto
	Inherits cTypeInfoList

	' list of cTypeInfoListAuto that can be used to change types, created automatically by derived type:
	Private Shared s_TypeInfoLists As New Dictionary(Of String, cTypeInfoListAuto)
	''' <summary>
	''' Holds the types whose text attribute names m_BaseType as BaseType. One shared list per base
	''' type is kept in s_TypeInfoLists, keyed by the base type's FullName.
	''' </summary>
	Private m_BaseType As Type

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' <param name="baseType">   Base type. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal baseType As Type)
		Me.New(baseType, True)
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' <param name="baseType">   Base type. </param>
	''' <param name="fill">   True to fill. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal baseType As Type, ByVal fill As Boolean)

		' m_BaseType must be set before the fill, since FillTypeInfoList looks up the shared list
		' by it.
		m_BaseType = baseType
		If fill Then
			Me.FillTypeInfoList()
		End If

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initializes a new instance of the <see cref="T:System.Object" /> class. </summary>
	''' <param name="typeInfoList">   Type info list object. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Sub New(ByVal typeInfoList As cTypeInfoListAuto)

		' The new list is filled from the shared registry for the same base type, not from the
		' entries of typeInfoList.
		Me.New(typeInfoList.BaseType())

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Gets the base type. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public ReadOnly Property BaseType() As Type
		Get
			Return m_BaseType
		End Get
	End Property

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Add aType to the dictionary if aType is not abstract and if it has a valid type text. </summary>
	''' <param name="aType">    Type to be added to the dictionary. </param>
	''' --------------------------------------------------------------------------------------------------
	Public Overrides Sub Add(ByVal aType As Type)
		Dim attr As System.Attribute
		Dim myClassTypeTextAttribute As cClassTypeTextAttributeBase

		If aType Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If

		' find my cClassTypeTextAttribute attribute:
		For Each attr In aType.GetCustomAttributes(False)
			myClassTypeTextAttribute = TryCast(attr, cClassTypeTextAttributeBase)
			If myClassTypeTextAttribute IsNot Nothing Then
				' Only the first cClassTypeTextAttributeBase on the class is examined. The type is
				' kept only when that attribute's BaseType equals m_BaseType exactly; naming a
				' subclass of m_BaseType does not match.
				If myClassTypeTextAttribute.BaseType Is Nothing Then
					Exit For
				End If
				If myClassTypeTextAttribute.BaseType.Equals(m_BaseType) Then
					MyBase.Add(aType)
				End If
				Exit For
			End If
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Add aType to the list only if it should be displayed to the user and it belongs to 
	''' 			this class's BaseType </summary>
	''' <param name="aType">    Type to be added to the list.</param>
	''' <param name="myClassTypeTextAttribute">Classtype attribute for the class.</param>
	''' --------------------------------------------------------------------------------------------------
	Public Overloads Sub Add(ByVal aType As Type, ByVal myClassTypeTextAttribute As cClassTypeTextAttributeBase)

		If aType Is Nothing OrElse myClassTypeTextAttribute Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If

		If myClassTypeTextAttribute.BaseType IsNot Nothing AndAlso _
		 myClassTypeTextAttribute.BaseType.Equals(m_BaseType) Then
			MyBase.Add(aType)
		End If

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Add aType to the dictionary if aType is not abstract and if it has a valid type text. </summary>
	''' <param name="aType">    Type to be added to the dictionary. </param>
	''' --------------------------------------------------------------------------------------------------
	Protected Sub AddBase(ByVal aType As Type)
		MyBase.Add(aType)
	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Fill the list with values. </summary>
	''' --------------------------------------------------------------------------------------------------
	Protected Overrides Sub FillTypeInfoList()

		Dim typeInfoList As cTypeInfoListAuto
		Dim pairs As List(Of KeyValuePair(Of String, Type))

		typeInfoList = cTypeInfoListAuto.OfType(m_BaseType)
		pairs = New List(Of KeyValuePair(Of String, Type))(typeInfoList)
		Me.Clear()
		For Each aTypeInfo As KeyValuePair(Of String, Type) In pairs
			' The pair is stored through Dictionary.Add(String, Type), bypassing every attribute
			' check, so this list becomes a copy of the shared list for m_BaseType. If no list is
			' registered for it, OfType returns an empty list and this one stays empty.
			If typeInfoList Is Me Then
				AddBase(aTypeInfo.Value)
			Else
				Add(aTypeInfo.Key, aTypeInfo.Value)
			End If
		Next

	End Sub

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Begins the type info list if has not been invoked yet. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Shared ReadOnly Property OfType(ByVal baseType As Type) As cTypeInfoListAuto
		Get

			' The registry is built on first use. If Initialize finds nothing, it runs again on
			' every call.
			If s_TypeInfoLists.Count = 0 Then
				Initialize()
			End If

			' baseType must not be Nothing, because FullName is read without a check.
			If s_TypeInfoLists.ContainsKey(baseType.FullName) Then
				Return s_TypeInfoLists(baseType.FullName)
			Else
				' An unregistered base type gets a new, empty list on each call. That list is not
				' stored, so anything added to it is lost.
				Return New cTypeInfoListAuto(baseType, False)
			End If

		End Get
	End Property

	' --------------------------------------------------------------------------------------------------
	''' <summary>   Initialize the list of base type info lists. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Shared Sub Initialize()

		Dim classDict As New Dictionary(Of String, Dictionary(Of Integer, List(Of Type)))
		Dim subClassDict As Dictionary(Of Integer, List(Of Type)) = Nothing
		Dim tempTypeInfoList As cTypeInfoListAuto
		Dim baseTypes As New Dictionary(Of String, Type)
		Dim e As System.Exception

		Try
			s_TypeInfoLists.Clear()

			' find base types in classes exposed in the program and place them in classDict:
			For Each assemblyType As System.Type In cObjectFactory.AssemblyList
				' GetTypes can throw for an assembly whose types cannot all be loaded. Any
				' exception ends the whole build, and the registry is left empty so that it is
				' built again on next use.
				For Each classType As System.Type In Assembly.GetAssembly(assemblyType).GetTypes
					If cReflectionHelper.ClassIsExposedInProgram(classType) Then

						' find my cClassTypeTextAttributeBase attribute:
						For Each attr As System.Attribute In classType.GetCustomAttributes(False)
							Dim myClassTypeTextAttribute As cClassTypeTextAttributeBase = TryCast(attr, cClassTypeTextAttributeBase)
							If myClassTypeTextAttribute IsNot Nothing AndAlso _
							 myClassTypeTextAttribute.BaseType IsNot Nothing Then

								' add the type to the classDict with the sortOrder provided in the attribute:
								If _
								 Not (classDict.ContainsKey(myClassTypeTextAttribute.BaseType.FullName)) Then
									subClassDict = New Dictionary(Of Integer, List(Of Type))
									classDict.Add(myClassTypeTextAttribute.BaseType.FullName, subClassDict)
									baseTypes.Add(myClassTypeTextAttribute.BaseType.FullName, myClassTypeTextAttribute.BaseType)
								Else
									subClassDict = classDict(myClassTypeTextAttribute.BaseType.FullName)
								End If
								If Not (subClassDict.ContainsKey(myClassTypeTextAttribute.SortOrder)) Then
									subClassDict.Add(myClassTypeTextAttribute.SortOrder, New List(Of Type))
								End If
								subClassDict(myClassTypeTextAttribute.SortOrder).Add(classType)

							End If
						Next
					End If
				Next
			Next

			' now create each cTypeInfoListAuto using the classList provided by classDict:
			For Each classDictPair As KeyValuePair(Of String, Dictionary(Of Integer, List(Of Type))) In classDict

				tempTypeInfoList = _
				 New cTypeInfoListAuto(baseTypes(classDictPair.Key), False)
				s_TypeInfoLists.Add(classDictPair.Key, tempTypeInfoList)

				' extract the classlist from the subclassDict in reverse order:
				For Each sortOrderPair As KeyValuePair(Of Integer, List(Of Type)) In classDictPair.Value.OrderByDescending(Function(p) p.Key)

					' sort the list using ToString to make sure derived types do not take preceedence over base types: 
					sortOrderPair.Value.Sort(Function(a, b) a.ToString().CompareTo(b.ToString()))

					' add the classes to the list:
					For Each objType As Type In sortOrderPair.Value
						' AddBase skips the BaseType check, since the grouping above already did
						' it, but the TypeText and cProgAttribute checks still apply. When two
						' classes share a TypeText, the one added first keeps it, so the order
						' above decides which type owns that text.
						tempTypeInfoList.AddBase(objType)
					Next

				Next
			Next
		Catch e
			' discard partly built lists so the registry is built again on next use
			s_TypeInfoLists.Clear()
		End Try

	End Sub

End Class
