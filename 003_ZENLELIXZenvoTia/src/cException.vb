' Defines the program's exception type. Each instance joins into one message the description of an
' eType value, an optional message and, outside release builds, the creating method and a full
' stack trace. Outside release builds every constructor also shows that message in a dialog and
' then halts at a Stop statement, before the caller gets the object to throw. The enum texts come
' from cDescription attributes, which resolve to the nested cDescriptionAttribute class at the end
' of this file.
Imports System
Imports System.Text
Imports System.Reflection
Imports System.Diagnostics

Public Class cException : Inherits System.ApplicationException

    ''' <summary>
    ''' CreateMessage reads each value's text from its cDescription attribute. Several values share
    ''' the same text, so the message alone does not tell them apart.
    ''' </summary>
    Public Enum eType
        '---Stcode_enumstart
        <cException.cDescription("Error")>                          GenericError
        <cException.cDescription("Null pointer encountered")>       NullPointer
        <cException.cDescription("Feature not implemented")>        NotImplemented
        <cException.cDescription("Unknown version encountered")>    UnknownVersion
        <cException.cDescription("Item not contained in the collection")>   NotContainedInCollection
        <cException.cDescription("Illegal argument")>               IllegalArgument
        <cException.cDescription("Out of memory")>                  OutOfMemory
        <cException.cDescription("Unknown error")>                  UnknownError
        <cException.cDescription("Error")> None
        <cException.cDescription("General error")> General
        <cException.cDescription("General error")> ErrorGeneral
        <cException.cDescription("General exception")> GeneralException
        <cException.cDescription("General exception")> GeneralException2
        <cException.cDescription("Error")> [Error]
        <cException.cDescription("Error")> ERROR_EXCEPTION
        <cException.cDescription("Error")> DefaultMessage
        <cException.cDescription("Error")> Custom
        <cException.cDescription("Unknown error")> Unknown
        <cException.cDescription("Unexpected error")> Unexpected
        <cException.cDescription("Failure")> Failure
        <cException.cDescription("Method failed")> MethodFailed
        <cException.cDescription("Initialization failure")> InitializationFailure
        <cException.cDescription("Invalid argument")> InvalidArgument
        <cException.cDescription("Bad argument")> BadArgument
        <cException.cDescription("Bad input arguments")> BadInputArgs
        <cException.cDescription("Invalid parameter")> InvalidParameter
        <cException.cDescription("Invalid input")> InvalidInput
        <cException.cDescription("Invalid value")> Invalid
        <cException.cDescription("Input error")> InputError
        <cException.cDescription("Argument out of range")> ArgumentOutofRange
        <cException.cDescription("Input out of range")> OutOfRangeInputerror
        <cException.cDescription("Object is Nothing")> ObjectIsNothing
        <cException.cDescription("Value can not be Nothing")> CanNotBeNothing
        <cException.cDescription("Case not found")> CaseNotFound
        <cException.cDescription("No enumeration value has this description")> CanNotFindMatchingEnumerationDescription
        <cException.cDescription("Unknown CommonTo change arguments")> UnknownCommonToChangeArgs
        <cException.cDescription("Programming error")> ProgrammingError
        <cException.cDescription("Programming error")> Programming
        <cException.cDescription("Program bug")> ProgramBug
        <cException.cDescription("Program error")> Program
        <cException.cDescription("Coding error")> CodingError
        <cException.cDescription("Internal logic error")> InternalLogicError
        <cException.cDescription("Internal code fault")> InternalCodeFault
        <cException.cDescription("Internal error")> Internal
        <cException.cDescription("Internal error")> eInternalError
        <cException.cDescription("Program bug")> IBOPBug
        <cException.cDescription("Program customization error")> ProgramCustomization
        '---Stcode_enumend
    End Enum

