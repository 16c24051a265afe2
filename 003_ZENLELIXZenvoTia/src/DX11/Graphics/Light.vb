Option Explicit On
Imports SharpDX

Namespace DX11.Graphics

    ''' <summary>
    ''' Holds light parameters only. The setters are private, so values change only through the Set
    ''' methods. Colours are red, green, blue, alpha.
    ''' </summary>
    Public Class Light
        ''' <summary>
        ''' Each field starts at its type's default, so until a Set method runs the colours and
        ''' direction are all-zero vectors and the three scalars are 0.
        ''' </summary>
        Private m_AmbientColor As Vector4
        Private m_DiffuseColor As Vector4
        Private m_Direction As Vector3
        Private m_SpecularColor As Vector4
        Private m_SpecularPower As Single
        Private m_CutOff As Single
        Private m_Exponent As Single

        ''' <summary>
        ''' Vector4 is a structure, so this getter hands back a copy, and a caller cannot change one
        ''' component of the stored colour through it.
        ''' </summary>
        Public Property AmbientColor As Vector4
            Get
                Return m_AmbientColor
            End Get
            Private Set(value As Vector4)
                m_AmbientColor = value
            End Set
        End Property

        Public Property DiffuseColor As Vector4
            Get
                Return m_DiffuseColor
            End Get
            Private Set(value As Vector4)
                m_DiffuseColor = value
            End Set
        End Property

        Public Property Direction As Vector3
            Get
                Return m_Direction
            End Get
            Private Set(value As Vector3)
                m_Direction = value
            End Set
        End Property

        Public Property SpecularColor As Vector4
            Get
                Return m_SpecularColor
            End Get
            Private Set(value As Vector4)
                m_SpecularColor = value
            End Set
        End Property

        Public Property SpecularPower As Single
            Get
                Return m_SpecularPower
            End Get
            Private Set(value As Single)
                m_SpecularPower = value
            End Set
        End Property

        Public Property CutOff As Single
            Get
                Return m_CutOff
            End Get
            Private Set(value As Single)
                m_CutOff = value
            End Set
        End Property

        Public Property Exponent As Single
            Get
                Return m_Exponent
            End Get
            Private Set(value As Single)
                m_Exponent = value
            End Set
        End Property

        ''' <summary>
        ''' Each call replaces all four components at once. For example, SetAmbientColor(0.15, 0.15,
        ''' 0.15, 1) stores (0.15, 0.15, 0.15, 1), and the earlier ambient value is gone.
        ''' </summary>
        Public Sub SetAmbientColor(red As Single, green As Single, blue As Single, alpha As Single)
            AmbientColor = (New Vector4(red, green, blue, alpha))
        End Sub

        Public Sub SetDiffuseColor(red As Single, green As Single, blue As Single, alpha As Single)
            DiffuseColor = (New Vector4(red, green, blue, alpha))
        End Sub

        ''' <summary>
        ''' The vector is stored as given. It is not normalised.
        ''' </summary>
        Public Sub SetDirection(x As Single, y As Single, z As Single)
            ' For example, SetDirection(0, 0, 2) keeps length 2, so any code that reads Direction
            ' must scale it if it needs a unit vector.
            Direction = (New Vector3(x, y, z))
        End Sub
        Public Sub SetSpecularColor(red As Single, green As Single, blue As Single, alpha As Single)
            SpecularColor = (New Vector4(red, green, blue, alpha))
        End Sub
        ''' <summary>
        ''' The value is stored unchanged, so 0 or a negative power reaches readers of SpecularPower
        ''' as is.
        ''' </summary>
        Public Sub SetSpecularPower(power As Single)
            SpecularPower = power
        End Sub
        ''' <summary>
        ''' CutOff and Exponent are stored without any range check.
        ''' </summary>
        Public Sub SetCutoff(value As Single)
            ' Visual Basic ignores case in names, so a call to SetCutOff or SetCutoff reaches this
            ' same method.
            CutOff = value
        End Sub
        ''' <summary>
        ''' Thanks to case-insensitive names, callers may write SetExponent; both spellings bind to
        ''' this method, which overwrites the previous Exponent.
        ''' </summary>
        Public Sub setExponent(value As Single)
            Exponent = value
        End Sub
    End Class

End Namespace
