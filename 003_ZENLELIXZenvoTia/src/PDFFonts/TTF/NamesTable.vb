#Region "Imports directives"
Imports System
#End Region

Namespace PDFFonts.TTF

#Region "Names"
    ''' <summary>
    ''' Names table in TrueTypeFont
    ''' </summary>
    Friend Structure NamesTable
        ''' <summary>
        ''' Name of the true type font.
        ''' </summary>
        Public FontName As String
        ''' <summary>
        ''' Full name of the TrueType font.
        ''' </summary>
        Public FullName As String
        ''' <summary>
        ''' Name of the font family 
        ''' </summary>
        Public FamilyName As String
    End Structure
#End Region

End Namespace
