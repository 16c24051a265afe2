Option Compare Text
Imports System.Drawing

''' <summary>
''' A graphic object that carries one 2D entity (sTextBox, sDimLine2D, sCallOut2D, sTextTable ...).
''' The entity structure is held boxed, so edits made through it stay with this object.
''' </summary>
Public Class cGraphicEntity
    Inherits cGraphicObject

    ''' <summary>
    ''' When this is Nothing, the overridden properties read and write the base class's own fields.
    ''' Otherwise they forward to the entity, so a value set before an entity is assigned is not
    ''' carried over to it.
    ''' </summary>
    Protected myEnt As iGraphicEntity2D
    ''' <summary>
    ''' Stays 1 unless it is set or read back from XML.
    ''' </summary>
    Protected myScaleFactor As Double = 1

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal inEnt As iGraphicEntity2D)
        MyBase.New()
        myEnt = inEnt
    End Sub

    Public Property Entity As iGraphicEntity2D
        Get
            Return myEnt
        End Get
        Set(value As iGraphicEntity2D)
            myEnt = value
        End Set
    End Property
    ''' <summary>
    ''' The drawing scale the entity was made at (model units per drawing unit).
    ''' </summary>
    Public Overridable Property ScaleFactor As Double
        Get
            Return myScaleFactor
        End Get
        Set(value As Double)
            myScaleFactor = value
        End Set
    End Property

    Public Overrides Property DisplayTag As String
        Get
            If myEnt Is Nothing Then Return myDispTag
            Return myEnt.DisplayTag
        End Get
        Set(value As String)
            ' Without an entity the value goes to the local field; with one, only the entity keeps
            ' it.
            If myEnt Is Nothing Then myDispTag = value Else myEnt.DisplayTag = value
        End Set
    End Property
    Public Overrides Property DrawProperties As sDrawProperties
        Get
            If myEnt Is Nothing Then Return myDrawProps
            Return myEnt.DrawProperties
        End Get
        Set(value As sDrawProperties)
            If myEnt Is Nothing Then myDrawProps = value Else myEnt.DrawProperties = value
        End Set
    End Property
    Public Overrides Property TextProperties As sTextProperties
        Get
            If myEnt Is Nothing Then Return myTextProps
            Return myEnt.TextProperties
        End Get
        Set(value As sTextProperties)
            If myEnt Is Nothing Then myTextProps = value Else myEnt.TextProperties = value
        End Set
    End Property
    Public Function GetArrowStart() As sArrowHead
        ' With no entity, both arrow getters report a head of type None, and the setters below do
        ' nothing.
        If myEnt Is Nothing Then Return New sArrowHead(ArrowHeadTypes.None)
        Return myEnt.ArrowStart
    End Function
    Public Function GetArrowEnd() As sArrowHead
        If myEnt Is Nothing Then Return New sArrowHead(ArrowHeadTypes.None)
        Return myEnt.ArrowEnd
    End Function
    Public Sub SetArrowStart(ByVal inArrow As sArrowHead)
        If myEnt IsNot Nothing Then myEnt.ArrowStart = inArrow
    End Sub
    Public Sub SetArrowEnd(ByVal inArrow As sArrowHead)
        If myEnt IsNot Nothing Then myEnt.ArrowEnd = inArrow
    End Sub

    Public Overrides Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        ' A dead object, or one without an entity, draws nothing and returns False.
        If Not Alive Or myEnt Is Nothing Then Return False
        Return myEnt.Draw2D(inPaper, inViewer)
    End Function
    Public Overrides Function GetBounds() As sBounds2D
        ' The box starts as sBounds2D(0) and the entity's UpdateBounds widens it. With no entity,
        ' that starting box is returned unchanged.
        If myEnt Is Nothing Then Return New sBounds2D(0)
        Dim B As New sBounds2D(0)
        myEnt.UpdateBounds(B)
        Return B
    End Function
    Public Overrides Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        If myEnt IsNot Nothing Then myEnt.Move(inDx, inDy)
    End Sub
    Public Overrides Sub Rotate(ByVal inAngle As Double)
        If myEnt IsNot Nothing Then myEnt.Rotate(inAngle)
    End Sub
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double, ByVal inTol As Double) As Boolean
        ' The base class is tested first. The entity's own test gets no tolerance, and any
        ' exception it throws counts as a miss.
        If MyBase.SelectAtPoint(inX, inY, inTol) Then Return True
        Try
            Return myEnt IsNot Nothing AndAlso myEnt.SelectAtPoint(inX, inY)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Called by the viewer while an object is drawn point by point; entities that are shaped by
    ''' the clicked points take them here.
    ''' </summary>
    Public Overridable Sub SetDrawPath(ByVal inPath As sPath2D)
    End Sub

    Public Overridable Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        ' Dead or empty objects write nothing but still report OK, so an export loop goes on.
        If Not Alive Or myEnt Is Nothing Then Return FunctionResponse.OK
        Return myEnt.WriteToGraphicFile(inGRF)
    End Function
    ''' <summary>
    ''' Written as a node named after the class (e.g. GrEntDimLine) holding the entity's own XML,
    ''' so cGraphicEntities.ReadFromXML can make the same class again.
    ''' </summary>
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        ' The node name is the class name, which cGraphicEntities.ReadFromXML turns back into a
        ' type.
        inFile.WriteNodeStart(ClassName, inTabs)
        ' Tag is written only when it is set, and ScaleFactor is always written.
        If Tag IsNot Nothing Then inFile.WriteValueLine("Tag", CStr(Tag), inTabs + 1)
        inFile.WriteValueLine("ScaleFactor", cApp.DblToStr(myScaleFactor), inTabs + 1)
        If myEnt IsNot Nothing Then myEnt.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(ClassName, inTabs)
        Return True
    End Function
    ''' <summary>
    ''' Nothing here creates the entity, so it must already be set, for example by a subclass
    ''' constructor; otherwise the entity's lines are skipped.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Tag"
                    Tag = inFile.ValString
                Case "ScaleFactor"
                    myScaleFactor = inFile.ValDouble
                ' Reading stops at the caller's end tag or at this class's own closing tag,
                ' whichever comes first.
                Case inEndTag, "/" & ClassName
                    Exit Do
                Case Else
                    ' Each other opening tag is passed to the entity with its matching end tag, so
                    ' the entity reads that whole child node.
                    If myEnt IsNot Nothing AndAlso Not inFile.TagText.StartsWith("/") Then
                        myEnt.ReadFromXML(inFile, inFile.TagTextEnd)
                    End If
            End Select
        Loop
        Return True
    End Function
    ''' <summary>
    ''' The entity structure is copied through its own Duplicate where it has one, so moving the
    ''' clone leaves the original in place.
    ''' </summary>
    Public Overrides Function Clone() As cBaseObject
        ' MemberwiseClone copies every field shallowly, including the myEnt reference, which is
        ' replaced on the next line.
        Dim C As cGraphicEntity = CType(Me.MemberwiseClone, cGraphicEntity)
        C.myEnt = CopyEntity(myEnt)
        Return C
    End Function
    Protected Shared Function CopyEntity(ByVal inEnt As iGraphicEntity2D) As iGraphicEntity2D
        If inEnt Is Nothing Then Return Nothing
        ' Reflection looks for a public parameterless method named Duplicate on the entity's
        ' runtime type.
        Dim M As Reflection.MethodInfo = inEnt.GetType.GetMethod("Duplicate", Type.EmptyTypes)
        ' It is used only if its return type can be held as an iGraphicEntity2D.
        If M IsNot Nothing AndAlso GetType(iGraphicEntity2D).IsAssignableFrom(M.ReturnType) Then
            Return CType(M.Invoke(inEnt, Nothing), iGraphicEntity2D)
        End If
        ' GetObjectValue returns a fresh boxed copy when the entity is a value type, but the same
        ' reference when it is a class, so a class entity without Duplicate stays shared with the
        ' clone.
        Return CType(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(inEnt), iGraphicEntity2D)
    End Function
End Class
