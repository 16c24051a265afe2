' Holds the wall spandrels in a 1-based array with slot 0 unused, filled by ReadFromXML, which
' keeps one ID per EDWallSpand tag until the given end tag appears.
Option Compare Text
Option Explicit On
Imports System.Math
Imports CalvoNex.cFile.cXMLFile
Imports System.Drawing.Drawing2D

Public Structure sEDWallSpands
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Items() As sEDWallSpand
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Function Count() As Integer
      ' Items stays Nothing until ReadFromXML allocates it, and Count reports 0 in that state.
      If Me.Items Is Nothing = False Then
         Count = Me.Items.GetUpperBound(0)
      Else
         Count = 0
      End If
   End Function
   Default Public Property Item(ByVal Index As Integer) As sEDWallSpand
      '''''''''''''''''''''''''''''''''''''''''''''''
      Get
         ' Out-of-range reads return a default spandrel; writes to such indices are dropped.
         If Index >= 0 AndAlso Index <= Me.Count Then
            Item = Me.Items(Index)
         Else
            Item = New sEDWallSpand
         End If
      End Get
      '''''''''''''''''''''''''''''''''''''''''''''''
      Set(ByVal Value As sEDWallSpand)
         If Index >= 0 AndAlso Index <= Me.Count Then
            Me.Items(Index) = Value
         End If
      End Set
      '''''''''''''''''''''''''''''''''''''''''''''''
   End Property
   '''''''''''''''''''''''''''''''''''''''''''''''''''''
   ''' <summary>
   ''' Reads Wall spandrel data from a file in XML format.
   ''' </summary>
   ''' <param name="inFile">The file object from which the XML data should be read.</param>
   ''' <param name="inEndTag">The tag that indicates that all the wall spandrel data has been read.</param>
   ''' <returns>True if there was a problem reading the wall spandrel data.</returns>
   Public Function ReadFromXML(ByRef inFile As cXMLFile,
                               ByVal inEndTag As String) As Boolean
      Dim tag As String
      Dim DimArray As Integer
      Dim NG As Integer
      '''''''''''''''''''''''''''''''''''''''''''''''
      DimArray = 10
      ' Room for 10 spandrels at first; a tag that overflows the array grows it to NG+10.
      ReDim Me.Items(0 To DimArray)
      NG = 0

      Do Until inFile.EOF()
         '''''''''''''''''''''''''''''''''''''''''''''''
         inFile.ReadNextLine()
         tag = inFile.TagText
         '''''''''''''''''''''''''''''''''''''''''''''''
         If (tag = "EDWallSpand") Then
            NG = NG + 1
            Dim stvals() As String
            '''''''''''''''''''''''''''''''''''''''''''''''
            If (NG > Me.Items.GetUpperBound(0)) Then
               ReDim Preserve Me.Items(0 To NG + 10)
            End If
            ' The attribute values are split on commas. Element 1 becomes IDName only when at
            ' least two values exist; otherwise that spandrel keeps an unset IDName.
            stvals = inFile.AttributesString(",")
            If (stvals.GetUpperBound(0) > 0) Then
               Me.Items(NG).IDName = stvals(1)
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''
         ElseIf (tag = inEndTag) Then
            ' Trims the array to the spandrels read. If the file ends first, the spare slots
            ' remain and still count toward Count.
            ReDim Preserve Me.Items(0 To NG)
            Exit Do
         End If

      Loop

   End Function
   ''''''''''''''''''''''''''''''''''''''''''''''''''''

End Structure
