' Holds an Integer design property in three nullable slots: user-specified, original model value
' and program-determined fallback. Each slot is exposed typed and as Object through the overridden
' IDesignValue_ members of cDesignValue. The Object setters map Nothing to unset and convert other
' values with CInt, so fractional input is rounded. The copy constructor runs the base copy and
' then duplicates the three slots.
#Region "Imports directives"
Imports System

#End Region

Public Class cDesignInteger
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
    Public Sub New(ByVal value As cDesignInteger)
        ' value must not be Nothing, because its members are read immediately after the base copy.
        MyBase.New(value)
        SpecifiedValue = value.SpecifiedValue
        OriginalValue = value.OriginalValue
        ProgramDeterminedValue = value.ProgramDeterminedValue
    End Sub
#End Region

#Region " Private Members "
    ''' <summary>
    ''' Nothing in a slot means unset, which is distinct from a stored 0.
    ''' </summary>
    Private _SpecifiedValue As Integer?
    Private _OriginalValue As Integer?
    Private _ProgramDeterminedValue As Integer?
#End Region

#Region " Properties "
    ''' <summary>
    ''' Value specified by the user.
    ''' </summary>
    Public Property SpecifiedValue() As Integer?
        Get
            Return _SpecifiedValue
        End Get
        Set(ByVal value As Integer?)
            _SpecifiedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Current value of the property for the model.
    ''' </summary>
    Public Property OriginalValue() As Integer?
        Get
            Return _OriginalValue
        End Get
        Set(ByVal value As Integer?)
            _OriginalValue = value
        End Set
    End Property

    ''' <summary>
    ''' Value determined by the program if the user doesn't specify one.
    ''' </summary>
    Public Property ProgramDeterminedValue() As Integer?
        Get
            Return _ProgramDeterminedValue
        End Get
        Set(ByVal value As Integer?)
            _ProgramDeterminedValue = value
        End Set
    End Property

#Region " IDesignValue Implementation "
    ''' <summary>
    ''' The getter hands back Nothing for an unset slot, otherwise a boxed Integer.
    ''' </summary>
    Public Overrides Property IDesignValue_SpecifiedValue() As Object
        Get
            Return SpecifiedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Integer? = Nothing
            ' Nothing clears the slot rather than storing 0.
            If value Is Nothing Then
                SpecifiedValue = nullValue
            Else
                ' CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4; Boolean True
                ' becomes -1, and out-of-range or non-numeric input throws before assignment.
                SpecifiedValue = CInt(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_OriginalValue() As Object
        Get
            Return OriginalValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Integer? = Nothing
            If value Is Nothing Then
                OriginalValue = nullValue
            Else
                ' Same conversion as the specified slot; the string "12" stores 12.
                OriginalValue = CInt(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_ProgramDeterminedValue() As Object
        Get
            Return ProgramDeterminedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Integer? = Nothing
            If value Is Nothing Then
                ProgramDeterminedValue = nullValue
            Else
                ' Same conversion; a Double 7.6 is stored as 8.
                ProgramDeterminedValue = CInt(value)
            End If
        End Set
    End Property

#End Region

#End Region

End Class
