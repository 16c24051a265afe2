Option Explicit On
Option Strict On
Imports System.Windows.Forms

''' <summary>
''' Default product hooks. Every member is overridable, and the defaults return an empty string
''' or Nothing, or do nothing.
''' </summary>
Public Class cProgramControl

	''' <summary>
	''' Called in ApplyNewFile before ReadSettings is called
	'''  Set the true for integrityEXE to surpress message to screen on error
	''' This is called for all new models by DOC Modules
	''' The Default is not to use DOC Modules
	''' </summary>
	Public Overridable Sub SetNewObjectModel()

		' The model is created with initialization deferred, then initialized explicitly
		' before it is marked alive.
		Dim NewObjectModel As New cObjectModel(False)
		NewObjectModel.Initialize()
		NewObjectModel.Alive = True
		NewObjectModel.CurrentDisplayUnitSet.InitializeDisplayUnitSet()
		' Clearing before Add leaves the new model as the only one, and the index returned by
		' Add becomes the current index.
		xApplication.ObjectModels.Clear()
		xApplication.CurrentObjectModelIndex = xApplication.ObjectModels.Add(NewObjectModel)

	End Sub

	''' <summary>
	''' Called in ApplyNewFile before ReadSettings is called
	'''  Set the true for integrityEXE to surpress message to screen on error
	''' This is called for all new models by DOC Modules
	''' The Default is not to use DOC Modules
	''' Used specific database units in the models
	''' </summary>
	Public Overridable Sub SetNewObjectModel(desiredDatabaseUnits As cUnits)

		' Same steps as the parameterless overload, except that the model is built with the
		' given database units.
		Dim NewObjectModel As New cObjectModel(False, desiredDatabaseUnits)
		NewObjectModel.Initialize()
		NewObjectModel.Alive = True
		NewObjectModel.CurrentDisplayUnitSet.InitializeDisplayUnitSet()
		xApplication.ObjectModels.Clear()
		xApplication.CurrentObjectModelIndex = xApplication.ObjectModels.Add(NewObjectModel)

	End Sub

	Public Overridable Function TowerName(model As cModel, towerIndex As Integer) As String
		Return ""
	End Function

	Public Overridable Function StoryName(model As cModel, towerIndex As Integer, storyIndex As Integer) As String
		Return ""
	End Function
	Public Overridable Function StoryNameExpanded(model As cModel, towerIndex As Integer, storyIndex As Integer) As String
		Return ""
	End Function
	Public Overridable Function BayName(model As cModel, towerIndex As Integer, bayIndex As Integer, objType As Type) As String
		Return ""
	End Function

	Public Overridable Sub ShutoffEvents()

	End Sub

	Public Overridable Sub AllowEvents()

	End Sub
	''' <summary>
	''' This is called by form and used to get the static window for Live Preview.  Not used in generic but used in ZenleLixDT.  It has more functionality than the base couls handle for v19
	''' </summary>
	''' <remarks> default</remarks>
	Public Overridable Function GetPane(PaneName As String) As DockPane
		' Nothing means no pane is available, so callers must handle that case.
		Return Nothing
	End Function


	''' <summary>
	'''   Set defaul
	''' </summary>
	''' <remarks> default</remarks>
	Public Overridable Sub SetUnitTypesThatAreHiddenInForm(ByRef DisplayUnits As SortedDictionary(Of cDisplayUnit.eType, cDisplayUnit))

	End Sub

	Public Overridable Sub InitializeLivePreview()

	End Sub

	Public Overridable Function GetHelpFileName() As String
		Return ""
	End Function

	Public Overridable Function FillHelpID2HelpString(ByVal inID As Integer) As String
		Return ""
	End Function
	Public Overridable Sub SetHelpExternal(ByRef myForm As Form, ByRef myHelpProvider As HelpProvider)

	End Sub
	Public Overridable Function GetObfuscatedTypeName(ByVal classTypeName As String) As Type
		Return Nothing
	End Function


End Class
