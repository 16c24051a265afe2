Option Explicit On
Option Strict On

''' <summary> Collection or annotation objects used to place user provided text, lines, and other supported objects onto the graph </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class cGraphAnnotationCollection
    Inherits cModelNamedCollection(Of cGraphAnnotation)
    ''' <summary>
    ''' Written ahead of the base data. ReadSelf refuses any stream whose version is higher than
    ''' this.
    ''' </summary>
    Const s_ClassVersion As Int32 = 1
    Const s_OKToDeleteLastItem = True
    Const s_OKToDeleteWithCommonTos = True

    'constructors
    Public Sub New()
        Me.New(True)
    End Sub
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)
        If DoInitialize Then Initialize()
    End Sub
    Public Sub New(ByVal value As cGraphAnnotationCollection)
        MyBase.New(False, s_OKToDeleteLastItem, s_OKToDeleteWithCommonTos)
        InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
    Public Overrides Function Clone() As cModelBase
        Return New cGraphAnnotationCollection(Me)
    End Function

    ''' <summary> only to be used by the public New sub and by cloneing </summary>
    ''' <param name="value">value to Clone and use to intitialize Me</param>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        ' Only a non-Nothing cGraphAnnotationCollection counts as a copy source. For Nothing
        ' or any other type, the root name falls back to "Annot".
        Dim DoInitialize As Boolean = True
        If (value IsNot Nothing) Then
            Dim mc As cGraphAnnotationCollection = TryCast(value, cGraphAnnotationCollection)
            If (mc Is Nothing) = False Then
                DoInitialize = False
            End If
        End If
        If (DoInitialize) Then
            'set up private fields
            m_RootName = "Annot"
        End If
    End Sub
    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub

    ''' <summary>
    ''' Reads the object's property values using the specified stream.
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        Dim nClassVersion As Int32

        With stream
            .ReadStart()
            .Read("s_ClassVersion", nClassVersion)

            ' A newer version is rejected before any base data is read. Versions below 1 reach
            ' the Else branch and are rejected as well.
            If nClassVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)

            If nClassVersion = 1 Then
                MyBase.ReadSelf(stream)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Writes the object's property values to a stream
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream
            ' The order must match ReadSelf: type name, then version, then base data.
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .WriteEnd()
        End With
    End Sub
    Public Overrides Function Add(ByVal value As cGraphAnnotation) As Integer
        Dim i As Integer
        Dim xx As String = ""
        Dim yy As String = ""

        i = MyBase.Add(value)

        'set up the annotation for success
        Dim myGraph As cGraph = ContainerOfType(Of cGraph)()
        Dim x As Double
        Dim xmove As Int32
        Dim y As Double
        Dim ymove As Int32

        With Me.Item(i)
            ' Each added annotation gets its text from its index. For example, index 3 gives
            ' "Annotation3".
            .Text = "Annotation" & CStr(i)

            ' Outside a cGraph only the text is set, and the anchor and leader coordinates
            ' keep their defaults.
            If (Not (myGraph Is Nothing)) Then

                'use the free end to shift the annotation off to the side a little and match slct graph
                xmove = myGraph.SavedPlotRectangle.X + CInt(myGraph.SavedPlotRectangle.Width / 2)
                ymove = myGraph.SavedPlotRectangle.Y + CInt(myGraph.SavedPlotRectangle.Height / 2)

                ' Converts the pixel point to plot coordinates in x and y. The string results
                ' are not used here.
                myGraph.GetMouseCoordinates(xmove, ymove, x, y, xx, yy, False)
                .TextAnchorHorizontalCoordinate = x
                .TextAnchorVerticalCoordinate = y

                ' The free end goes 30 pixels toward smaller X and 20 toward larger Y. It is
                ' clamped to the rectangle's X edge and its Y + Height edge, the only edges
                ' these moves can cross. A centre of (300, 200) in a rectangle at Y 50 with
                ' Height 300 gives (270, 220).
                xmove = xmove - 30
                If (xmove < myGraph.SavedPlotRectangle.X) Then xmove = myGraph.SavedPlotRectangle.X
                ymove = ymove + 20
                If (ymove > (myGraph.SavedPlotRectangle.Y + myGraph.SavedPlotRectangle.Height)) Then ymove = myGraph.SavedPlotRectangle.Y + myGraph.SavedPlotRectangle.Height
                myGraph.GetMouseCoordinates(xmove, ymove, x, y, xx, yy, False)
                .AttachLineFreeEndHorizontalCoordinate = x
                .AttachLineFreeEndVerticalCoordinate = y

            End If

        End With

        Return i
    End Function
End Class
