''' <summary>
''' Creates model, utility and plain objects from a Type or from a type name string, resolving names
''' through several fallbacks. m_AssemblyList holds one type per assembly to search. The shared
''' constructor seeds it with this class's own type, and InitializeAssemblyList extends it.
''' m_ClassIDs caches class ID strings against types; it is built from those assemblies the first
''' time GetClassType needs it and cleared whenever the assembly list grows. Every NewModelObject
''' overload ends in Activator.CreateInstance and wraps any failure in cException. The
''' AndInitializeFrom variants then copy state from an existing object into the new one.
''' </summary>
Public Class cObjectFactory
	''' <summary>
	''' Each entry stands for its whole assembly. Only Reflection.Assembly.GetAssembly of the entry
	''' is used, so any type from that assembly will do.
	''' </summary>
	Private Shared m_AssemblyList As New List(Of Type)()
	''' <summary>
	''' Keys come from cReflectionHelper.ClassID. A type whose ClassID is Nothing gets no entry.
	''' </summary>
	Private Shared m_ClassIDs As New Dictionary(Of String, Type)
	Public Shared ReadOnly Property AssemblyList() As List(Of Type)
		Get
			Return m_AssemblyList
		End Get
	End Property
	Shared Sub New()
		' Ensures this class's own assembly is searched even if InitializeAssemblyList is never
		' called.
		m_AssemblyList.Add(GetType(cObjectFactory))
	End Sub

	Public Shared Sub InitializeAssemblyList(ByVal types() As Type)
		m_AssemblyList.AddRange(types)
		' Clearing the cache makes the next GetClassType rebuild it, so types from the newly added
		' assemblies are included.
		m_ClassIDs.Clear()
	End Sub

	''' <summary>
	''' Rebuilds the class ID cache by scanning every type of every listed assembly. Load errors and
	''' duplicate IDs are reported in message boxes instead of thrown, so one bad assembly or type
	''' does not stop the scan.
	''' </summary>
	Private Shared Sub InitializeClassIDs()
		If Not False Then
			m_ClassIDs.Clear()
			For Each CurrentType In m_AssemblyList
				Dim CurrentAssembly As Reflection.Assembly
				CurrentAssembly = Reflection.Assembly.GetAssembly(CurrentType)
				If CurrentAssembly IsNot Nothing Then
					Dim types() As Type = Nothing
					Try
						types = CurrentAssembly.GetTypes()
					Catch ex As Reflection.ReflectionTypeLoadException
						' When some types fail to load, ex.Types still holds the ones that loaded,
						' with Nothing in place of each failure. This is why Nothing entries are
						' skipped below.
						types = ex.Types
						MsgBox(ex.Message)
					Catch ex As Exception
						MsgBox(ex.Message)
					End Try
					If types IsNot Nothing Then
						For Each vItem In types
							If vItem Is Nothing Then Continue For
							Try
								Dim ClassID As String
								ClassID = cReflectionHelper.ClassID(vItem)
								If ClassID IsNot Nothing Then
									' Dictionary.Add throws on a key already present, so a second
									' type with the same class ID is reported and the first one is
									' kept.
									m_ClassIDs.Add(ClassID, vItem)
								End If
							Catch ex As Exception
								MsgBox(CurrentAssembly.FullName & " " & vItem.Name & " - check for duplicate class GUID")
							End Try
						Next
					End If
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Scans the listed assemblies for concrete subclasses of cModelBase whose ClassID is Nothing
	''' and gathers their names. Any exception, including a type load failure from GetTypes, ends in
	''' a message box.
	''' </summary>
	Public Shared Sub CheckClassIDs()
		Try
			Dim baseClass As Type = GetType(cModelBase)
			Dim inheritedClassesNotDefined As New List(Of String)
			For Each CurrentType In m_AssemblyList
				Dim assembly As Reflection.Assembly = Reflection.Assembly.GetAssembly(CurrentType)
				If assembly IsNot Nothing Then
					Dim types() As Type = assembly.GetTypes()
					For Each objtype In types
						If Not objtype.IsAbstract AndAlso objtype.IsSubclassOf(baseClass) Then
							If (cReflectionHelper.ClassID(objtype) Is Nothing) Then
								inheritedClassesNotDefined.Add(objtype.ToString)
							End If
						End If
					Next
				End If
			Next
			If inheritedClassesNotDefined.Count > 0 Then
				For Each typename As String In inheritedClassesNotDefined
				Next
			End If
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Resolves a name in four stages and returns at the first hit. First, Type.GetType handles
	''' assembly-qualified names and types in this assembly or mscorlib. Second, the class ID cache
	''' is checked. Third, each listed assembly is asked for the name as a full type name. Last,
	''' xApplication.ProgramControl is asked. Nothing comes back when every stage fails.
	''' </summary>
	Public Shared Function GetClassType(ByVal classTypeName As String) As Type
		Dim myType As Type = Type.GetType(classTypeName)
		If myType IsNot Nothing Then Return myType
		'obj not found yet
		If m_ClassIDs.Count = 0 Then InitializeClassIDs()
		If m_ClassIDs.ContainsKey(classTypeName) Then myType = m_ClassIDs(classTypeName)
		If myType IsNot Nothing Then Return myType
		'obj not found yet
		'	cycle through all assemblies searching for the type
		For Each CurrentType In m_AssemblyList
			Dim CurrentAssembly As Reflection.Assembly
			CurrentAssembly = Reflection.Assembly.GetAssembly(CurrentType)
			If CurrentAssembly IsNot Nothing Then
				myType = CurrentAssembly.GetType(classTypeName)
				If myType IsNot Nothing Then Exit For
			End If
		Next
		If myType IsNot Nothing Then Return myType
		'obj not found yet
		myType = xApplication.ProgramControl.GetObfuscatedTypeName(classTypeName)
		If myType IsNot Nothing Then Return myType
		Return myType
	End Function

	''' <summary>
	''' Instantiates through the public parameterless constructor. A missing constructor, a throwing
	''' constructor, or a type that is not a cModelBase (so the DirectCast fails) all surface as
	''' cException. A Nothing type gives Nothing rather than an error.
	''' </summary>
	Public Shared Function NewModelObject(ByVal myType As Type) As cModelBase
		If myType IsNot Nothing Then
			Try
				Return DirectCast(Activator.CreateInstance(myType), cModelBase)
			Catch ex As Exception
				Throw New cException(ex)
			End Try
		End If
		Return Nothing
	End Function
	''' <summary>
	''' An unresolved name gives Nothing, because GetClassType returns Nothing and the Type overload
	''' passes it through.
	''' </summary>
	Public Shared Function NewModelObject(ByVal classTypeName As String) As cModelBase
		Return NewModelObject(GetClassType(classTypeName))
	End Function
	''' <summary>
	''' value is cleared first so the caller sees Nothing when myType is Nothing. The cast is to T,
	''' so a type that is a cModelBase but not a T also ends as cException.
	''' </summary>
	Public Shared Sub NewModelObject(Of T As cModelBase)(ByVal myType As Type, ByRef value As T)
		value = Nothing
		If myType IsNot Nothing Then
			Try
				value = DirectCast(Activator.CreateInstance(myType), T)
			Catch ex As Exception
				Throw New cException(ex)
			End Try
		End If
	End Sub
	Public Shared Sub NewModelObject(Of T As cModelBase)(ByVal classTypeName As String, ByRef value As T)
		NewModelObject(GetClassType(classTypeName), value)
	End Sub
	Public Shared Function NewModelObject(Of T As cModelBase)(ByVal myType As Type) As T
		Dim value As T = Nothing
		NewModelObject(myType, value)
		Return value
	End Function
	''' <summary>
	''' Creates exactly T, so T must be concrete and have a public parameterless constructor.
	''' </summary>
	Public Shared Function NewModelObject(Of T As cModelBase)() As T
		Dim value As T = Nothing
		NewModelObject(Of T)(GetType(T), value)
		Return value
	End Function
	Public Shared Function NewModelObject(Of T As cModelBase)(ByVal classTypeName As String) As T
		Dim value As T = Nothing
		NewModelObject(Of T)(GetClassType(classTypeName), value)
		Return value
	End Function

	Public Shared Function NewModelObjectDefault(Of T As cModelBase)() As T
		Return DirectCast(NewModelObjectDefault(GetType(T)), T)
	End Function
	Public Shared Function NewModelObjectDefault(ByVal desiredType As Type) As cModelBase
		' A Nothing desiredType also fails this check, because IsAssignableFrom returns False for
		' Nothing.
		If Not (GetType(cModelBase).IsAssignableFrom(desiredType)) Then

			Throw New cException(cException.eType.GeneralException2, "Type must inherit from cModelBase")
		End If
		'now we know desiredType implements the desired object.

		Dim t As Type = cTypeInfoList.GetDefaultType(desiredType)

		' With no default registered for desiredType, the type itself is used, which only works
		' when it is concrete. For example, an abstract cPair3Dbl with no default set throws here,
		' while a concrete subclass of it is created directly.
		If t Is Nothing Then
			t = desiredType
			If t.IsAbstract Then
				Throw New cException(cException.eType.GeneralException2, "Abstract type " & t.FullName & " does not have a default type set")
			End If
		End If

		Try
			Return DirectCast(Activator.CreateInstance(t), cModelBase)
		Catch ex As Exception
			Throw New cException(ex)
		End Try
	End Function

	''' <summary>
	''' Creates a fresh T and then copies obj into it through InitializeFrom, so obj may be of a
	''' different type than the result.
	''' </summary>
	Public Shared Function NewModelObjectAndInitializeFrom(Of T As cModelBase)(ByVal obj As cModelBase) As T
		Dim Copy As cModelBase = NewModelObject(GetType(T))
		Copy.InitializeFrom(obj)
		Return DirectCast(Copy, T)
	End Function
	Public Shared Function NewModelObjectAndInitializeFrom(ByVal myType As Type, ByVal obj As cModelBase) As cModelBase
		Dim Copy As cModelBase = NewModelObject(myType)
		Copy.InitializeFrom(obj)
		Return Copy
	End Function

	''' <summary>
	''' Like NewModelObjectAndInitializeFrom, except the created type may be the default registered
	''' for T, so T itself can be abstract.
	''' </summary>
	Public Shared Function NewModelObjectDefaultAndInitializeFrom(Of T As cModelBase)(ByVal obj As cModelBase) As T
		Dim Copy As cModelBase = NewModelObjectDefault(GetType(T))
		Copy.InitializeFrom(obj)
		Return DirectCast(Copy, T)
	End Function
	Public Shared Function NewModelObjectDefaultAndInitializeFrom(ByVal myType As Type, ByVal obj As cModelBase) As cModelBase
		Dim Copy As cModelBase = NewModelObjectDefault(myType)
		Copy.InitializeFrom(obj)
		Return Copy
	End Function

	''' <summary>
	''' Mirrors NewModelObject(String) for cUtilityBase types. An unresolved name returns Nothing.
	''' </summary>
	Public Shared Function NewUtilityObject(ByVal classTypeName As String) As cUtilityBase
		Dim myType As Type = GetClassType(classTypeName)
		If myType IsNot Nothing Then
			Try
				Return DirectCast(Activator.CreateInstance(myType), cUtilityBase)
			Catch ex As Exception
				Throw New cException(ex)
			End Try
		End If
		Return Nothing
	End Function
	Public Shared Sub NewUtilityObject(Of T As cUtilityBase)(ByVal classTypeName As String, ByRef value As T)
		value = Nothing
		Dim myType As Type = GetClassType(classTypeName)
		If myType IsNot Nothing Then
			value = DirectCast(Activator.CreateInstance(myType), T)
		End If
	End Sub

	''' <summary>
	''' No base-class restriction applies: any type with a public parameterless constructor can be
	''' created.
	''' </summary>
	Public Shared Function NewObjectAny(ByVal classTypeName As String) As Object
		Return NewObjectAny(GetClassType(classTypeName))
	End Function
	Public Shared Function NewObjectAny(ByVal myType As Type) As Object
		If myType IsNot Nothing Then
			Try
				Return Activator.CreateInstance(myType)
			Catch ex As Exception
				Throw New cException(ex)
			End Try
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Returns the copy made by ICloneable.Clone, cast back to T. Nothing in gives Nothing out.
	''' </summary>
	Public Shared Function Clone(Of T As ICloneable)(ByVal obj As T) As T
		If obj IsNot Nothing Then
			Return DirectCast(obj.Clone, T)
		End If
		Return Nothing
	End Function
	Public Shared Function Clone(ByVal obj As Type) As Type
		If obj IsNot Nothing Then
			' A Type is shared, not copied.
			Return obj
		End If
		Return Nothing
	End Function
End Class
