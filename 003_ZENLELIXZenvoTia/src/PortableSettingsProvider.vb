Imports System.IO
Imports System.Xml
Imports System.Configuration

'provides the same functionality as the standard WinForms portable settings provider, 
'but adds some new methods such as CLEAR to clear out the values.  Edit this 
'class as appropriate.
Public MustInherit Class PortableSettingsProvider
	Inherits SettingsProvider

	''' <summary>
	''' Roaming settings are stored as children of the Settings root, and all others under a child
	''' element named after the computer. Each machine thus keeps its own values in one shared file.
	''' </summary>
	Private _SettingsXML As XmlDocument

	Private Const SETTINGSROOT As String = "Settings"
	Public MustOverride ReadOnly Property AppName() As String
	Public MustOverride ReadOnly Property AppSettingsPath() As String
	Public MustOverride ReadOnly Property AppSettingsFilename() As String

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   Required by the base class; initializes the provider with ApplicationName. </summary>
	''' <param name="name">Unused.</param>
	''' <param name="config">Unused</param>
	''' --------------------------------------------------------------------------------------------------
	Public Overrides Sub Initialize(ByVal name As String, ByVal config As System.Collections.Specialized.NameValueCollection)
		' ApplicationName is passed instead of name, so a provider name given in configuration is
		' not used. ApplicationName falls back to the executable name, so the base class never
		' receives an empty name.
		MyBase.Initialize(ApplicationName, config)
	End Sub

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   Get/Set AppName.  If not set returns the Application name. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Overrides Property ApplicationName() As String
		Get
			' AppName must not be Nothing, and a blank value selects the executable name.
			If AppName.Trim.Length > 0 Then
				Return AppName
			Else
				Dim myFile As FileInfo
				myFile = New FileInfo(Application.ExecutablePath)
				' The extension is stripped, so "Tool.exe" gives "Tool".
				Return myFile.Name.Substring(0, myFile.Name.Length - myFile.Extension.Length)
			End If

		End Get
		Set(ByVal Value As String)
			'do nothing
		End Set
	End Property

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   Name returns class name. </summary>
	''' --------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property Name() As String
		Get
			Return "ZENLELIXSettingsProvider"
		End Get
	End Property

	''' --------------------------------------------------------------------------------------------------
	'''  This ReadOnly Property maps to an Xml file where we are storing our Settings.  If the 
	'''  Xml file doesn't exist, we simply create a "Settings" root node.
	''' --------------------------------------------------------------------------------------------------
	Private ReadOnly Property SettingsXML() As XmlDocument
		Get
			' Create the document only once:
			If (_SettingsXML Is Nothing) Then
				_SettingsXML = New XmlDocument()
				Try

					' Any failure here, such as a missing file or malformed XML, leaves a new
					' document with only a declaration and an empty Settings root. The next save
					' then replaces the file on disk.
					_SettingsXML.Load(Path.Combine(AppSettingsPath, AppSettingsFilename))

				Catch ex As Exception
					Dim dec As XmlDeclaration = _SettingsXML.CreateXmlDeclaration("1.0", "utf-8", String.Empty)
					_SettingsXML.AppendChild(dec)

					Dim nodeRoot As XmlNode = _SettingsXML.CreateNode(XmlNodeType.Element, SETTINGSROOT, "")
					_SettingsXML.AppendChild(nodeRoot)
				End Try
			End If
			SettingsXML = _SettingsXML

		End Get
	End Property

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   This is the setter for a given group of values.  We expect name-value pairs to come
	''' 			into us in a collection known as a "SettingsPropertyValueCollection".  For each new 
	'''  			value, we add (or update) an element node to the SettingsXML Xml and then save the 
	'''  			file. </summary>
	''' <param name="context">Unused.</param>
	''' <param name="collection">List of name value pairs.</param>
	''' --------------------------------------------------------------------------------------------------
	Public Overloads Overrides Sub SetPropertyValues(ByVal context As System.Configuration.SettingsContext, ByVal collection As System.Configuration.SettingsPropertyValueCollection)
		Dim spv As SettingsPropertyValue

		' Iterate thru the incoming Collection and save each new value
		For Each spv In collection
			SetValue(spv)
		Next

		' Once all values are updated, Save the Xml file.
		Try
			' The whole document is written every time, whether or not any value changed. Errors
			' are rethrown to the caller, and builds without StackFire also show a Debug.Fail.
			SettingsXML.Save(Path.Combine(AppSettingsPath, AppSettingsFilename))
		Catch ex As Exception
			'--------------------------------------------------------------------------------------------
			'If you need to debug this, switch from StackFire to StackFireDebug in Custom Constants 
			'on the project's SharedProject Tab
			'--------------------------------------------------------------------------------------------
#If StackFire Then
#Else
			Debug.Fail(ex.Message)
