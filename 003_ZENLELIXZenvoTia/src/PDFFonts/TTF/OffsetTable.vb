#Region "Imports directives"
Imports System
#End Region

Namespace PDFFonts.TTF

#Region "The offset table"
    ''' <summary>
    ''' The offset table in TrueTypeFont
    ''' </summary>
    Friend Structure OffsetTable
        ''' <summary>
        ''' Identifies the TrueType format
        ''' </summary>
        Public Version As Single
        ''' <summary>
        ''' Number of tables
        ''' </summary>
        Public NumberOfTables As Int32
        ''' <summary>
        ''' (Maximum )Power of 2 (MSB) that's &lt;= NumberOfTables. SearchRange = 2^MSB(NumberOfTables)
        ''' </summary>
        Public SearchRange As Int32
        ''' <summary>
        ''' Log2 of MSB (see SearchRange): 2^Y=MAX(NumberOfTables)
        ''' </summary>
        Public EntrySelector As Int32
        ''' <summary>
        ''' NumberOfTables*(Length of DirectoryTable) - SearchRange
        ''' </summary>
        Public RangeShift As Int32
    End Structure
#End Region

End Namespace
