' Stores an enum-valued design property as three nullable Integer slots (user-specified, original
' model value and program-determined fallback) together with the enum Type they belong to. Values
' travel as plain numbers: the Object getters return boxed Integers, never enum instances, and the
' setters convert with CInt, so an enum value reduces to its underlying number. Nothing checks a
' stored number against EnumType's defined members. The first constructor requires a Type, and the
' copy constructor copies the three slots and the Type reference after the base copy.
#Region "Imports directives"
Imports System

#End Region

Public Class cDesignEnum
    Inherits cDesignValue

#Region " Constructors & Destructor "
    ''' <summary>
    ''' CTOR
    ''' </summary>
    Public Sub New(ByVal theEnumType As Type)
        ' A missing Type is rejected at creation with a ProgrammingError cException; the public
        ' EnumType setter can still assign Nothing later.
        If theEnumType Is Nothing Then
            Throw New cException(cException.eType.ProgrammingError, "enumType can not be Nothing")
        End If

        EnumType = theEnumType
    End Sub

    ''' <summary>
    ''' Copy CTOR
    ''' </summary>
    ''' <param name="value">The value to be copied.</param>
    Public Sub New(ByVal value As cDesignEnum)
        ' value must not be Nothing, since its members are read directly; the copy shares the same
        ' Type object as the source.
        MyBase.New(value)
        SpecifiedValue = value.SpecifiedValue
        OriginalValue = value.OriginalValue
        EnumType = value.EnumType
        ProgramDeterminedValue = value.ProgramDeterminedValue
    End Sub
#End Region

#Region " Private Members "
    ''' <summary>
    ''' The slots hold underlying enum numbers, and Nothing means unset.
    ''' </summary>
    Private _SpecifiedValue As Integer?
    Private _OriginalValue As Integer?
    ''' <summary>
    ''' The Type used to interpret the stored numbers; there is no parameterless constructor, so it
    ''' is supplied at creation.
    ''' </summary>
    Private _EnumType As Type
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
    ''' Type of the enumerator represented by the current cDesignEnum instance.
    ''' </summary>
    Public Property EnumType() As Type
        Get
            Return _EnumType
        End Get
        Set(ByVal value As Type)
            _EnumType = value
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
    ''' The Integer? is returned boxed, as Nothing when unset or as an Integer, never as a value of
    ''' EnumType.
    ''' </summary>
    Public Overrides Property IDesignValue_SpecifiedValue() As Object
        Get
            Return SpecifiedValue
        End Get
        Set(ByVal value As Object)
            Dim nullValue As Integer? = Nothing
            ' Nothing clears the slot instead of storing 0.
            If value Is Nothing Then
                SpecifiedValue = nullValue
            Else
                ' CInt turns a boxed enum member into its underlying number, so a member declared
                ' as 2 stores 2; a Double 2.5 rounds to even and stores 2, and a non-numeric
                ' object throws.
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
                ' Same conversion as the specified slot; any Integer is stored, even one EnumType
                ' does not define.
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
                ' Same conversion; a value beyond the Integer range throws OverflowException and
                ' leaves the slot unchanged.
                ProgramDeterminedValue = CInt(value)
            End If
        End Set
    End Property

#End Region

#End Region


End Class
