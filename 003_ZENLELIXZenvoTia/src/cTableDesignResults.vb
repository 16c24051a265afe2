Option Explicit On
Option Strict On

Imports ZENLELIX.Units
Imports System.ComponentModel

#Region " class cTableDesignReports "
''' <summary>
''' Abstract base for design-results tables. It has no fields of its own but still writes its own
''' version and start/end markers, so derived data is nested inside a block for this class.
''' </summary>
<DisplayName("DesignResults")> _
Public MustInherit Class cTableDesignResults : Inherits cTable
  'local constants used when reading and writing the file
  Private Const s_ClassVersion As Integer = 1       'version of this class structure

#Region " class variables "
  'local to this class only
#End Region

#Region " constructors "
  ''' <summary>
  ''' New() sets the data object and whether or not the data object is filled by this class's table.
  ''' </summary>
  ''' <param name="dataObjectPropertyName">The cModelDataForTablesSaveRegister property name where a reference to the data object can be found. 
  ''' This is here because some data objects cannot be created automatically (e.g., they have to be passed into this constructor).</param>
  ''' <param name="tableFillsDataObject">True if the table, after writing to its original data object, fills the new data object.</param>
  Public Sub New(ByVal dataObjectPropertyName As String, ByVal tableFillsDataObject As Boolean)
    Me.New(dataObjectPropertyName, tableFillsDataObject, True)
  End Sub

  ''' <summary>
  ''' New() sets the data object and whether or not the data object is filled by this class's table.
  ''' </summary>
  ''' <param name="dataObjectPropertyName">The cModelDataForTablesSaveRegister property name where a reference to the data object can be found. 
  ''' This is here because some data objects cannot be created automatically (e.g., they have to be passed into this constructor).</param>
  ''' <param name="tableFillsDataObject">True if the table, after writing to its original data object, fills the new data object.</param>
  ''' <param name="DoInitialize">Value indicating if the variables in this class are to be initialized.</param>
  Public Sub New(ByVal dataObjectPropertyName As String, ByVal tableFillsDataObject As Boolean, ByVal DoInitialize As Boolean)
    ' The base is told not to initialize, so Initialize runs once, here, and only when
    ' DoInitialize is True.
    MyBase.New(dataObjectPropertyName, tableFillsDataObject, False) 'don't initialize; we do it below

    'finish the initialization
    If DoInitialize Then Initialize()
  End Sub

  ''' <summary>
  ''' Copy the values from one cTableDesignResults to this one.
  ''' </summary>
  ''' <param name="Value">The value whose values are gotten and used in this class.</param>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    'first recurse down to base class
    MyBase.InitializeMeFrom(value)

    'now copy values from passed in class
    Dim doInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim tdr = TryCast(value, cTableDesignResults)
      If tdr IsNot Nothing Then
        ' A cTableDesignResults source has nothing to copy, but the flag is kept so defaults are
        ' applied only for other sources.
        doInitialize = False

        'no variables to copy here
      End If
    End If

    'now set this class's variables
    If doInitialize Then
      'initialize variables for this class
    End If
  End Sub

  ''' <summary>
  ''' Set the Parent reference for all References contained in this class.
  ''' </summary>
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()

  End Sub

  ''' <summary>
  ''' Make sure all static required objects in this class's collections are filled.
  ''' </summary>
  ''' <remarks>This function must be kept consistent with InitializeMeFrom().</remarks>
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()

  End Sub
#End Region

#Region " reading/writing "
  ''' <summary>
  ''' Reads variables of this object from the stream.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

    'read in values that were written by WriteSelf()
    Dim ClassVersion As Integer
    With stream
      .ReadStart() 'checks name of class

      'check file version of this class
      .Read("s_ClassVersion", ClassVersion)
      ' Newer versions are rejected, and only version 1 is read, which holds just the base class
      ' data.
      If (ClassVersion > s_ClassVersion) Then
        Throw (New cException(cException.eType.UnknownVersion))
      ElseIf (ClassVersion = 1) Then
        'base class information
        MyBase.ReadSelf(stream)
      Else
        'code to read all previous versions goes here
        Throw (New cException(cException.eType.UnknownVersion))
      End If

      .ReadEnd() 'checks name of class
    End With
  End Sub

  ''' <summary>
  ''' Writes variables of this object to the stream.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

    'class description
    With stream
      ' For this abstract class the runtime type is always a derived class, so that is the name
      ' written and checked on read.
      .WriteStart(Me.GetType().ToString()) 'start of this class

      'file version (class version)
      .Write("s_ClassVersion", s_ClassVersion)
      'base class information
      MyBase.WriteSelf(stream)
      'write the rest of this class, in same order as ReadSelf()

      .WriteEnd() 'end of this class
    End With
  End Sub
#End Region

End Class 'end public MustInherit Class cTableDesignResults : Inherits cTable
#End Region
