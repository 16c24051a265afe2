' Holds a Boolean design property in three separate nullable slots: the user-specified value, the
' model's original value and a program-determined fallback. Each slot is exposed typed and also as
' Object through the overridden IDesignValue_ members of cDesignValue. The Object setters turn
' Nothing into an empty slot and convert anything else with CBool. The copy constructor runs the
' base copy and then duplicates all three slots.
#Region "Imports directives"
Imports System

#End Region

Public Class cDesignBoolean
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
    Public Sub New(ByVal value As cDesignBoolean)
        ' value must not be Nothing, because its members are read directly after the base copy.
        MyBase.New(value)
        SpecifiedValue = value.SpecifiedValue
        OriginalValue = value.OriginalValue
        ProgramDeterminedValue = value.ProgramDeterminedValue
    End Sub

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Nothing in a slot means unset; HasValue tells an unset slot apart from one holding False.
    ''' </summary>
    Private _SpecifiedValue As Boolean?
    Private _OriginalValue As Boolean?
    Private _ProgramDeterminedValue As Boolean?
#End Region

#Region " Properties "
    ''' <summary>
    ''' Value specified by the user.
    ''' </summary>
    Public Property SpecifiedValue() As Boolean?
        Get
            Return _SpecifiedValue
        End Get
        Set(ByVal value As Boolean?)
            _SpecifiedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Current value of the property for the model.
    ''' </summary>
    Public Property OriginalValue() As Boolean?
        Get
            Return _OriginalValue
        End Get
        Set(ByVal value As Boolean?)
            _OriginalValue = value
        End Set
    End Property

    ''' <summary>
    ''' Value determined by the program if the user doesn't specify one.
    ''' </summary>
    Public Property ProgramDeterminedValue() As Boolean?
        Get
            Return _ProgramDeterminedValue
        End Get
        Set(ByVal value As Boolean?)
            _ProgramDeterminedValue = value
        End Set
    End Property

#Region " IDesignValue Implementation "
    ''' <summary>
    ''' The Boolean? is returned boxed as Object: an unset slot comes back as Nothing, a set one as
    ''' a boxed Boolean.
    ''' </summary>
    Public Overrides Property IDesignValue_SpecifiedValue() As Object
        Get
            Return SpecifiedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Boolean? = Nothing
            ' Nothing clears the slot rather than becoming False.
            If value Is Nothing Then
                SpecifiedValue = nullValue
            Else
                ' CBool follows VB conversion rules, for example 0 gives False, 2 gives True and
                ' the string "True" gives True; an unconvertible object throws and leaves the slot
                ' unchanged.
                SpecifiedValue = CBool(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_OriginalValue() As Object
        Get
            Return OriginalValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Boolean? = Nothing
            If value Is Nothing Then
                OriginalValue = nullValue
            Else
                ' Same conversion as the specified slot, so a string "False" stores False.
                OriginalValue = CBool(value)
            End If
        End Set
    End Property

    Public Overrides Property IDesignValue_ProgramDeterminedValue() As Object
        Get
            Return ProgramDeterminedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Boolean? = Nothing
            If value Is Nothing Then
                ProgramDeterminedValue = nullValue
            Else
                ' Same conversion; a non-zero number such as -1 stores True.
                ProgramDeterminedValue = CBool(value)
            End If
        End Set
    End Property

#End Region

#End Region

End Class
