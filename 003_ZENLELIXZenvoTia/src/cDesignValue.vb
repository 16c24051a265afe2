' Common base for design values that hold an original, a specified and a program-determined value,
' plus flags for varying. Subclasses supply the storage for the three values. IsValueChanged
' compares the original with the specified value. SetOriginalFromSpecified copies the specified
' value into the original, which makes it the new baseline for that comparison.
Option Explicit On
Option Strict On

Public MustInherit Class cDesignValue
	Implements IDesignValue

#Region "Constructors"

	Public Sub New()
	End Sub

	Public Sub New(ByVal value As cDesignValue)
		' The copy constructor copies only the three flags; copying the values is left to
		' subclasses.
		Me.Varies = value.Varies
		Me.AllowVaries = value.AllowVaries
		Me.ProgramDeterminedValueVaries = value.ProgramDeterminedValueVaries
	End Sub
#End Region

#Region "Properties"


	Public MustOverride Property IDesignValue_SpecifiedValue As Object Implements IDesignValue.SpecifiedValue

	Public MustOverride Property IDesignValue_OriginalValue As Object Implements IDesignValue.OriginalValue

	Public MustOverride Property IDesignValue_ProgramDeterminedValue As Object Implements IDesignValue.ProgramDeterminedValue

	Public Property Varies As Boolean Implements IDesignValue.Varies

	Public Property AllowVaries As Boolean Implements IDesignValue.AllowVaries

	Public Property ProgramDeterminedValueVaries As Boolean Implements IDesignValue.ProgramDeterminedValueVaries

#End Region

#Region "Methods"

	Function IsValueChanged() As Boolean Implements IDesignValue.IsValueChanged
		' cCompareNullableItems returns 0 only for equal values of the same supported type, and
		' doubles count as equal within a relative 1e-8. For example, 100 and 100.0000005 differ
		' by 5e-7, which is under 1e-6, so the value is unchanged. With an original of 0.0, only
		' an exact 0.0 counts as equal.
		Return cCompareNullableItems.CompareTo(IDesignValue_OriginalValue, IDesignValue_SpecifiedValue) <> 0
	End Function

	Public Sub SetOriginalFromSpecified() Implements IDesignValue.SetOriginalFromSpecified
		IDesignValue_OriginalValue = IDesignValue_SpecifiedValue
	End Sub

#End Region

End Class
