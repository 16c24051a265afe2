Imports System.IO
Imports System.Globalization
Imports SharpDX.Direct3D11

Namespace DX11.Graphics
    ''' <summary>
    ''' The model text format read by Points, Model, Lines and the area classes: line 0 is
    ''' "Vertex Count: N", lines 1 to 3 are skipped, and each of the next N lines holds
    ''' "x y z tu tv nx ny nz" separated by spaces. Also builds the vertex and index buffers
    ''' (one index per vertex) that those classes draw from.
    ''' </summary>
    Friend Module ModelFile

        Friend Function ReadVertexLines(ByVal fileName As String) As Single()()
            Dim allLines As List(Of String) = File.ReadLines(fileName).ToList
            Dim count As Integer = Integer.Parse(allLines(0).Split(":"c)(1).Trim)
            Dim result(count - 1)() As Single
            For i As Integer = 0 To count - 1
                Dim segs = allLines(i + 4).Split({" "}, StringSplitOptions.RemoveEmptyEntries)
                result(i) = segs.Select(Function(t) Single.Parse(t, CultureInfo.InvariantCulture)).ToArray
            Next
            Return result
        End Function

        ''' <summary>
        ''' An empty vertex array makes no buffers; the Nothing buffers then draw nothing.
        ''' </summary>
        Friend Function CreateBuffers(Of T As Structure)(ByVal device As Device, ByVal vertices As T(), ByRef vertexBuffer As Buffer, ByRef indexBuffer As Buffer) As Boolean
            Try
                If vertices.Length = 0 Then Return True
                Dim indices(vertices.Length - 1) As Integer
                For i As Integer = 0 To indices.Length - 1
                    indices(i) = i
                Next
                vertexBuffer = Buffer.Create(device, BindFlags.VertexBuffer, vertices)
                indexBuffer = Buffer.Create(device, BindFlags.IndexBuffer, indices)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Module
End Namespace
