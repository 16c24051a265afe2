' Named collection of object models with versioned persistence. Construction either initializes a
' fresh collection, defers initialization, or copies another collection and then re-links its
' containers and common-to registrations. Add files every item under the collection's root name.
' Serialization wraps the base collection's data in a start/end block headed by a class version,
' so ReadSelf must mirror WriteSelf exactly.
Option Explicit On
Option Strict On

Public Class cObjectModelCollection
	Inherits cModelNamedCollection(Of cObjectModel)


#Region "Constructors"

#Region "Common Code"
	Public Sub New()
		Me.New(True)
	End Sub

	Public Sub New(ByVal DoInitialize As Boolean)
		MyBase.New(False, True, False)
		If DoInitialize Then
			Initialize()
		End If
	End Sub

	Public Sub New(ByVal value As cObjectModelCollection)
		MyBase.New(False, True, False)
		' Order matters here: the data is copied first, then containers are set, and then the
		' common-to links are rebuilt for the copy.
		InitializeMeFrom(value)
		Me.SetContainers()
		Me.CommonToUpdate()
	End Sub

	Public Overrides Function Clone() As cModelBase
		Return New cObjectModelCollection(Me)
	End Function

	Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)


		MyBase.InitializeMeFrom(value)

		Dim InitializeMe As Boolean = True
		If value IsNot Nothing Then
			Dim val As cObjectModelCollection = TryCast(value, cObjectModelCollection)
			If val IsNot Nothing Then
				InitializeMe = False
			End If
		End If

		' The root name is set only for a fresh initialization, a Nothing source or a source of
		' another type. A copy from another cObjectModelCollection keeps whatever m_RootName the
		' base copy left.
		If InitializeMe Then
			Me.m_RootName = "ObjectModel"
		End If

	End Sub

	Protected Overloads Overrides Sub SetContainers()
		MyBase.SetContainers()
	End Sub

	Protected Overloads Overrides Sub FillRequiredItems()
		MyBase.FillRequiredItems()
	End Sub

	''' <summary>
	''' Overriding the one-argument Add means every caller files the model under RootName, without
	''' choosing the root or the flag.
	''' </summary>
	Public Overloads Overrides Function Add(ByVal value As cObjectModel) As Integer
		Return MyBase.Add(value, Me.RootName, False)
	End Function


#End Region

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#Region "Checking"


#End Region

#Region "Modifying"

#End Region

#Region "Serialization"

	Private Const s_ClassVersion As Integer = 1
	Private Const s_OKToDeleteLastItem As Boolean = True
	Private Const s_OKToDeleteWithCommonTos As Boolean = False

	Protected Overrides Sub ReadSelf(stream As IStreamRead)

		If (stream Is Nothing) Then
			Throw New cException(cException.eType.NullPointer)
		End If

		Dim storedVersion As Integer
		With stream
			.ReadStart()
			.Read("s_ClassVersion", storedVersion)

			' A stored version above 1 throws UnknownVersion. So does 0 or a negative value, which
			' falls to the Else branch. Only version 1 reads the base payload.
			If (storedVersion > s_ClassVersion) Then
				Throw New cException(cException.eType.UnknownVersion)
			ElseIf storedVersion = 1 Then

				MyBase.ReadSelf(stream)
			Else
				Throw New cException(cException.eType.UnknownVersion)
			End If

			.ReadEnd()

		End With
	End Sub

	Protected Overrides Sub WriteSelf(stream As IStreamWrite)

		If (stream Is Nothing) Then
			Throw New cException(cException.eType.NullPointer)
		End If

		With stream
			' The write order is start block, version, base data, then end block, and it must
			' match ReadSelf step for step.
			.WriteStart(Me.GetType().ToString())
			.Write("s_ClassVersion", s_ClassVersion)

			MyBase.WriteSelf(stream)

			.WriteEnd()

		End With
	End Sub


#End Region


#End Region

End Class
