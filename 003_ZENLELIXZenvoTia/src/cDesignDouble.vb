' Holds a Double design property in three nullable slots: user-specified, original model value and
' program-determined fallback. Each slot is reachable typed and as Object through the overridden
' IDesignValue_ members of cDesignValue. The Object setters map Nothing to an unset slot and
' convert everything else with CDbl. The copy constructor performs the base copy before copying
' the three slots.
#Region "Imports directives"
Imports System

#End Region

Public Class cDesignDouble
    Inherits cDesignValue

#Region " Constructors & Destructor "
    ''' <summary>
    ''' CTOR
    ''' </summary>
    Public Sub New()
        'Intentionally left empty
    End Sub

    ''' <summary>
    ''' Copy CTOR
    ''' </summary>
    ''' <param name="value">The value to be copied.</param>
    Public Sub New(ByVal value As cDesignDouble)
        ' value must not be Nothing, because its members are read right after the base copy.
        MyBase.New(value)
        SpecifiedValue = value.SpecifiedValue
        OriginalValue = value.OriginalValue
        ProgramDeterminedValue = value.ProgramDeterminedValue
    End Sub

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Nothing in a slot means unset, which differs from a stored 0.0.
    ''' </summary>
    Private _SpecifiedValue As Double?
    Private _OriginalValue As Double?
    Private _ProgramDeterminedValue As Double?
#End Region

#Region " Properties "
    ''' <summary>
    ''' Value specified by the user.
    ''' </summary>
    Public Property SpecifiedValue() As Double?
        Get
            Return _SpecifiedValue
        End Get
        Set(ByVal value As Double?)
            _SpecifiedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Current value of the property for the model.
    ''' </summary>
    Public Property OriginalValue() As Double?
        Get
            Return _OriginalValue
        End Get
        Set(ByVal value As Double?)
            _OriginalValue = value
        End Set
    End Property

    ''' <summary>
    ''' Value determined by the program if the user doesn't specify one.
    ''' </summary>
    Public Property ProgramDeterminedValue() As Double?
        Get
            Return _ProgramDeterminedValue
        End Get
        Set(ByVal value As Double?)
            _ProgramDeterminedValue = value
        End Set
    End Property

#Region " IDesignValue Implementation "
    ''' <summary>
    ''' An unset slot is returned as Nothing; a set one is returned as a boxed Double.
    ''' </summary>
    Public Overrides Property IDesignValue_SpecifiedValue() As Object
        Get
            Return SpecifiedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Double? = Nothing
            ' Nothing empties the slot instead of storing 0.
            If value Is Nothing Then
                SpecifiedValue = nullValue
            Else
                ' CDbl applies VB rules: an Integer 3 becomes 3.0, Boolean True becomes -1.0, and
                ' strings parse with the current culture, so "2.5" gives 2.5 where the decimal
                ' mark is a period; failures throw before the slot changes.
                SpecifiedValue = CDbl(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_OriginalValue() As Object
        Get
            Return OriginalValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Double? = Nothing
            If value Is Nothing Then
                OriginalValue = nullValue
            Else
                ' Same conversion as the specified slot; a string that does not parse throws and
                ' keeps the old value.
                OriginalValue = CDbl(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_ProgramDeterminedValue() As Object
        Get
            Return ProgramDeterminedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Double? = Nothing
            If value Is Nothing Then
                ProgramDeterminedValue = nullValue
            Else
                ' Same conversion; an Integer 7 is stored as 7.0.
                ProgramDeterminedValue = CDbl(value)
            End If
        End Set
    End Property

#End Region

#End Region

End Class
