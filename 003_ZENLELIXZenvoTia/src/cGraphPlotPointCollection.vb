#Region "Option, Import ..."

Option Strict On
Option Explicit On
Option Infer Off

#End Region

''' <summary>
''' cGraphPlotPointCollection is a collection of cGraphPlotPoints for a cGraph.
''' </summary>
''' <remarks></remarks>
''' <summary>
''' The points of one plot function, in order. Nothing beyond the version number and the base data
''' is saved.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Class cGraphPlotPointCollection
    Inherits cModelBaseCollection(Of cGraphPlotPoint)

#Region "cGraphPlotPointCollection Fields"

    Private Const s_ClassVersion As Integer = 1

#End Region

#Region "cGraphPlotPointCollection Constructors"

    ''' <summary>
    ''' Constructor for cGraphPlotPointCollection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Constructor for cGraphPlotPointCollection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' The base is always built with False. Initialize runs only when DoInitialize is True.
        MyBase.New(False)

        If DoInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Copy Constructor for cGraphPlotPointCollection
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal value As cGraphPlotPointCollection)
        MyBase.New(False)

        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Clone this cGraphPlotPointCollection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As cModelBase
        Return New cGraphPlotPointCollection(Me)
    End Function

    ''' <summary>
    ''' Initialize from another cGraphPlotPointCollection
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim DoDefault As Boolean = True

        If (value IsNot Nothing) Then
            Dim typedvalue As cGraphPlotPointCollection
            typedvalue = TryCast(value, cGraphPlotPointCollection)
            If (typedvalue IsNot Nothing) Then
                'do not default if all is well
                DoDefault = False
            End If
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

#Region "cGraphPlotPointCollection Properties"

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property Graph() As cGraph
        Get
            ' Hidden from the grid. The owning cGraph is looked up through ContainerOfType on each
            ' call rather than stored, so it is not part of the saved data.
            Return Me.ContainerOfType(Of cGraph)()
        End Get
    End Property

#End Region

#Region "cGraphPlotPointCollection Read\Write"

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
            ' Both newer and older versions throw, so version 1 is the only layout that loads.
            If thisVersion > s_ClassVersion Then
                'this version of cis is trying to read a file from a more future rev
                Throw New cException(cException.eType.UnknownVersion)
            End If

            If thisVersion = s_ClassVersion Then
                ' The items are read by the base right after the version number, matching the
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