#Region " Base Class Implementation "

    ''' <summary>
    ''' Every constructor builds its message through CreateMessage inside the MyBase.New call and
    ''' then runs ShowMessage. Merely creating a cException, even without throwing it, therefore
    ''' triggers the dialog outside release builds.
    ''' </summary>
    Public Sub New(ByRef msg As String)
        MyBase.New(CreateMessage(eType.GenericError, msg))

        ShowMessage()
    End Sub

    Public Sub New(ByVal myType As eType)
        MyBase.New(CreateMessage(myType, ""))

        ShowMessage()
    End Sub

    ''' <summary>
    ''' Wraps an exception caught by the caller; its message becomes this one's and it is kept as
    ''' the inner exception.
    ''' </summary>
    Public Sub New(ByVal innerException As Exception)
        ' innerException must not be Nothing, because its Message is read while this message is
        ' being built.
        MyBase.New(CreateMessage(eType.GenericError, innerException.Message), innerException)

        ShowMessage()
    End Sub

    Public Sub New(ByVal myType As eType, ByRef msg As String)
        MyBase.New(CreateMessage(myType, msg))

        ShowMessage()
    End Sub

    ''' <summary>
    ''' Example for a release build: CreateMessage(UnknownVersion, "") returns "Exception Type:
    ''' Unknown version encountered", and with msg "x" it appends two newlines and "Message: x". A
    ''' msg made only of spaces fails the Trim test and is left out.
    ''' </summary>
    Private Shared Function CreateMessage(ByVal myType As eType, ByRef msg As String) As String
        Dim sb As StringBuilder

        sb = New StringBuilder

        sb.Append("Exception Type:" & Space(1))
        sb.Append(cEnumTypeConverter.GetEnumDescription(myType, False))

        If Trim(msg) <> "" Then
            sb.Append(ControlChars.NewLine & ControlChars.NewLine)

            sb.Append("Message:" & Space(1))
            sb.Append(msg)
        End If

        ' Frame 0 of the captured stack is CreateMessage and frame 1 is the cException constructor
        ' that called it, so frame 2 is the code that created the exception and supplies the
        ' Location line. StackTrace(True) asks for file and line details in the appended trace.
        If Not xGlobal.ProgramForRelease Then
            Dim sb_STACK As StackTrace
            Dim TargetMethod As System.Reflection.MethodBase

            sb_STACK = New StackTrace(True)
            TargetMethod = sb_STACK.GetFrame(2).GetMethod

            sb.Append(ControlChars.NewLine & ControlChars.NewLine)
            sb.Append("Location:" & Space(1))
            sb.Append(TargetMethod.ReflectedType.ToString & "::" & TargetMethod.Name)

            sb.Append(ControlChars.NewLine & ControlChars.NewLine)
            sb.Append("Stack Trace:")

            sb.Append(ControlChars.NewLine)
            sb.Append(sb_STACK.ToString)
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Outside release builds the message goes to a plain message box while
    ''' xApplication.ObjectModel is not set, or else to a modal fMessageException dialog built on
    ''' that object model and disposed once it is closed.
    ''' </summary>
    Private Sub ShowMessage()
        ' Do not show a message in a released version.  Just throw the exception.
        If xGlobal.ProgramForRelease = False Then
            If xApplication.ObjectModel Is Nothing Then
                ' If model is not available yet, just display the simple message box
                MsgBox("ZENLELIX Exception ocurred before model object was initialized." & ControlChars.Lf & ControlChars.Lf & Message)
            Else
                Dim fMessageException As New fMessageException(xApplication.ObjectModel)
                fMessageException.ExceptionMessage = Message
                fMessageException.ShowDialog()
                fMessageException.Dispose()
            End If

            ' Breaks into an attached debugger after the dialog closes and before control returns
            ' to the code that will throw.
            Stop
        End If
    End Sub

#End Region


#Region " Base Class Implementation "

    ''' <summary>
    ''' Backs the cDescription attributes on the eType values above, with MyType tying them to
    ''' cException; the three classes after it only forward their arguments the same way.
    ''' </summary>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cException)
            End Get
        End Property

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
    End Class

    Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cException)
            End Get
        End Property

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
    End Class

    Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cException)
            End Get
        End Property

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
    End Class

    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cException)
            End Get
        End Property

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
    End Class

#End Region

End Class
