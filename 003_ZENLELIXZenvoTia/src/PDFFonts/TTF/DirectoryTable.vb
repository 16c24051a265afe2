#Region "Imports directives"
Imports System
#End Region

Namespace PDFFonts.TTF

#Region "Directory table"
    ''' <summary>
    ''' Directory table structure in TrueTypeFont
    ''' </summary>
    Friend Structure DirectoryTable
        ''' <summary>
        ''' 4-byte identifier of the table
        ''' </summary>
        Public Tag As String
        ''' <summary>
        ''' Checksum for this table
        ''' </summary>
        Public Checksum As Int32
        ''' <summary>
        ''' Offset in bytes of the table 
        ''' </summary>
        Public Offset As Int32
        ''' <summary>
        ''' Length in bytes of the table (excluding possible padding bytes)
        ''' </summary>
        Public Length As Int32
    End Structure
#End Region

End Namespace
