''' <summary>
''' Represents a slab as a detailed object: it holds slab detailing tolerances, plan-view bounds and
''' slab preferences, and declares overridable hooks for rebar editing, detail regions and
''' reinforcement queries that derived slab types supply. Both constructors take the tolerances from
''' cAppDet.PrefMain.Tol.Slabs, so each new object starts from the application's current slab
''' setting, which DetailingTol can later replace; the caption constructor also sets Caption. Until
''' overridden, members with empty bodies return their type's default value and CurrentDetRegion
''' returns Nothing. PlanViewBounds and DetPref return Protected fields that nothing here assigns,
''' leaving derived types to fill them. Mouse hover is overridden to do nothing.
''' </summary>
Public Class cDetObjectSlab
    Inherits cDetailedObject

    Protected myDetTol As sDetTolSlabs
    Protected myPlanViewBounds As sBounds2D
    Protected myDetPref As sDOPrefSlab

    '=========================================================================
    '==== Constructors
    '=========================================================================

    Public Sub New()
        myDetTol = cAppDet.PrefMain.Tol.Slabs
    End Sub
    Public Sub New(ByVal inCap As String)
        myDetTol = cAppDet.PrefMain.Tol.Slabs
        Caption = inCap
    End Sub

    '=========================================================================
    '==== Overridables
    '=========================================================================

    Public Property DetailingTol As sDetTolSlabs
        Get
            Return myDetTol
        End Get
        Set(value As sDetTolSlabs)
            myDetTol = value
        End Set
    End Property

    Public Property MatProps As sMatPropRC
        Get
            Return myMatProps
        End Get
        Set(value As sMatPropRC)
            myMatProps = value
        End Set
    End Property

    Public Overridable Property SDSlabObject As sSDSlabObject
        Get

        End Get
        Set(value As sSDSlabObject)

        End Set
    End Property

    Public Overridable Function GenerateRebarPlanForEditing() As FunctionResponse
    End Function

    Public Overridable Function UpdateRebarsAfterEditing() As FunctionResponse
    End Function

    Public Overridable Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
    End Function

    Public Overridable ReadOnly Property CurrentDetRegion As cDetRegionSlab
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Function GetDetRegions() As sDetailRegions
    End Function

    Public Overridable Function GetProvidedReinforcement(ByVal inX As Double, ByVal inY As Double) As sSlabProvidedReinf
    End Function

    Public Overridable Function GetDetRegionList(ByVal inZeroBased As Boolean, ByVal inLayer As RebarStripLayerTypes) As sSelectableList
    End Function

    Public Overridable Sub SetDetRegion(ByVal inIndex As Integer)
    End Sub

    Public Overridable Function CheckAndGetDetQuadsOnRight(ByVal inDetQuad As sDetailTrapezoid, ByVal outDetQuad As sDetailTrapezoids) As Boolean
    End Function

    Public Overridable Function CheckAndGetDetQuadsOnLeft(ByVal inDetQuad As sDetailTrapezoid, ByVal outDetQuad As sDetailTrapezoids) As Boolean
    End Function

    Public Overridable Function PlanViewBounds() As sBounds2D
        Return myPlanViewBounds
    End Function

    Public Overridable ReadOnly Property DetPref As sDOPrefSlab
        Get
            Return myDetPref
        End Get
    End Property

    Public Overridable Function SynchronizeWithPrevious(ByVal inObj As cDetObjectSlab) As FunctionResponse
    End Function

    Public Overridable Function GetRebarStripAstPoints(ByVal inStripID As Integer, ByVal inDist() As Double) As sSDAstPointsTB
    End Function

    Public Overridable Function GetRebarStripAstPoints(ByVal inStripID As Integer, ByVal inX() As Double, ByVal inY() As Double) As sSDAstPointsTB
    End Function

    Public Overridable Function GetRebarAstPoints(ByVal inX() As Double, ByVal inY() As Double) As sSDAstPointsTB
    End Function

    Public Overrides Sub OnMouseHover(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

    End Sub

    Public Overridable Sub UpdatedComputedAstProfile()
    End Sub

End Class
