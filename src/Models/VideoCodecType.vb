' Two codec choices with explicit values 0 and 1.
Namespace Models
    Public Enum VideoCodecType
        Vp9 = 0
        Av1 = 1
    End Enum
End Namespace
