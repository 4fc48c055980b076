' Five crop presets with explicit values 0 to 4.
Namespace Models
    Public Enum CropPresetType
        Original = 0
        Fixed1920x600 = 1
        Fixed1280x480 = 2
        Aspect16x9 = 3
        Aspect21x9 = 4
    End Enum
End Namespace
