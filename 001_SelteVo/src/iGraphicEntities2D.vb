' Declares the contracts for two-dimensional drawing entities: iGraphicEntity2D for a single
' entity and iGraphicEntities2D for an indexed collection of them. Both share the same move,
' scale, rotate, flip, clip, bounds, GDI+ drawing, XML and graphic-file operations. The
' collection's flips take an extra flag for flipping as a group, and the collection adds Count,
' Item, SetItem, index-based property setters and RemoveDuplicates. The single entity adds point
' and rectangle hit-testing, GetBounds and an entity-type name.
Option Strict Off
Option Explicit On

Imports System.Drawing

Public Interface iGraphicEntities2D
    Sub Move(ByVal inDx As Double, ByVal inDy As Double)
    Sub Scale(ByVal inDx As Double, ByVal inDy As Double)
    Sub Rotate(ByVal inAngle As Double)
    ''' <summary>
    ''' This Rotate overload differs from the angle version only by taking two Doubles, so a call
    ''' with a single argument always binds to the angle version.
    ''' </summary>
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double)
    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean)
    Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean)
    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes)
    ''' <summary>
    ''' The bounds are passed ByRef, so an implementation may change the caller's variable rather
    ''' than return a new value.
    ''' </summary>
    Sub UpdateBounds(ByRef inBound As sBounds2D)
    Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties)
    Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties)
    Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead)
    Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean)
    Sub AssignDispTag(ByVal inTag As String)
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double)
    Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D)
    Function Count() As Integer
    Function Item(ByVal Index As Integer) As iGraphicEntity2D
    Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
    Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse
    ''' <summary>
    ''' RemoveDuplicates and both graphic-file methods report through FunctionResponse, whose
    ''' default is None. The XML pair and Draw2D return Boolean instead.
    ''' </summary>
    Function RemoveDuplicates() As FunctionResponse
End Interface

''' <summary>
''' Inheriting IComparable obliges each entity to supply CompareTo(Object), which lets lists of
''' entities be sorted with the default comparer.
''' </summary>
Public Interface iGraphicEntity2D
    Inherits IComparable

    Property DisplayTag() As String
    Property DrawProperties() As sDrawProperties
    Property TextProperties() As sTextProperties
    Property ArrowStart() As sArrowHead
    Property ArrowEnd() As sArrowHead
    Property IsAlive() As Boolean
    Sub Move(ByVal inDx As Double, ByVal inDy As Double)
    Sub Scale(ByVal inDx As Double, ByVal inDy As Double)
    Sub Rotate(ByVal inAngle As Double)
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double)
    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes)
    Sub FlipAboutLine(ByVal inLine As sLine2D)
    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes)
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double)
    Sub UpdateBounds(ByRef inBound As sBounds2D)
    Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean)
    Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
    Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Function GetBounds() As sBounds2D
    Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
    Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean
    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse
    Function EntityType() As String
End Interface

''' <summary>
''' None = 0 is the value of a FlipAxisTypes that is never assigned.
''' </summary>
Public Enum FlipAxisTypes
    None
    GlobalX
    GlobalY
    LocalX
    LocalY
End Enum

Public Enum StatusLevelTypes
    None
    Comment
    Ready
    NotOK
    Fatal
    Wait
    Warning
End Enum
