''' <summary>
''' Defines the drawing views for the frame sub-model. DefineDefaultViews adds a single framing
''' layout view only when MyObjs holds at least one object. It then hands the view collection to
''' this sub-model and sets the defined flag even if no view was added. GenerateNewView routes the
''' framing type to GenerateFramingView and returns NotOK for every other view type.
''' </summary>
Public Class cDetSubModelFrames
    Inherits cDetailedSubModel

    Public Sub New()
        MyBase.New()
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.Frame.ToString
    End Sub

    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

    Public Overrides Sub DefineDefaultViews()
        If MyObjs.Count > 0 Then
            Dim ScFraming As Double = cAppDet.PrefMain.Memb.FrameHRS.DefScales.ScaleFraming
            Dim ScX As Double = ScFraming
            Dim ScY As Double = ScFraming

            'Create Views
            Dim BView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), _
                                    "Frame Layout -  Base", MemberDetViewTypes.Framing, ScFraming, ScFraming, Me)
            BView.DetModelType = Me.ModelType
            Call myBaseViews.Add(BView)

        End If

        Me.myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim RetFR As FunctionResponse

        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                RetFR = GenerateFramingView(inView)
            Case Else
                RetFR = FunctionResponse.NotOK
        End Select

        Return RetFR

    End Function

    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse


    End Function

End Class