#End If
			Throw
		End Try

	End Sub

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   Reads the XML file and returns the values cot.	The work horse of this Class
	''' 			 </summary>
	''' <param name="context">Unused.</param>
	''' <param name="collection">List of name value pairs.</param>
	''' <returns>SettingsPropertyValueCollection containing our updated values.</returns>
	''' --------------------------------------------------------------------------------------------------
	Public Overloads Overrides Function GetPropertyValues(ByVal context As System.Configuration.SettingsContext, ByVal collection As System.Configuration.SettingsPropertyCollection) As System.Configuration.SettingsPropertyValueCollection
		'create the return object to put values into
		Dim returnSettings As New SettingsPropertyValueCollection
		Dim thisSetting As SettingsPropertyValue

		' Iterate thru the incoming collection and get a new value for each item.
		For Each currentSetting As SettingsProperty In collection
			' For each value requested, create a new SettingsPropertyValue object.
			thisSetting = New SettingsPropertyValue(currentSetting)

			' isDirty is set to false so that this value is not sent back into the SetPropertyValues method
			' when it comes time to save the file.
			thisSetting.IsDirty = False

			' Indicate that this value should be serialized as a string
			thisSetting.SerializedValue = GetValue(currentSetting)

			' If you do anything other than add a string in thisSetting.SerializedValue, you will 
			' probably need to indicate how to Deserialize it.

			'Add this value our PropertyValueCollection
			returnSettings.Add(thisSetting)
		Next

		' once all values have been calculated, return them in the form of a SettingsPropertyValueCollection.
		Return returnSettings
	End Function

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   SINGLE VALUE GETTER METHOD </summary>
	''' <param name="Setting">    The Setting to act upon. </param>
	''' <returns>   The value Setting.</returns>
	''' --------------------------------------------------------------------------------------------------
	Private Function GetValue(ByVal setting As SettingsProperty) As String
		Dim value As String = ""

		' First, we attempt to retrieve the value from the XML file.  If we encounter an error, we
		' return the default value if there is one else we just return an empty string.

		Try
			If IsRoaming(setting) Then
				' A missing node makes SelectSingleNode return Nothing. The NullReferenceException
				' from InnerText lands in the Catch, which returns the default.
				value = SettingsXML.SelectSingleNode(SETTINGSROOT & "/" & setting.Name).InnerText
			Else
				value = SettingsXML.SelectSingleNode(SETTINGSROOT & "/" & My.Computer.Name & "/" & setting.Name).InnerText
			End If
		Catch ex As Exception
			If setting.DefaultValue IsNot Nothing Then
				value = setting.DefaultValue.ToString
			Else
				value = ""
			End If
		End Try

		Return value

	End Function

	''' --------------------------------------------------------------------------------------------------
	''' <summary>   SINGLE VALUE SETTER METHOD </summary>
	''' <param name="settingValue">    The name-value pair to set. </param>
	''' --------------------------------------------------------------------------------------------------
	Private Sub SetValue(ByVal settingValue As SettingsPropertyValue)
		'-----------------------------------------------------------------------------------------------
		'First, we attempt to save the value to the node with the same name as the current computer.
		'-----------------------------------------------------------------------------------------------
		Dim newNode As XmlElement = Nothing
		Dim newMachineNode As XmlElement
		Try
			If IsRoaming(settingValue.Property) Then
				' CType of a missing node gives Nothing rather than an exception, so a missing
				' setting is handled by the Nothing check below.
				newMachineNode = CType(SettingsXML.SelectSingleNode(SETTINGSROOT & "/" & settingValue.Name), XmlElement)
			Else
				newMachineNode = CType(SettingsXML.SelectSingleNode(SETTINGSROOT & "/" & My.Computer.Name & "/" & settingValue.Name), XmlElement)
			End If

		Catch ex As Exception
			'Looks like this node has never been created.
			newMachineNode = Nothing
		End Try

		If newMachineNode IsNot Nothing Then
			' SerializedValue must not be Nothing.
			newMachineNode.InnerText = settingValue.SerializedValue.ToString()
		Else
			If IsRoaming(settingValue.Property) Then
				newMachineNode = SettingsXML.CreateElement(settingValue.Name)
				newMachineNode.InnerText = settingValue.SerializedValue.ToString()
				SettingsXML.SelectSingleNode(SETTINGSROOT).AppendChild(newMachineNode)
			Else
				Try
					' SelectSingleNode returns Nothing when the machine element is absent, so the
					' check after this block is what usually creates it.
					newNode = CType(SettingsXML.SelectSingleNode(SETTINGSROOT & "/" & My.Computer.Name), XmlElement)
				Catch ex As Exception
					newNode = SettingsXML.CreateElement(My.Computer.Name)
					SettingsXML.SelectSingleNode(SETTINGSROOT).AppendChild(newNode)
				End Try
				If newNode Is Nothing Then
					newNode = SettingsXML.CreateElement(My.Computer.Name)
					SettingsXML.SelectSingleNode(SETTINGSROOT).AppendChild(newNode)
				End If

				' Computer and setting names are used as element names and XPath steps, so they
				' must be valid XML names; otherwise CreateElement throws.
				newMachineNode = SettingsXML.CreateElement(settingValue.Name)
				newMachineNode.InnerText = settingValue.SerializedValue.ToString()
				newNode.AppendChild(newMachineNode)

			End If

		End If

	End Sub

	Private Function IsRoaming(ByVal prop As System.Configuration.SettingsProperty) As Boolean
		' Determine if the setting is marked as Roaming
		For Each d As DictionaryEntry In prop.Attributes
			Dim a As System.Attribute = CType(d.Value, System.Attribute)
			' Roaming is the only SettingsManageability value, so the attribute's presence is
			' enough.
			If TypeOf a Is System.Configuration.SettingsManageabilityAttribute Then
				Return True
			End If
		Next
		Return False
	End Function

End Class
