Imports System
Imports System.IO
Imports ZENLELIX.MVVM

''' <summary>
''' A collection of several cUserTableItem items
''' </summary>
Public Class cUserTableDataCollection
    Inherits cModelBaseCollection(Of cUserTableItemCollection)

#Region " Class Version "

''' <summary>
''' Written by WriteSelf and checked by ReadSelf. A stream carrying a higher version is
''' rejected, so raise this only together with a read branch for the new layout.
''' </summary>
Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>
    '''  This is the object composition public constructor
    '''  <para>
    '''  No other default constructors are avaiable
    '''  </para>
    ''' </remarks>
    Public Sub New()

        ' This overload always initializes; callers that must defer initialization use the
        ' Boolean overload.
        Me.New(True)

    End Sub

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="DoInitialize">
    ''' Performs object initialization after construction
    ''' </param>
    ''' <remarks>
    '''  This is an equivalent to the object inheritance constructor
    ''' </remarks>
    Public Sub New(ByVal DoInitialize As Boolean)

        ' The base is built uninitialized so that Initialize runs once, from here, after this
        ' class is set up. With DoInitialize False the caller must initialize.
        MyBase.New(False)

        If DoInitialize Then Initialize()

    End Sub

    ''' <summary>
    ''' Copy Constructor: Creates a new instance of this class
    ''' </summary>
    ''' <param name="value">The object to copy from</param>
    ''' <remarks>
    ''' Class are copied using a deep copy constructor implementation
    ''' </remarks>
    Public Sub New(ByVal value As cUserTableDataCollection)

        MyBase.New(False)

        ' Copy steps run in this order: copy values, relink containers, then CommonToUpdate,
        ' so each step sees the state the previous one built.
        InitializeMeFrom(value)

        SetContainers()

        CommonToUpdate()

    End Sub

    ''' <summary>
    ''' Creates a copy of this object
    ''' </summary>
    ''' <returns> This function always returns a copy of the object </returns>
    ''' <remarks>
    ''' Clone provides a base implementation for cloning without specifing type
    '''   all inherited classes must override this function as such:
    '''  <para>
    '''  Public Overrides Function Clone() as cModelBase
    '''
    '''  </para>
    ''' </remarks>
    Public Overrides Function Clone() As cModelBase

        Return New cUserTableDataCollection(Me)

    End Function

    ''' <summary>
    ''' Initialize this object (class) from a general object
    ''' </summary>
    ''' <param name="value">The object to copy values from</param>
    ''' <remarks>
    '''  This is the primary deep copy workhorse for the class
    ''' </remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)

        ' This class declares no fields of its own, so all copied state comes from the base
        ' call.
        MyBase.InitializeMeFrom(value)

        'get a local reference to myType 
        Dim lMe As cUserTableDataCollection = TryCast(value, cUserTableDataCollection)
        Dim DoInit As Boolean = True

        If (value IsNot Nothing) Then
            lMe = TryCast(value, cUserTableDataCollection)
            If lMe IsNot Nothing Then DoInit = False
        End If

    End Sub

    ''' <summary>
    ''' Set links to class containers
    ''' </summary>
    ''' <remarks>
    '''  Should call the base method last as most classes that construct class 
    '''  containers need linkages to other containers.
    ''' </remarks>
    Protected Overrides Sub SetContainers()

        MyBase.SetContainers()

    End Sub

    ''' <summary>
    ''' Fills data items with required information
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()

        MyBase.FillRequiredItems()

    End Sub


#End Region

#Region " Binary IO "

    ''' <summary>
    ''' Read this object from the specified binary stream
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

        ' Ensure that the passed UIStream object is valid
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

        ' Begin reading this instance from UIStream
        With stream

            ' Begin reading this instance
            .ReadStart()

            ' Read the version # for this object
            Dim objectVersion As Integer

            ' Read the version # for this object
            .Read("s_ClassVersion", objectVersion)

            ' We can only read this version so fail if this is a later version
            If (objectVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)

            ' Read the object data if this is version 1
            If (objectVersion = 1) Then

                ' Read the base class first
                MyBase.ReadSelf(stream)

            Else

                ' Fail due to invalid version
                Throw New cException(cException.eType.UnknownVersion)

            End If

            ' Done reading
            .ReadEnd()

        End With

    End Sub

    ''' <summary>
    ''' Write this object to the specified binary stream
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

        ' Ensure that the passed UIStream object is valid
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

        ' Write this instance to UIStream
        With stream

            ' Begin writing this instance
            .WriteStart(Me.GetType.ToString)

            ' Write the version # for this object
            .Write("s_ClassVersion", s_ClassVersion)

            ' Write the base class first
            MyBase.WriteSelf(stream)

            ' Done writing
            .WriteEnd()

        End With

    End Sub


#End Region


End Class
