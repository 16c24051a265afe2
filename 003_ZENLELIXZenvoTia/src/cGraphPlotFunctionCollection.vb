#Region "Option, Import ..."

Option Strict On
Option Explicit On
Option Infer Off

#End Region

''' <summary>
''' cGraphPlotFunctionCollection is a collection of cGraphPlotFunctions
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Collection of plot functions. It has no fields of its own, so its saved data is only the version
''' number plus what the base writes.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Class cGraphPlotFunctionCollection
    Inherits cModelNamedCollection(Of cGraphPlotFunction)

#Region "cGraphPlotFunctionCollection Fields"

    ''' <summary>
    ''' ReadSelf accepts only this number. Newer and older values both throw.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' Both flags are passed to the base in every constructor, so copies keep the same deletion
    ''' settings.
    ''' </summary>
    Private Const s_OKToDeleteLastItem As Boolean = True
    Private Const s_OKToDeleteWithCommonTos As Boolean = True

#End Region

#Region "cGraphPlotFunctionCollection Constructors"

    ''' <summary>
    ''' Constructor for cGraphPlotFunctionCollection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Constructor for cGraphPlotFunctionCollection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)

        ' The base is always built with False. Initialize runs only when DoInitialize is True.
        MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Copy Constructor for cGraphPlotFunctionCollection
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal value As cGraphPlotFunctionCollection)
        MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)

        ' The copy is made before SetContainers and CommonToUpdate run. A Nothing argument, or
        ' another type, gives the default root name.
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Clone this cGraphPlotFunctionCollection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As cModelBase
        Return New cGraphPlotFunctionCollection(Me)
    End Function

    ''' <summary>
    ''' Initialize from another cGraphPlotFunctionCollection
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim DoDefault As Boolean = True

        If (value IsNot Nothing) Then
            Dim typedvalue As cGraphPlotFunctionCollection = TryCast(value, cGraphPlotFunctionCollection)
            If (typedvalue IsNot Nothing) Then
                'do not default if all is well
                DoDefault = False
            End If
        End If

        If DoDefault Then
            ' Set only on the default path. When copying from another collection, this method
            ' leaves the root name to MyBase.InitializeMeFrom.
            m_RootName = "PlotFunc"
        End If
    End Sub

    ''' <summary>
    ''' Set the container for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub

    ''' <summary>
    ''' Fill the required item collections for Me
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

#End Region

#Region "cGraphPlotFunctionCollection Properties"

#End Region

#Region "cGraphPlotFunctionCollection Read\Write"

    ''' <summary>
    ''' Reads the data for a cModelBase from a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim thisVersion As Integer

        With stream
            .ReadStart()
            .Read("s_ClassVersion", thisVersion)
            If thisVersion > s_ClassVersion Then
                'this version of cis is trying to read a file from a more future rev
                Throw New cException(cException.eType.UnknownVersion)
            End If

            If thisVersion = s_ClassVersion Then
                ' All item data is read by the base right after the version number, matching the
                ' order in WriteSelf.
                MyBase.ReadSelf(stream)
            ElseIf thisVersion < s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the data for a cModelBase to a IStream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        Else

            With stream
                .WriteStart(Me.GetType.ToString)
                .Write("s_ClassVersion", s_ClassVersion)
                Call MyBase.WriteSelf(stream)
                .WriteEnd()
            End With
        End If
    End Sub

#End Region

End Class
