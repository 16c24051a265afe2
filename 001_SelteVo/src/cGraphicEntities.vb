Option Compare Text

''' <summary>
''' Ordered list of graphic entities, 0-based.
''' </summary>
Public Class cGraphicEntities
    Inherits cBaseCollection
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The key is not used: the object is appended at the end of List, so its index is the old
    ''' Count, and the same object may be added more than once.
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cGraphicEntity, Optional ByVal inKey As String = "") As cGraphicEntity
        List.Add(inObj)
        Return inObj
    End Function
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cGraphicEntity
        Get
            ' An index outside 0 to Count - 1 makes List.Item throw instead of returning Nothing.
            Return List.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Reads the class nodes written by cGraphicEntity.WriteToXML up to inEndTag; each node name
    ''' (e.g. GrEntTextInRect) names the class to make.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Dim T As String = inFile.TagText
            ' With Option Compare Text these tests ignore case; either the caller's end tag or
            ' "/GREntities" ends the list.
            If T = inEndTag Or T = "/GREntities" Then Exit Do
            ' Blank lines and the closing tags of nodes already read are skipped.
            If T = "" Or T.StartsWith("/") Then Continue Do
            ' The tag becomes a type name, for example GrEntDimLine gives SelteVo.cGrEntDimLine.
            ' The lookup ignores case, and an unknown name gives Nothing, so that node's lines are
            ' read as unknown tags.
            Dim Ty As Type = Me.GetType.Assembly.GetType("SelteVo.c" & T, False, True)
            If Ty IsNot Nothing AndAlso GetType(cGraphicEntity).IsAssignableFrom(Ty) Then
                ' The matched class needs a public parameterless constructor.
                Dim E As cGraphicEntity = CType(Activator.CreateInstance(Ty), cGraphicEntity)
                E.ReadFromXML(inFile, inFile.TagTextEnd)
                List.Add(E)
            End If
        Loop
        Return True
    End Function
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        For I As Integer = 0 To Count - 1
            ' Dead entities are not written, so they are gone after a save and reload.
            If Item(I).Alive Then Item(I).WriteToXML(inFile, inTabs)
        Next
        Return True
    End Function
End Class
