''' <summary>
''' Carries a property's unit type, optional minimum and maximum limits, and a special case number.
''' A limit applies only when its check is not None. Every omitted value defaults to 0.
''' </summary>
Public Class cUnitAttribute
    Inherits Attribute

    Public Sub New(ByVal value As cUnitAttribute)
        ' Copies every field, so the copy can be changed without altering the source. A Nothing
        ' argument throws before any field is set.
        MyClass.New(value.CurrentUnitsType, value.MinimumValueCheck, value.MaximumValueCheck, value.MinimumValue, value.MaximumValue, value.SpecialCase)
    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set all units.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MinimumValueCheck">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValueCheck">If MinimumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MinimumValue">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValue">If MaximumValueCheck is used, MaximumValueCheck should be not of type eCheckMax.None.</param>
    ''' <param name="SpecialCase">SpecialCase of units special unit change.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MinimumValueCheck As eCheckMin, _
                    ByVal MaximumValueCheck As eCheckMax, _
                    ByVal MinimumValue As Double, _
                    ByVal MaximumValue As Double, _
                    ByVal SpecialCase As Integer)

        ' This is the only constructor that assigns fields. Every other constructor forwards here,
        ' passing None for omitted checks and 0 for omitted values and special case.
        m_UnitsType = CurrentUnitsType
        m_MinimumValueCheck = MinimumValueCheck
        m_MinimumValue = MinimumValue
        m_MaximumValueCheck = MaximumValueCheck
        m_MaximumValue = MaximumValue
        m_SpecialCase = SpecialCase

    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set only minimum units.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MinimumValueCheck">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MinimumValue">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MinimumValueCheck As eCheckMin, _
                    ByVal MinimumValue As Double)
        ' Minimum only: the maximum check is None, and the maximum value and special case are 0.
        MyClass.New(CurrentUnitsType, _
                    MinimumValueCheck, _
                    eCheckMax.None, _
                    MinimumValue, _
                    0, _
                    0)
    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set only minimum units and SpecialCases.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MinimumValueCheck">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MinimumValue">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="SpecialCase">SpecialCase of units special unit change.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MinimumValueCheck As eCheckMin, _
                    ByVal MinimumValue As Double, _
                    ByVal SpecialCase As Integer)
        ' Minimum plus special case; the maximum check is None and the maximum value is 0.
        MyClass.New(CurrentUnitsType, _
                    MinimumValueCheck, _
                    eCheckMax.None, _
                    MinimumValue, _
                    0, _
                    SpecialCase)
    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set only maximum units.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MaximumValueCheck">If MaximumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValue">If MaximumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MaximumValueCheck As eCheckMax, _
                    ByVal MaximumValue As Double)

        ' This overload differs from the minimum-only one only by its second argument's type.
        ' Passing an eCheckMax value, not eCheckMin, selects a maximum limit.
        MyClass.New(CurrentUnitsType, _
                    eCheckMin.None, _
                    MaximumValueCheck, _
                    0, _
                    MaximumValue, _
                    0)

    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set only maximum units and SpecialCases.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MaximumValueCheck">If MaximumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValue">If MaximumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="SpecialCase">SpecialCase of units special unit change.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MaximumValueCheck As eCheckMax, _
                    ByVal MaximumValue As Double, _
                    ByVal SpecialCase As Integer)

        ' Maximum plus special case; the minimum check is None and the minimum value is 0.
        MyClass.New(CurrentUnitsType, _
                    eCheckMin.None, _
                    MaximumValueCheck, _
                    0, _
                    MaximumValue, _
                    SpecialCase)

    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set both minimum and maximum values.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="MinimumValueCheck">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValueCheck">If MinimumValue is used, MaximumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MinimumValue">If MinimumValue is used, MinimumValueCheck should be not of type eCheckMin.None.</param>
    ''' <param name="MaximumValue">If MaximumValueCheck is used, MaximumValueCheck should be not of type eCheckMax.None.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal MinimumValueCheck As eCheckMin, _
                    ByVal MaximumValueCheck As eCheckMax, _
                    ByVal MinimumValue As Double, _
                    ByVal MaximumValue As Double)
        ' Both limits; the special case is 0.
        MyClass.New(CurrentUnitsType, _
                    MinimumValueCheck, _
                    MaximumValueCheck, _
                    MinimumValue, _
                    MaximumValue, _
                    0)
    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you set only SpecialCase values for a SpecialCase unit change.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    ''' <param name="SpecialCase">SpecialCase of units special unit change.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType, _
                    ByVal SpecialCase As Integer)
        ' No limits; both checks are None and both values are 0. Only the special case is kept.
        MyClass.New(CurrentUnitsType, _
                    eCheckMin.None, _
                    eCheckMax.None, _
                    0, _
                    0, _
                    SpecialCase)

    End Sub

    ''' <summary>
    ''' Attribute parameters. This constructor lets you just set the units type.
    ''' </summary>
    ''' <param name="CurrentUnitsType">Name of units being used.</param>
    Public Sub New(ByVal CurrentUnitsType As cDisplayUnit.eType)
        ' Unit type only: no limits and special case 0.
        MyClass.New(CurrentUnitsType, _
                    eCheckMin.None, _
                    eCheckMax.None, _
                    0, _
                    0, _
                    0)

    End Sub

    ''' <summary>
    ''' Name of units being used.
    ''' </summary>
    Public Property CurrentUnitsType() As cDisplayUnit.eType
        Get
            ' All properties are settable, so an attribute instance read back through reflection
            ' can be changed by the caller.
            Return m_UnitsType
        End Get
        Set(ByVal Value As cDisplayUnit.eType)
            m_UnitsType = Value
        End Set
    End Property
    Private m_UnitsType As cDisplayUnit.eType

    ''' <summary>
    ''' Tells if and how a check against MiniumValue will work. If MinimumValue is set to eCheckMin.None, then it will be
    ''' assumed that there is no minimum check.
    ''' </summary>
    Public Property MinimumValueCheck() As eCheckMin
        Get
            Return m_MinimumValueCheck
        End Get
        Set(ByVal Value As eCheckMin)
            m_MinimumValueCheck = Value
        End Set
    End Property
    Private m_MinimumValueCheck As eCheckMin

    ''' <summary>
    ''' Property minimum value. Filled only if it is an exclusive minimum.
    ''' </summary>
    Public Property MinimumValue() As Double
        Get
            Return m_MinimumValue
        End Get
        Set(ByVal Value As Double)
            m_MinimumValue = Value
        End Set
    End Property
    Private m_MinimumValue As Double

    ''' <summary>
    ''' Tells if and how a check against MaxiumValue will work. If MaxiumValue is set to eCheckMin.None, then it will be
    ''' assumed that there is no maxiumum check.
    ''' </summary>
    Public Property MaximumValueCheck() As eCheckMax
        Get
            Return m_MaximumValueCheck
        End Get
        Set(ByVal Value As eCheckMax)
            m_MaximumValueCheck = Value
        End Set
    End Property
    Private m_MaximumValueCheck As eCheckMax

    ''' <summary>
    ''' Property maximum value. Filled only if MaximumValueCheck is not None.
    ''' </summary>
    Public Property MaximumValue() As Double
        Get
            Return m_MaximumValue
        End Get
        Set(ByVal Value As Double)
            m_MaximumValue = Value
        End Set
    End Property
    Private m_MaximumValue As Double

    ''' <summary>
    ''' Min and Max values allowed by units. If you don't use min and max values, then this is the only thing
    ''' you can use, and you need to look up the SpecialCase to see what number to put here. 
    ''' Unless you really need to use it, please try not to use the "geom" property for this. In most cases
    ''' you will probably want to use some constant.
    ''' </summary>
    Public Property SpecialCase() As Integer
        Get
            ' Every constructor that omits it stores 0.
            Return m_SpecialCase
        End Get
        Set(ByVal Value As Integer)
            m_SpecialCase = Value
        End Set
    End Property
    Private m_SpecialCase As Integer

#Region " Enums "
    ''' <summary>
    ''' None is the first member and so has value 0. A field that is never assigned therefore means
    ''' no minimum check.
    ''' </summary>
    Public Enum eCheckMin
        None
        CanNotBeLessThan
        CanNotBeLessThanOrEqualTo
    End Enum

    ''' <summary>
    ''' None has value 0, so an unassigned maximum check means no maximum check.
    ''' </summary>
    Public Enum eCheckMax
        None
        CanNotBeGreaterThan
        CanNotBeGreaterThanOrEqualTo
    End Enum
#End Region

End Class
