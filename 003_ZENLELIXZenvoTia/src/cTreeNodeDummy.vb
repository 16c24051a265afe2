' A TreeNode subclass that adds no members, so only its type sets it apart.
Imports System.Windows.Forms
Public Class cTreeNodeDummy
	Inherits TreeNode
End Class
