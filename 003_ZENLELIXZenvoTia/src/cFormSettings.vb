Imports System.Drawing
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.Compression
'************************************************************************************************
'*  FILE: cSettings.vb
'*  This file contains functionality for storing setting that in interactive for a short period
'*       of time.  The idea is that you have a settings file, its values are read in and it is
'*       shut completely (consider OpenRead and OpenWrite encapsulated in a Using statement).
'*       There is no need to be interactive to do this reading.  Creating models and the like
'*       from the files stored is non-trivial and is dealt with only when a particular model
'*       is actually created (so not to create critical dependencies on this code).  However, 
'*       during the life of a particular form, we need similar data stored.   For a combobox
'*       perhaps, the last settings are stored with the dropdown and the keep (history).
'************************************************************************************************
''' <summary>
''' Holds a window's saved position, size, per-control layout and docking state for restoring it
''' later.
''' </summary>
Public Class cFormSettings

#Region "Screen Coordinates and Sizes"
    Private _Top As Integer
    Private _Left As Integer
    Private _Height As Integer
    Private _Width As Integer

    Property Top() As Integer
        Get
            Return _Top
        End Get
        Set(ByVal Value As Integer)
            _Top = Value
        End Set
    End Property

    Public Property Left() As Integer
        Get
            Return _Left
        End Get
        Set(ByVal Value As Integer)
            _Left = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal Value As Integer)
            _Height = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal Value As Integer)
            _Width = Value
        End Set
    End Property
    ''' <summary>
    ''' Each dictionary is keyed by a string per control. SortedDictionary keeps the keys
    ''' ordered, and Add rejects a duplicate key.
    ''' </summary>
    Public SplitterDistance As New SortedDictionary(Of String, Integer)
    Public PropertyGridDescriptionWindowHeight As New SortedDictionary(Of String, Integer)
    ''' <summary>
    ''' The value is a percentage, e.g. 40 on a grid 500 pixels wide gives a first column of 200
    ''' pixels.
    ''' </summary>
    Public PropertyGridFirstColumnWidthAsPercentageOfFullWidth As New SortedDictionary(Of String, Integer)

    ''' <summary>
    ''' These docking values are stored as given; nothing here checks that they agree with each
    ''' other.
    ''' </summary>
    Public DockState As DockState
    Public PaneName As String
    Public DockPane As DockPane
    Public Alignment As DockAlignment
    Public Proportion As Double
#End Region 'Screen Coordinates and Sizes

End Class
