' Stand-in for the DirectX 8 for Visual Basic type library (DxVBLibA): the value types that the
' program and the 3-D engine stand-in pass around. The maths on them is in TrueVision3D.TVMathLibrary.
Namespace DxVBLibA

    Public Structure D3DVECTOR
        Public x, y, z As Single
    End Structure

    Public Structure D3DMATRIX
        Public m11, m12, m13, m14, m21, m22, m23, m24, m31, m32, m33, m34, m41, m42, m43, m44 As Single
    End Structure

    Public Structure D3DPLANE
        Public a, b, c, d As Single
    End Structure

End Namespace
