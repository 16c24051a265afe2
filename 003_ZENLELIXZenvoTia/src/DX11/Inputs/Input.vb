' Tracks which keyboard keys are held, updated by KeyDown and KeyUp calls and stored in a
' dictionary keyed by Keys. IsKeyDown reports False for any key never recorded.
Imports System.Windows.Forms


Namespace DX11.Inputs
    Public Class Input
        Implements ICloneable

        Private InputKeys As Dictionary(Of Keys, Boolean)

        Public Sub New()
            InputKeys = New Dictionary(Of Keys, Boolean)
        End Sub

        Friend Sub Initialize()

        End Sub

        Friend Function IsKeyDown(key As Keys) As Boolean
            Dim isDown As Boolean = False
            ' TryGetValue leaves isDown False when the key is absent.
            InputKeys.TryGetValue(key, isDown)
            Return isDown
        End Function

        Friend Sub KeyDown(key As Keys)
            InputKeys(key) = True
        End Sub

        Friend Sub KeyUp(key As Keys)
            InputKeys(key) = False
        End Sub

        Public Shadows Function Clone() As Object Implements ICloneable.Clone

            ' Shallow copy: the clone shares the same dictionary, so key changes on either
            ' instance show in both.
            Return MemberwiseClone()

        End Function

    End Class
End Namespace
